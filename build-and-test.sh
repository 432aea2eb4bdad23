#!/bin/bash
# Builds the library, the program, the stubs and the tests, then runs every test under Mono and Xvfb.
set -e
cd "$(dirname "$0")"
bash scripts/printer.sh
dotnet build RegelungstechnikEditor.slnx -nologo -v q
PACKAGES="${NUGET_PACKAGES:-$HOME/.nuget/packages}"
MONO_IOMAP=all xvfb-run -a mono "$PACKAGES/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
  tests/RegelungstechnikEditor.Tests/bin/Debug/net48/RegelungstechnikEditor.Tests.dll -parallel none
