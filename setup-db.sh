#!/bin/bash
# Starts the local PostgreSQL 15 and (re)creates the database that sys.config names, with its schema.
set -e
cd "$(dirname "$0")"
pg_ctlcluster 15 main start 2>/dev/null || pg_ctlcluster 15 main status >/dev/null
su postgres -c "psql -q -v ON_ERROR_STOP=1" <<'SQL'
DROP DATABASE IF EXISTS ksmse;
DROP ROLE IF EXISTS ksmse;
CREATE ROLE ksmse LOGIN PASSWORD 'ksmse';
CREATE DATABASE ksmse OWNER ksmse ENCODING 'UTF8' TEMPLATE template0;
SQL
for f in 002_GalriVik/src/schema.sql 001_KSMSE010/src/schema.sql; do
  PGPASSWORD=ksmse psql -q -v ON_ERROR_STOP=1 -h localhost -U ksmse -d ksmse -f "$f"
done
