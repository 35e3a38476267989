#!/usr/bin/env bash
# Builds the page and starts, on 127.0.0.1, its MariaDB server with the schema, the stand-in printer
# (a private cupsd) and fastcgi-mono-server4 behind nginx; prints the page's URL.
set -e
cd "$(dirname "$0")"
src=$PWD/src
run=/tmp/crprintbarcode
dotnet build src/App.vbproj -nologo -v q
pkill -f "$run" || true
for i in $(seq 60); do pgrep -f "$run" > /dev/null || break; sleep 0.5; done
rm -f "$run/mysqld.sock" "$run/mysqld.pid" "$run/nginx.pid"
mkdir -p "$run"/cups/ppd "$run"/cups/spool "$run"/cups/cache "$run"/cups/state "$run"/cups/tmp

if [ ! -d "$run/db" ]; then
  mariadb-install-db --user=root --datadir="$run/db" > "$run/db-install.log" 2>&1
fi
mariadbd --user=root --datadir="$run/db" --socket="$run/mysqld.sock" --pid-file="$run/mysqld.pid" \
  --bind-address=127.0.0.1 --port=13306 --skip-name-resolve > "$run/mysqld.log" 2>&1 &
for i in $(seq 60); do mariadb-admin --socket="$run/mysqld.sock" -uroot ping > /dev/null 2>&1 && break; sleep 0.5; done
mariadb --socket="$run/mysqld.sock" -uroot -e "CREATE DATABASE IF NOT EXISTS inventory CHARACTER SET utf8mb4;
  CREATE USER IF NOT EXISTS 'inventory'@'127.0.0.1' IDENTIFIED BY 'inventory';
  GRANT ALL ON inventory.* TO 'inventory'@'127.0.0.1';"
mariadb --socket="$run/mysqld.sock" -uroot inventory < src/schema.sql

cp stubs/printer/*.conf "$run/cups/"
cp "stubs/printer/PDF-XChange Printer 2012.ppd" "$run/cups/ppd/"
chown -R lp:lp "$run/cups/spool" "$run/cups/cache" "$run/cups/state" "$run/cups/tmp"
cupsd -c "$run/cups/cupsd.conf" -s "$run/cups/cups-files.conf"

MONO_IOMAP=all CUPS_SERVER=127.0.0.1:6631 fastcgi-mono-server4 /applications=/:"$src" \
  /socket=tcp:127.0.0.1:9001 /logfile="$run/fastcgi.log" > /dev/null 2>&1 &
cat > "$run/nginx.conf" <<CONF
pid $run/nginx.pid;
error_log $run/nginx-error.log;
events {}
http {
  access_log off;
  server {
    listen 127.0.0.1:8080;
    root $src;
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_param PATH_INFO "";
      fastcgi_pass 127.0.0.1:9001;
    }
  }
}
CONF
nginx -c "$run/nginx.conf"
for i in $(seq 120); do (exec 3<>/dev/tcp/127.0.0.1/9001) 2>/dev/null && break; sleep 0.5; done
echo "http://127.0.0.1:8080/Inventory/Report/CRPrintBarcode.aspx?dummyTabaleBarcodeInfo=<table>"
