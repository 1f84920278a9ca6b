#!/usr/bin/env bash
# Starts the program: MariaDB with the project's database and user (made when missing), then the
# web app of src/ under fastcgi-mono-server4 behind nginx, on 127.0.0.1:${PORT:-8080}.
# The licensing endpoint is /licensing, the AES sample endpoint /aes.
set -euo pipefail
top=$(cd "$(dirname "$0")" && pwd)
port=${PORT:-8080}
fcgi=${FCGI_PORT:-9000}
run=/tmp/autoprov-host
mkdir -p "$run"

mysqladmin ping >/dev/null 2>&1 || service mariadb start >/dev/null
mysql -u root <<'SQL'
CREATE DATABASE IF NOT EXISTS autoprov;
CREATE USER IF NOT EXISTS 'autoprov'@'127.0.0.1' IDENTIFIED BY 'autoprov';
GRANT ALL PRIVILEGES ON `autoprov%`.* TO 'autoprov'@'127.0.0.1';
SQL

[ -f "$top/src/bin/App.dll" ] || dotnet build "$top/src" -v q -nologo

# libParams reads base_params.xml from C:\NinjaAutoprovAppData\, a folder of that literal name
# under the host's working folder ($run).
mkdir -p "$run/C:\\NinjaAutoprovAppData\\"
cp "$top/src/base_params.xml" "$run/C:\\NinjaAutoprovAppData\\/base_params.xml"
[ -f "$run/fastcgi.pid" ] && kill "$(cat "$run/fastcgi.pid")" 2>/dev/null || true
[ -f "$run/nginx.pid" ] && kill "$(cat "$run/nginx.pid")" 2>/dev/null || true
cd "$run"
nohup fastcgi-mono-server4 /applications=/:"$top/src" /socket=tcp:127.0.0.1:"$fcgi" >"$run/fastcgi.log" 2>&1 &
echo $! >"$run/fastcgi.pid"
cat >"$run/nginx.conf" <<CONF
pid $run/nginx.pid;
error_log $run/nginx-error.log;
events {}
http {
  access_log off;
  server {
    listen 127.0.0.1:$port;
    root $top/src;
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_param PATH_INFO "";
      fastcgi_pass 127.0.0.1:$fcgi;
    }
  }
}
CONF
nginx -c "$run/nginx.conf" -p "$run"
for i in $(seq 1 60); do (exec 3<>/dev/tcp/127.0.0.1/$fcgi) 2>/dev/null && break; sleep 0.5; done
echo "serving on http://127.0.0.1:$port/licensing and http://127.0.0.1:$port/aes"
