#!/bin/bash
# Stops what start.sh started (with --web-only: nginx and fastcgi-mono-server4 alone).
REPO="$(cd "$(dirname "$0")/.." && pwd)"
source "$REPO/settings.env"
[ -f "$ACTPAYEE_RUN_DIR/nginx/nginx.pid" ] && nginx -c "$ACTPAYEE_RUN_DIR/nginx/nginx.conf" -s stop 2>/dev/null
[ -f "$ACTPAYEE_RUN_DIR/fastcgi.pid" ] && kill "$(cat "$ACTPAYEE_RUN_DIR/fastcgi.pid")" 2>/dev/null
rm -f "$ACTPAYEE_RUN_DIR/fastcgi.pid"
[ "$1" = "--web-only" ] || bash "$REPO/stubs/stop.sh"
exit 0
