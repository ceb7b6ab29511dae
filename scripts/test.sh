#!/usr/bin/env bash
# Builds everything and runs the tests: the host is started on 127.0.0.1 for the tests that
# request pages, and stopped at the end.
set -uo pipefail
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
bash scripts/setup.sh || exit 1
bash scripts/site.sh || exit 1
PORT=${PORT:-8080}
mono build/bin/DnnHost/DnnHost.exe stubs/DnnHost/site "$PORT" > build/host.log 2>&1 &
HOST=$!
trap 'kill -9 $HOST 2>/dev/null' EXIT
# The first page request runs the host's install step (each module's UpgradeModule).
for i in $(seq 1 60); do curl -s -o /dev/null "http://127.0.0.1:$PORT/Default.aspx" && break; sleep 1; done
export SITE_URL="http://127.0.0.1:$PORT"
RUNNER=~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe
status=0; passed=0; failed=0
for dll in build/bin/GaldeNoModules.Tests/GaldeNoModules.Tests.dll build/bin/psSiteSearch.Tests/psSiteSearch.Tests.dll; do
  [ -f "$dll" ] || continue
  out=$(mono "$RUNNER" "$dll" -parallel none -noshadow 2>&1); rc=$?
  echo "$out"
  [ $rc -eq 0 ] || status=1
  line=$(echo "$out" | grep -E 'Total: [0-9]+' | tail -1)
  t=$(echo "$line" | sed -E 's/.*Total: ([0-9]+).*/\1/'); f=$(echo "$line" | sed -E 's/.*Failed: ([0-9]+).*/\1/')
  e=$(echo "$line" | sed -E 's/.*Errors: ([0-9]+).*/\1/'); s=$(echo "$line" | sed -E 's/.*Skipped: ([0-9]+).*/\1/')
  passed=$((passed + ${t:-0} - ${f:-0} - ${s:-0})); failed=$((failed + ${f:-0} + ${e:-0}))
done
echo "$passed passed, $failed failed"
[ $passed -gt 0 ] || status=1
exit $status
