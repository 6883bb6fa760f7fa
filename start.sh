#!/bin/sh
# Builds Melberen-BookMark and starts it under Mono, giving it what Windows gives it (see README).
set -e
cd "$(dirname "$0")"
dotnet build src/kibookmark.vbproj -c Release -v q -nologo >/dev/null
dir="$PWD/src/bin/Release/net48"
# Windows always has the Run key that "Start on Windows start up" writes to; a new Mono registry lacks it.
mkdir -p ~/.mono/registry/CurrentUser/software/microsoft/windows/currentversion/run
# Run through a copy of the Mono runtime under the program's name, so the process table lists it as on
# Windows (a link would be listed under the runtime's name).
cp -u "$(readlink -f "$(command -v mono)")" "$dir/kibookmark"
MONO_IOMAP=all exec "$dir/kibookmark" "$dir/kibookmark.exe" "$@"
