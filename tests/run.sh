#!/usr/bin/env bash
# Builds everything that compiles and runs all the tests under Mono and Xvfb; ends with a line
# "N passed, N failed".
set -euo pipefail
cd "$(dirname "$0")"
dotnet build Tests.vbproj -nologo -v q -c Release
runner="$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
export MONO_IOMAP=all XDG_CONFIG_HOME="$(mktemp -d)" PATH="$PWD/../stubs:$PATH"
export XDG_OPEN_LOG="$XDG_CONFIG_HOME/xdg-open.log"
set +e
timeout 900 xvfb-run -a mono "$runner" bin/Release/net48/Tests.dll -parallel none -noshadow | tee "$XDG_CONFIG_HOME/out.txt"
status=${PIPESTATUS[0]}
set -e
summary=$(grep -E 'Total: [0-9]+' "$XDG_CONFIG_HOME/out.txt" | tail -n 1)
total=$(sed -E 's/.*Total: ([0-9]+).*/\1/' <<<"$summary")
failed=$(sed -E 's/.*Failed: ([0-9]+).*/\1/' <<<"$summary")
errors=$(sed -E 's/.*Errors: ([0-9]+).*/\1/' <<<"$summary")
skipped=$(sed -E 's/.*Skipped: ([0-9]+).*/\1/' <<<"$summary")
echo "$((total - failed - skipped)) passed, $((failed + errors)) failed"
exit "$status"
