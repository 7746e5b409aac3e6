#!/usr/bin/env bash
# Builds both parts, both CAD stand-ins and the tests, then runs each part's tests under Mono in
# Xvfb, each part with a fresh HOME: an empty registry and no saved settings, as on a new machine.
set -uo pipefail
cd "$(dirname "$0")"
runner=~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe
passed=0 failed=0
for part in 001 002; do
  dotnet build -nologo -v q "tests/$part/PelroNor$part.Tests.vbproj" || exit 1
  home=$(mktemp -d)
  HOME=$home xvfb-run -a mono "$runner" "tests/$part/bin/Debug/net48/PelroNor$part.Tests.dll" -noappdomain -xml "$home/result.xml"
  [ -f "$home/result.xml" ] || { echo "part $part: the test run ended without a result" >&2; exit 1; }
  passed=$((passed + $(grep -o 'passed="[0-9]*"' "$home/result.xml" | head -1 | tr -dc 0-9)))
  failed=$((failed + $(grep -o 'failed="[0-9]*"' "$home/result.xml" | head -1 | tr -dc 0-9)))
done
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ]
