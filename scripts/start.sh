#!/bin/bash
# Builds the program and starts it under Mono: on $DISPLAY, or else on an Xvfb display it starts.
set -e
cd "$(dirname "$0")/.."
bash scripts/setup.sh
dotnet build src/WindowsApplication1.vbproj -c Release -nologo -v q
if [ -z "$DISPLAY" ]; then
    export DISPLAY=:99
    xdpyinfo -display :99 >/dev/null 2>&1 || { Xvfb :99 -screen 0 1280x1024x24 >/dev/null 2>&1 & sleep 2; }
fi
export MONO_IOMAP=all
exec mono src/bin/Release/net48/WindowsApplication1.exe
