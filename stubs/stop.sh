#!/bin/bash
# Stand-in for SQL Server: stops the TDS stand-in and its PostgreSQL cluster; quiet when they are not running.
HERE="$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)"
source "$(dirname "$HERE")/settings.env"
RUN="$ACTPAYEE_RUN_DIR"

if [ -f "$RUN/tds.pid" ]; then
  pid="$(cat "$RUN/tds.pid")"
  if [ -n "$pid" ] && grep -qs TdsStandIn "/proc/$pid/cmdline"; then
    kill "$pid" 2>/dev/null
    for _ in $(seq 1 50); do kill -0 "$pid" 2>/dev/null || break; sleep 0.1; done
  fi
  rm -f "$RUN/tds.pid"
fi
if [ -f "$RUN/pg/data/postmaster.pid" ]; then
  runuser -u postgres -- /usr/lib/postgresql/15/bin/pg_ctl -D "$RUN/pg/data" -m fast -w stop >/dev/null 2>&1
fi
exit 0
