#!/usr/bin/env bash
# Builds every project (build.proj) and runs all tests under Mono with the xunit console runner.
# Usage: ./build.sh            build and test
#        ./build.sh --no-test  build only
set -uo pipefail
cd "$(dirname "$0")"
flock /tmp/outlookcrm-build.lock dotnet build build.proj -nologo -v:q -p:Configuration=Debug || exit 1
[ "${1:-}" = "--no-test" ] && exit 0

. ./env.sh
install_languages
# the tests start as a new user: a home of their own, with an empty registry (Mono keeps it there)
export HOME=$(mktemp -d /tmp/outlookcrm-home.XXXX)
# the SQL Server stand-in on PostgreSQL, for the tests that reach the cRM database
stubs/SqlServer/start-postgres.sh >/dev/null || exit 1
(cd stubs/SqlServer && exec mono bin/Debug/net48/SqlServer.exe >/tmp/sqlstandin.log 2>&1) & SQLPID=$!
for i in $(seq 1 120); do (exec 3<>/dev/tcp/127.0.0.1/${SQLSTANDIN_PORT:-14330}) 2>/dev/null && break; sleep 0.5; done
OUT=tests/bin/Debug/net48
RUN=(mono "$(cat "$OUT/runner.path")" "$OUT/Tests.dll" -noappdomain -parallel none -xml "$OUT/results.xml" "$@")
rm -f "$OUT/results.xml"
if [ -n "${DISPLAY:-}" ]; then "${RUN[@]}"; else xvfb-run -a "${RUN[@]}"; fi
rc=$?
kill $SQLPID 2>/dev/null; stubs/SqlServer/start-postgres.sh stop >/dev/null
# the totals as a line of their own: 'N passed, N failed'
if [ -f "$OUT/results.xml" ]; then
  total=$(grep -o '<assembly [^>]*' "$OUT/results.xml" | grep -o ' total="[0-9]*"' | grep -o '[0-9]*')
  failed=$(grep -o '<assembly [^>]*' "$OUT/results.xml" | grep -o ' failed="[0-9]*"' | grep -o '[0-9]*')
  skipped=$(grep -o '<assembly [^>]*' "$OUT/results.xml" | grep -o ' skipped="[0-9]*"' | grep -o '[0-9]*')
  errors=$(grep -o '<assembly [^>]*' "$OUT/results.xml" | grep -o ' errors="[0-9]*"' | grep -o '[0-9]*')
  echo "$((total - failed - skipped)) passed, $((failed + errors)) failed, $skipped skipped"
  [ "$((failed + errors))" -eq 0 ] || rc=1
else
  echo "0 passed, 1 failed"; rc=1
fi
exit $rc
