#!/usr/bin/env bash
# Builds the whole solution and runs every test assembly under Mono with the xunit console runner,
# one test class at a time: some tests open windows and read the screen.
# Needs DISPLAY (an X server such as Xvfb) and MONO_IOMAP=all; .ci/run sets both.
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP="${MONO_IOMAP:-all}"
dotnet build GfxGateway.slnx -nologo -v q -clp:ErrorsOnly
runner="$HOME/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
assemblies=$(ls -1 */tests/*/bin/Debug/net48/*.Tests.dll)
log=$(mktemp)
status=0
mono "$runner" $assemblies -parallel none 2>&1 | tee "$log" || status=$?
awk '/Total: [0-9]+, Errors: [0-9]+, Failed: [0-9]+/ {
       gsub(",", ""); for (i = 1; i <= NF; i++) { if ($i == "Total:") t += $(i+1); if ($i == "Errors:") e += $(i+1); if ($i == "Failed:") f += $(i+1); if ($i == "Skipped:") s += $(i+1) } }
     END { printf "tests: %d passed, %d failed, %d skipped\n", t - e - f - s, e + f, s }' "$log"
rm -f "$log"
exit $status
