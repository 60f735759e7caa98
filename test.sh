#!/bin/sh
# Builds everything, then runs all tests under Mono on a virtual display with a system tray.
set -e
cd "$(dirname "$0")"
./build.sh
export MONO_IOMAP=all
export MONO_EVENTLOG_TYPE="local:$(mktemp -d)"
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe"
xvfb-run -a -s "-screen 0 1024x768x24" sh -c "trayer --edge top --align right >/dev/null 2>&1 & sleep 1; mono '$runner' tests/bin/Debug/net48/Tests.exe -noappdomain"
