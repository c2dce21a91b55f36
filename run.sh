#!/bin/bash
# ./run.sh       starts PostgreSQL (making the database cas from db/schema.sql and stubs/sample.sql
#                when it is absent), builds, and serves the site on 127.0.0.1:${PORT:-8080} until stopped.
# ./run.sh test  builds and runs the tests against the database cas_test made afresh and the site
#                served on 127.0.0.1:${TEST_PORT:-8089}, then stops what it started.
set -e
root=$(cd "$(dirname "$0")" && pwd)
mode=${1:-serve}
export PATH="$root/stubs:$PATH"   # vbnc, the stand-in for Mono's VB compiler

psql_admin() { su postgres -c "psql -v ON_ERROR_STOP=1 -q $*"; }

# make_db NAME: creates the role cas and the database NAME from the schema and the sample data
make_db() {
    [ "$(psql_admin "-tAc \"SELECT 1 FROM pg_roles WHERE rolname='cas'\"")" = 1 ] ||
        psql_admin "-c \"CREATE ROLE cas LOGIN PASSWORD 'cas'\""
    psql_admin "-c 'CREATE DATABASE $1 OWNER cas'"
    cat "$root/db/schema.sql" "$root/stubs/sample.sql" |
        PGPASSWORD=cas psql -v ON_ERROR_STOP=1 -q -h 127.0.0.1 -U cas -d "$1"
}

# serve PORT DATABASE: serves the site in the background until this script ends
serve() {
    run=$(mktemp -d) fcgi=$(($1 + 1000))
    chmod 755 "$run"   # nginx's workers keep request bodies there
    cp "$root/stubs/Login.aspx" "$root/src/Login.aspx"
    sed -e "s|@RUN@|$run|g" -e "s|@ROOT@|$root|g" -e "s|@PORT@|$1|g" -e "s|@FCGI@|$fcgi|g" \
        "$root/stubs/nginx.conf" > "$run/nginx.conf"
    CAS_DATABASE=$2 fastcgi-mono-server4 /applications=/:"$root/src" /socket=tcp:127.0.0.1:$fcgi \
        > "$run/mono.log" 2>&1 &
    pids="$!"
    nginx -c "$run/nginx.conf" &
    pids="$pids $!"
    trap 'kill $pids 2>/dev/null; rm -rf "$run"' EXIT
    for _ in $(seq 120); do
        curl -sf -o /dev/null "http://127.0.0.1:$1/Login.aspx" && return 0
        sleep 1
    done
    echo "the site did not start: $run/mono.log" >&2
    cat "$run/mono.log" >&2
    return 1
}

pg_ctlcluster 15 main start 2>/dev/null || true
case "$mode" in
serve)
    [ "$(psql_admin "-tAc \"SELECT 1 FROM pg_database WHERE datname='cas'\"")" = 1 ] || make_db cas
    dotnet build "$root/src/App.vbproj"
    serve "${PORT:-8080}" cas
    echo "serving http://127.0.0.1:${PORT:-8080}/PF/PatientFeedBackUpdateAction.aspx (Ctrl+C stops)"
    wait
    ;;
test)
    psql_admin "-c 'DROP DATABASE IF EXISTS cas_test'"
    make_db cas_test
    dotnet build "$root/tests/Tests.vbproj"
    serve "${TEST_PORT:-8089}" cas_test
    SITE_URL="http://127.0.0.1:${TEST_PORT:-8089}" CAS_DATABASE=cas_test \
        mono "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
        "$root/tests/bin/Tests.dll"
    ;;
*)
    echo "usage: ./run.sh [test]" >&2
    exit 2
    ;;
esac
