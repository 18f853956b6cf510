#!/bin/sh
# Starts the control panel stand-in on COM<portnumber> in <workdir> (the folder the program runs in).
# Usage: start-panel.sh <workdir> <portnumber> <sensorfile>   (build first: dotnet build in this folder)
panel=$(cd "$(dirname "$0")" && pwd)/bin/Debug/CE700Panel.exe
sensors=$(realpath "$3")
cd "$1" && exec socat PTY,link=COM$2,raw,echo=0 EXEC:"mono $panel $sensors"
