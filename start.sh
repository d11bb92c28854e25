#!/bin/sh
# Starts the program: the host stand-in (bin/host/acad.exe) with the plug-ins of bin/plugins,
# building first when the start program is missing. Arguments go to the start program:
#   ./start.sh [plug-in folder] [drawing file]
# Commands are typed one a line on standard input; QUIT ends the session.
ROOT="$(cd "$(dirname "$0")" && pwd)"
if [ ! -f "$ROOT/bin/host/acad.exe" ]; then
    dotnet build "$ROOT/HyDrawCAD.sln" -v q -nologo || exit 1
fi
export MONO_IOMAP=all
if [ -z "$DISPLAY" ]; then
    exec xvfb-run -a mono "$ROOT/bin/host/acad.exe" "$@"
fi
exec mono "$ROOT/bin/host/acad.exe" "$@"
