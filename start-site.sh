#!/usr/bin/env bash
# Starts the site: fastcgi-mono-server4 behind nginx on 127.0.0.1.
# EASYCOLL_PORT (default 8080) is the address's port; EASYCOLL_DATA (default ./run) holds the database,
# stored files, logs and exports. The database is made from App_Data/schema.sql when it is missing.
set -e
root=$(cd "$(dirname "$0")" && pwd)
web="$root/EasyColl/src"
port=${EASYCOLL_PORT:-8080}
fport=$((port + 1))
data=$(mkdir -p "${EASYCOLL_DATA:-$root/run}" && cd "${EASYCOLL_DATA:-$root/run}" && pwd)
mkdir -p "$data/files" "$data/logs" "$data/export" "$data/tmp"
[ -f "$data/easycoll.db" ] || sqlite3 "$data/easycoll.db" < "$web/App_Data/schema.sql" > /dev/null
cat > "$data/nginx.conf" <<CONF
$( [ "$(id -u)" = 0 ] && echo "user root;" )
worker_processes 1;
daemon off;
pid $data/nginx.pid;
error_log $data/logs/nginx.log;
events { worker_connections 64; }
http {
  access_log off;
  client_max_body_size 100m;
  client_body_temp_path $data/tmp/body;
  fastcgi_temp_path $data/tmp/fastcgi;
  proxy_temp_path $data/tmp/proxy;
  uwsgi_temp_path $data/tmp/uwsgi;
  scgi_temp_path $data/tmp/scgi;
  server {
    listen 127.0.0.1:$port;
    root $web;
    location / {
      index Default.aspx;
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_pass 127.0.0.1:$fport;
    }
  }
}
CONF
cd "$data"
export MONO_IOMAP=all TMPDIR="$data/tmp"
fastcgi-mono-server4 /applications=/:"$web" /socket=tcp:127.0.0.1:$fport > "$data/logs/fastcgi.log" 2>&1 &
fcgi=$!
nginx -c "$data/nginx.conf" -p "$data" &
web_pid=$!
trap 'kill $fcgi $web_pid 2>/dev/null' EXIT INT TERM
echo "EasyColl site: http://127.0.0.1:$port/login.aspx"
wait -n $fcgi $web_pid
