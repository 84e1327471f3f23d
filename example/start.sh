#!/bin/bash
# Starts the example site on 127.0.0.1: PostgreSQL and the SQL Server stand-in (stubs/start.sh), the site built
# into $ACTPAYEE_RUN_DIR/site, fastcgi-mono-server4 and nginx in front of it. Prints the main page's address.
set -e
REPO="$(cd "$(dirname "$0")/.." && pwd)"
source "$REPO/settings.env"
bash "$REPO/stubs/start.sh"

SITE="$ACTPAYEE_RUN_DIR/site"
dotnet build "$REPO/example/Example.vbproj" -v q -nologo
rm -rf "$SITE" && mkdir -p "$SITE/bin"
cp "$REPO"/example/bin/build/net48/*.dll "$SITE/bin/"
cp "$REPO"/example/*.aspx "$REPO"/example/Global.asax "$REPO"/src/*.ascx "$SITE/"
sed "s/127\.0\.0\.1,[0-9]*/127.0.0.1,$ACTPAYEE_TDS_PORT/" "$REPO/example/Web.config" > "$SITE/Web.config"

"$REPO/example/stop.sh" --web-only
nohup fastcgi-mono-server4 /applications=/:"$SITE"/ /socket=tcp:127.0.0.1:$ACTPAYEE_FCGI_PORT \
    > "$ACTPAYEE_RUN_DIR/fastcgi.log" 2>&1 &
echo $! > "$ACTPAYEE_RUN_DIR/fastcgi.pid"

mkdir -p "$ACTPAYEE_RUN_DIR/nginx"
cat > "$ACTPAYEE_RUN_DIR/nginx/nginx.conf" <<CONF
pid $ACTPAYEE_RUN_DIR/nginx/nginx.pid;
error_log $ACTPAYEE_RUN_DIR/nginx/error.log;
events {}
http {
    access_log off;
    client_body_temp_path $ACTPAYEE_RUN_DIR/nginx/body;
    fastcgi_temp_path $ACTPAYEE_RUN_DIR/nginx/fastcgi;
    proxy_temp_path $ACTPAYEE_RUN_DIR/nginx/proxy;
    uwsgi_temp_path $ACTPAYEE_RUN_DIR/nginx/uwsgi;
    scgi_temp_path $ACTPAYEE_RUN_DIR/nginx/scgi;
    server {
        listen 127.0.0.1:$ACTPAYEE_WEB_PORT;
        root $SITE;
        location / {
            fastcgi_pass 127.0.0.1:$ACTPAYEE_FCGI_PORT;
            include /etc/nginx/fastcgi_params;
            fastcgi_param PATH_INFO "";
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
        }
    }
}
CONF
nginx -c "$ACTPAYEE_RUN_DIR/nginx/nginx.conf"

URL="http://127.0.0.1:$ACTPAYEE_WEB_PORT/ActPayee.aspx"
for i in $(seq 1 120); do
    curl -sf -o /dev/null "$URL" && { echo "$URL"; exit 0; }
    sleep 1
done
echo "the site did not answer at $URL" >&2
tail -40 "$ACTPAYEE_RUN_DIR/fastcgi.log" >&2
exit 1
