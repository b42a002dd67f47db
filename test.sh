#!/bin/bash
# Builds the program and its stand-ins and runs the tests under Mono, with a virtual display.
# Needs the MYOB stand-in's driver registered (stubs/myob/setup.sh, run here) and stubs/bin on PATH.
set -e
cd "$(dirname "$0")"
bash stubs/myob/setup.sh "$PWD/run/myob/company.myo" >/dev/null
export MONO_IOMAP=all PATH="$PWD/stubs/bin:$PATH" DESKTOP_LOG="$PWD/run/desktop.log"
exec xvfb-run -a dotnet test tests/WindowsApplication1.Tests "$@"
