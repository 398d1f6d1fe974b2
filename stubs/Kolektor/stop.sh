#!/bin/bash
# Ends the collector stand-in whose memory is the folder given: the socat whose pid start.sh kept
# in MEMORY_FOLDER/socat.pid, if it still runs Kolektor.exe on that folder (Kolektor.exe, its
# child, ends with it), and waits until both are gone.   usage: stop.sh MEMORY_FOLDER
MEM=$(cd "$1" 2>/dev/null && pwd) || exit 0
PID=$(cat "$MEM/socat.pid" 2>/dev/null) || exit 0
grep -qaF "Kolektor.exe $MEM," "/proc/$PID/cmdline" 2>/dev/null || exit 0
kill "$PID"
while ps -s "$PID" -o stat= | grep -qv Z; do sleep 0.2; done
