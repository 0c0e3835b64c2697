#!/bin/bash
# Builds the site, creates its database from src/App_Data/schema.sql when missing, and serves
# src/ on http://127.0.0.1:$PORT through fastcgi-mono-server4 behind nginx (own conf in .site/).
set -e
cd "$(dirname "$0")"
ROOT="$PWD"
PORT="${PORT:-8080}"
FASTCGI_PORT="${FASTCGI_PORT:-9090}"
SITE="$ROOT/.site"

dotnet build src/App.vbproj -nologo -v quiet
[ -f src/App_Data/App.db ] || sqlite3 src/App_Data/App.db < src/App_Data/schema.sql

mkdir -p "$SITE/temp"
[ -f "$SITE/nginx.pid" ] && kill "$(cat "$SITE/nginx.pid")" 2>/dev/null || true
[ -f "$SITE/fastcgi.pid" ] && kill "$(cat "$SITE/fastcgi.pid")" 2>/dev/null || true
sleep 1
cat > "$SITE/nginx.conf" <<CONF
pid $SITE/nginx.pid;
error_log $SITE/nginx-error.log;
events {}
http {
    access_log $SITE/nginx-access.log;
    client_body_temp_path $SITE/temp;
    fastcgi_temp_path $SITE/temp;
    proxy_temp_path $SITE/temp;
    server {
        listen 127.0.0.1:$PORT;
        root $ROOT/src;
        location / {
            fastcgi_pass 127.0.0.1:$FASTCGI_PORT;
            include /etc/nginx/fastcgi_params;
            fastcgi_param PATH_INFO "";
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
        }
    }
}
CONF
nohup fastcgi-mono-server4 /applications=/:"$ROOT/src" /socket=tcp:127.0.0.1:$FASTCGI_PORT \
    > "$SITE/fastcgi.log" 2>&1 &
echo $! > "$SITE/fastcgi.pid"
nginx -c "$SITE/nginx.conf" -p "$SITE"
for i in $(seq 60); do
    curl -sf -o /dev/null "http://127.0.0.1:$PORT/SignIn.axd" && break
    sleep 1
done
echo "Site started: sign in at http://127.0.0.1:$PORT/SignIn.axd?UserID=admin&ReturnUrl=/AddPLWizardShared.aspx"
