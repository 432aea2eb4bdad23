#!/bin/bash
# Builds the library, the program, the stubs and the tests, then runs every test under Mono and Xvfb.
set -e
cd "$(dirname "$0")"
bash scripts/printer.sh
dotnet build RegelungstechnikEditor.slnx -nologo -v q
PACKAGES="${NUGET_PACKAGES:-$HOME/.nuget/packages}"
LOG=$(mktemp)
set +e
MONO_IOMAP=all timeout 1200 xvfb-run -a mono "$PACKAGES/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
  tests/RegelungstechnikEditor.Tests/bin/Debug/net48/RegelungstechnikEditor.Tests.dll -parallel none | tee "$LOG"
RC=${PIPESTATUS[0]}
set -e
# The runner's summary as the plain closing line "N passed, N failed".
sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\), Skipped: \([0-9]*\).*/\1 \2 \3 \4/p' "$LOG" | tail -1 |
  awk '{ printf "%d passed, %d failed, %d skipped\n", $1 - $2 - $3 - $4, $2 + $3, $4 }'
rm -f "$LOG"
exit $RC
