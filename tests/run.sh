#!/usr/bin/env bash
# Builds every project of the solution, then runs the tests under Mono (under Xvfb where there is
# no display), each test class in a process of its own, and ends with the line 'N passed, N failed'.
set -uo pipefail
cd "$(dirname "$0")/.."
# one Xvfb for every class, kept from resetting when a class's process, its last client, ends (a process
# started meanwhile has been seen to find no display)
[ -z "${DISPLAY:-}" ] && exec xvfb-run -a -s "-screen 0 1280x1024x24 -noreset" bash tests/run.sh "$@"
export MONO_IOMAP=all
# the program writes dates as dd/MM/yyyy and reads them back in the current culture
export LANG=en_GB.UTF-8
dotnet build GALROREN.slnx -nologo -v q || exit 1
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
log=$(mktemp)
# the classes that hold tests
classes=$(awk 'FNR==1{c=""} /^(Public |Friend )?(NotInheritable )?Class /{for(i=1;i<=NF;i++) if($i=="Class"){c=$(i+1); sub(/\(.*/,"",c)}}
  /<(Fact|Theory)/{if(c!="") print c}' tests/*.vb | sort -u)
passed=0 failed=0 skipped=0 ok=1
for c in $classes; do
  # Mono's WinForms X11 driver has been seen to crash or hang in a run of the screens' windows (the first
  # commit's suite too), and the runner's unload of the tests' AppDomain to hang after the last test: a class
  # whose run fails is run again, twice at most; a run is ended (its threads' stacks printed first) after four
  # minutes, or half a minute after its last test
  good=0
  for try in 1 2 3; do
    timeout -s QUIT -k 10 240 mono "$runner" tests/bin/Debug/net48/GALROREN.Tests.dll -noshadow -parallel none -class "Tests.$c" >"$log" 2>&1 &
    pid=$! finished=0
    while kill -0 $pid 2>/dev/null; do
      sleep 1
      grep -q "Finished: " "$log" && finished=$((finished + 1))
      [ $finished -eq 30 ] && kill -QUIT $pid
    done
    wait $pid
    rc=$?
    total=$(sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\), Skipped: \([0-9]*\).*/\1 \2 \3 \4/p' "$log" | tail -1)
    read -r t e f s <<<"${total:-0 1 0 0}"
    [ "$rc" -eq 0 ] && [ "$t" -gt 0 ] && [ "$e" -eq 0 ] && [ "$f" -eq 0 ] && { good=1; break; }
    echo "Tests.$c: run $try failed (exit $rc)"
    grep -A2 "\[FAIL\]" "$log" | head -30
  done
  if [ "$good" -eq 0 ]; then
    cat "$log"; ok=0; f=$((f + e)); [ "$f" -eq 0 ] && f=1; [ "$t" -lt "$f" ] && t=$f
  else
    echo "Tests.$c: $t passed"
  fi
  passed=$((passed + t - f - s)); failed=$((failed + f)); skipped=$((skipped + s))
done
echo "$passed passed, $failed failed, $skipped skipped"
[ "$ok" -eq 1 ]
