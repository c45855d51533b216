#!/usr/bin/env bash
# Installs what the program needs from Debian's packages, starts PostgreSQL and creates the
# role and the PostGIS database that App.config's HotelContext connection string names.
set -e
need=""
for p in mono-complete xvfb postgresql-15-postgis-3; do
  dpkg -s "$p" >/dev/null 2>&1 || need="$need $p"
done
if [ -n "$need" ]; then
  apt-get update
  DEBIAN_FRONTEND=noninteractive apt-get install -y $need
fi
pg_ctlcluster 15 main start 2>/dev/null || pg_ctlcluster 15 main status >/dev/null
sql() { su postgres -c "psql -v ON_ERROR_STOP=1 -tAc \"$1\" ${2:-}"; }
[ "$(sql "SELECT 1 FROM pg_roles WHERE rolname = 'hotel'")" = 1 ] ||
  sql "CREATE ROLE hotel LOGIN PASSWORD 'hotel'"
[ "$(sql "SELECT 1 FROM pg_database WHERE datname = 'hoteis'")" = 1 ] ||
  sql "CREATE DATABASE hoteis OWNER hotel"
sql "CREATE EXTENSION IF NOT EXISTS postgis" hoteis
