#!/usr/bin/env bash
# Builds everything and runs all tests on this machine (setup.sh installs and starts what they
# need), then prints "N passed, N failed" from the test runner's totals.
set -uo pipefail
cd "$(dirname "$0")"
bash setup.sh || exit 1
export DISPLAY=:$(cat .run/display)
dotnet test Subnotatio.slnx 2>&1 | tee .run/test.log
status=${PIPESTATUS[0]}
total() { grep -oE "$1: +[0-9]+" .run/test.log | awk '{ n += $2 } END { print n + 0 }'; }
echo "$(total Passed) passed, $(total Failed) failed"
exit "$status"
