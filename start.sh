#!/bin/bash
# Starts the program as a user would: builds it, lays out the run folder (run/), and opens the main
# window under Mono. MONO_IOMAP=all lets the code's backslash paths stand; Log writes to C:\log.txt,
# so run/ holds a folder named "C:". stubs/bin (the desktop stand-ins) goes first on PATH.
# Without a display the window opens under xvfb-run.
set -e
cd "$(dirname "$0")"
dotnet build src/WindowsApplication1.vbproj -nologo -v q
dotnet build stubs/ValsaVexService/ValsaVexService.vbproj -nologo -v q
mkdir -p "run/C:" run/Files
[ -f run/myob/company.myo ] || bash stubs/myob/setup.sh "$PWD/run/myob/company.myo"
[ -f run/qb/company.xml ] || { mkdir -p run/qb; cp stubs/Interop.QBFC8/seed-company.xml run/qb/company.xml; }
export MONO_IOMAP=all PATH="$PWD/stubs/bin:$PATH" DESKTOP_LOG="$PWD/run/desktop.log"
cd run
if [ -n "$DISPLAY" ]; then
    exec mono ../src/bin/Debug/net48/WindowsApplication1.exe "$@"
else
    exec xvfb-run -a mono ../src/bin/Debug/net48/WindowsApplication1.exe "$@"
fi
