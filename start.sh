#!/bin/bash
# Builds the solution, then starts the site on 127.0.0.1: mono-fastcgi-server4 behind nginx, the VB
# page-compiler shim first on its PATH; creates App_Data/cyvelix.mdb from App_Data/schema.sql when it
# is missing. Prints the address.
#   ./start.sh [PORT] [SITE_DIR]      (defaults: 8080 and site/)
#   ./start.sh stop [PORT]
set -e
cd "$(dirname "$0")"
if [ "$1" = stop ]; then
    RUN=${TMPDIR:-/tmp}/site-${2:-8080}
    kill $(cat "$RUN/nginx.pid" "$RUN/mono.pid" 2>/dev/null) 2>/dev/null || true
    exit 0
fi
dotnet build App.slnx -v q -nologo >&2
PORT=${1:-8080}
SITE=$(realpath "${2:-site}")
RUN=${TMPDIR:-/tmp}/site-$PORT
mkdir -p "$RUN"
[ -f "$SITE/App_Data/cyvelix.mdb" ] || sqlite3 "$SITE/App_Data/cyvelix.mdb" < "$SITE/App_Data/schema.sql"
cat > "$RUN/nginx.conf" <<CONF
user $(id -un);
pid $RUN/nginx.pid;
error_log $RUN/nginx.log;
events {}
http {
    access_log off;
    client_body_temp_path $RUN/body;
    fastcgi_temp_path $RUN/fastcgi;
    server {
        listen 127.0.0.1:$PORT;
        root $SITE;
        location / {
            fastcgi_pass unix:$RUN/fastcgi.socket;
            include /etc/nginx/fastcgi_params;
            fastcgi_param PATH_INFO "";
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
        }
    }
}
CONF
rm -f "$RUN/fastcgi.socket"
PATH="$PWD/stubs:$PATH" nohup fastcgi-mono-server4 /applications=/:"$SITE" /socket=unix /filename="$RUN/fastcgi.socket" > "$RUN/mono.log" 2>&1 &
echo $! > "$RUN/mono.pid"
nginx -c "$RUN/nginx.conf"
for i in $(seq 180); do
    curl -sf -o /dev/null "http://127.0.0.1:$PORT/login.aspx" && echo "http://127.0.0.1:$PORT/login.aspx" && exit 0
    sleep 1
done
echo "the site did not answer; see $RUN" >&2; exit 1
