#!/bin/bash
# Stands in for SQL Server: starts/stops a private PostgreSQL cluster and the SQL Server stand-in
# (TDS on 127.0.0.1:14333) that runs the program's T-SQL on it.
#   servers.sh start                      PostgreSQL + databases + stand-in (idempotent)
#   servers.sh company NAME "Display"     another company database, listed in CDN.Bazy (idempotent)
#   servers.sh stop                       stops both
# Run as root (PostgreSQL itself runs as user postgres). Environment: PGPORT (54329), PGDATA_DIR
# (/var/tmp/jk_sqlserver_pg), SQLSERVER_PORT (14333).
set -e
HERE="$(cd "$(dirname "$0")" && pwd)"
PGBIN=${PGBIN:-$(ls -d /usr/lib/postgresql/*/bin 2>/dev/null | sort -V | tail -1)}
export PGHOST=127.0.0.1 PGPORT=${PGPORT:-54329} PGUSER=postgres
DATA=${PGDATA_DIR:-/var/tmp/jk_sqlserver_pg}
SQLPORT=${SQLSERVER_PORT:-14333}
LOG=/tmp/jk_sqlserver_standin.log
PIDFILE=/tmp/jk_sqlserver_standin.pid
DLL="$HERE/bin/Release/net10.0/SqlServer.dll"
CONFIG_DB=CDN_KNF_Konfiguracja

as_pg() { runuser -u postgres -- "$@"; }
psql_q() { "$PGBIN/psql" -X -q -v ON_ERROR_STOP=1 "$@"; }
db_exists() { [ "$(psql_q -d postgres -tAc "select 1 from pg_database where datname = lower('$1')")" = 1 ]; }
port_open() { (exec 3<>"/dev/tcp/127.0.0.1/$1") 2>/dev/null; }

create_db() {   # NAME script...
    local name=$1; shift
    db_exists "$name" && return 0
    psql_q -d postgres -c "create database \"${name,,}\""
    for f in "$HERE/sql/tsql.sql" "$@"; do
        psql_q -d "${name,,}" -f "$f" || { psql_q -d postgres -c "drop database \"${name,,}\""; exit 1; }
    done
}

company() {     # NAME "Display name"
    create_db "$1" "$HERE/sql/company.sql"
    local n=${1//\'/\'\'} d=${2//\'/\'\'}
    psql_q -d "${CONFIG_DB,,}" -c "insert into cdn.Bazy (Baz_Nazwa, Baz_NazwaBazy) select '$d', '$n'
        where not exists (select 1 from cdn.Bazy where lower(Baz_NazwaBazy) = lower('$n'))"
}

start_pg() {
    if [ ! -f "$DATA/PG_VERSION" ]; then
        mkdir -p "$DATA" && chown postgres:postgres "$DATA" && chmod 700 "$DATA"
        (cd /tmp && as_pg "$PGBIN/initdb" -D "$DATA" -U postgres -A trust -E UTF8 --locale=C.UTF-8 >/dev/null)
        printf "listen_addresses = '127.0.0.1'\nport = %s\nunix_socket_directories = '%s'\n" "$PGPORT" "$DATA" >> "$DATA/postgresql.conf"
    fi
    if ! as_pg "$PGBIN/pg_ctl" -D "$DATA" status >/dev/null 2>&1; then
        (cd /tmp && as_pg "$PGBIN/pg_ctl" -D "$DATA" -l "$DATA/server.log" -w start >/dev/null)
    fi
}

start_standin() {
    port_open "$SQLPORT" && return 0
    if [ ! -f "$DLL" ] || [ -n "$(find "$HERE" -maxdepth 2 \( -name '*.vb' -o -name '*.vbproj' -o -name '*.sql' \) -newer "$DLL")" ]; then
        dotnet build "$HERE/SqlServer.vbproj" -c Release -nologo -v q >"$LOG.build" 2>&1 || { cat "$LOG.build"; exit 1; }
    fi
    nohup dotnet "$DLL" "$SQLPORT" </dev/null >"$LOG" 2>&1 &
    echo $! >"$PIDFILE"
    for _ in $(seq 1 100); do port_open "$SQLPORT" && return 0; sleep 0.2; done
    echo "SQL Server stand-in did not start, see $LOG" >&2; exit 1
}

case "$1" in
    start)
        start_pg
        create_db "$CONFIG_DB" "$HERE/sql/config.sql"
        company CDN_Firma_Demo "Firma Demo"
        start_standin
        echo "PostgreSQL on 127.0.0.1:$PGPORT ($DATA), SQL Server stand-in on 127.0.0.1:$SQLPORT (log $LOG)"
        ;;
    company)
        [ -n "$2" ] || { echo "usage: $0 company NAME \"Display name\"" >&2; exit 2; }
        company "$2" "${3:-$2}"
        ;;
    stop)
        if [ -f "$PIDFILE" ]; then kill "$(cat "$PIDFILE")" 2>/dev/null || true; rm -f "$PIDFILE"
            for _ in $(seq 1 50); do port_open "$SQLPORT" || break; sleep 0.1; done
        fi
        if [ -f "$DATA/PG_VERSION" ]; then (cd /tmp && as_pg "$PGBIN/pg_ctl" -D "$DATA" -m fast stop >/dev/null 2>&1) || true; fi
        ;;
    *)
        echo "usage: $0 start | company NAME \"Display name\" | stop" >&2; exit 2
        ;;
esac
