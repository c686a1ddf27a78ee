#!/usr/bin/env bash
# Serves the web service (007) on http://127.0.0.1:${WEB_PORT:-8088}/Service.asmx: PostgreSQL and
# the SQL Server stand-in up, fastcgi-mono-server4 on the built site behind nginx. Stop it with
# bash scripts/stop-web.sh.
set -euo pipefail
cd "$(dirname "$0")/.."
bash scripts/setup.sh
command -v fastcgi-mono-server4 >/dev/null && command -v nginx >/dev/null || {
  apt-get update -qq; DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mono-fastcgi-server4 nginx-light >/dev/null; }
bash scripts/standin.sh --keep
[ -f EvtaRioWebService/bin/App.dll ] || dotnet build EvtaRioWebService/App.vbproj -nologo -v q -clp:ErrorsOnly
mkdir -p run /tmp/evtario-pictures
site=$PWD/EvtaRioWebService
port=${WEB_PORT:-8088}
MONO_IOMAP=all setsid fastcgi-mono-server4 /applications=/:"$site" /socket=tcp:127.0.0.1:9123 >run/fastcgi.log 2>&1 < /dev/null &
echo $! > run/fastcgi.pid
cat > run/nginx.conf <<CONF
daemon off;
pid $PWD/run/nginx.pid;
error_log $PWD/run/nginx-error.log;
events {}
http {
  access_log off;
  server {
    listen 127.0.0.1:$port;
    root $site;
    location / {
      fastcgi_pass 127.0.0.1:9123;
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
    }
  }
}
CONF
setsid nginx -c "$PWD/run/nginx.conf" >/dev/null 2>&1 < /dev/null &
for _ in $(seq 50); do (echo >/dev/tcp/127.0.0.1/$port) 2>/dev/null && break; sleep 0.2; done
echo "web service at http://127.0.0.1:$port/Service.asmx"
