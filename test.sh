#!/usr/bin/env bash
# Builds the solution and runs the tests under Mono and Xvfb, with the database stand-in started first.
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
bash stubs/TdsServer/start.sh
xvfb-run -a dotnet test nsRifiuti.slnx -m:1 "$@"
