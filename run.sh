#!/usr/bin/env bash
# Installs, builds and starts the pharmacy store print page, and runs its tests.
#   bash run.sh start   install what is needed, build, start PostgreSQL with the schema and the host
#   bash run.sh test    the same, then build and run the tests
set -euo pipefail
cd "$(dirname "$0")"
ROOT=$PWD
ADDRESS=http://localhost:8080/PharmacyStore/PharmacyStorePrint.aspx

install() {
    local packages="mono-devel mono-fastcgi-server4 nginx-light postgresql wkhtmltopdf poppler-utils"
    if ! dpkg -s $packages >/dev/null 2>&1; then
        apt-get update
        DEBIAN_FRONTEND=noninteractive apt-get install -y $packages
    fi
}

build() {
    dotnet build src/App.vbproj -nologo -v q
}

start_database() {
    local version
    version=$(ls /etc/postgresql | sort -n | tail -1)
    pg_ctlcluster "$version" main start >/dev/null 2>&1 || pg_ctlcluster "$version" main status >/dev/null
    if ! runuser -u postgres -- psql -tAc "SELECT 1 FROM pg_database WHERE datname = 'pharmacystore'" | grep -q 1; then
        runuser -u postgres -- psql -qc "CREATE ROLE pharmacystore LOGIN PASSWORD 'pharmacystore'"
        runuser -u postgres -- psql -qc "CREATE DATABASE pharmacystore OWNER pharmacystore"
        PGPASSWORD=pharmacystore psql -q -h localhost -U pharmacystore -d pharmacystore -v ON_ERROR_STOP=1 -f src/App_Data/schema.sql
    fi
}

start_host() {
    mkdir -p .run
    if ! pgrep -f "fastcgi-mono-server4.exe /applications=/:$ROOT/src" >/dev/null; then
        nohup fastcgi-mono-server4 /applications=/:"$ROOT/src" /socket=tcp:127.0.0.1:9000 >.run/fastcgi.log 2>&1 &
    fi
    [ -f .run/nginx.pid ] && kill -0 "$(cat .run/nginx.pid)" 2>/dev/null || nginx -p "$ROOT/" -c "$ROOT/host/nginx.conf"
    for _ in $(seq 120); do
        curl -sf -o /dev/null "$ADDRESS" && return 0
        sleep 1
    done
    echo "the host did not answer at $ADDRESS" >&2
    return 1
}

start() {
    install
    build
    start_database
    start_host
    echo "$ADDRESS"
}

case "${1:-}" in
    start)
        start
        ;;
    test)
        start
        dotnet build tests/Tests.vbproj -nologo -v q
        mono ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe tests/bin/Tests.dll
        ;;
    *)
        echo "usage: bash run.sh start|test" >&2
        exit 2
        ;;
esac
