#!/usr/bin/env bash
# Starts the stand-in MES server and the example program (built by ./test.sh or `dotnet build`);
# pass /style to run it with gEnableStyle. Without a display it runs under xvfb-run -a.
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all PATH="$PWD/stubs:$PATH"
bash stubs/MESServer/start.sh
trap "bash '$PWD/stubs/MESServer/stop.sh'" EXIT
cd examples/bin/Debug/net48
if [ -n "${DISPLAY:-}" ]; then mono MESSeries.exe "$@"; else xvfb-run -a mono MESSeries.exe "$@"; fi
