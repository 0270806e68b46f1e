#!/usr/bin/env bash
# Builds the whole solution and runs the tests under Mono and Xvfb, then prints "N passed, N failed".
# The ODBC tests need the PostgreSQL database that .ci/run sets up.
set -uo pipefail
cd "$(dirname "$0")/.."
dotnet build ConnectorsGUI.slnx -c Release -nologo -v q -clp:ErrorsOnly || exit 1
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe"
results="$(mktemp -d)/results.xml"
MONO_IOMAP=all timeout 900 xvfb-run -a mono --debug "$runner" ConnectorsTests/bin/Release/net48/ConnectorsTests.dll -noColor -xml "$results"
code=$?
count() { grep -o "$1=\"[0-9]*\"" "$results" 2>/dev/null | head -1 | grep -o '[0-9]*' || echo 0; }
passed=$(count passed); failed=$(count failed)
[ "$code" -ne 0 ] && [ "$failed" -eq 0 ] && failed=1
echo "$passed passed, $failed failed"
exit "$code"
