#!/usr/bin/env bash
# Builds the solution and runs every test project under tests/ with the xunit console runner under Mono, on one Xvfb.
# Prints a closing line "N passed, N failed"; exits non-zero on a failed build or a failed test.
set -uo pipefail
# The progress windows' worker threads (005) call Application.DoEvents, which under Mono reads the X connection beside
# the UI thread; Xlib's input-method code is not safe for that and crashed the run at random: input methods are off.
export MONO_WINFORMS_XIM_STYLE=disabled
# A native crash ends the runner at once, with its managed stack: Mono's crash reporter hung on one until the timeout.
export MONO_DEBUG=no-gdb-backtrace
cd "$(dirname "$0")"
dotnet build AlvoRa.sln -c Debug -nologo -v q || { echo "build failed"; exit 1; }
runner="$(ls "${NUGET_PACKAGES:-$HOME/.nuget/packages}"/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)"
# One X server for the whole run, started once and used once it says it is ready: an xvfb-run per project could meet
# the previous project's server still going down, and that project's tests then found no display.
xready="$(mktemp)"
Xvfb -displayfd 3 -screen 0 1280x1024x24 -nolisten tcp 3>"$xready" 2>/dev/null &
xpid=$!
trap 'kill $xpid 2>/dev/null; wait $xpid 2>/dev/null; rm -f "$xready"' EXIT
for _ in $(seq 300); do [ -s "$xready" ] && break; sleep 0.1; done
[ -s "$xready" ] || { echo "Xvfb did not start"; exit 1; }
export DISPLAY=":$(cat "$xready")"
passed=0; failed=0; status=0
rm -rf tests/results; mkdir -p tests/results
run() { MONO_IOMAP=all timeout 900 mono "$runner" "$dll" -noshadow -noappdomain -xml "tests/results/$name.xml"; }
for proj in $(grep -o 'tests[\\/][^"]*\.[cv][sb]proj' AlvoRa.sln | tr '\\' '/'); do
  name="$(basename "$proj" | sed 's/\.[cv][sb]proj$//')"
  dll="$(dirname "$proj")/bin/Debug/net48/$name.dll"
  run; rc=$?
  # The runner died without results (seen once: a double free in libgdiplus' font code, outside the tests): once more.
  if [ ! -f "tests/results/$name.xml" ]; then echo "$name: the runner died, running it once more"; run; rc=$?; fi
  [ "$rc" -eq 0 ] || status=1
  if [ -f "tests/results/$name.xml" ]; then
    p=$(grep -o 'passed="[0-9]*"' "tests/results/$name.xml" | head -1 | grep -o '[0-9]*')
    f=$(grep -o 'failed="[0-9]*"' "tests/results/$name.xml" | head -1 | grep -o '[0-9]*')
    passed=$((passed + ${p:-0})); failed=$((failed + ${f:-0}))
  else
    status=1
  fi
done
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ] && [ "$status" -eq 0 ]
