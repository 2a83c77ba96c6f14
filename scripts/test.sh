#!/bin/bash
# Builds the program and its tests and runs the tests under Mono on an Xvfb display.
set -e
cd "$(dirname "$0")/.."
bash scripts/setup.sh
dotnet build tests/Tests.vbproj -c Release -nologo -v q
export DISPLAY=:98 MONO_IOMAP=all
xdpyinfo -display :98 >/dev/null 2>&1 || { Xvfb :98 -screen 0 1280x1024x24 >/dev/null 2>&1 & sleep 2; }
# The runner sits beside the program so that Application.StartupPath is the folder of tp.jpg and ph.jpg.
pkgs=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
cp "$pkgs"/xunit.runner.console/2.9.3/tools/net472/* tests/bin/Release/net48/
mono tests/bin/Release/net48/xunit.console.exe tests/bin/Release/net48/Tests.dll -parallel none -noappdomain
