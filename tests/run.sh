#!/usr/bin/env bash
# Builds every project of the solution, then runs the tests under Mono (under Xvfb where there is
# no display) and ends with the line 'N passed, N failed'.
set -uo pipefail
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
# the program writes dates as dd/MM/yyyy and reads them back in the current culture
export LANG=en_GB.UTF-8
dotnet build GALROREN.slnx -nologo -v q || exit 1
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
log=$(mktemp)
if [ -z "${DISPLAY:-}" ]; then x="xvfb-run -a"; else x=""; fi
# a run that hangs (a UI test left a message box open) is ended after ten minutes
$x timeout -k 10 600 mono "$runner" tests/bin/Debug/net48/GALROREN.Tests.dll -noshadow -parallel none 2>&1 | tee "$log"
rc=${PIPESTATUS[0]}
total=$(sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\), Skipped: \([0-9]*\).*/\1 \2 \3 \4/p' "$log" | tail -1)
read -r t e f s <<<"${total:-0 1 0 0}"
echo "$((t - f - s)) passed, $((f + e)) failed, $s skipped"
[ "$rc" -eq 0 ] && [ "$t" -gt 0 ] && [ "$e" -eq 0 ] && [ "$f" -eq 0 ]
