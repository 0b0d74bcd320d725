#!/usr/bin/env bash
# Starts the SQL Server stand-in (built by the solution into bin/Debug/net48/) in the background on
# 127.0.0.1:$SQLSERVER_PORT and returns once the port answers; returns at once if it already does.
# Settings: services/services.env (an environment variable of the same name overrides a line).
set -euo pipefail
cd "$(dirname "$0")/../.."
while IFS='=' read -r key value; do
  [[ "$key" =~ ^[A-Z_]+$ ]] && [ -z "${!key:-}" ] && export "$key=$value"
done < services/services.env
answers() { (exec 3<>"/dev/tcp/127.0.0.1/$SQLSERVER_PORT") 2>/dev/null; }
answers && exit 0
mkdir -p .build
setsid mono stubs/SqlServer/bin/Debug/net48/SqlServer.exe </dev/null >.build/sqlserver.log 2>&1 &
for _ in $(seq 30); do answers && exit 0; sleep 1; done
echo "The SQL Server stand-in did not start, see .build/sqlserver.log" >&2
exit 1
