#!/usr/bin/env bash
# Builds both parts and runs all tests: the library's under Mono, then the site's against the site
# that start.sh serves on http://localhost/ with the SQL Server stand-in.
set -euo pipefail
top=$(cd "$(dirname "$0")" && pwd)
xunit="mono ${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net452/xunit.console.exe"
dotnet build "$top/QualeNex/tests" -nologo -v q
dotnet build "$top/DraneTec/tests" -nologo -v q
# The designers' dialogs among them need a display.
xvfb-run -a $xunit "$top/QualeNex/tests/bin/Debug/net48/QualeNex.Tests.dll"
trap '"$top/start.sh" stop' EXIT
"$top/start.sh"
$xunit "$top/DraneTec/tests/bin/Debug/net48/DraneTec.Tests.dll"
