#!/usr/bin/env bash
# Installs the host, Mono's ASP.NET and SQLite provider, and the page's jQuery and jQuery UI.
set -e
cd "$(dirname "$0")"
apt-get update -qq
DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mono-devel mono-fastcgi-server4 libmono-system-web4.0-cil libmono-system-web-extensions4.0-cil libmono-sqlite4.0-cil nginx-light sqlite3 curl
cd src && npm ci
