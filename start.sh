#!/bin/sh
# Builds the page, creates the database when it is missing, and serves the page on 127.0.0.1:$PORT
# (8080 unless set) through fastcgi-mono-server4 behind nginx.
set -e
cd "$(dirname "$0")"
root=$(pwd)
port=${PORT:-8080}
run=/tmp/password-policies-$port
dotnet build src/App.vbproj -nologo -v q
[ -f src/App_Data/portal.db ] || sqlite3 src/App_Data/portal.db < src/App_Data/schema.sql
mkdir -p "$run"
[ -f "$run/pids" ] && kill $(cat "$run/pids") 2>/dev/null && sleep 1
cat > "$run/nginx.conf" <<CONF
daemon off;
pid $run/nginx.pid;
error_log $run/error.log;
events {}
http {
  access_log off;
  server {
    listen 127.0.0.1:$port;
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME $root/src\$fastcgi_script_name;
      fastcgi_pass 127.0.0.1:$((port + 1));
    }
  }
}
CONF
PATH="$root/stubs:$PATH" nohup fastcgi-mono-server4 --applications=/:"$root/src" --socket=tcp:127.0.0.1:$((port + 1)) > "$run/mono.log" 2>&1 &
echo $! > "$run/pids"
nohup nginx -c "$run/nginx.conf" > "$run/nginx.log" 2>&1 &
echo $! >> "$run/pids"
for i in $(seq 60); do [ "$(curl -s -o /dev/null -w '%{http_code}' "http://127.0.0.1:$port/")" = 401 ] && break; sleep 1; done
echo "http://127.0.0.1:$port/admin/passwordresetportal/passwordpolicies/default.aspx"
