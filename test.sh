#!/usr/bin/env bash
# Builds every part in the solution and runs all test projects under Mono (inside xvfb-run where there is no display).
# Usage: bash test.sh        Prints a closing line "N passed, N failed"; exits non-zero on a build or test failure.
set -u
cd "$(dirname "$0")"
export MONO_IOMAP=all
# The tests write the registry: give them a registry folder of their own (Mono keeps LocalMachine there too),
# so no run leaves values in the machine's /etc/mono/registry.
export MONO_REGISTRY_PATH=$(mktemp -d)
dotnet build Upgrader.slnx -c Release -nologo -v q || { echo "0 passed, 1 failed"; exit 1; }
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
dlls=$(ls tests/*/bin/Release/*.Tests.dll)
x=""; [ -z "${DISPLAY:-}" ] && x="xvfb-run -a"
out=$(mktemp -d)
rc=0
for dll in $dlls; do
  name=$(basename "$dll" .dll)
  timeout 900 $x mono "$runner" "$dll" -xml "$out/$name.xml" -parallel none || rc=1
done
passed=$(cat "$out"/*.xml 2>/dev/null | grep -o '<assembly [^>]*' | grep -o ' passed="[0-9]*"' | grep -o '[0-9]*' | awk '{s+=$1} END {print s+0}')
failed=$(cat "$out"/*.xml 2>/dev/null | grep -o '<assembly [^>]*' | grep -oE ' (failed|errors)="[0-9]*"' | grep -o '[0-9]*' | awk '{s+=$1} END {print s+0}')
[ "$rc" -ne 0 ] && [ "$failed" -eq 0 ] && failed=1
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ] && [ "$rc" -eq 0 ]
