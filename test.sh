#!/usr/bin/env bash
# Builds the whole solution and runs every test assembly under Mono (forms under Xvfb).
# Ends with a plain line "N passed, N failed".
set -u
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build KtimaDGM.sln -c Debug -nologo -v q || { echo "0 passed, 1 failed"; exit 1; }
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
passed=0; failed=0; status=0
# The tests get a HOME of their own: Mono keeps the registry (ElmeRo's tests write it) in $HOME/.mono/registry.
testhome=$(mktemp -d)
for asm in tests/KtimaDGM.Tests/bin/Debug/net48/KtimaDGM.Tests.dll tests/Sydevex.VbTests/bin/Debug/net48/Sydevex.VbTests.dll; do
  xml=$(mktemp)
  HOME="$testhome" timeout 1200 xvfb-run -a mono "$runner" "$asm" -parallel none -noappdomain -xml "$xml" || status=1
  t=$(grep -o 'total="[0-9]*"' "$xml" | head -1 | grep -o '[0-9]*'); f=$(grep -o 'failed="[0-9]*"' "$xml" | head -1 | grep -o '[0-9]*')
  s=$(grep -o 'skipped="[0-9]*"' "$xml" | head -1 | grep -o '[0-9]*'); e=$(grep -o 'errors="[0-9]*"' "$xml" | head -1 | grep -o '[0-9]*')
  [ -z "$t" ] && { failed=$((failed + 1)); status=1; continue; }
  passed=$((passed + t - ${f:-0} - ${s:-0})); failed=$((failed + ${f:-0} + ${e:-0}))
  rm -f "$xml"
done
rm -rf "$testhome"
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ] && exit $status || exit 1
