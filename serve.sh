#!/usr/bin/env bash
# Builds the site if needed, creates its database from the schema if missing, and serves it on
# http://127.0.0.1:$PORT/ (default 8080) until stopped.
set -e
cd "$(dirname "$0")"
PORT=${PORT:-8080}
FASTCGI_PORT=$((PORT + 1))
SITE=$PWD/src
[ -f src/bin/App.dll ] || dotnet build src/App.vbproj
[ -f src/App_Data/passwords.db ] || sqlite3 src/App_Data/passwords.db < src/App_Data/schema.sql
RUN=$PWD/obj/nginx-$PORT
mkdir -p "$RUN/tmp"
sed -e "s|@PORT@|$PORT|; s|@FASTCGI_PORT@|$FASTCGI_PORT|; s|@SITE@|$SITE|" nginx.conf > "$RUN/nginx.conf"
export MONO_IOMAP=all
fastcgi-mono-server4 /applications=/:"$SITE"/ /socket=tcp:127.0.0.1:$FASTCGI_PORT &
trap 'kill $! 2>/dev/null' EXIT
nginx -p "$RUN" -c "$RUN/nginx.conf"
