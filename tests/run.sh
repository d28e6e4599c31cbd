#!/usr/bin/env bash
# Builds and runs the tests under Mono and Xvfb.
set -eu
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
xvfb-run -a dotnet test tests "$@"
