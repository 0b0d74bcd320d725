#!/usr/bin/env bash
# Starts the support portal stand-in (Program.cs) in the background on
# http://127.0.0.1:${SUPPORT_PORTAL_PORT:-5080}/support/ with the data of Data/, and returns once
# it answers; does nothing when it already answers. Builds it first if its build output is missing.
set -euo pipefail
cd "$(dirname "$0")"
port="${SUPPORT_PORTAL_PORT:-5080}"
exe=bin/Debug/net48/SupportPortal.exe
answers() { (exec 3<>"/dev/tcp/127.0.0.1/$port") 2>/dev/null; }
answers && exit 0
[ -f "$exe" ] || dotnet build SupportPortal.csproj -nologo -v:q -clp:ErrorsOnly
nohup mono "$exe" "$port" Data > "${TMPDIR:-/tmp}/support-portal-$port.log" 2>&1 &
for _ in $(seq 1 100); do answers && exit 0; sleep 0.2; done
echo "The support portal stand-in did not answer on port $port." >&2
exit 1
