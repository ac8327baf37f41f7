#!/usr/bin/env bash
# README command (1): installs what a new machine lacks, builds everything and runs the NUnit tests
# under Mono inside xvfb-run. Exits non-zero when the build or a test fails.
set -euo pipefail
cd "$(dirname "$0")/.."
if ! command -v mono >/dev/null || ! command -v xvfb-run >/dev/null || ! command -v xauth >/dev/null; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mono-complete xvfb xauth >/dev/null
fi
dotnet build prjWarrantMultiPage.sln -nologo -v q
packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: *//')
log=$(mktemp)
status=0
timeout 1200 xvfb-run -a -s "-screen 0 1280x1024x24" mono "$packages/nunit.consolerunner/3.22.0/tools/nunit3-console.exe" \
  tests/bin/Debug/net48/Tests.dll --inprocess --noresult 2>&1 | tee "$log" || status=$?
summary=$(grep -o 'Test Count: [0-9]*, Passed: [0-9]*, Failed: [0-9]*' "$log" || true)
rm -f "$log"
[ -n "$summary" ] || { echo "no test summary"; exit 1; }
echo "$summary" | sed -E 's/.*Passed: ([0-9]+), Failed: ([0-9]+)/\1 passed, \2 failed/'
exit "$status"
