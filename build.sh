#!/usr/bin/env bash
# Builds the whole suite; "./build.sh test" also starts the services and runs every test,
# "./build.sh start" starts the product assistant under Mono (under xvfb-run without a display).
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
ROOT="$PWD"
RUNNER="$HOME/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"

build() { dotnet build Enterprise.sln -nologo -v:q -clp:ErrorsOnly "$@"; }

services() {
  # Each service's start script lives beside it and returns once the service answers.
  for s in services/*.sh stubs/*/start.sh; do [ -e "$s" ] && bash "$s"; done
  true
}

# Tests run one at a time: Mono's WinForms and GDI+ crash when windows are made on several
# threads at once.
run_tests() {
  local out=.build/test-results; mkdir -p "$out"; rm -f "$out"/*.xml; local rc=0
  local portal=CsTests.Produktassistent.Portal.PortalPagesTests
  run() { local name=$1; shift; mono "$RUNNER" "$@" -noappdomain -nologo -parallel none -xml "$out/$name.xml" || rc=1; }
  run VbTests tests/VbTests/bin/Debug/net48/VbTests.dll
  # The portal page tests run in a pass of their own: once the program's message loop has ended
  # in a process, Mono's WinForms processes no messages on a new UI thread.
  run CsTests tests/CsTests/bin/Debug/net48/CsTests.dll -noclass $portal
  run PortalPagesTests tests/CsTests/bin/Debug/net48/CsTests.dll -class $portal
  python3 - "$out" <<'PY'
import sys, glob, xml.etree.ElementTree as ET
p = f = 0
for x in glob.glob(sys.argv[1] + '/*.xml'):
    for a in ET.parse(x).getroot().iter('assembly'):
        p += int(a.get('passed', 0)); f += int(a.get('failed', 0))
print(f'{p} passed, {f} failed')
PY
  return $rc
}

case "${1:-build}" in
  build) build ;;
  # One X server for every pass, kept from resetting between them: a pass that began while it reset
  # or started found no display.
  test) build; services; if [ -n "${DISPLAY:-}" ]; then run_tests; else xvfb-run -a -s "-screen 0 1280x1024x24 -noreset" "$0" tests; fi ;;
  tests) run_tests ;;
  start) build; services
         exe="$ROOT/011_Produktassistent/src/bin/Debug/net48/Produktassistent.exe"
         # Under Mono the program keeps its settings and customer data below the working folder;
         # on a first start its portal address points at the support portal stand-in.
         home=.build/produktassistent; mkdir -p "$home/Conga/Produktassistent"; cd "$home"
         [ -f Conga/Produktassistent/Einstellungen.json ] ||
           echo "{\"ApiBaseUrl\":\"http://127.0.0.1:${SUPPORT_PORTAL_PORT:-5080}/support/\"}" > Conga/Produktassistent/Einstellungen.json
         if [ -n "${DISPLAY:-}" ]; then mono "$exe"; else xvfb-run -a mono "$exe"; fi ;;
  *) echo "usage: $0 [build|test|start]"; exit 2 ;;
esac
