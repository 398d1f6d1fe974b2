#!/bin/bash
# Builds everything and runs all the tests with both stand-ins started (the database, and the
# collector, which the tests start afresh for each test), under Xvfb when there is no display.
set -e
TU=$(cd "$(dirname "$0")" && pwd)
"$TU/stubs/baza/start.sh"
mkdir -p /tmp/pcm-testy/dom
"$TU/stubs/Kolektor/start.sh" /tmp/pcm-testy 7 /tmp/pcm-testy/kolektor
cp "$TU/stubs/Kolektor/bin/pty_modem.so" /tmp/pcm-testy/
export ODBCINI="$TU/stubs/baza/odbc.ini" MONO_IOMAP=all
if [ -z "$DISPLAY" ]; then XVFB="xvfb-run -a"; fi
set +e
$XVFB dotnet test "$TU/tests/Testy.vbproj" --logger "console;verbosity=normal" "$@" 2>&1 | tee /tmp/pcm-testy/wynik.txt
RC=${PIPESTATUS[0]}
echo "$(grep -c '^  Passed ' /tmp/pcm-testy/wynik.txt) passed, $(grep -c '^  Failed ' /tmp/pcm-testy/wynik.txt) failed"
exit $RC
