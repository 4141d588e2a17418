#!/usr/bin/env bash
# Installs what the site needs: Mono's ASP.NET host, nginx and SQLite from Debian's packages, and
# jQuery 1.9.1 from npm. The .NET SDK, which builds it, is expected on the machine.
set -e
cd "$(dirname "$0")"
apt-get update
DEBIAN_FRONTEND=noninteractive apt-get install -y mono-fastcgi-server4 nginx-light libmono-sqlite4.0-cil sqlite3 curl
download=$(mktemp -d)
(cd "$download" && npm pack -q jquery@1.9.1)
tar xzf "$download/jquery-1.9.1.tgz" -O package/jquery.min.js > src/App_JScript/jquery-1.9.1.min.js
