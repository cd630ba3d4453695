#!/usr/bin/env bash
# Builds every project (build.proj) and runs all tests under Mono with the xunit console runner.
# Usage: ./build.sh            build and test
#        ./build.sh --no-test  build only
#        ./build.sh -class ModeTests -verbose   the tests of one class (more -class: more classes)
set -uo pipefail
cd "$(dirname "$0")"
# the tests need a display: without one the whole run goes under xvfb-run (one X server for all)
[ "${1:-}" = "--no-test" ] || [ -n "${DISPLAY:-}" ] || exec xvfb-run -a "$PWD/$(basename "$0")" "$@"
flock /tmp/outlookcrm-build.lock dotnet build build.proj -nologo -v:q -p:Configuration=Debug || exit 1
[ "${1:-}" = "--no-test" ] && exit 0

. ./env.sh
# the SQL Server stand-in on PostgreSQL, for the tests that reach the cRM database
stubs/SqlServer/start-postgres.sh >/dev/null || exit 1
(cd stubs/SqlServer && exec mono bin/Debug/net48/SqlServer.exe >/tmp/sqlstandin.log 2>&1) & SQLPID=$!
for i in $(seq 1 120); do (exec 3<>/dev/tcp/127.0.0.1/${SQLSTANDIN_PORT:-14330}) 2>/dev/null && break; sleep 0.5; done
OUT=tests/bin/Debug/net48
# each test class runs in a process of its own (-class NAME picks classes; other arguments go to the runner),
# as a new user: a home of its own, with an empty registry (Mono keeps it there) and log folder. A process
# that Mono itself ends (a native crash) or that outlasts its time limit is run once more.
classes=() args=()
while [ $# -gt 0 ]; do
  if [ "$1" = "-class" ] && [ $# -gt 1 ]; then classes+=("${2#Tests.}"); shift 2; else args+=("$1"); shift; fi
done
[ ${#classes[@]} -gt 0 ] || classes=($(grep -l '<Fact' tests/*.vb | xargs grep -ho '^Public Class [A-Za-z]*' | awk '{print $3}'))
HOMES=$(mktemp -d /tmp/outlookcrm-home.XXXX)
rc=0
for class in "${classes[@]}"; do
  for try in 1 2; do
    export HOME=$HOMES/$class.$try
    mkdir -p "$HOME" && install_languages
    RUN=(timeout -k 30 ${TEST_TIMEOUT:-600} mono "$(cat "$OUT/runner.path")" "$OUT/Tests.dll" -noappdomain -parallel none -class "Tests.$class" -xml "$HOMES/results-$class.xml" ${args[@]+"${args[@]}"})
    "${RUN[@]}"
    code=$?
    [ -f "$HOMES/results-$class.xml" ] && break
    echo "$class: the test process ended without results (exit code $code)"
  done
done
kill $SQLPID 2>/dev/null; stubs/SqlServer/start-postgres.sh stop >/dev/null
# the totals as a line of their own: 'N passed, N failed'
sum() { cat "$HOMES"/results-*.xml 2>/dev/null | grep -o '<assembly [^>]*' | grep -o " $1=\"[0-9]*\"" | grep -o '[0-9]*' | awk '{s+=$1} END {print s+0}'; }
total=$(sum total) failed=$(( $(sum failed) + $(sum errors) )) skipped=$(sum skipped)
missing=$(( ${#classes[@]} - $(ls "$HOMES"/results-*.xml 2>/dev/null | wc -l) ))
echo "$((total - failed - skipped)) passed, $((failed + missing)) failed, $skipped skipped"
[ "$((failed + missing))" -eq 0 ] || rc=1
exit $rc
