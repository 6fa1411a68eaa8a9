#!/bin/bash
# Starts the program under Xvfb (display :99) against the local MariaDB loaded by ./test.sh.
# On first start the program asks for its server (frmConfigServidor): 127.0.0.1, port 3306.
set -e
cd "$(dirname "$0")"
dotnet build src/RalraLio.vbproj -nologo -v q -clp:NoSummary
if [ -z "$DISPLAY" ]; then
  pgrep -f "Xvfb :99" >/dev/null || (Xvfb :99 -screen 0 1280x1024x24 >/dev/null 2>&1 &)
  export DISPLAY=:99; sleep 1
fi
MONO_IOMAP=all exec mono src/bin/Debug/net48/RalraLio.exe
