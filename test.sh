#!/usr/bin/env bash
# Serves the site as start.sh does, runs the tests against it, then stops it.
set -e
cd "$(dirname "$0")"
setsid ./start.sh > host/site.log 2>&1 &
site=$!
trap 'kill -- -$site' EXIT
for i in $(seq 120); do curl -sf -o /dev/null http://127.0.0.1:8080/stubs/Login.aspx && break; sleep 1; done
dotnet test tests
