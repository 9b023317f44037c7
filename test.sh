#!/usr/bin/env bash
# Builds the program, its stand-ins and the tests, then runs the tests under mono and Xvfb.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build stubs/PdaServer/PdaServer.vbproj -c Release -nologo -v q "-clp:ErrorsOnly;NoSummary"
dotnet build tests/ZenvaVio.Tests.vbproj -c Release -nologo -v q "-clp:ErrorsOnly;NoSummary"
export MONO_IOMAP=all LANG=de_DE.UTF-8
log=$(mktemp)
runner="$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
set +e
xvfb-run -a -n $((100 + RANDOM % 800)) mono "$runner" tests/bin/Release/net48/ZenvaVio.Tests.dll -parallel none -noshadow | tee "$log"
rc=${PIPESTATUS[0]}
set -e
grep -o 'Total: [0-9]*, Errors: [0-9]*, Failed: [0-9]*, Skipped: [0-9]*' "$log" | tail -1 |
  awk -F'[:,] *' '{print "tests: " $2 - $4 - $6 - $8 " passed, " $4 + $6 " failed, " $8 " skipped"}'
exit $rc
