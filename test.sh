#!/usr/bin/env bash
# Builds the site and its tests, starts the site on a port of its own, runs the tests and stops the site.
set -e
cd "$(dirname "$0")"
export PORT=${TEST_PORT:-8090} SITE_FOLDER=$PWD/src
dotnet build src/App.vbproj
dotnet build tests/Tests.vbproj
mkdir -p obj
setsid ./serve.sh > obj/test-site.log 2>&1 &
trap "kill -- -$! 2>/dev/null" EXIT
for attempt in $(seq 60); do
    curl -sf -o /dev/null "http://127.0.0.1:$PORT/passwords/shared/editfolder.aspx" && break
    sleep 1
done
packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
mono "$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" tests/bin/Tests.dll
