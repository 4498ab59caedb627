#!/usr/bin/env bash
# Builds the page and serves it at http://127.0.0.1:8081/default.aspx until stopped.
set -e
top=$(cd "$(dirname "$0")" && pwd)
dotnet build "$top/src/App.vbproj" -nologo -v q
mkdir -p "$top/run"
fastcgi-mono-server4 /applications=/:"$top/src" /socket=tcp:127.0.0.1:9000 &
mono_pid=$!
nginx -p "$top/run" -c "$top/nginx.conf" &
nginx_pid=$!
trap 'kill $nginx_pid $mono_pid 2>/dev/null' EXIT
trap 'exit 0' INT TERM
wait
