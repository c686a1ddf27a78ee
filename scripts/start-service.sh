#!/usr/bin/env bash
# Starts the EvtaRio Server Service under mono-service: PostgreSQL and the SQL Server stand-in up
# (the database kept between starts), a Mono registry folder run/registry seeded from
# stubs/registry on first use, the Exchange calendars in run/calendars (EXServer). Stop it with
# bash scripts/stop-service.sh (SIGTERM, which runs OnStop).
set -euo pipefail
cd "$(dirname "$0")/.."
bash scripts/setup.sh
bash scripts/standin.sh --keep
[ -f 004_EvtaRioServerWS/src/bin/Debug/EvtaRioServerWS.exe ] || dotnet build EvtaRioServer.slnx -nologo -v q -clp:ErrorsOnly
mkdir -p run/calendars
export MONO_REGISTRY_PATH=${MONO_REGISTRY_PATH:-$PWD/run/registry}
if [ ! -d "$MONO_REGISTRY_PATH/LocalMachine" ]; then
  mkdir -p "$MONO_REGISTRY_PATH" && cp -r stubs/registry/LocalMachine "$MONO_REGISTRY_PATH/"
  key="$MONO_REGISTRY_PATH/LocalMachine/software/sytaria/evtarioserver/evtario server service/values.xml"
  sed -i "s|</values>|<value name=\"EXServer\"\ntype=\"string\">file://$PWD/run/calendars</value>\n</values>|" "$key"
fi
export MONO_IOMAP=all
bin=$PWD/004_EvtaRioServerWS/src/bin/Debug
mono-service -l:"$PWD/run/service.lock" -d:"$bin" -m:EvtaRioServer "$bin/EvtaRioServerWS.exe"
echo "EvtaRio Server Service started (log: $bin/EvtaRioServerWSSession.log)"
