#!/usr/bin/env bash
# Starts a PostgreSQL server for the back end on 127.0.0.1:54329 (data in /tmp/veldetra-pg)
# and creates the database veldetra from db/schema.sql the first time, or anew with --fresh.
# Run as root or as a user that may run postgres; installs the server from Debian's packages
# when it is absent.
set -euo pipefail
cd "$(dirname "$0")"
PGDATA=/tmp/veldetra-pg
if ! ls /usr/lib/postgresql/*/bin/pg_ctl >/dev/null 2>&1; then
    apt-get update && apt-get install -y postgresql
fi
PGBIN=$(ls -d /usr/lib/postgresql/*/bin | sort -V | tail -1)
RUN=()
if [ "$(id -u)" = 0 ]; then RUN=(runuser -u postgres --); fi
if [ ! -f "$PGDATA/PG_VERSION" ]; then
    mkdir -p "$PGDATA"
    [ "$(id -u)" = 0 ] && chown postgres "$PGDATA"
    "${RUN[@]}" "$PGBIN/initdb" -D "$PGDATA" -A trust -U postgres >/dev/null
fi
if ! "$PGBIN/pg_isready" -h 127.0.0.1 -p 54329 -q; then
    # Nothing answers, so lock files left by a server that was killed are stale.
    rm -f "$PGDATA/postmaster.pid" "$PGDATA"/.s.PGSQL.54329*
    "${RUN[@]}" "$PGBIN/pg_ctl" -D "$PGDATA" -l "$PGDATA/server.log" -w \
        -o "-c listen_addresses=127.0.0.1 -p 54329 -k $PGDATA" start >/dev/null
fi
PSQL=(psql -h 127.0.0.1 -p 54329 -U postgres -v ON_ERROR_STOP=1 -q)
if [ "${1:-}" = --fresh ]; then
    "${PSQL[@]}" -d postgres -c "DROP DATABASE IF EXISTS veldetra"
fi
if ! "${PSQL[@]}" -d postgres -tAc "SELECT 1 FROM pg_database WHERE datname = 'veldetra'" | grep -q 1; then
    "${PSQL[@]}" -d postgres -c "CREATE DATABASE veldetra"
    "${PSQL[@]}" -d veldetra -f schema.sql
fi
echo "PostgreSQL ready: database veldetra on 127.0.0.1:54329"
