#!/usr/bin/env bash
# Database stand-in: starts a private PostgreSQL 15 on 127.0.0.1 (port 55432, the port that
# src/INI/NNS_MATE.xml names) in place of the Oracle server, and loads a fresh database "mate":
# oracle_compat.sql, the schema src/DB/schema.sql, then sample.sql.
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
top=$(cd "$here/../.." && pwd)
PORT=55432
DATA=${QRS_PGDATA:-/tmp/qrservice-pgdata}
PATH=/usr/lib/postgresql/15/bin:$PATH
as_pg() { if [ "$(id -u)" = 0 ]; then runuser -u postgres -- "$@"; else "$@"; fi; }
if ! pg_isready -q -h 127.0.0.1 -p $PORT; then
  rm -rf "$DATA"; mkdir -p "$DATA"
  [ "$(id -u)" = 0 ] && chown postgres "$DATA"
  as_pg initdb -D "$DATA" -U postgres -A trust -E UTF8 --locale=C >/dev/null
  as_pg pg_ctl -D "$DATA" -o "-h 127.0.0.1 -p $PORT -k /tmp" -l "$DATA/server.log" -w start >/dev/null
fi
sql() { PGOPTIONS="-c client_min_messages=warning" psql -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -p $PORT "$@"; }
sql -U postgres -d postgres -c "DROP DATABASE IF EXISTS mate" -c "DROP ROLE IF EXISTS mate" \
  -c "CREATE ROLE mate LOGIN PASSWORD 'mate'" -c "CREATE DATABASE mate OWNER mate ENCODING 'UTF8'"
for f in "$here/oracle_compat.sql" "$top/src/DB/schema.sql" "$here/sample.sql"; do
  sql -U mate -d mate -f "$f" >/dev/null
done
echo "database stand-in ready on 127.0.0.1:$PORT"
