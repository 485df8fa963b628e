#!/usr/bin/env bash
# Builds the stand-ins into stubs/bin: libmcHID.so for mcHID.dll and the board, checkip for the IP lookup service.
set -e
cd "$(dirname "$0")"
mkdir -p bin
gcc -shared -fPIC -O2 -Wall -o bin/libmcHID.so mcHID.c -lX11 -lpthread
dotnet build checkip -o bin/checkip -nologo -v q
