#!/usr/bin/env bash
# Creates (anew) the h1114ys role and database on this machine's PostgreSQL, as root, and loads
# the NVL stand-in and the schema.
set -euo pipefail
cd "$(dirname "$0")/.."
su postgres -c "psql -q -v ON_ERROR_STOP=1" <<'SQL'
DROP DATABASE IF EXISTS h1114ys;
DO $$ BEGIN
    IF NOT EXISTS (SELECT FROM pg_roles WHERE rolname = 'h1114ys') THEN
        CREATE ROLE h1114ys LOGIN PASSWORD 'h1114ys';
    END IF;
END $$;
CREATE DATABASE h1114ys OWNER h1114ys;
SQL
PGPASSWORD=h1114ys psql -q -h localhost -U h1114ys -d h1114ys -v ON_ERROR_STOP=1 \
    -f stubs/Oracle.DataAccess/oracle.sql -f db/schema.sql
