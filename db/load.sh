#!/usr/bin/env bash
# Starts PostgreSQL when it is down and loads a fresh database from the .sql files beside this
# script: role and database evtario (password evtario), or the name given as $1; the role may write
# server files (the Backup Database task's BackupDatabase). With
# --keep as $2 an existing database is left as it is.
set -euo pipefail
cd "$(dirname "$0")"
db=${1:-evtario}
command -v pg_ctlcluster >/dev/null || { apt-get update -qq; DEBIAN_FRONTEND=noninteractive apt-get install -y -qq postgresql >/dev/null; }
cluster=$(pg_lsclusters -h | head -1)
read -r version name port status _ <<<"$cluster"
[ "$status" = online ] || pg_ctlcluster "$version" "$name" start
as_pg() { su postgres -c "psql -q -v ON_ERROR_STOP=1 -p $port $*"; }
as_pg "-c \"DO \\\$\\\$ BEGIN IF NOT EXISTS (SELECT FROM pg_roles WHERE rolname = 'evtario') THEN CREATE ROLE evtario LOGIN PASSWORD 'evtario'; END IF; END \\\$\\\$\" -c 'SET client_min_messages = warning' -c 'GRANT pg_write_server_files TO evtario'"
if [ "${2:-}" = --keep ] && su postgres -c "psql -p $port -tAc \"SELECT 1 FROM pg_database WHERE datname = '$db'\"" | grep -q 1; then
  echo "database $db kept on port $port"; exit 0
fi
as_pg "-c 'DROP DATABASE IF EXISTS $db WITH (FORCE)' -c 'CREATE DATABASE $db OWNER evtario'"
for f in [0-9]*.sql; do
  PGPASSWORD=evtario psql -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -p "$port" -U evtario -d "$db" -f "$f" >/dev/null
done
echo "database $db loaded on port $port"
