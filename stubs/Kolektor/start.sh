#!/bin/bash
# Starts the collector stand-in: socat makes a pseudo-terminal pair whose near end is the link
# COM<port> in the folder given first (the programs' working folder) and runs Kolektor.exe on the
# far end, with its memory in the folder given third. Also builds pty_modem.so, which the
# programs' Mono needs in LD_PRELOAD to open the link.
# usage: start.sh WORKING_FOLDER PORT_NUMBER MEMORY_FOLDER [PROGRAM_TEXT [MEMORY_BYTES [FOLDER]]]
# (with a sixth argument the files of that folder replace its memory). The pid of socat goes into
# MEMORY_FOLDER/socat.pid: a new start for the same folder ends that process alone (stop.sh), and
# so can a script that is done with the collector.
set -e
TU=$(cd "$(dirname "$0")" && pwd)
mkdir -p "$TU/bin" "$1" "$3"
[ "$TU/bin/pty_modem.so" -nt "$TU/pty_modem.c" ] || gcc -shared -fPIC -O2 -o "$TU/bin/pty_modem.so" "$TU/pty_modem.c" -ldl
[ "$TU/bin/Debug/net48/Kolektor.exe" -nt "$TU/Kolektor.vb" ] || dotnet build -v q "$TU/Kolektor.vbproj" >/dev/null
LINK="$(cd "$1" && pwd)/COM$2"
MEM=$(cd "$3" && pwd)
"$TU/stop.sh" "$MEM"
[ -z "$6" ] || { find "$MEM" -mindepth 1 -delete; cp -r "$6"/. "$MEM"; }
rm -f "$LINK"
KOLEKTOR_PROGRAM="$4" KOLEKTOR_PAMIEC="$5" setsid socat pty,raw,echo=0,link="$LINK" \
  "EXEC:mono $TU/bin/Debug/net48/Kolektor.exe $MEM,pty,raw,echo=0" </dev/null >/dev/null 2>&1 &
echo $! > "$MEM/socat.pid"
for i in $(seq 50); do [ -e "$LINK" ] && break; sleep 0.1; done
