#!/bin/bash
# Builds everything into bin/: the Windows DLL stand-in (gcc), dhe.exe and every project of DHE.slnx.
set -e
cd "$(dirname "$0")"
mkdir -p bin
gcc -shared -fPIC -O2 -o bin/libuser32.so stubs/native/win32.c
cp bin/libuser32.so bin/libkernel32.so
# The main application that the wizard starts again on Close: the DHE stand-in.
ln -sf ../stubs/DHE/DHE bin/dhe.exe
dotnet build DHE.slnx -nologo -v q
