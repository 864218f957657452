#!/bin/bash
# Stands in for Microsoft SQL Server: builds the stand-in and starts it in the background on 127.0.0.1:<port>
# (default 1433), then waits until the port answers. PostgreSQL must be loaded first (db/setup.sh).
# Usage: stubs/SqlServer/start.sh [port]    Log: $SQLSERVER_LOG (default /tmp/sqlserver-standin.log);
# SQLSERVER_VERBOSE=1 logs every statement. Stop: kill "$(cat stubs/SqlServer/bin/SqlServer.pid)"
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
port=${1:-1433}
log=${SQLSERVER_LOG:-/tmp/sqlserver-standin.log}
dotnet build "$here/SqlServer.vbproj" -c Release -nologo -v q
nohup dotnet "$here/bin/SqlServer.dll" "$port" ${SQLSERVER_VERBOSE:+-v} >"$log" 2>&1 &
echo $! >"$here/bin/SqlServer.pid"
for _ in $(seq 60); do
  if (echo >"/dev/tcp/127.0.0.1/$port") 2>/dev/null; then
    echo "SQL Server stand-in on 127.0.0.1:$port (pid $(cat "$here/bin/SqlServer.pid"), log $log)"
    exit 0
  fi
  sleep 0.5
done
echo "start.sh: the stand-in did not answer on port $port; see $log" >&2
exit 1
