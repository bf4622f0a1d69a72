#!/usr/bin/env bash
# The test command (README, .ci/run): builds Jallavik.slnx once, then runs its test projects without
# rebuilding, one after another, each with its test classes one at a time (under Mono 6.8 a test host
# crashes now and then when they start side by side). A test host still crashes now and then as it exits;
# a project whose host crashed with no failed test is run once more.
set -uo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build Jallavik.slnx -nologo -v quiet || exit 1
failed=0
for proj in $(grep -o 'tests/[^"]*\.[cv][sb]proj' Jallavik.slnx); do
  for attempt in 1 2; do
    out=$(dotnet test "$proj" --no-build -nologo -- xUnit.ParallelizeTestCollections=false 2>&1); rc=$?
    [ $rc -eq 0 ] && break
    if grep -q "Test host process crashed" <<<"$out" && ! grep -qE "^\s+Failed " <<<"$out"; then
      echo "test host crashed, once more: $proj"
    else
      break
    fi
  done
  if [ $rc -eq 0 ]; then grep -E "^(Passed|Failed)!" <<<"$out"; else echo "$out"; failed=1; fi
done
exit $failed
