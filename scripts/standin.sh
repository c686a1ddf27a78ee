#!/usr/bin/env bash
# Starts PostgreSQL with the database (a fresh one, or with --keep the one there is) and the SQL
# Server stand-in on 127.0.0.1:1433, unless the stand-in already answers there.
set -euo pipefail
cd "$(dirname "$0")/.."
bash db/load.sh evtario "${1:-}"
if ! (echo >/dev/tcp/127.0.0.1/1433) 2>/dev/null; then
  [ -f stubs/SqlServer/bin/Debug/SqlServerStandIn.dll ] || dotnet build stubs/SqlServer/SqlServer.csproj -nologo -v q
  mkdir -p run
  SQLSTANDIN_PG="Host=127.0.0.1;Username=evtario;Password=evtario;Database=evtario" \
    setsid dotnet stubs/SqlServer/bin/Debug/SqlServerStandIn.dll >run/sqlstandin.log 2>&1 < /dev/null &
  for _ in $(seq 50); do (echo >/dev/tcp/127.0.0.1/1433) 2>/dev/null && break; sleep 0.2; done
fi
