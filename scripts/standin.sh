#!/usr/bin/env bash
# Starts PostgreSQL with the database and the SQL Server stand-in on 127.0.0.1:1433. Without
# arguments the database is made afresh (and a running stand-in, whose sessions that ends, is
# started anew); with --keep the database there is stays and a running stand-in is kept.
set -euo pipefail
cd "$(dirname "$0")/.."
if [ "${1:-}" != --keep ] && pkill -f SqlServerStandIn.dll; then sleep 0.5; fi
bash db/load.sh evtario "${1:-}"
if ! (echo >/dev/tcp/127.0.0.1/1433) 2>/dev/null; then
  [ -f stubs/SqlServer/bin/Debug/SqlServerStandIn.dll ] || dotnet build stubs/SqlServer/SqlServer.csproj -nologo -v q
  mkdir -p run
  SQLSTANDIN_PG="Host=127.0.0.1;Username=evtario;Password=evtario;Database=evtario;Include Error Detail=true" \
    setsid dotnet stubs/SqlServer/bin/Debug/SqlServerStandIn.dll >run/sqlstandin.log 2>&1 < /dev/null &
  for _ in $(seq 50); do (echo >/dev/tcp/127.0.0.1/1433) 2>/dev/null && break; sleep 0.2; done
fi
