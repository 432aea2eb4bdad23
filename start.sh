#!/bin/bash
# Starts the program from the folder that holds its run-time files (the build output).
set -e
cd "$(dirname "$0")"
bash scripts/printer.sh
[ -f RegelungstechnikEditor/src/bin/Debug/net48/RegelungstechnikEditor.exe ] || dotnet build RegelungstechnikEditor.slnx -nologo -v q
cd RegelungstechnikEditor/src/bin/Debug/net48
MONO_IOMAP=all exec mono RegelungstechnikEditor.exe "$@"
