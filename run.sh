#!/usr/bin/env bash
# Builds TorveRen and starts it on the current DISPLAY with the arguments given.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build src -nologo -v quiet
MONO_IOMAP=all mono src/bin/Debug/net48/TorveRen.exe "$@"
