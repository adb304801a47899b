#!/usr/bin/env bash
# Builds App.dll, creates the sample database when it is absent and serves the web root src/ on
# http://127.0.0.1:8080 (nginx in front of fastcgi-mono-server4) until stopped.
set -e
cd "$(dirname "$0")"
dotnet build src/App.vbproj
if [ ! -f src/App_Data/Records.db ]; then
    mkdir -p src/App_Data
    sqlite3 src/App_Data/Records.db < stubs/Records.sql
fi
mkdir -p .run
fastcgi-mono-server4 /applications=/:"$PWD/src/" /socket=tcp:127.0.0.1:9000 &
nginx -p "$PWD/" -c host/nginx.conf &
trap 'kill $(jobs -p) 2>/dev/null' EXIT
wait -n
