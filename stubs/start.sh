#!/usr/bin/env bash
# Starts the DotNetNuke host stand-in on the built site/: fastcgi-mono-server4 behind nginx on
# 127.0.0.1:$PORT (default 8080). PORTAL_DATA names the portal data file (default
# site/App_Data/Portal.xml, the sample portal). Ctrl-C stops both.
set -eu
root=$(cd "$(dirname "$0")/.." && pwd)
port=${PORT:-8080}
run=$(mktemp -d)
cat > "$run/nginx.conf" <<CONF
daemon off;
master_process off;
pid $run/nginx.pid;
error_log $run/nginx.log;
events {}
http {
  access_log off;
  client_body_temp_path $run/body;
  fastcgi_temp_path $run/fastcgi;
  proxy_temp_path $run/proxy;
  uwsgi_temp_path $run/uwsgi;
  scgi_temp_path $run/scgi;
  server {
    listen 127.0.0.1:$port;
    root $root/site;
    location / {
      include /etc/nginx/fastcgi.conf;
      fastcgi_index Default.aspx;
      fastcgi_pass unix:$run/mono.sock;
    }
  }
}
CONF
fastcgi-mono-server4 /applications=/:"$root/site" /socket=unix /filename="$run/mono.sock" &
mono=$!
nginx -c "$run/nginx.conf" &
nginx=$!
trap 'kill $mono $nginx 2>/dev/null; wait; rm -rf "$run"' EXIT
trap 'exit 0' INT TERM
echo "Serving http://127.0.0.1:$port/Default.aspx (Ctrl-C stops)"
wait
