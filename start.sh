#!/bin/bash
# Starts the site on this machine: PostgreSQL, the SQL Server stand-in, fastcgi-mono-server4 and nginx,
# all on 127.0.0.1. "./start.sh stop" stops what it started. Ports and folders are settings:
#   SITE_PORT (8080), FASTCGI_PORT (9000), SQLSERVER_PORT (14330, the port of iContact_ConnStr in src/Web.config),
#   PGPORT (54329), RUN_DIR (/var/tmp/ieventattendance), RELOAD_DB=1 loads src/db/ into a fresh database.
set -e
ROOT="$(cd "$(dirname "$0")" && pwd)"
SITE_PORT="${SITE_PORT:-8080}"
FASTCGI_PORT="${FASTCGI_PORT:-9000}"
SQLSERVER_PORT="${SQLSERVER_PORT:-14330}"
PGPORT="${PGPORT:-54329}"
RUN_DIR="${RUN_DIR:-/var/tmp/ieventattendance}"
PGBIN=/usr/lib/postgresql/15/bin
export MONO_IOMAP=all

stop() {
    [ -f "$RUN_DIR/nginx.pid" ] && nginx -c "$RUN_DIR/nginx.conf" -s stop 2>/dev/null || true
    for p in fastcgi sqlserver; do
        [ -f "$RUN_DIR/$p.pid" ] && kill "$(cat "$RUN_DIR/$p.pid")" 2>/dev/null || true
        rm -f "$RUN_DIR/$p.pid"
    done
    [ -d "$RUN_DIR/pg" ] && su postgres -c "$PGBIN/pg_ctl -D $RUN_DIR/pg -m fast stop" >/dev/null 2>&1 || true
}

wait_port() {
    for _ in $(seq 1 120); do
        (exec 3<>"/dev/tcp/127.0.0.1/$1") 2>/dev/null && return 0
        sleep 0.5
    done
    echo "nothing listens on port $1; see $RUN_DIR/$2.log" >&2
    return 1
}

if [ "$1" = "stop" ]; then stop; exit 0; fi
stop
mkdir -p "$RUN_DIR" "$ROOT/src/App_Data"
chown postgres "$RUN_DIR"

# PostgreSQL
if [ ! -f "$RUN_DIR/pg/PG_VERSION" ]; then
    su postgres -c "$PGBIN/initdb -D $RUN_DIR/pg -U postgres -A trust -E UTF8" >"$RUN_DIR/initdb.log"
fi
su postgres -c "$PGBIN/pg_ctl -D $RUN_DIR/pg -l $RUN_DIR/postgres.log -o '-p $PGPORT -k $RUN_DIR -c listen_addresses=127.0.0.1' -w start" >/dev/null

# The SQL Server stand-in
SQLSERVER_EXE="$ROOT/stubs/SqlServer/bin/SqlServer.dll"
if [ -f "$SQLSERVER_EXE" ]; then
    RELOAD=""; [ "$RELOAD_DB" = "1" ] && RELOAD="--reload"
    nohup dotnet "$SQLSERVER_EXE" --port "$SQLSERVER_PORT" --pg "Host=127.0.0.1;Port=$PGPORT;Username=postgres;Database=icontact" \
        --schema "$ROOT/src/db" $RELOAD >"$RUN_DIR/sqlserver.log" 2>&1 &
    echo $! >"$RUN_DIR/sqlserver.pid"
    wait_port "$SQLSERVER_PORT" sqlserver
fi

# ASP.NET on Mono; stubs/vbnc first on PATH so that VB markup compiles
PATH="$ROOT/stubs/vbnc:$PATH" nohup fastcgi-mono-server4 /applications=/:"$ROOT/src" /socket=tcp:127.0.0.1:$FASTCGI_PORT \
    /printlog=false >"$RUN_DIR/fastcgi.log" 2>&1 &
echo $! >"$RUN_DIR/fastcgi.pid"

cat >"$RUN_DIR/nginx.conf" <<EOF
pid $RUN_DIR/nginx.pid;
error_log $RUN_DIR/nginx.log;
events {}
http {
    access_log off;
    client_body_temp_path $RUN_DIR/nginx-body;
    fastcgi_temp_path $RUN_DIR/nginx-fastcgi;
    server {
        listen 127.0.0.1:$SITE_PORT;
        root $ROOT/src;
        # The attendance pages open the visitor card as ../ImpressionCard/ImpressionCard.aspx, the
        # folder it has in the host portal; here every page is at the root.
        rewrite ^/ImpressionCard/(.*)\$ /\$1 last;
        location / {
            fastcgi_pass 127.0.0.1:$FASTCGI_PORT;
            include /etc/nginx/fastcgi_params;
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_param PATH_INFO "";
            fastcgi_read_timeout 600;
        }
    }
}
EOF
nginx -c "$RUN_DIR/nginx.conf"
wait_port "$FASTCGI_PORT" fastcgi
echo "Site: http://127.0.0.1:$SITE_PORT/"
