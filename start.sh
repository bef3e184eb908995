#!/usr/bin/env bash
# Builds the site, then serves it on http://127.0.0.1:8080/ until stopped.
set -e
cd "$(dirname "$0")"
dotnet build src/WebApplication2.vbproj -nologo -v:q -nodeReuse:false -p:UseSharedCompilation=false
trap 'kill $(jobs -p) 2>/dev/null' EXIT
(cd src && exec fastcgi-mono-server4 /applications=/:. /socket=tcp:127.0.0.1:9000) &
nginx -p "$PWD/" -c host/nginx.conf -e stderr &
wait -n
