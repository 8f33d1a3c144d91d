#!/usr/bin/env bash
# Builds the library, the stand-ins in stubs/ and the tests, runs the tests with xunit's console
# runner under Mono and Xvfb, and ends with the line "N passed, N failed".
set -u
cd "$(dirname "$0")"
dotnet build tests/SysaLixCommon.Tests/SysaLixCommon.Tests.vbproj -nologo -v q -clp:ErrorsOnly || exit 1
# Stand-ins (stubs/): Mono's shell execute finds "notepad.exe" on PATH, but runs a managed .exe
# found there as "mono notepad.exe", which opens only from the current folder; so stubs/bin, put
# on PATH, holds launchers under the programs' names that run the built stand-ins with mono.
mkdir -p stubs/bin
for stub in Wzzip winword notepad; do
  dotnet build stubs/$stub/$stub.vbproj -nologo -v q -clp:ErrorsOnly || exit 1
  printf '#!/bin/sh\nexec mono "$(dirname "$0")/../%s/bin/Debug/net48/%s.exe" "$@"\n' $stub $stub > stubs/bin/$stub.exe
  chmod +x stubs/bin/$stub.exe
done
export PATH="$PWD/stubs/bin:$PATH"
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
