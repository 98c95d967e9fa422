#!/usr/bin/env bash
# Starts the stand-in update server and proxy (UpdateServer): start-server.sh PORT BUILDS [USER PASS]
# It builds the stand-ins, makes a local CA and a certificate for the four update hosts in
# stubs/certs/ (once), trusts the CA in Mono's store with cert-sync --user, then runs the server.
set -euo pipefail
builds=$(readlink -f "$2")
cd "$(dirname "$0")"
for project in UpdateServer Valvivo; do dotnet build "$project" -nologo -v quiet >&2; done
if [ ! -f certs/server.pfx ]; then
    mkdir -p certs
    openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -subj "/CN=TorveRen stand-in CA" \
        -keyout certs/ca.key -out certs/ca.crt 2>/dev/null
    openssl req -newkey rsa:2048 -nodes -subj "/CN=www.valvivo.vendor-b.example" \
        -keyout certs/server.key -out certs/server.csr 2>/dev/null
    printf 'subjectAltName=DNS:www.valvivo.vendor-b.example,DNS:www.valvivo.vendor-a.example,DNS:www.service-one.example,DNS:www.service-two.example\nextendedKeyUsage=serverAuth\n' > certs/server.ext
    openssl x509 -req -days 825 -in certs/server.csr -CA certs/ca.crt -CAkey certs/ca.key -CAcreateserial \
        -extfile certs/server.ext -out certs/server.crt 2>/dev/null
    openssl pkcs12 -export -legacy -passout pass: -inkey certs/server.key -in certs/server.crt -out certs/server.pfx
fi
cert-sync --user certs/ca.crt >/dev/null
exec mono UpdateServer/bin/Debug/net48/UpdateServer.exe "$1" "$builds" certs/server.pfx "${@:3}"
