#!/usr/bin/env bash
# Builds every part and runs all tests under Mono (windows under Xvfb).
set -euo pipefail
cd "$(dirname "$0")"
dotnet build all.slnx -v q -nologo
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/nunit.consolerunner/3.16.3/tools/nunit3-console.exe"
export MONO_IOMAP=all
set +e
xvfb-run -a mono "$runner" --noresult --noheader $(ls */tests/bin/Debug/net48/*.Tests.dll) | tee /tmp/nunit.out
rc=${PIPESTATUS[0]}
set -e
grep -m1 'Test Count:' /tmp/nunit.out | sed -E 's/.*Passed: ([0-9]+), Failed: ([0-9]+).*/\1 passed, \2 failed/'
exit $rc
