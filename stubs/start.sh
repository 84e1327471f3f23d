#!/bin/bash
# Stand-in for SQL Server: starts a PostgreSQL cluster of its own and the TDS stand-in (TdsStandIn) that
# hands SqlClient's statements to it. Run as root. Settings: ../settings.env (environment wins).
set -euo pipefail
HERE="$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)"
REPO="$(dirname "$HERE")"
source "$REPO/settings.env"
PGBIN=/usr/lib/postgresql/15/bin
RUN="$ACTPAYEE_RUN_DIR"
PGDIR="$RUN/pg"
export DOTNET_CLI_TELEMETRY_OPTOUT=1 DOTNET_NOLOGO=1 HOME="${HOME:-/root}"

"$HERE/stop.sh"

mkdir -p "$PGDIR"
chmod 755 "$RUN"
chown postgres:postgres "$PGDIR"
if [ ! -f "$PGDIR/data/PG_VERSION" ]; then
  runuser -u postgres -- "$PGBIN/initdb" -D "$PGDIR/data" -A trust -U postgres -E UTF8 --no-locale >/dev/null
fi
runuser -u postgres -- "$PGBIN/pg_ctl" -D "$PGDIR/data" -l "$PGDIR/postgres.log" -w start \
  -o "-c listen_addresses=127.0.0.1 -p $ACTPAYEE_PG_PORT -c unix_socket_directories=$PGDIR -c max_connections=200" >/dev/null

export PGOPTIONS="-c client_min_messages=warning"
PSQL=(psql -X -q -h 127.0.0.1 -p "$ACTPAYEE_PG_PORT" -U postgres -v ON_ERROR_STOP=1)
"${PSQL[@]}" -d postgres -c "DROP DATABASE IF EXISTS actpayee WITH (FORCE)" \
  -c "CREATE DATABASE actpayee ENCODING 'UTF8' TEMPLATE template0"
"${PSQL[@]}" -d actpayee -f "$HERE/pg_shim.sql"
if [ -f "$REPO/db/schema.sql" ]; then
  "${PSQL[@]}" -d actpayee -f "$REPO/db/schema.sql"
else
  echo "start.sh: $REPO/db/schema.sql not found, database left without tables" >&2
fi

PROJ="$HERE/TdsStandIn"
dotnet build "$PROJ/TdsStandIn.vbproj" -c Release -v q -nologo
nohup dotnet "$PROJ/bin/Release/net10.0/TdsStandIn.dll" >"$RUN/tds.log" 2>&1 &
echo $! >"$RUN/tds.pid"

for _ in $(seq 1 60); do
  if (exec 3<>"/dev/tcp/127.0.0.1/$ACTPAYEE_TDS_PORT") 2>/dev/null; then
    echo "SQL Server stand-in on 127.0.0.1,$ACTPAYEE_TDS_PORT (PostgreSQL 127.0.0.1:$ACTPAYEE_PG_PORT, database actpayee)"
    exit 0
  fi
  kill -0 "$(cat "$RUN/tds.pid")" 2>/dev/null || break
  sleep 1
done
echo "start.sh: the stand-in did not come up on port $ACTPAYEE_TDS_PORT; its log:" >&2
cat "$RUN/tds.log" >&2
exit 1
