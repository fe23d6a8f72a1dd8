#!/bin/sh
# Builds the stand-ins into stubs/bin: libwinapi.so, answering as hid, setupapi, kernel32 and
# user32, the relay board, rctrl-board, and RemoteCtrl, Mono itself under the program's name, so
# that other instances of the program show in the process list by that name, as on Windows.
set -e
cd "$(dirname "$0")"
mkdir -p bin
cc -shared -fPIC -O2 -Wall $(pkg-config --cflags mono-2) -o bin/libwinapi.so winapi.c
for name in hid setupapi kernel32 user32; do ln -sf libwinapi.so bin/lib$name.so; done
cc -O2 -Wall -o bin/rctrl-board board.c -lX11
cp "$(command -v mono-sgen)" bin/RemoteCtrl
