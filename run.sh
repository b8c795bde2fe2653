#!/usr/bin/env bash
# Starts the site on this machine: PostgreSQL with the database, its user and the schema, the build,
# then Mono's FastCGI server behind nginx. "./run.sh" serves until stopped; "./run.sh test" runs the
# tests against the site, then stops it.
set -euo pipefail
cd "$(dirname "$0")"
service postgresql start >/dev/null
sql() { su postgres -c "psql -qtAc \"$1\""; }
[ "$(sql "SELECT 1 FROM pg_roles WHERE rolname = 'labresult'")" = 1 ] || sql "CREATE USER labresult PASSWORD 'labresult'"
[ "$(sql "SELECT 1 FROM pg_database WHERE datname = 'labresult'")" = 1 ] || sql "CREATE DATABASE labresult OWNER labresult"
PGPASSWORD=labresult PGOPTIONS=--client-min-messages=warning psql -q -h 127.0.0.1 -U labresult -d labresult -f src/App_Data/schema.sql
dotnet build src/App.vbproj -nologo -v q
ln -sfn ../stubs src/stubs
trap 'kill $(jobs -p) 2>/dev/null' EXIT
PATH="$PWD/host:$PATH" fastcgi-mono-server4 /applications=/:"$PWD/src" /socket=tcp:127.0.0.1:9000 &
nginx -p "$PWD" -c host/nginx.conf -g "daemon off;" &
url=http://127.0.0.1:8080/LabResult/ActionOnRetesting.aspx
for i in $(seq 60); do curl -sf -o /dev/null "$url" && break; sleep 1; done
if [ "${1:-}" = test ]; then
    dotnet test tests -nologo
else
    echo "Open $url"
    wait
fi
