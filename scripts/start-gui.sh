#!/usr/bin/env bash
# Starts the admin program or the tray under Mono, with the database and the SQL Server stand-in up
# and the registry folder of start-service.sh (seeded on first use). Without a display it runs in
# xvfb-run. Examples:
#   bash scripts/start-gui.sh EvtaRioServerAdmin.exe -openmain "-wsEvtaRio Server Service"
#   bash scripts/start-gui.sh PriroVel.exe -tevtario
set -euo pipefail
cd "$(dirname "$0")/.."
bash scripts/setup.sh
bash scripts/standin.sh --keep
bin=$PWD/PriroVel/bin/Debug
[ -f "$bin/EvtaRioServerAdmin.exe" ] && [ -f "$bin/PriroVel.exe" ] || dotnet build EvtaRioServer.slnx -nologo -v q -clp:ErrorsOnly
export MONO_REGISTRY_PATH=${MONO_REGISTRY_PATH:-$PWD/run/registry}
if [ ! -d "$MONO_REGISTRY_PATH/LocalMachine" ]; then
  mkdir -p "$MONO_REGISTRY_PATH" && cp -r stubs/registry/LocalMachine "$MONO_REGISTRY_PATH/"
fi
export MONO_IOMAP=all
program=$1; shift
cd "$bin"
if [ -n "${DISPLAY:-}" ]; then exec mono "$program" "$@"; else exec xvfb-run -a mono "$program" "$@"; fi
