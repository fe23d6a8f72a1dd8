#!/bin/sh
# Builds the stand-ins, the program and its tests, then runs the tests under Mono with the
# stand-ins wired in, the board published and the registry kept in a temporary HOME.
set -e
root=$(cd "$(dirname "$0")/.." && pwd)
sh "$root/stubs/build.sh"
dotnet build "$root/tests/RemoteCtrl.Tests.vbproj" -nologo -v q
packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
export HOME="$(mktemp -d)"
export LD_LIBRARY_PATH="$root/stubs/bin" MONO_IOMAP=all RCTRL_BOARD="$HOME/rctrl-board"
mono "$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" "$root/tests/bin/Debug/net48/RemoteCtrl.Tests.dll" -parallel none
