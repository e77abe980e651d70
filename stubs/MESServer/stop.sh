#!/bin/bash
# Stand-in for the MES application server: stops the server that start.sh started (bin/MESServer.pid).
cd "$(dirname "$0")"
[ -f bin/MESServer.pid ] || exit 0
pid=$(cat bin/MESServer.pid)
kill "$pid" 2>/dev/null
for i in $(seq 1 10); do
  kill -0 "$pid" 2>/dev/null || break
  sleep 0.5
done
kill -9 "$pid" 2>/dev/null
rm -f bin/MESServer.pid
exit 0
