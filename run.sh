#!/usr/bin/env bash
# ./run.sh       installs what is missing, builds, starts PostgreSQL, fastcgi-mono-server4 and nginx,
#                and leaves them running.
# ./run.sh test  the same start, then builds and runs tests/, stops what it started and exits with
#                the test runner's code.
set -euo pipefail
root=$(cd "$(dirname "$0")" && pwd)
run=$root/.run
mkdir -p "$run"

missing=()
for package in mono-complete mono-fastcgi-server4 nginx postgresql curl; do
    dpkg -s "$package" >/dev/null 2>&1 || missing+=("$package")
done
if [ ${#missing[@]} -gt 0 ]; then
    apt-get update -q
    DEBIAN_FRONTEND=noninteractive apt-get install -y -q "${missing[@]}"
fi

dotnet build "$root/src/App.vbproj" -nologo -v q

pg_was_up=yes
service postgresql status >/dev/null 2>&1 || { pg_was_up=no; service postgresql start; }
psql_admin() { su postgres -c "psql -tAq -c \"$1\""; }
[ "$(psql_admin "SELECT 1 FROM pg_roles WHERE rolname = 'pharmacystore'")" = 1 ] ||
    psql_admin "CREATE ROLE pharmacystore LOGIN PASSWORD 'pharmacystore'"
[ "$(psql_admin "SELECT 1 FROM pg_database WHERE datname = 'pharmacystore'")" = 1 ] ||
    psql_admin "CREATE DATABASE pharmacystore OWNER pharmacystore"
PGPASSWORD=pharmacystore PGOPTIONS=--client-min-messages=warning psql -h 127.0.0.1 -U pharmacystore -d pharmacystore -q -v ON_ERROR_STOP=1 -f "$root/db/schema.sql"

stop_started() {
    for pidfile in "$run"/*.pid; do
        [ -f "$pidfile" ] || continue
        kill "$(cat "$pidfile")" 2>/dev/null || true
        rm -f "$pidfile"
    done
}
stop_started
sleep 1
# Mono compiles the VB page with the vbnc found first on PATH: host/vbnc runs Roslyn's vbc.
PATH="$root/host:$PATH" nohup fastcgi-mono-server4 /applications=/:"$root/src" /socket=tcp:127.0.0.1:9000 \
    >"$run/fastcgi.log" 2>&1 &
echo $! >"$run/fastcgi.pid"
cat >"$run/nginx.conf" <<NGINX
pid $run/nginx.pid;
error_log $run/nginx-error.log;
events {}
http {
    access_log off;
    server {
        listen 127.0.0.1:8080;
        root $root/src;
        location / {
            include /etc/nginx/fastcgi_params;
            fastcgi_param PATH_INFO "";
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_pass 127.0.0.1:9000;
        }
    }
}
NGINX
nginx -p "$run" -c "$run/nginx.conf"

url=http://127.0.0.1:8080/salesposition.aspx
for _ in $(seq 120); do
    curl -sf -o /dev/null "$url" && break
    sleep 1
done
echo "$url"

if [ "${1:-}" = test ]; then
    dotnet build "$root/tests/Tests.vbproj" -nologo -v q
    code=0
    mono "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe" \
        "$root/tests/bin/Tests.dll" || code=$?
    stop_started
    [ $pg_was_up = yes ] || service postgresql stop
    exit $code
fi
