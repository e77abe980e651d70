#!/bin/bash
# Stand-in for the MES application server: starts the built server (bin/MESServer.exe, built by
# `dotnet build stubs/MESServer/MESServer.vbproj`) in the background, writes its process id to
# bin/MESServer.pid and waits until wsInvoke.asmx?WSDL answers. Output goes to bin/MESServer.log.
set -e
cd "$(dirname "$0")"
port=$(sed -n 's/.*key="Port" value="\([0-9]*\)".*/\1/p' bin/MESServer.exe.config)
dir=$(sed -n 's/.*key="VirtualDir" value="\/*\([^"]*\)".*/\1/p' bin/MESServer.exe.config)
url="http://127.0.0.1:$port/${dir:+$dir/}"
nohup mono bin/MESServer.exe > bin/MESServer.log 2>&1 < /dev/null &
echo $! > bin/MESServer.pid
for i in $(seq 1 120); do
  if curl -sf -o /dev/null "${url}wsInvoke.asmx?WSDL"; then
    echo "MESServer up on $url (pid $(cat bin/MESServer.pid))"
    exit 0
  fi
  if ! kill -0 "$(cat bin/MESServer.pid)" 2>/dev/null; then break; fi
  sleep 0.5
done
echo "MESServer did not start; see $(pwd)/bin/MESServer.log" >&2
cat bin/MESServer.log >&2
exit 1
