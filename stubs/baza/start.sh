#!/bin/bash
# Starts the stand-in for the back-office database: a PostgreSQL cluster in $BAZA_KATALOG,
# listening on 127.0.0.1:54329 only, with the database pcmarket, the schema of schemat.sql,
# a role for the user who runs the programs (integrated security) and the role kolektor
# with the password given as $1 (the DSN PCMarket of odbc.ini, for Auth = UserPass).
set -e
TU=$(cd "$(dirname "$0")" && pwd)
KAT=${BAZA_KATALOG:-/tmp/pcmarket-pg}
HASLO=${1:-kolektor}
if ! su postgres -s /bin/bash -c "pg_ctl -D $KAT status" >/dev/null 2>&1; then
  rm -rf "$KAT"; mkdir -p "$KAT"; chown postgres "$KAT"
  su postgres -s /bin/bash -c "initdb -D $KAT -A trust -E UTF8 --locale=C.UTF-8" >/dev/null
  cat > "$KAT/pg_hba.conf" <<HBA
local all postgres trust
host all kolektor 127.0.0.1/32 scram-sha-256
host all $(whoami) 127.0.0.1/32 trust
HBA
  su postgres -s /bin/bash -c "pg_ctl -D $KAT -l $KAT/log -w -o '-c listen_addresses=127.0.0.1 -p 54329 -k /tmp' start" >/dev/null
  psql -q -h /tmp -p 54329 -U postgres -c "CREATE ROLE \"$(whoami)\" LOGIN" -c "CREATE ROLE kolektor LOGIN PASSWORD '$HASLO'" -c "CREATE DATABASE pcmarket OWNER \"$(whoami)\""
  psql -q -h /tmp -p 54329 -U postgres -d pcmarket -c "SET ROLE \"$(whoami)\"" -f "$TU/schemat.sql"
  psql -q -h /tmp -p 54329 -U postgres -d pcmarket -c "GRANT SELECT ON ALL TABLES IN SCHEMA public TO kolektor"
fi
