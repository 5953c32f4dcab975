#!/usr/bin/env bash
# Builds everything and runs the tests under Mono in a virtual X display; ends with "N passed, N failed".
set -uo pipefail
cd "$(dirname "$0")/.."
dotnet build VisionMate96SR.slnx -c Release -nologo -v q || exit 1
mkdir -p stubs/bin && gcc -shared -fPIC -o stubs/bin/ptyserial.so stubs/ptyserial.c -ldl || exit 1
PTYSERIAL=$PWD/stubs/bin/ptyserial.so
RUNNER=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
cd tests/bin/Release/net48
LOG=$(mktemp)
MONO_IOMAP=all timeout 3000 xvfb-run -a -s "-screen 0 1280x1024x24" env LD_PRELOAD="$PTYSERIAL" mono "$RUNNER" VisionMate96SR.Tests.dll -parallel none -noappdomain "$@" 2>&1 | tee "$LOG" | grep -vE "^\s+at |X11 Error|^\s+(Error|Request|Resource ID|Serial|Hwnd|Control):" 
SUMMARY=$(grep -E "Total: [0-9]+, Errors: [0-9]+, Failed: [0-9]+" "$LOG" | tail -1)
rm -f "$LOG"
TOTAL=$(echo "$SUMMARY" | sed -E 's/.*Total: ([0-9]+).*/\1/')
ERRORS=$(echo "$SUMMARY" | sed -E 's/.*Errors: ([0-9]+).*/\1/')
FAILED=$(echo "$SUMMARY" | sed -E 's/.*Failed: ([0-9]+).*/\1/')
SKIPPED=$(echo "$SUMMARY" | sed -E 's/.*Skipped: ([0-9]+).*/\1/')
if [ -z "$SUMMARY" ]; then echo "0 passed, 1 failed"; exit 1; fi
FAILED=$((FAILED + ERRORS))
echo "$((TOTAL - FAILED - SKIPPED)) passed, $FAILED failed"
[ "$FAILED" -eq 0 ]
