#!/usr/bin/env bash
# Builds both programs, the stand-in and the tests, then runs every test under Xvfb.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build Tests.vbproj -nologo -v q -clp:ErrorsOnly
packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
export MONO_IOMAP=all
# Mono's file dialog needs $HOME/Desktop where the folder it last used is gone (or there is none).
mkdir -p "$HOME/Desktop"
status=0
xvfb-run -a -s "-screen 0 1024x768x24" mono "$packages/nunit.consolerunner/3.22.0/tools/nunit3-console.exe" \
  bin/Debug/net48/Tests.exe --inprocess --noresult | tee /tmp/nunit-$$.out || status=$?
sed -n 's/^ *Test Count: [0-9]*, Passed: \([0-9]*\), Failed: \([0-9]*\).*/\1 passed, \2 failed/p' /tmp/nunit-$$.out
rm -f /tmp/nunit-$$.out
exit $status
