#!/usr/bin/env bash
# Starts the program under Mono (builds it first when needed); under Xvfb when there is no display.
set -e
cd "$(dirname "$0")"
out=001_Teldalor/src/bin/Release/net48
[ -f "$out/Teldalor.exe" ] || dotnet build 001_Teldalor/src/Teldalor.vbproj -c Release -nologo -v q
cd "$out"
export MONO_IOMAP=all
if [ -z "${DISPLAY:-}" ]; then exec xvfb-run -a mono Teldalor.exe "$@"; fi
exec mono Teldalor.exe "$@"
