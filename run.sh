#!/usr/bin/env bash
# Starts TorveRen as a user runs it: bash run.sh [arguments]
# It builds what is missing, starts the stand-in update server and proxy (stubs/) on the builds folder
# stubs/builds, which holds the stand-in application as build 1.0.0 at first, and runs TorveRen.exe
# with the arguments given on the current DISPLAY, through that proxy. With PROXY_USER and
# PROXY_PASS set, the stand-in proxy asks for those credentials. PORT sets its port (18443).
set -euo pipefail
cd "$(dirname "$0")"
port=${PORT:-18443}
dotnet build src -nologo -v quiet
bash stubs/start-server.sh "$port" stubs/builds ${PROXY_USER:+"$PROXY_USER" "$PROXY_PASS"} &
server=$!
trap 'kill $server' EXIT
for _ in $(seq 120); do (exec 3<>"/dev/tcp/127.0.0.1/$port") 2>/dev/null && break; sleep 0.5; done
if [ ! -d stubs/builds ]; then
    mkdir stubs/builds && cp stubs/Valvivo/bin/Debug/net48/Valvivo.exe stubs/builds/1.0.0
fi
http_proxy="http://127.0.0.1:$port" MONO_IOMAP=all mono src/bin/Debug/net48/TorveRen.exe "$@"
