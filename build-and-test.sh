#!/usr/bin/env bash
# Builds every part and stand-in, then runs every test under Mono and closes with "N passed, N failed".
# GPS Tracker's tests for devices before Windows Mobile 5 run where the kernel reports 2.6 (HOST.md).
set -o pipefail
cd "$(dirname "$0")"
dotnet build GPSTracker.slnx -nologo -v quiet -clp:ErrorsOnly || exit 1
runner="$(dotnet nuget locals global-packages --list | sed 's/^global-packages: //')/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
export MONO_IOMAP=all
passed=0 failed=0
run() {
    out=$("$@" -nologo -noappdomain 2>&1)
    echo "$out"
    read -r total errors fail < <(echo "$out" | sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\).*/\1 \2 \3/p' | tail -1)
    [ -n "$total" ] || { total=0 errors=1 fail=0; }
    passed=$((passed + total - errors - fail)) failed=$((failed + errors + fail))
}
for dll in */tests/bin/Debug/*.Tests.dll; do
    run mono "$runner" "$dll" -notrait "Device=Pocket PC 2003"
done
run setarch "$(uname -m)" --uname-2.6 mono "$runner" 002_GPSTracker/tests/bin/Debug/GPSTracker.Tests.dll -trait "Device=Pocket PC 2003"
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ] && [ "$passed" -gt 0 ]
