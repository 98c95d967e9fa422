#!/usr/bin/env bash
# Builds the program and its tests, starts the stand-in update server twice on one builds folder
# (port 18444 open, port 18445 asking for the proxy credentials tester/secret), and runs the tests
# under Mono and Xvfb through the open one.
set -euo pipefail
cd "$(dirname "$0")/.."
dotnet build tests -nologo -v quiet
export TORVEREN_BUILDS=$(mktemp -d) TORVEREN_SERVER_LOG=$(mktemp)
export TORVEREN_APP=$PWD/stubs/Valvivo/bin/Debug/net48/Valvivo.exe TORVEREN_AUTH_PROXY=http://127.0.0.1:18445
servers=()
trap 'kill "${servers[@]}"' EXIT
for server in "18444" "18445 tester secret"; do
    set -- $server
    bash stubs/start-server.sh "$1" "$TORVEREN_BUILDS" "${@:2}" >> "$TORVEREN_SERVER_LOG" &
    servers+=($!)
    for _ in $(seq 120); do (exec 3<>"/dev/tcp/127.0.0.1/$1") 2>/dev/null && break; sleep 0.5; done
done
export MONO_IOMAP=all http_proxy=http://127.0.0.1:18444
xvfb-run -a mono "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
    tests/bin/Debug/net48/TorveRen.Tests.dll -parallel none -noshadow
