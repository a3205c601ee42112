#!/usr/bin/env bash
# Builds the plug-in, its host stand-in, the example host and the tests, then runs the tests under Mono with Xvfb.
# Installs Mono and Xvfb from Debian's packages where they are missing.
set -euo pipefail
cd "$(dirname "$0")"
bash setup.sh
dotnet build tests/tests.vbproj -nologo -v q
dotnet build example/example.vbproj -nologo -v q
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
set +e
xvfb-run -a mono "$runner" tests/bin/Debug/net48/tests.dll -noshadow | tee /tmp/xunit.out
rc=${PIPESTATUS[0]}
set -e
# The runner's summary as a plain closing line.
sed -nE 's/.*Total: ([0-9]+), Errors: ([0-9]+), Failed: ([0-9]+), Skipped: ([0-9]+).*/echo "$((\1-\2-\3-\4)) passed, $((\2+\3)) failed, \4 skipped"/p' /tmp/xunit.out | sh
exit "$rc"
