#!/usr/bin/env bash
# Builds and serves both examples on 127.0.0.1 through nginx and fastcgi-mono-server4.
# Usage: ./start.sh [PORT]   (PORT defaults to 8080; the FastCGI server takes PORT + 1)
set -euo pipefail
cd "$(dirname "$0")"
port=${1:-8080}
fastcgi_port=$((port + 1))
dotnet build 001_pelveNix/example/pelveNix.Example.vbproj -nologo -v q
dotnet build 002_TelerikRadPanelbar/src/RadPanelbar.csproj -nologo -v q

run=$(mktemp -d)
ln -s "$PWD/001_pelveNix/example" "$run/menu"
ln -s "$PWD/002_TelerikRadPanelbar/example" "$run/panelbar"
cat > "$run/nginx.conf" <<CONF
pid $run/nginx.pid;
error_log $run/error.log;
events {}
http {
  access_log $run/access.log;
  client_body_temp_path $run;
  fastcgi_temp_path $run;
  proxy_temp_path $run;
  uwsgi_temp_path $run;
  scgi_temp_path $run;
  include /etc/nginx/mime.types;
  server {
    listen 127.0.0.1:$port;
    root $run;
    index Default.aspx;
    location ~ \.aspx\$ {
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_pass 127.0.0.1:$fastcgi_port;
    }
  }
}
CONF

fastcgi-mono-server4 /applications=/menu:"$PWD/001_pelveNix/example",/panelbar:"$PWD/002_TelerikRadPanelbar/example" \
  /socket=tcp:127.0.0.1:$fastcgi_port > "$run/fastcgi.log" 2>&1 &
fastcgi_pid=$!
nginx -c "$run/nginx.conf" -g 'daemon off;' &
nginx_pid=$!
trap 'kill $nginx_pid $fastcgi_pid 2>/dev/null; wait; rm -rf "$run"' EXIT
trap 'exit 0' INT TERM

echo "Slide menu: http://127.0.0.1:$port/menu/Default.aspx"
echo "Panel bar:  http://127.0.0.1:$port/panelbar/Default.aspx"
echo "Ctrl-C stops both servers."
wait
