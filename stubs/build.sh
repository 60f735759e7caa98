#!/bin/sh
# Builds the native stand-in for the Windows DLLs (see win32.c) into stubs/bin.
set -e
cd "$(dirname "$0")"
mkdir -p bin
gcc -shared -fPIC -O2 -Wall -fvisibility=hidden -o bin/libkernel32.dll.so win32.c
