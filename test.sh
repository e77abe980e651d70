#!/usr/bin/env bash
# Builds the library, the stand-ins, the example and the tests, starts the stand-in MES server,
# runs every test under Mono in Xvfb, and stops the server again.
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all PATH="$PWD/stubs:$PATH"
make -s -C stubs/user32
dotnet build COM_Kit.slnx -nologo -v q
bash stubs/MESServer/start.sh
trap "bash '$PWD/stubs/MESServer/stop.sh'" EXIT
runner="$(dotnet nuget locals global-packages -l | sed 's/^[^:]*: //')xunit.runner.console/2.9.3/tools/net472"
cd tests/bin/Debug/net48
# The runner runs from beside the tests: its folder is Application.StartupPath, where the library
# reads MESSeries.exe.config.
cp "$runner"/xunit.console.exe* "$runner"/xunit.runner.*.dll .
xvfb-run -a mono xunit.console.exe COMKit.Tests.dll -noshadow "$@"
