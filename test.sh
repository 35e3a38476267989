#!/usr/bin/env bash
# Starts the page with its services (start.sh), builds the tests and runs them under Mono with xunit's console runner.
set -e
cd "$(dirname "$0")"
bash start.sh
dotnet build tests/tests.vbproj -nologo -v q
CUPS_SERVER=127.0.0.1:6631 mono "$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')xunit.runner.console/2.9.3/tools/net472/xunit.console.exe" tests/bin/tests.dll
