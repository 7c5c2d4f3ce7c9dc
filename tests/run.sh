#!/bin/bash
# Builds the program, the stand-ins and the tests, and runs the tests under Mono inside Xvfb.
set -eo pipefail
cd "$(dirname "$0")/.."
missing=""
for p in mono-complete xvfb xauth x11-utils; do dpkg -s "$p" >/dev/null 2>&1 || missing="$missing $p"; done
if [ -n "$missing" ]; then
  apt-get update && DEBIAN_FRONTEND=noninteractive apt-get install -y $missing
fi
dotnet build tests/ExcelTestVB.Tests.vbproj -nologo -v q -clp:NoSummary
packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
export MONO_IOMAP=all
# The program is made for an Indian host: dates like 14/11/2021 are read day first.
export LANG=en_IN.UTF-8
out=$(mktemp)
xvfb-run -a mono "$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
  tests/bin/Debug/net48/ExcelTestVB.Tests.dll -parallel none -noshadow -noappdomain | tee "$out" || true
sed -nE 's/.*Total: ([0-9]+), Errors: ([0-9]+), Failed: ([0-9]+), Skipped: ([0-9]+).*/\1 \2 \3 \4/p' "$out" | tail -1 |
  { read t e f s; echo "$((t - f - s)) passed, $f failed, $s skipped"; [ "$t" -gt 0 ] && [ "$f" -eq 0 ] && [ "$e" -eq 0 ]; }
