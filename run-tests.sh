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
# The SQL Server stand-in on a free loopback port (tests read it from SYSALIX_SQL_PORT), stopped at exit.
dotnet build stubs/SqlServer/SqlServer.vbproj -nologo -v q -clp:ErrorsOnly || exit 1
sql_pid=
# The registry tests write to Mono's registry store in a temp folder, removed at exit.
export MONO_REGISTRY_PATH=$(mktemp -d)
trap 'if [ -n "$sql_pid" ]; then kill "$sql_pid" 2>/dev/null; fi; rm -rf "$MONO_REGISTRY_PATH"' EXIT
for attempt in 1 2 3 4 5; do
  export SYSALIX_SQL_PORT=$((20000 + RANDOM % 40000))
  (: </dev/tcp/127.0.0.1/$SYSALIX_SQL_PORT) 2>/dev/null && continue
  mono stubs/SqlServer/bin/Debug/net48/SqlServer.exe "$SYSALIX_SQL_PORT" >/dev/null &
  sql_pid=$!
  while kill -0 "$sql_pid" 2>/dev/null && ! (: </dev/tcp/127.0.0.1/$SYSALIX_SQL_PORT) 2>/dev/null; do sleep 0.2; done
  kill -0 "$sql_pid" 2>/dev/null && break
done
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
