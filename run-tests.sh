#!/usr/bin/env bash
# Builds the whole suite (SETools.sln) and runs every test assembly under Mono with xunit's
# console runner. Prints a closing line "N passed, N failed"; exits non-zero on a failure.
# The tests keep off the user's settings: the config home (ApplicationData under Mono) is a
# temporary folder for the run.
set -u
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build SETools.sln -nologo -v q -clp:ErrorsOnly || { echo "0 passed, 1 failed"; exit 1; }
export XDG_CONFIG_HOME=$(mktemp -d)
trap 'rm -rf "$XDG_CONFIG_HOME"' EXIT
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe)
total=0; failed=0; status=0
for dll in tests/*/bin/Debug/*.Tests.dll; do
  log=$(mktemp)
  timeout 900 mono "$runner" "$dll" -noshadow -parallel none 2>&1 | tee "$log"
  [ "${PIPESTATUS[0]}" -eq 0 ] || status=1
  line=$(grep -E "Total: [0-9]+" "$log" | tail -1)
  t=$(sed -E 's/.*Total: ([0-9]+).*/\1/' <<<"$line"); f=$(sed -E 's/.*Failed: ([0-9]+).*/\1/' <<<"$line")
  e=$(sed -E 's/.*Errors: ([0-9]+).*/\1/' <<<"$line")
  [ -n "$line" ] || { t=0; f=1; e=0; }
  total=$((total + t)); failed=$((failed + f + e))
  rm -f "$log"
done
echo "$((total - failed)) passed, $failed failed"
[ "$failed" -eq 0 ] && exit $status || exit 1
