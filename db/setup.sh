#!/bin/sh
# Creates the role and database mt1055 on the local PostgreSQL server and loads db/schema.sql.
# The role may create databases, because the tests make one of their own.
set -e
cd "$(dirname "$0")"
su postgres -c "psql -v ON_ERROR_STOP=1 -q" <<'SQL'
DO $$ BEGIN
  IF NOT EXISTS (SELECT FROM pg_roles WHERE rolname = 'mt1055') THEN
    CREATE ROLE mt1055 LOGIN CREATEDB PASSWORD 'mt1055';
  END IF;
END $$;
SELECT 'CREATE DATABASE mt1055 OWNER mt1055' WHERE NOT EXISTS (SELECT FROM pg_database WHERE datname = 'mt1055')\gexec
SQL
PGPASSWORD=mt1055 PGOPTIONS="-c client_min_messages=warning" psql -h localhost -U mt1055 -d mt1055 -v ON_ERROR_STOP=1 -q -f schema.sql
