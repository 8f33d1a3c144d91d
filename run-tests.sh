#!/usr/bin/env bash
# Builds the library, the stand-ins in stubs/ and the tests, runs the tests with xunit's console
# runner under Mono and Xvfb, and ends with the line "N passed, N failed".
set -u
cd "$(dirname "$0")"
dotnet build tests/SysaLixCommon.Tests/SysaLixCommon.Tests.vbproj -nologo -v q -clp:ErrorsOnly || exit 1
packages=$(dotnet nuget locals global-packages --list | sed 's/^global-packages: //')
runner="$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
log=$(mktemp)
xvfb-run -a -s "-screen 0 1280x1024x24" \
  mono "$runner" tests/SysaLixCommon.Tests/bin/Debug/net48/SysaLixCommon.Tests.dll -parallel none -noshadow 2>&1 | tee "$log"
totals=$(grep -E "Total: [0-9]+" "$log" | tail -1)
total=$(echo "$totals" | sed -E 's/.*Total: ([0-9]+).*/\1/')
errors=$(echo "$totals" | sed -E 's/.*Errors: ([0-9]+).*/\1/')
failed=$(echo "$totals" | sed -E 's/.*Failed: ([0-9]+).*/\1/')
skipped=$(echo "$totals" | sed -E 's/.*Skipped: ([0-9]+).*/\1/')
rm -f "$log"
[ -n "$totals" ] || { echo "0 passed, 1 failed"; exit 1; }
failed=$((failed + errors))
echo "$((total - failed - skipped)) passed, $failed failed"
[ "$failed" -eq 0 ]
