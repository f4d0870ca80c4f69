#!/usr/bin/env bash
# Starts or stops the stand-ins that ZenlaRia's client talks to: PostgreSQL behind a SQL Server
# (TDS) stand-in, and the web stand-in. Usage: stubs/standins.sh start|stop
# Everything runs on 127.0.0.1; state, pids and logs live in $ZR_RUN (default /tmp/zenlaria-run).
# ZR_PG_PORT, ZR_TDS_PORT and ZR_WEB_PORT move the ports (the client's config names the defaults).
set -euo pipefail

ROOT="$(cd "$(dirname "${BASH_SOURCE[0]}")/.." && pwd)"
ZR_RUN="${ZR_RUN:-/tmp/zenlaria-run}"
PGPORT="${ZR_PG_PORT:-55432}"
TDSPORT="${ZR_TDS_PORT:-14333}"
WEBPORT="${ZR_WEB_PORT:-18080}"
PGBIN="$(ls -d /usr/lib/postgresql/*/bin 2>/dev/null | sort -V | tail -n 1)"
PGCONN="Host=127.0.0.1;Port=$PGPORT;Username=postgres;Database=zenlaria"
export DOTNET_NOLOGO=1 DOTNET_CLI_TELEMETRY_OPTOUT=1

# PostgreSQL refuses to run as root: its commands run as the postgres user then.
as_pg() {
    if [ "$(id -u)" = 0 ]; then runuser -u postgres -- "$@"; else "$@"; fi
}

fail() {
    echo "standins: $1" >&2
    [ -n "${2:-}" ] && [ -f "$2" ] && tail -n 40 "$2" >&2
    exit 1
}

wait_port() { # port pidfile log
    for _ in $(seq 1 120); do
        if (exec 3<>"/dev/tcp/127.0.0.1/$1") 2>/dev/null; then return 0; fi
        if [ -n "${2:-}" ] && ! kill -0 "$(cat "$2")" 2>/dev/null; then fail "process for port $1 exited" "$3"; fi
        sleep 0.5
    done
    fail "port $1 did not open" "$3"
}

stop() {
    for name in sqlserver webserver; do
        local pidfile="$ZR_RUN/$name.pid"
        if [ -f "$pidfile" ]; then
            local pid; pid="$(cat "$pidfile")"
            if kill -0 "$pid" 2>/dev/null; then
                kill "$pid" 2>/dev/null || true
                for _ in $(seq 1 20); do kill -0 "$pid" 2>/dev/null || break; sleep 0.25; done
                kill -9 "$pid" 2>/dev/null || true
            fi
            rm -f "$pidfile"
        fi
    done
    if [ -f "$ZR_RUN/pg/postmaster.pid" ]; then
        as_pg "$PGBIN/pg_ctl" -D "$ZR_RUN/pg" -m fast -w stop >/dev/null 2>&1 || true
    fi
}

start_dotnet() { # name project port args...
    local name="$1" proj="$2" port="$3"; shift 3
    local dll; dll="$(dirname "$proj")/bin/Release/net10.0/$(basename "$proj" .vbproj).dll"
    nohup dotnet "$dll" --port "$port" --pg "$PGCONN" "$@" >"$ZR_RUN/$name.log" 2>&1 &
    echo $! >"$ZR_RUN/$name.pid"
}

start() {
    [ -x "$PGBIN/initdb" ] || fail "PostgreSQL is not installed (no /usr/lib/postgresql/*/bin/initdb)"
    stop
    mkdir -p "$ZR_RUN" "$ZR_RUN/outbox"
    chmod 755 "$ZR_RUN"
    rm -rf "$ZR_RUN/pg" "$ZR_RUN/sock"
    mkdir -p "$ZR_RUN/pg" "$ZR_RUN/sock"
    [ "$(id -u)" = 0 ] && chown postgres:postgres "$ZR_RUN/pg" "$ZR_RUN/sock"
    chmod 700 "$ZR_RUN/pg"

    as_pg "$PGBIN/initdb" -D "$ZR_RUN/pg" -U postgres -A trust -E UTF8 --locale=C.UTF-8 >"$ZR_RUN/initdb.log" 2>&1 \
        || fail "initdb failed" "$ZR_RUN/initdb.log"
    cat >>"$ZR_RUN/pg/postgresql.conf" <<EOF
port = $PGPORT
listen_addresses = '127.0.0.1'
unix_socket_directories = '$ZR_RUN/sock'
max_connections = 300
fsync = off
synchronous_commit = off
full_page_writes = off
EOF
    as_pg "$PGBIN/pg_ctl" -D "$ZR_RUN/pg" -l "$ZR_RUN/pg/server.log" -w start >/dev/null \
        || fail "PostgreSQL did not start" "$ZR_RUN/pg/server.log"

    "$PGBIN/createdb" -h 127.0.0.1 -p "$PGPORT" -U postgres zenlaria || fail "createdb failed"
    for f in compat schema seed protocol; do
        local file="$ROOT/stubs/SqlServer/$f.sql"
        [ -f "$file" ] || continue
        "$PGBIN/psql" -h 127.0.0.1 -p "$PGPORT" -U postgres -d zenlaria -v ON_ERROR_STOP=1 -q -f "$file" \
            >"$ZR_RUN/load-$f.log" 2>&1 || fail "loading $f.sql failed" "$ZR_RUN/load-$f.log"
    done

    local web="$ROOT/stubs/WebServer/WebServer.vbproj"
    dotnet build -c Release "$ROOT/stubs/SqlServer/SqlServer.vbproj" >"$ZR_RUN/build.log" 2>&1 \
        || fail "building the SQL Server stand-in failed" "$ZR_RUN/build.log"
    if [ -f "$web" ]; then
        dotnet build -c Release "$web" >>"$ZR_RUN/build.log" 2>&1 \
            || fail "building the web stand-in failed" "$ZR_RUN/build.log"
    fi

    start_dotnet sqlserver "$ROOT/stubs/SqlServer/SqlServer.vbproj" "$TDSPORT" --schema-dir "$ROOT/stubs/SqlServer"
    [ -f "$web" ] && start_dotnet webserver "$web" "$WEBPORT" --outbox "$ZR_RUN/outbox"
    wait_port "$TDSPORT" "$ZR_RUN/sqlserver.pid" "$ZR_RUN/sqlserver.log"
    [ -f "$web" ] && wait_port "$WEBPORT" "$ZR_RUN/webserver.pid" "$ZR_RUN/webserver.log"
    echo "standins: PostgreSQL on 127.0.0.1:$PGPORT, SQL Server stand-in on 127.0.0.1:$TDSPORT$([ -f "$web" ] && echo ", web stand-in on 127.0.0.1:$WEBPORT")"
}

case "${1:-}" in
    start) start ;;
    stop) stop ;;
    *) echo "usage: $0 start|stop" >&2; exit 2 ;;
esac
