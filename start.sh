#!/usr/bin/env bash
# Builds the site, makes its database if it is missing, and serves src/ on http://127.0.0.1:8080
# through mono-fastcgi-server4 behind nginx-light, until stopped.
set -e
cd "$(dirname "$0")"
dotnet build src -v q -nologo
[ -f src/App_Data/Emr.db ] || sqlite3 src/App_Data/Emr.db < src/App_Data/Emr.sql
mkdir -p host/tmp
fastcgi-mono-server4 /applications=/:"$PWD/src" /socket=tcp:127.0.0.1:9000 &
trap 'kill $!' EXIT
nginx -p host -c nginx.conf -g 'daemon off;'
