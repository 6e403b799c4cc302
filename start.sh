#!/usr/bin/env bash
# Builds the site and serves it on 127.0.0.1: nginx in front of Mono's fastcgi-mono-server4.
# Usage: ./start.sh [port]   (default 8080); ./start.sh stop [port] stops it.
set -euo pipefail
cd "$(dirname "$0")"
top=$(pwd)
if [ "${1:-}" = "stop" ]; then
  port=${2:-8080}; run=/tmp/esweb-$port
  [ -f "$run/nginx.pid" ] && kill "$(cat "$run/nginx.pid")" 2>/dev/null || true
  [ -f "$run/mono.pid" ] && kill "$(cat "$run/mono.pid")" 2>/dev/null || true
  exit 0
fi
port=${1:-8080}
run=/tmp/esweb-$port
"$0" stop "$port"
mkdir -p "$run" site/App_Data site/chart site/tmpStyles
dotnet build ESWeb.sln -nologo -v q >"$run/build.log" || { cat "$run/build.log"; exit 1; }
cat >"$run/nginx.conf" <<CONF
daemon on;
pid $run/nginx.pid;
error_log $run/nginx-error.log;
events { worker_connections 64; }
http {
  access_log $run/nginx-access.log;
  client_body_temp_path $run; fastcgi_temp_path $run; proxy_temp_path $run;
  client_max_body_size 20m;
  server {
    listen 127.0.0.1:$port;
    root $top/site;
    location = / { return 302 /index.aspx; }
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_param PATH_INFO "";
      fastcgi_pass unix:$run/mono.sock;
    }
  }
}
CONF
rm -f "$run/mono.sock"
MONO_IOMAP=all nohup fastcgi-mono-server4 /applications=/:"$top/site" /socket=unix:"$run/mono.sock" \
  >"$run/mono.log" 2>&1 &
echo $! >"$run/mono.pid"
for i in $(seq 1 100); do [ -S "$run/mono.sock" ] && break; sleep 0.2; done
chmod 777 "$run/mono.sock"
nginx -c "$run/nginx.conf" -p "$run"
for i in $(seq 1 300); do
  curl -s -o /dev/null "http://127.0.0.1:$port/index.aspx" && break; sleep 0.5
done
echo "http://127.0.0.1:$port/index.aspx"
