#!/bin/bash
# Builds ProRead, its stand-ins and its tests, and the two native stand-ins (keyboard, Windows
# paths) beside the program.
set -e
REPO=$(cd "$(dirname "$0")" && pwd)
dotnet build "$REPO/tests/ProRead.Tests.vbproj" -nologo -v q
for BIN in "$REPO/src/bin/Debug/net48" "$REPO/tests/bin/Debug/net48"; do
    cc -shared -fPIC -O2 -o "$BIN/libuser32.so" "$REPO/stubs/user32.c"
    cc -shared -fPIC -O2 -o "$BIN/libwinpath.so" "$REPO/stubs/winpath.c" -ldl
done
