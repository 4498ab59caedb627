#!/usr/bin/env bash
# Builds the page and the tests, serves the page as start.sh does, runs the tests against it, stops
# the servers and exits with the tests' code.
top=$(cd "$(dirname "$0")" && pwd)
dotnet build "$top/tests/Tests.vbproj" -nologo -v q || exit 1
"$top/start.sh" &
start_pid=$!
trap 'kill $start_pid; wait $start_pid' EXIT
for i in $(seq 120); do
    curl -sf -o /dev/null http://127.0.0.1:8081/default.aspx && break
    sleep 1
done
mono "$top/tests/bin/Debug/net48/Tests.exe"
