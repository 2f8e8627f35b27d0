#!/usr/bin/env bash
# Stand-in for the plug-in's SQL Server: starts a private PostgreSQL 15 for the database "garlaren".
#   start.sh [DATAFILE.sql]   start (initdb on first use), create the database, load compat.sql and
#                             src/Database/schema.sql, then load DATAFILE when given
#   start.sh stop             stop the server this script started
# Data folder: $GARLAREN_PGDATA (default /tmp/garlaren-pg); port: $GARLAREN_PGPORT (default 55432);
# listens on 127.0.0.1 only; user postgres without password (trust, local only).
# Running it twice is safe. When compat.sql or schema.sql changed since the database was created,
# the database is created anew.
set -euo pipefail

PGBIN=/usr/lib/postgresql/15/bin
DATA=${GARLAREN_PGDATA:-/tmp/garlaren-pg}
PORT=${GARLAREN_PGPORT:-55432}
DB=garlaren
HERE=$(cd "$(dirname "$0")" && pwd)
COMPAT=$HERE/compat.sql
SCHEMA=$(cd "$HERE/../.." && pwd)/src/Database/schema.sql

# postgres refuses to run as root: then the server runs as the system user "postgres".
as_pg() {
    if [ "$(id -u)" = 0 ]; then runuser -u postgres -- "$@"; else "$@"; fi
}
psql_db() {
    PGOPTIONS="-c client_min_messages=warning" "$PGBIN/psql" -X -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -p "$PORT" -U postgres "$@"
}
running() {
    [ -f "$DATA/PG_VERSION" ] && as_pg "$PGBIN/pg_ctl" -D "$DATA" status >/dev/null 2>&1
}

if [ "${1:-}" = stop ]; then
    if running; then as_pg "$PGBIN/pg_ctl" -D "$DATA" -m fast -w stop >/dev/null; echo "PostgreSQL stopped ($DATA)"; fi
    exit 0
fi

if [ "$(id -u)" = 0 ] && ! id postgres >/dev/null 2>&1; then
    useradd --system --home-dir "$DATA" --shell /bin/bash postgres
fi

if [ ! -f "$DATA/PG_VERSION" ]; then
    mkdir -p "$DATA"
    [ "$(id -u)" = 0 ] && chown postgres "$DATA"
    chmod 700 "$DATA"
    as_pg "$PGBIN/initdb" -D "$DATA" -U postgres --auth=trust -E UTF8 --locale=C.UTF-8 >/dev/null
fi

if ! running; then
    as_pg "$PGBIN/pg_ctl" -D "$DATA" -l "$DATA/server.log" -w -t 60 \
        -o "-c listen_addresses=127.0.0.1 -p $PORT -c unix_socket_directories=''" start >/dev/null
fi

SUM="schema $(cat "$COMPAT" "$SCHEMA" | md5sum | cut -d' ' -f1)"
HAVE=$(psql_db -d postgres -At -c "SELECT shobj_description(oid, 'pg_database') FROM pg_database WHERE datname = '$DB'")
if [ "$HAVE" != "$SUM" ]; then
    psql_db -d postgres -c "DROP DATABASE IF EXISTS $DB WITH (FORCE)" -c "CREATE DATABASE $DB"
    psql_db -d "$DB" -f "$COMPAT" -f "$SCHEMA"
    psql_db -d postgres -c "COMMENT ON DATABASE $DB IS '$SUM'"
fi

if [ -n "${1:-}" ]; then
    psql_db -d "$DB" -f "$1"
fi
echo "PostgreSQL ready: 127.0.0.1:$PORT database $DB ($DATA)"
