#!/usr/bin/env bash
# Starts the POS payment page: installs the Debian packages it lacks, starts PostgreSQL with the
# page's database (role, database and schema where missing), builds the site and its stand-ins, and
# serves src/ with fastcgi-mono-server4 behind nginx on 127.0.0.1:$PORT (8080 unless set).
set -euo pipefail
cd "$(dirname "$0")"
PORT=${PORT:-8080}
FCGI_PORT=${FCGI_PORT:-9000}
RUN=$PWD/.run
PACKAGES="mono-complete mono-fastcgi-server4 nginx-light postgresql"

if ! dpkg -s $PACKAGES >/dev/null 2>&1; then
    apt-get update
    DEBIAN_FRONTEND=noninteractive apt-get install -y $PACKAGES
fi

service postgresql start
until pg_isready -q -h 127.0.0.1; do sleep 1; done
sql() { su postgres -c "psql -tAc \"$1\""; }
[ "$(sql "SELECT 1 FROM pg_roles WHERE rolname = 'cas'")" = 1 ] || sql "CREATE ROLE cas LOGIN PASSWORD 'cas'"
[ "$(sql "SELECT 1 FROM pg_database WHERE datname = 'cas'")" = 1 ] || sql "CREATE DATABASE cas OWNER cas"
PGPASSWORD=cas PGOPTIONS=--client-min-messages=warning psql -q -h 127.0.0.1 -U cas -d cas -v ON_ERROR_STOP=1 -f src/App_Data/Schema.sql

dotnet build -nologo -v q src/App.vbproj
dotnet build -nologo -v q stubs/Stubs.vbproj

mkdir -p "$RUN"
[ -f "$RUN/nginx.pid" ] && kill "$(cat "$RUN/nginx.pid")" 2>/dev/null || true
[ -f "$RUN/fastcgi.pid" ] && kill "$(cat "$RUN/fastcgi.pid")" 2>/dev/null || true
sleep 1

setsid fastcgi-mono-server4 /applications=/:"$PWD/src/" /socket=tcp:127.0.0.1:$FCGI_PORT >"$RUN/fastcgi.log" 2>&1 < /dev/null &
echo $! > "$RUN/fastcgi.pid"
cat > "$RUN/nginx.conf" <<CONF
pid $RUN/nginx.pid;
error_log $RUN/error.log;
events {}
http {
    access_log $RUN/access.log;
    server {
        listen 127.0.0.1:$PORT;
        root $PWD/src;
        location / {
            fastcgi_pass 127.0.0.1:$FCGI_PORT;
            include /etc/nginx/fastcgi_params;
            fastcgi_param PATH_INFO "";
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
        }
    }
}
CONF
nginx -p "$RUN" -c "$RUN/nginx.conf"

for _ in $(seq 60); do
    curl -sf -o /dev/null "http://127.0.0.1:$PORT/Common/PosPayment.aspx" && break
    sleep 1
done
curl -sf -o /dev/null "http://127.0.0.1:$PORT/Common/PosPayment.aspx" || { cat "$RUN/fastcgi.log"; exit 1; }
echo "The POS payment page is served at http://127.0.0.1:$PORT/Common/PosPayment.aspx"
