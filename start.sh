#!/usr/bin/env bash
# Builds the site and the gateway stand-in, then serves http://localhost:8080 with the gateway on
# localhost:8081 until stopped. With "test", runs the tests against them instead and stops them.
set -e
cd "$(dirname "$0")"
dotnet build src/App.vbproj
dotnet build stubs/Gateway
mkdir -p /tmp/playrecording-nginx
trap 'kill $(jobs -p) 2>/dev/null' EXIT
fastcgi-mono-server4 /applications=/:$PWD/src /socket=tcp:127.0.0.1:9000 &
dotnet stubs/Gateway/bin/Debug/net10.0/Gateway.dll http://localhost:8081/ stubs/recordings &
nginx -p "$PWD/" -c nginx.conf -e stderr &
curl -sf -o /dev/null --retry 60 --retry-delay 1 --retry-all-errors http://localhost:8080/admin/remotesessions/playrecording.aspx
if [ "$1" = test ]; then dotnet test tests; else wait; fi
