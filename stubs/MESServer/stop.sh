#!/bin/bash
# Stand-in for the MES application server: stops the server that start.sh started (bin/MESServer.pid).
cd "$(dirname "$0")"
if [ -f bin/MESServer.pid ]; then
  kill "$(cat bin/MESServer.pid)" 2>/dev/null || true
  rm -f bin/MESServer.pid
fi
