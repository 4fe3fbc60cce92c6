#!/usr/bin/env bash
# Builds the program and its tests, then runs each test fixture in a test host of its own under Xvfb and
# Mono: the program keeps its state in module globals for the life of its process, so each fixture starts,
# like the program, from a new process. A test host that has printed its results but is still held open
# a minute later (Mono at times cannot unload the test domain while a serial read of the program's waits)
# is ended; its printed results count. Prints "N passed, N failed" and fails when any test fails.
set -u
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
dotnet build tests/VALRETEC.Tests.vbproj || exit 1
passed=0 failed=0 status=0
for class in ${FIXTURES:-$(grep -ho "^Public Class [A-Za-z0-9]*Tests\b" tests/*.vb | awk '{print $3}')}; do
  log=$(mktemp)
  setsid xvfb-run -a dotnet test tests/VALRETEC.Tests.vbproj --no-build --filter "FullyQualifiedName~VALRETEC.Tests.$class." > "$log" 2>&1 &
  host=$! held=0
  while kill -0 "$host" 2>/dev/null; do
    sleep 5
    if grep -qE "Failed: +[0-9]+, Passed: +[0-9]+" "$log"; then
      held=$((held + 5))
      [ "$held" -lt 60 ] || kill -- -"$host" 2>/dev/null
    fi
  done
  wait "$host"; rc=$?
  cat "$log"
  summary=$(grep -E "Failed: +[0-9]+, Passed: +[0-9]+" "$log" | tail -n 1)
  if [ -z "$summary" ]; then status=1; elif [ "$rc" -ne 0 ] && [ "$held" -lt 60 ]; then status=1; fi
  passed=$((passed + $(sed -E 's/.*Passed: +([0-9]+).*/\1/' <<<"${summary:-Passed: 0}")))
  failed=$((failed + $(sed -E 's/.*Failed: +([0-9]+).*/\1/' <<<"${summary:-Failed: 0}")))
  [ "$failed" -eq 0 ] || status=1
  rm -f "$log"
done
echo "$passed passed, $failed failed"
exit $status
