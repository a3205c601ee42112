#!/usr/bin/env bash
# Builds the example host and runs it under Mono: run.sh PLAN [ELEMENT X Y]
set -euo pipefail
cd "$(dirname "$0")/.."
bash setup.sh
dotnet build example/example.vbproj -nologo -v q >/dev/null
exec mono example/bin/Debug/net48/example.exe "$@"
