#!/usr/bin/env bash
# Builds and runs the tests under Mono and Xvfb, with the SQL Server and invoicing stand-ins
# (stubs/) started on this machine for the run, on a new point-of-sale database.
set -eu
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
pdv=$(mktemp -d)
python3 stubs/sqlserver.py 14330 "$pdv/pdv.sqlite" &
sql=$!
python3 stubs/invoicing.py 80 tickets-token tickets-testing-token &
invoicing=$!
# Xvfb picks a free display and writes its number once it takes connections (no X authority to match).
Xvfb -displayfd 3 -nolisten tcp -screen 0 1280x1024x24 3>"$pdv/display" 2>"$pdv/xvfb.log" &
xvfb=$!
trap 'kill $sql $invoicing $xvfb 2>/dev/null; rm -rf "$pdv"' EXIT
while [ ! -s "$pdv/display" ]; do kill -0 $xvfb || { cat "$pdv/xvfb.log"; exit 1; }; sleep 0.2; done
DISPLAY=:$(cat "$pdv/display") dotnet test tests "$@"
