#!/bin/bash
# Starts the program under Xvfb (display :99, or the current DISPLAY) against the local MariaDB
# loaded by ./test.sh, with the local stand-ins of the outside servers (stubs/*/Program.vb) running
# on 127.0.0.1. The default server (localhost:3306, schema ralralio) connects, so the login shows at once.
set -e
cd "$(dirname "$0")"
export LANG=${RALRALIO_LANG:-es_PE.UTF-8} MONO_IOMAP=all
dotnet build src/RalraLio.vbproj -nologo -v q -clp:NoSummary
# the printer host (CUPS and its queue PDF, set up by ./test.sh)
LC_ALL=C lpstat -r 2>/dev/null | grep -qx "scheduler is running" || service cups start >/dev/null 2>&1 || cupsd
if [ -z "$DISPLAY" ]; then
  pgrep -f "Xvfb :99" >/dev/null || (Xvfb :99 -screen 0 1280x1024x24 >/dev/null 2>&1 &)
  export DISPLAY=:99; sleep 1
fi
# the stand-ins run on the same display (SunatService runs the program's own code)
for p in stubs/*/Program.vb; do
  d=$(dirname "$p"); n=$(basename "$d")
  dotnet build "$d/$n.vbproj" -nologo -v q -clp:NoSummary >/dev/null
  pgrep -f "mono .*$n.exe" >/dev/null || (mono "$d/bin/Debug/net48/$n.exe" >/tmp/ralralio-$n.log 2>&1 &)
done
exec mono src/bin/Debug/net48/RalraLio.exe
