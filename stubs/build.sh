#!/bin/sh
# Builds the stand-ins into stubs/bin/: libptyshim.so (LD_PRELOAD for Mono's SerialPort on a pty),
# libPropellent.so (Propellent.dll stand-in) and board.exe (the board stand-in, run with mono).
set -e
here=$(cd "$(dirname "$0")" && pwd)
mkdir -p "$here/bin"
gcc -shared -fPIC -O2 -Wall -o "$here/bin/libptyshim.so" "$here/ptyshim/ptyshim.c" -ldl
gcc -shared -fPIC -O2 -Wall -o "$here/bin/libPropellent.so" "$here/propellent/propellent.c"
dotnet build "$here/board/board.vbproj" -nologo -v q -o "$here/bin"
