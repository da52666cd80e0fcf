#!/bin/bash
# Installs what is missing, builds every part, the stand-ins, the tests and the example, and runs all tests.
cd "$(dirname "$0")/.."
bash scripts/install.sh || exit 1
dotnet build Imprint.sln -nologo -v q || exit 1
dotnet build examples/LibraryExample/LibraryExample.vbproj -nologo -v q || exit 1
export LANG=en_US.UTF-8 MONO_IOMAP=all PATH="$PWD/stubs/xdg-open:$PATH"
RUNNER=$(ls -d ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net472)/xunit.console.exe
log=$(mktemp)
rc=0
for t in tests/JallaTro.Tests/bin/Debug/net48/JallaTro.Tests.dll tests/ImprintTests/bin/Debug/net48/ImprintTests.dll; do
  (cd "$(dirname "$t")" && xvfb-run -a -s "-screen 0 1600x1000x24" mono "$RUNNER" "$(basename "$t")" -noshadow -parallel none) 2>&1 | tee -a "$log" || rc=1
done
total=$(grep -oE "Total: [0-9]+" "$log" | awk '{s+=$2} END {print s+0}')
failed=$(grep -oE "Failed: [0-9]+" "$log" | awk '{s+=$2} END {print s+0}')
errors=$(grep -oE "Errors: [0-9]+" "$log" | awk '{s+=$2} END {print s+0}')
rm -f "$log"
[ "$failed" -gt 0 ] || [ "$errors" -gt 0 ] || [ "$total" -eq 0 ] && rc=1
echo "$((total - failed)) passed, $((failed + errors)) failed"
exit $rc
