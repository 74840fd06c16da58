#!/usr/bin/env bash
# Serves a Web Forms site folder on http://127.0.0.1:PORT/ with fastcgi-mono-server4 behind nginx,
# until standard input closes or Ctrl+C. Usage: bash serve.sh SITE_FOLDER PORT
set -eu
site=$(realpath "$1") port=$2 tmp=$(mktemp -d)
cat > "$tmp/nginx.conf" <<CONF
daemon off; user root; pid $tmp/nginx.pid; error_log $tmp/log;
events {}
http {
  access_log off;
  client_body_temp_path $tmp; fastcgi_temp_path $tmp; proxy_temp_path $tmp; uwsgi_temp_path $tmp; scgi_temp_path $tmp;
  server {
    listen 127.0.0.1:$port; root $site;
    location / {
      include /etc/nginx/fastcgi_params; fastcgi_param PATH_INFO ""; fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_pass unix:$tmp/fcgi;
    }
  }
}
CONF
fastcgi-mono-server4 /applications=/:"$site"/ /socket=unix:"$tmp/fcgi" >> "$tmp/log" 2>&1 &
fcgi=$!
nginx -c "$tmp/nginx.conf" >> "$tmp/log" 2>&1 &
web=$!
trap 'kill $web $fcgi 2>/dev/null; wait; rm -rf "$tmp"' EXIT
trap exit INT TERM
until [ -S "$tmp/fcgi" ] && (exec 3<>/dev/tcp/127.0.0.1/$port) 2>/dev/null; do
  kill -0 $fcgi $web || { cat "$tmp/log"; exit 1; }
  sleep 0.2
done
echo "serving http://127.0.0.1:$port/ (log: $tmp/log)"
cat > /dev/null
