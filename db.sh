#!/usr/bin/env bash
# Starts the local PostgreSQL and, where it is not there yet, makes the shopaid database with its
# schema and the sample data. Run as root.
set -e
cd "$(dirname "$0")"
pg_lsclusters -h | grep -q online || pg_ctlcluster "$(pg_lsclusters -h | awk '{print $1; exit}')" main start
if ! runuser -u postgres -- psql -lqt | cut -d'|' -f1 | grep -qw shopaid; then
    runuser -u postgres -- psql -q -c "CREATE ROLE shopaid LOGIN PASSWORD 'shopaid'" -c "CREATE DATABASE shopaid OWNER shopaid"
    PGPASSWORD=shopaid psql -q -h 127.0.0.1 -U shopaid -d shopaid -v ON_ERROR_STOP=1 -f src/schema.sql -f example/sample.sql
fi
