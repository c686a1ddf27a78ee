#!/usr/bin/env bash
# Stops what start-web.sh started.
cd "$(dirname "$0")/.."
[ -f run/nginx.pid ] && kill "$(cat run/nginx.pid)"
[ -f run/fastcgi.pid ] && kill "$(cat run/fastcgi.pid)"
echo "web service stopped"
