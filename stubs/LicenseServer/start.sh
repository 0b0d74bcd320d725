#!/usr/bin/env bash
# Starts the licence server stand-in (Program.cs) in the background on
# http://127.0.0.1:${LICENSE_SERVER_PORT:-5090}/, and returns once it answers; does nothing when
# it already answers. Builds it first if its build output is missing.
set -euo pipefail
cd "$(dirname "$0")"
port="${LICENSE_SERVER_PORT:-5090}"
exe=bin/Debug/net48/LicenseServer.exe
answers() { (exec 3<>"/dev/tcp/127.0.0.1/$port") 2>/dev/null; }
answers && exit 0
[ -f "$exe" ] || dotnet build LicenseServer.csproj -nologo -v:q -clp:ErrorsOnly
nohup mono "$exe" "$port" > "${TMPDIR:-/tmp}/license-server-$port.log" 2>&1 &
for _ in $(seq 1 100); do answers && exit 0; sleep 0.2; done
echo "The licence server stand-in did not answer on port $port." >&2
exit 1
