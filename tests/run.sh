#!/usr/bin/env bash
# Builds both parts and runs every test: (re)creates the stand-in databases (starting MariaDB when
# it is not running), then runs the MARC tests and, under Xvfb, the program's tests with Mono.
set -euo pipefail
cd "$(dirname "$0")/.."
bash stubs/setup.sh
dotnet build tests/MARC.Tests/MARC.Tests.csproj -nologo -v q
dotnet build tests/INLISLITE.Tests/INLISLITE.Tests.vbproj -nologo -v q
packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: *//')
runner="$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
export MONO_IOMAP=all
out=$(mktemp)
status=0
mono "$runner" tests/MARC.Tests/bin/Debug/net48/MARC.Tests.dll | tee "$out" || status=1
xvfb-run -a mono "$runner" tests/INLISLITE.Tests/bin/Debug/net48/INLISLITE.Tests.dll | tee -a "$out" || status=1
grep -o 'Total: [0-9]*, Errors: [0-9]*, Failed: [0-9]*, Skipped: [0-9]*' "$out" |
  awk -F'[:,] *' '{t+=$2; e+=$4; f+=$6; s+=$8} END {printf "%d passed, %d failed, %d skipped\n", t-e-f-s, e+f, s}'
exit $status
