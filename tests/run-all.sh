#!/usr/bin/env bash
# Builds the program and its tests, then runs each test fixture in a test host of its own under Xvfb and
# Mono: the program keeps its state in module globals for the life of its process, so each fixture starts,
# like the program, from a new process. Prints "N passed, N failed" and fails when any test fails.
set -u
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
dotnet build tests/VALRETEC.Tests.vbproj || exit 1
passed=0 failed=0 status=0
for class in $(grep -ho "^Public Class [A-Za-z0-9]*Tests\b" tests/*.vb | awk '{print $3}'); do
  log=$(mktemp)
  xvfb-run -a dotnet test tests/VALRETEC.Tests.vbproj --no-build --filter "FullyQualifiedName~VALRETEC.Tests.$class." 2>&1 | tee "$log"
  [ "${PIPESTATUS[0]}" -eq 0 ] || status=1
  summary=$(grep -E "Failed: +[0-9]+, Passed: +[0-9]+" "$log" | tail -n 1)
  [ -n "$summary" ] || status=1
  passed=$((passed + $(sed -E 's/.*Passed: +([0-9]+).*/\1/' <<<"${summary:-Passed: 0}")))
  failed=$((failed + $(sed -E 's/.*Failed: +([0-9]+).*/\1/' <<<"${summary:-Failed: 0}")))
  rm -f "$log"
done
echo "$passed passed, $failed failed"
exit $status
