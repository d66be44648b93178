#!/usr/bin/env bash
# Builds every project of App.sln and runs all the tests under mono, inside a virtual display.
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build App.sln -c Release
runner="$(find "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3" -name xunit.console.exe -path '*net48*' | head -n 1)"
mapfile -t assemblies < <(find tests -path '*/bin/Release/net48/*.Tests.dll' | sort)
log="$(mktemp)"
status=0
xvfb-run -a mono "$runner" "${assemblies[@]}" -parallel none 2>&1 | tee "$log" || status=$?
# The runner's grand total as a plain closing line: total, errors, failed, skipped.
awk '/GRAND TOTAL:/ { print $3 - $4 - $5 - $6 " passed, " $4 + $5 " failed, " $6 " skipped" }' "$log"
rm -f "$log"
exit "$status"
