#!/bin/bash
# Installs what is missing, builds every part, the stand-ins, the tests and the example, and runs all tests.
cd "$(dirname "$0")/.."
bash scripts/install.sh || exit 1
dotnet build Imprint.sln -nologo -v q || exit 1
dotnet build examples/LibraryExample/LibraryExample.vbproj -nologo -v q || exit 1
export LANG=en_US.UTF-8 MONO_IOMAP=all PATH="$PWD/stubs/xdg-open:$PATH"
RUNNER=$(ls -d ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net472)/xunit.console.exe
log=$(mktemp)
# Each assembly runs in a process group of its own, so stand-ins that its tests started end with it.
# Mono's libgdiplus now and then aborts the process (a native double free); such a run is repeated once.
run() {
  for try in 1 2; do
    (cd "$(dirname "$1")" && exec setsid xvfb-run -a -s "-screen 0 1600x1000x24" mono "$RUNNER" "$(basename "$1")" -noshadow -parallel none) >"$log.part" 2>&1 &
    local pid=$!
    wait $pid
    kill -- -$pid 2>/dev/null
    cat "$log.part"
    grep -q "Total: " "$log.part" && break
    echo "(the test run ended without a summary; running it again)"
  done
  cat "$log.part" >>"$log"
}
run tests/JallaTro.Tests/bin/Debug/net48/JallaTro.Tests.dll
run tests/ImprintTests/bin/Debug/net48/ImprintTests.dll
total=$(grep -oE "Total: [0-9]+" "$log" | awk '{s+=$2} END {print s+0}')
failed=$(grep -oE "Failed: [0-9]+" "$log" | awk '{s+=$2} END {print s+0}')
errors=$(grep -oE "Errors: [0-9]+" "$log" | awk '{s+=$2} END {print s+0}')
runs=$(grep -c "Total: " "$log")
rm -f "$log" "$log.part"
rc=0
[ "$failed" -gt 0 ] || [ "$errors" -gt 0 ] || [ "$runs" -lt 2 ] && rc=1
echo "$((total - failed)) passed, $((failed + errors)) failed"
exit $rc
