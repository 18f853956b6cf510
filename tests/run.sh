#!/usr/bin/env bash
# Builds the program and its tests, runs the tests under Mono and prints "N passed, N failed".
set -u
cd "$(dirname "$0")"
dotnet build Tests.vbproj -nologo -v q -clp:ErrorsOnly || { echo "0 passed, 1 failed"; exit 1; }
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe)
cd bin/Debug
MONO_IOMAP=all LD_PRELOAD="$PWD/libptyfix.so" timeout 1500 mono "$runner" Tests.dll -parallel none -noshadow | tee xunit.log
line=$(grep -o 'Total: [0-9]*, Errors: [0-9]*, Failed: [0-9]*' xunit.log | tail -n 1)
total=$(echo "$line" | sed 's/Total: \([0-9]*\).*/\1/')
errors=$(echo "$line" | sed 's/.*Errors: \([0-9]*\).*/\1/')
failed=$(echo "$line" | sed 's/.*Failed: \([0-9]*\).*/\1/')
[ -n "$total" ] || { echo "0 passed, 1 failed"; exit 1; }
echo "$((total - failed - errors)) passed, $((failed + errors)) failed"
[ "$((failed + errors))" -eq 0 ]
