#!/usr/bin/env bash
# The test command: builds and starts the site on the sample data (start.sh), runs the tests against
# it and stops the site.
set -e
cd "$(dirname "$0")/.."
mkdir -p .run
setsid ./start.sh > .run/site.log 2>&1 &
site=$!
trap 'kill -- -$site' EXIT
for i in $(seq 150); do
    curl -sf -o /dev/null http://127.0.0.1:8080/Images/Grid_Select.gif && break
    kill -0 $site 2>/dev/null || { cat .run/site.log; exit 1; }
    sleep 2
done
dotnet test tests
