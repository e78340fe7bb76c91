#!/usr/bin/env bash
# Builds every project of Suite.slnxx, then runs the xunit tests under mono and Xvfb.
# Prints a closing line "N passed, N failed"; exits non-zero on any failure.
cd "$(dirname "$0")/.."
dotnet build Suite.slnx -nologo -v q -clp:ErrorsOnly || exit 1
packages=$(dotnet nuget locals global-packages --list | sed 's/^global-packages: //')
# The runner is started from beside the programs, so their files (Machine.ini ...) are found.
bin=bin/RalvinorJALRATO/Bin
cp "$packages"/xunit.runner.console/2.9.3/tools/net472/* $bin/
MONO_IOMAP=all timeout 1800 xvfb-run -a -s "-screen 0 1280x1024x24" mono $bin/xunit.console.exe $bin/Tests.dll -noappdomain -parallel none 2>&1 | tee bin/tests.log
summary=$(grep -E "Total: [0-9]+" bin/tests.log | tail -1)
total=$(sed -E 's/.*Total: ([0-9]+).*/\1/' <<<"$summary")
errors=$(sed -E 's/.*Errors: ([0-9]+).*/\1/' <<<"$summary")
failed=$(sed -E 's/.*Failed: ([0-9]+).*/\1/' <<<"$summary")
skipped=$(sed -E 's/.*Skipped: ([0-9]+).*/\1/' <<<"$summary")
if [ -z "$summary" ]; then echo "0 passed, 1 failed"; exit 1; fi
echo "$((total - errors - failed - skipped)) passed, $((errors + failed)) failed"
[ "$((errors + failed))" -eq 0 ] && [ "$total" -gt 0 ]
