#!/bin/bash
# Builds the site and starts it on 127.0.0.1: the SQL Server stand-in (stubs/SqlServer), Mono's
# FastCGI server and nginx. "./start.sh stop" stops them.
# Settings: WEB_PORT (8080), FCGI_PORT (9100), DATA_FILE (src/App_Data/Travel.db), RUN_DIR.
# The database port is the one in src/web.config's connection string.
cd "$(dirname "$0")"
ROOT=$PWD
RUN_DIR=${RUN_DIR:-/tmp/travel-site}
WEB_PORT=${WEB_PORT:-8080}
FCGI_PORT=${FCGI_PORT:-9100}
DATA_FILE=${DATA_FILE:-$ROOT/src/App_Data/Travel.db}
DB_PORT=$(grep -o '127\.0\.0\.1,[0-9]*' src/web.config | cut -d, -f2)

stop() {
    for p in "$RUN_DIR"/*.pid; do [ -f "$p" ] && kill "$(cat "$p")" 2>/dev/null; rm -f "$p"; done
    return 0
}
stop
[ "$1" = "stop" ] && exit 0
set -e
mkdir -p "$RUN_DIR"

# Build
dotnet build src/App.vbproj -nologo -v q
dotnet build stubs/SqlServer/SqlServer.vbproj -nologo -v q
if [ ! -f src/admin/jquery/jquery-1.8.3.js ]; then
    (cd "$RUN_DIR" && npm pack --silent jquery@1.8.3 >/dev/null && tar xzf jquery-1.8.3.tgz package/tmp/jquery.js)
    mkdir -p src/admin/jquery && cp "$RUN_DIR/package/tmp/jquery.js" src/admin/jquery/jquery-1.8.3.js
fi

# Database stand-in
dotnet stubs/SqlServer/bin/SqlServer.dll "$DB_PORT" "$DATA_FILE" src/App_Data/schema.sql > "$RUN_DIR/db.log" 2>&1 &
echo $! > "$RUN_DIR/db.pid"

# ASP.NET on Mono (stubs/vbnc compiles the VB markup)
PATH="$ROOT/stubs:$PATH" MONO_IOMAP=all fastcgi-mono-server4 /applications=/:"$ROOT/src/" \
    /socket=tcp:127.0.0.1:$FCGI_PORT > "$RUN_DIR/fastcgi.log" 2>&1 &
echo $! > "$RUN_DIR/fastcgi.pid"

# nginx in front, the date-picker stand-in served from stubs/
cat > "$RUN_DIR/nginx.conf" <<CONF
pid $RUN_DIR/nginx.pid;
error_log $RUN_DIR/nginx-error.log;
daemon off;
events {}
http {
    access_log off;
    client_body_temp_path $RUN_DIR;
    fastcgi_temp_path $RUN_DIR;
    server {
        listen 127.0.0.1:$WEB_PORT;
        root $ROOT/src;
        location = /admin/calendar.js { default_type application/javascript; alias $ROOT/stubs/calendar.js; }
        location / {
            include /etc/nginx/fastcgi_params;
            fastcgi_param PATH_INFO "";
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_pass 127.0.0.1:$FCGI_PORT;
        }
    }
}
CONF
nginx -c "$RUN_DIR/nginx.conf" > /dev/null 2>&1 &
echo $! > "$RUN_DIR/nginx-main.pid"

# Wait until the site answers
for i in $(seq 1 120); do
    curl -sf -o /dev/null "http://127.0.0.1:$WEB_PORT/admin/login.aspx" && break
    sleep 1
done
echo "Site: http://127.0.0.1:$WEB_PORT/admin/login.aspx (log in as admin / admin)"
