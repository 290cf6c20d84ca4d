#!/bin/bash
# Installs what is missing, builds the site, starts MariaDB, the Mono FastCGI server and nginx,
# and prints the URL. Run again after a change: it rebuilds and restarts the FastCGI server.
set -e
cd "$(dirname "$0")"
missing=""
command -v mono >/dev/null || missing="$missing mono-devel"
command -v fastcgi-mono-server4 >/dev/null || missing="$missing mono-fastcgi-server4"
command -v nginx >/dev/null || missing="$missing nginx-light"
command -v chromium >/dev/null || missing="$missing chromium"
command -v mysqld >/dev/null || command -v mariadbd >/dev/null || missing="$missing mariadb-server"
if [ -n "$missing" ]; then
    apt-get update -qq
    DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $missing
fi

dotnet build App.vbproj -v q -nologo

service mariadb start >/dev/null
mysql -uroot -e "CREATE DATABASE IF NOT EXISTS autoprov;
  CREATE USER IF NOT EXISTS 'autoprov'@'localhost' IDENTIFIED BY 'autoprov';
  CREATE USER IF NOT EXISTS 'autoprov'@'127.0.0.1' IDENTIFIED BY 'autoprov';
  GRANT ALL ON autoprov.* TO 'autoprov'@'localhost';
  GRANT ALL ON autoprov.* TO 'autoprov'@'127.0.0.1';"

mkdir -p logs run
pkill -f "fastcgi-mono-server4.*$PWD/site" || true
while (exec 3<>/dev/tcp/127.0.0.1/9000) 2>/dev/null; do sleep 1; done
export PATH="$PWD/stubs:$PATH" MONO_IOMAP=all
nohup fastcgi-mono-server4 /applications=/:"$PWD/site" /socket=tcp:127.0.0.1:9000 > logs/fastcgi.log 2>&1 &
for i in $(seq 30); do (exec 3<>/dev/tcp/127.0.0.1/9000) 2>/dev/null && break; sleep 1; done
if [ -f run/nginx.pid ] && kill -0 "$(cat run/nginx.pid)" 2>/dev/null; then
    nginx -p "$PWD/" -c nginx.conf -s reload
else
    nginx -p "$PWD/" -c nginx.conf
fi
echo "The editor runs at http://127.0.0.1:8080/index.aspx"
