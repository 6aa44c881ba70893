#!/bin/bash
# Builds everything into bin/: the Windows DLL stand-in (gcc) and every project of DHE.sln.
set -e
cd "$(dirname "$0")"
mkdir -p bin
gcc -shared -fPIC -O2 -o bin/libuser32.so stubs/native/win32.c
cp bin/libuser32.so bin/libkernel32.so
dotnet build DHE.slnx -nologo -v q
