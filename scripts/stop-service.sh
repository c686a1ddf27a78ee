#!/usr/bin/env bash
# Stops the service that start-service.sh started (SIGTERM: OnStop runs).
cd "$(dirname "$0")/.."
[ -f run/service.lock ] && kill "$(cat run/service.lock)" && echo "EvtaRio Server Service stopping"
