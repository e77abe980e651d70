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
# The tests run in the runner's own AppDomain (-noappdomain), so their config is the runner's:
# unloading a test AppDomain can hang Mono when it aborts the timer thread.
cp COMKit.Tests.dll.config xunit.console.exe.config
rm -f results.xml
rc=0
xvfb-run -a timeout -k 10 600 mono xunit.console.exe COMKit.Tests.dll -noshadow -noappdomain -xml results.xml "$@" || rc=$?
# Should Mono still hang on its way out after the run, the results the runner wrote decide.
if [ "$rc" -ge 124 ] && grep -q '<assembly .* failed="0" .* errors="0"' results.xml 2>/dev/null; then rc=0; fi
exit "$rc"
