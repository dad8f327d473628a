#!/usr/bin/env bash
# Builds every part in Clouds.sln, then runs the xunit tests under Mono (WinForms under Xvfb).
set -eo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build Clouds.sln -nologo -clp:ErrorsOnly
cd Tests/bin/Debug/net48
set +e
xvfb-run -a mono ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe Tests.dll -parallel none | tee /tmp/clouds-tests.log
rc=${PIPESTATUS[0]}
total=$(sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\).*/\1 \2 \3/p' /tmp/clouds-tests.log | tail -1)
set -- $total
echo "$(( ${1:-0} - ${2:-0} - ${3:-0} )) passed, $(( ${2:-0} + ${3:-0} )) failed"
exit $rc
