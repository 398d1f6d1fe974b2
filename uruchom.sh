#!/bin/bash
# Starts RenriTec (001_RenriTec, the operator's window) or PelmeRexTx (002_PelmeRexTx, the
# unattended sender) with the stand-ins it needs: the database (stubs/baza) and the collector
# on COM7 (stubs/Kolektor, memory in /tmp/pcmarket/kolektor). The settings in ustawienia/ are
# put into the Mono registry unless settings are already there. Without a display it runs
# under Xvfb.   usage: ./uruchom.sh RenriTec|PelmeRexTx
set -e
TU=$(cd "$(dirname "$0")" && pwd)
case "$1" in
  RenriTec) PROJ="$TU/001_RenriTec/src" ;;
  PelmeRexTx) PROJ="$TU/002_PelmeRexTx/src" ;;
  *) echo "usage: $0 RenriTec|PelmeRexTx"; exit 2 ;;
esac
dotnet build -v q "$PROJ/$1.vbproj" >/dev/null
"$TU/stubs/baza/start.sh"
REJESTR="$HOME/.mono/registry/CurrentUser/software/pelrimex"
[ -d "$REJESTR/pelmerex - pc-market/konfiguracja" ] || { mkdir -p "$REJESTR"; cp -r "$TU/ustawienia/pelmerex - pc-market" "$REJESTR/"; }
mkdir -p /tmp/pcmarket/dokumenty /tmp/pcmarket/edi
BIN="$PROJ/bin/Debug/net48"
"$TU/stubs/Kolektor/start.sh" "$BIN" 7 /tmp/pcmarket/kolektor
cd "$BIN"
export MONO_IOMAP=all ODBCINI="$TU/stubs/baza/odbc.ini"
if [ -z "$DISPLAY" ]; then XVFB="xvfb-run -a"; fi
LD_PRELOAD="$TU/stubs/Kolektor/bin/pty_modem.so" exec $XVFB mono "$1.exe"
