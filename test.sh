#!/usr/bin/env bash
# Builds the site, restarts it on a freshly seeded database and runs the tests against it.
# Prints "N passed, N failed" last and exits with the test run's exit code.
set -uo pipefail
cd "$(dirname "$0")"
dotnet build src/WELNONO.vbproj -c Release -nologo || exit 1
RELOAD_DB=1 ./start.sh || exit 1
log=$(mktemp)
MONO_ENV_OPTIONS=--debug dotnet test tests/WELNONO.Tests/WELNONO.Tests.vbproj -c Release 2>&1 | tee "$log"
rc=${PIPESTATUS[0]}
summary=$(grep -E 'Passed:|Failed:' "$log" | tail -1)
passed=$(grep -oE 'Passed: *[0-9]+' <<<"$summary" | grep -oE '[0-9]+')
failed=$(grep -oE 'Failed: *[0-9]+' <<<"$summary" | grep -oE '[0-9]+')
rm -f "$log"
echo "${passed:-0} passed, ${failed:-0} failed"
exit "$rc"
