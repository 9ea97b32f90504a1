#!/usr/bin/env bash
# Starts the machine's PostgreSQL 15 where it is not running, creates the role and the database
# that the library connects to by default (see SimpleDataAdapterFactory) and loads schema.sql.
# Run again, it keeps the data and leaves a working database.
set -euo pipefail
cd "$(dirname "$0")"

as_postgres() {
    if [ "$(id -u)" -eq 0 ]; then runuser -u postgres -- "$@"; else sudo -u postgres "$@"; fi
}
admin() { as_postgres psql -v ON_ERROR_STOP=1 -qAt -c "$1"; }

pg_isready -q -h localhost -p 5432 || as_postgres pg_ctlcluster 15 main start
for i in $(seq 30); do pg_isready -q -h localhost -p 5432 && break; sleep 1; done

[ -n "$(admin "SELECT 1 FROM pg_roles WHERE rolname = 'sampletracking'")" ] ||
    admin "CREATE ROLE sampletracking LOGIN PASSWORD 'sampletracking'"
[ -n "$(admin "SELECT 1 FROM pg_database WHERE datname = 'sampletracking'")" ] ||
    admin "CREATE DATABASE sampletracking OWNER sampletracking"

PGPASSWORD=sampletracking PGOPTIONS='--client-min-messages=warning' psql -v ON_ERROR_STOP=1 -q -h localhost -U sampletracking -d sampletracking -f schema.sql
echo "Database sampletracking is ready on localhost:5432."
