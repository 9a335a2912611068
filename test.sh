#!/usr/bin/env bash
# Builds the solution and runs the tests under Mono and Xvfb, with the database stand-in started first.
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
# no MSBuild node left from another build: the test hosts must be started from the one under Xvfb (its DISPLAY)
export MSBUILDDISABLENODEREUSE=1
bash stubs/TdsServer/start.sh
# -noreset: the display stays up between two test hosts (a reset while the next one connects refuses it)
xvfb-run -a -s "-screen 0 1280x1024x24 -noreset" dotnet test nsRifiuti.slnx -m:1 "$@"
