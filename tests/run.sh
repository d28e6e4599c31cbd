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
trap 'kill $sql $invoicing 2>/dev/null; rm -rf "$pdv"' EXIT
xvfb-run -a dotnet test tests "$@"
