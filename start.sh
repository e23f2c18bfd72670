#!/usr/bin/env bash
# Starts MariaDB on 127.0.0.1:3307 with its data in .run/, creates the database, its user and
# its tables, builds src/ and serves it at http://127.0.0.1:8080/Question_Report.aspx through
# fastcgi-mono-server4 (127.0.0.1:9000) and nginx. Running it again restarts the page's host.
set -euo pipefail
cd "$(dirname "$0")"
top=$PWD
run=$top/.run
mkdir -p "$run"
sql() { mariadb --socket="$run/mysqld.sock" -uroot "$@"; }
db_up() { mariadb-admin --socket="$run/mysqld.sock" -uroot ping >/dev/null 2>&1; }

if ! db_up; then
    [ -d "$run/db/mysql" ] || mariadb-install-db --no-defaults --datadir="$run/db" --user=root >"$run/install-db.log"
    setsid mariadbd --no-defaults --datadir="$run/db" --socket="$run/mysqld.sock" --port=3307 \
        --bind-address=127.0.0.1 --user=root --pid-file="$run/mysqld.pid" \
        --log-error="$run/mysqld.log" </dev/null >/dev/null 2>&1 &
    for _ in $(seq 60); do
        db_up && break
        sleep 1
    done
fi
sql <<'SQL'
CREATE DATABASE IF NOT EXISTS questionreport CHARACTER SET utf8mb4;
CREATE USER IF NOT EXISTS 'questionreport'@'127.0.0.1' IDENTIFIED BY 'questionreport';
GRANT ALL ON questionreport.* TO 'questionreport'@'127.0.0.1';
SQL
sql questionreport <src/App_Data/Schema.sql

dotnet build src/App.vbproj -nologo -v q

if [ -f "$run/fastcgi.pid" ]; then
    kill "$(cat "$run/fastcgi.pid")" 2>/dev/null || true
    sleep 2
fi
setsid fastcgi-mono-server4 /applications=/:"$top/src/" /socket=tcp:127.0.0.1:9000 \
    </dev/null >"$run/fastcgi.log" 2>&1 &
echo $! >"$run/fastcgi.pid"

if [ -f "$run/nginx.pid" ] && kill -0 "$(cat "$run/nginx.pid")" 2>/dev/null; then
    nginx -p "$top/" -c "$top/nginx.conf" -s reload
else
    nginx -p "$top/" -c "$top/nginx.conf" </dev/null >/dev/null 2>&1
fi

# The first request compiles the page.
for _ in $(seq 120); do
    [ "$(curl -s -o /dev/null -w '%{http_code}' http://127.0.0.1:8080/Question_Report.aspx)" = 200 ] && exit 0
    sleep 1
done
echo "the page did not answer; see .run/fastcgi.log" >&2
exit 1
