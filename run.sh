#!/usr/bin/env bash
# bash run.sh start: installs what is missing, builds, brings up PostgreSQL (the database loaded from db/ when absent),
#                    the Mono fastcgi server and nginx, and prints the screen's address.
# bash run.sh test:  the same on a database loaded afresh, then runs the tests and stops what it started.
# bash run.sh stop:  stops the fastcgi server, nginx and PostgreSQL where it started them.
set -euo pipefail
cd "$(dirname "$0")"
top=$PWD
url=http://127.0.0.1:8080/RadiologyResultCancellation.aspx
export MONO_IOMAP=all PATH="$top/stubs:$PATH"
mkdir -p .run

install() {
    local packages="mono-complete mono-fastcgi-server4 nginx-light postgresql"
    dpkg -s $packages >/dev/null 2>&1 || { apt-get update && DEBIAN_FRONTEND=noninteractive apt-get install -y $packages; }
    npm ci --prefix src --no-audit --no-fund
    dotnet build src/App.vbproj -v q -nologo
}

stop() {
    for f in .run/*.pid; do
        [ -f "$f" ] && kill "$(cat "$f")" 2>/dev/null || true
        rm -f "$f"
    done
    [ -f .run/postgres.started ] && pg_ctlcluster 15 main stop && rm .run/postgres.started
    return 0
}

psql_as_postgres() { su postgres -c "psql -v ON_ERROR_STOP=1 -q $*"; }

start() {
    install
    stop
    pg_ctlcluster 15 main status >/dev/null 2>&1 || { pg_ctlcluster 15 main start; touch .run/postgres.started; }
    psql_as_postgres "-tc \"SELECT 1 FROM pg_roles WHERE rolname = 'cas'\"" | grep -q 1 || psql_as_postgres "-c \"CREATE ROLE cas LOGIN PASSWORD 'cas'\""
    [ "${1:-}" = fresh ] && psql_as_postgres "-c 'DROP DATABASE IF EXISTS cas WITH (FORCE)'"
    if ! psql_as_postgres "-tc \"SELECT 1 FROM pg_database WHERE datname = 'cas'\"" | grep -q 1; then
        psql_as_postgres "-c 'CREATE DATABASE cas OWNER cas'"
        PGPASSWORD=cas psql -h 127.0.0.1 -U cas -d cas -v ON_ERROR_STOP=1 -q -f db/schema.sql -f db/seed.sql
    fi
    setsid fastcgi-mono-server4 /socket=tcp:127.0.0.1:9000 /applications=/:"$top/src/" >.run/fastcgi.log 2>&1 &
    echo $! >.run/fastcgi.pid
    nginx -p "$top/" -c conf/nginx.conf
    for _ in $(seq 120); do
        [ "$(curl -s -o /dev/null -w '%{http_code}' "$url")" = 302 ] && { echo "The screen: $url"; return; }
        sleep 1
    done
    echo "The site did not answer: see .run/" >&2
    return 1
}

run_tests() {
    trap stop EXIT
    start fresh
    dotnet build tests/Tests.vbproj -v q -nologo
    mono "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net462/xunit.console.exe" tests/bin/Debug/net48/Tests.dll
}

case "${1:-}" in
    start) start ;;
    stop) stop ;;
    test) run_tests ;;
    *) echo "usage: bash run.sh start|test|stop" >&2; exit 2 ;;
esac
