#!/bin/bash
# Builds the program if needed and starts it under Mono (under Xvfb where there is no display).
set -e
cd "$(dirname "$0")"
export MONO_IOMAP=all
exe=004_Dalriza/src/bin/Debug/net48/Dalriza.exe
[ -f "$exe" ] || dotnet build 004_Dalriza/src/Dalriza.csproj -nologo -v quiet
if [ -n "${DISPLAY:-}" ]; then exec mono "$exe" "$@"; else exec xvfb-run -a mono "$exe" "$@"; fi
