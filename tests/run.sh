#!/usr/bin/env bash
# Builds the solution and runs the tests under Mono (on Xvfb when no display is set).
# Ends with the line "N passed, N failed"; exits non-zero on a build or test failure.
set -o pipefail
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
dotnet build swCADFunc.sln -c Debug -v q -nologo || exit 1
runner="$HOME/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
log=$(mktemp)
cmd=(mono "$runner" bin/Debug/swCADFunc.Tests.dll -parallel none -noshadow -noappdomain "$@")
if [ -z "$DISPLAY" ]; then cmd=(xvfb-run -a -s "-screen 0 1280x1024x24" "${cmd[@]}"); fi
"${cmd[@]}" 2>&1 | tee "$log"
rc=$?
line=$(grep -E "Total: [0-9]+" "$log" | tail -1)
total=$(sed -E 's/.*Total: ([0-9]+).*/\1/' <<<"$line"); failed=$(sed -E 's/.*Failed: ([0-9]+).*/\1/' <<<"$line")
errors=$(sed -E 's/.*Errors: ([0-9]+).*/\1/' <<<"$line"); skipped=$(sed -E 's/.*Skipped: ([0-9]+).*/\1/' <<<"$line")
rm -f "$log"
[ -z "$line" ] && { echo "0 passed, 1 failed"; exit 1; }
echo "$((total - failed - skipped)) passed, $((failed + errors)) failed"
[ "$rc" -eq 0 ] && [ "$failed" -eq 0 ] && [ "$errors" -eq 0 ]
