#!/bin/sh
# Builds everything: the native stand-in in stubs/, then every project of All.slnx.
set -e
cd "$(dirname "$0")"
stubs/build.sh
dotnet build All.slnx -nologo -v quiet
