#!/usr/bin/env bash
# Starts Debian's PostgreSQL cluster on 127.0.0.1:5432, creates the role and database "alm"
# (password alm) and loads 001_ALM/db/schema.sql and seed.sql, which are safe to load again.
set -euo pipefail
cd "$(dirname "$0")/../.."
ver=$(ls /usr/lib/postgresql | sort -V | tail -1)
pg_lsclusters -h | grep -q "^$ver main" || pg_createcluster "$ver" main >/dev/null
pg_lsclusters -h | grep -q "^$ver main .* online" || pg_ctlcluster "$ver" main start
for _ in $(seq 50); do pg_isready -q -h 127.0.0.1 -p 5432 && break; sleep 0.2; done
pg_isready -q -h 127.0.0.1 -p 5432 || { echo "PostgreSQL did not start" >&2; exit 1; }
sql() { runuser -u postgres -- psql -q -v ON_ERROR_STOP=1 -tAc "$1"; }
[ "$(sql "SELECT 1 FROM pg_roles WHERE rolname = 'alm'")" = 1 ] || sql "CREATE ROLE alm LOGIN PASSWORD 'alm'"
[ "$(sql "SELECT 1 FROM pg_database WHERE datname = 'alm'")" = 1 ] || sql "CREATE DATABASE alm OWNER alm"
for f in 001_ALM/db/schema.sql 001_ALM/db/seed.sql; do
  PGPASSWORD=alm PGOPTIONS="-c client_min_messages=warning" psql -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -U alm -d alm -f "$f" >/dev/null
done
