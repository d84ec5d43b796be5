#!/bin/bash
# Builds the three programs and their tests, runs every test under Mono in a virtual display and
# ends with the line "N passed, N failed".
cd "$(dirname "$0")"
export MONO_IOMAP=all
passed=0; failed=0; status=0
for t in 001_CSDemo/tests/CSDemo.Tests.csproj 002_Designer/tests/Designer.Tests.vbproj 003_Uninstall/tests/Uninstall.Tests.vbproj; do
    dotnet build "$t" -nologo -v q || { echo "build failed: $t"; status=1; continue; }
done
run() {  # folder, test assembly
    local log; log=$(mktemp)
    (cd "$1" && xvfb-run -a mono xunit.console.exe "$2" -parallel none -noshadow) 2>&1 | grep -v "X locale" | tee "$log"
    local line; line=$(grep "Total:" "$log" | tail -1)
    [ -n "$line" ] || { status=1; failed=$((failed + 1)); return; }
    local total fail err skip
    total=$(echo "$line" | sed 's/.*Total: \([0-9]*\).*/\1/'); fail=$(echo "$line" | sed 's/.*Failed: \([0-9]*\).*/\1/')
    err=$(echo "$line" | sed 's/.*Errors: \([0-9]*\).*/\1/'); skip=$(echo "$line" | sed 's/.*Skipped: \([0-9]*\).*/\1/')
    passed=$((passed + total - fail - skip)); failed=$((failed + fail + err))
}
run 001_CSDemo/tests/bin/Debug/net48 CSDemo.Tests.dll
run 002_Designer/tests/bin/Debug/net48 Designer.Tests.dll
run 003_Uninstall/tests/bin/Debug/net48 Uninstall.Tests.dll
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ] && [ "$status" -eq 0 ]
