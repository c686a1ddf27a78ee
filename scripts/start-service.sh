#!/usr/bin/env bash
# Starts the EvtaRio Server Service under mono-service: PostgreSQL and the SQL Server stand-in up
# (the database kept between starts), a Mono registry folder run/registry seeded from
# stubs/registry on first use, the Exchange calendars in run/calendars (EXServer). Stop it with
# bash scripts/stop-service.sh (SIGTERM, which runs OnStop).
set -euo pipefail
cd "$(dirname "$0")/.."
bash scripts/setup.sh
bash scripts/standin.sh --keep
[ -f EvtaRioServerWS/bin/Debug/EvtaRioServerWS.exe ] || dotnet build EvtaRioServer.slnx -nologo -v q -clp:ErrorsOnly
mkdir -p run/calendars
export MONO_REGISTRY_PATH=${MONO_REGISTRY_PATH:-$PWD/run/registry}
if [ ! -d "$MONO_REGISTRY_PATH/LocalMachine" ]; then
  mkdir -p "$MONO_REGISTRY_PATH" && cp -r stubs/registry/LocalMachine "$MONO_REGISTRY_PATH/"
  key="$MONO_REGISTRY_PATH/LocalMachine/software/sytaria/evtarioserver/evtario server service/values.xml"
  sed -i "s|</values>|<value name=\"EXServer\"\ntype=\"string\">file://$PWD/run/calendars</value>\n</values>|" "$key"
fi
export MONO_IOMAP=all
bin=$PWD/EvtaRioServerWS/bin/Debug
lock=$PWD/run/service.lock
alive() { [ -f "$lock" ] && kill -0 "$(cat "$lock")" 2>/dev/null; }
if alive; then
  echo "EvtaRio Server Service is already running (process $(cat "$lock"))"
  exit 0
elif [ -f "$lock" ]; then
  echo "Removing the lock of a service that is gone (process $(cat "$lock"))"
  rm -f "$lock"
fi
mono-service -l:"$lock" -d:"$bin" -m:EvtaRioServer "$bin/EvtaRioServerWS.exe"
for _ in $(seq 20); do alive && break; sleep 0.5; done
if ! alive; then
  echo "EvtaRio Server Service did not start (log: $bin/DefaultInstanceService.log)" >&2
  exit 1
fi
echo "EvtaRio Server Service started (log: $bin/DefaultInstanceService.log)"
