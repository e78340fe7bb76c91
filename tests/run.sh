#!/usr/bin/env bash
# Builds every project of Suite.slnx, then runs the xunit tests under mono and Xvfb, each test in
# a runner of its own (the programs' windows and MachineSPC do not carry over between tests).
# mono's WinForms now and then stops a window with an error box under Xvfb; a test that fails so
# is run once more.
# Prints a closing line "N passed, N failed"; exits non-zero on any failure.
cd "$(dirname "$0")/.."
dotnet build Suite.slnx -nologo -v q -clp:ErrorsOnly || exit 1
packages=$(dotnet nuget locals global-packages --list | sed 's/^global-packages: //')
# The runner is started from beside the programs, so their files (Machine.ini ...) are found.
bin=bin/RalvinorJALRATO/Bin
cp "$packages"/xunit.runner.console/2.9.3/tools/net472/* $bin/
cp "$packages"/xunit.runner.console/2.9.3/tools/net472/* bin/Ralvinor3RD/Bin/
# The EDF machine starts its camera program from beside the running exe.
cp bin/MachineSPC/USBCamera.exe* $bin/
: > bin/tests.log
passed=0; failed=0
# ValraBex.exe, MachineSPC, pf3D (Tests.dll), then the 3RD program (Tests3RD.dll beside ValraBex3RD.exe)
for test in $(awk '/^Public Class/{c=$3} /<Fact>/{f=1;next} f&&/Public Sub/{m=$3; sub(/\(.*/,"",m); print "Tests."c"."m; f=0}' tests/*.vb) \
            $(awk '/^Public Class/{c=$3} /<Fact>/{f=1;next} f&&/Public Sub/{m=$3; sub(/\(.*/,"",m); print "Tests3RD."c"."m; f=0}' tests/3RD/*.vb); do
  case $test in Tests3RD.*) bin=bin/Ralvinor3RD/Bin; dll=Tests3RD.dll ;; *) bin=bin/RalvinorJALRATO/Bin; dll=Tests.dll ;; esac
  for try in 1 2; do
    # Window places that a dialog closed before its first paint stored would shrink the next one
    rm -f bin/RalvinorJALRATO/Work/Form.ini bin/Ralvinor3RD/Work/Form.ini
    PATH="$PWD/$bin:$PATH" MONO_IOMAP=all timeout 300 xvfb-run -a -s "-screen 0 1280x1024x24" mono $bin/xunit.console.exe $bin/$dll -noappdomain -parallel none -method "$test" > bin/test.log 2>&1
    cat bin/test.log >> bin/tests.log
    pkill -f 'MachineSPC.exe|USBCamera.exe|Explorer.exe|xdg-open' 2>/dev/null
    grep -qE "Total: 1, Errors: 0, Failed: 0, Skipped: 0" bin/test.log && break
  done
  if grep -qE "Total: 1, Errors: 0, Failed: 0, Skipped: 0" bin/test.log; then
    passed=$((passed + 1)); echo "passed: $test"
  else
    failed=$((failed + 1)); echo "FAILED: $test"; grep -v "^\s*at (wrapper" bin/test.log | tail -20
  fi
done
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ] && [ "$passed" -gt 0 ]
