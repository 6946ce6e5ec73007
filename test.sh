#!/bin/bash
# Builds the solution and runs every test project under Mono; ends with "N passed, N failed".
set -u
cd "$(dirname "$0")"
export MONO_IOMAP=all
[ -x tools/start-db.sh ] && tools/start-db.sh
dotnet build Elmerio.slnx -nologo -v q -clp:ErrorsOnly || { echo "0 passed, 1 failed"; exit 1; }
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
passed=0; failed=0; rc=0
mkdir -p TestResults
for proj in $(grep -o 'Path="[^"]*/tests/[^"]*\.Tests\.[a-z]*proj"' Elmerio.slnx | cut -d'"' -f2); do
  dll="$(dirname "$proj")/bin/Debug/$(basename "${proj%.*}").dll"
  name=$(basename "$dll" .dll)
  echo "== $name"; rm -f "TestResults/$name.xml"
  timeout 1200 xvfb-run -a mono "$runner" "$dll" -noshadow -parallel none -xml "TestResults/$name.xml" || rc=1
  p=$(grep -o 'passed="[0-9]*"' "TestResults/$name.xml" | head -1 | grep -o '[0-9]*')
  f=$(grep -o 'failed="[0-9]*"' "TestResults/$name.xml" | head -1 | grep -o '[0-9]*')
  [ -n "$p" ] || { p=0; f=1; }
  passed=$((passed + p)); failed=$((failed + ${f:-0}))
done
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ] && [ "$rc" -eq 0 ]
