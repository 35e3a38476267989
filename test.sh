#!/usr/bin/env bash
# Builds the tests and runs them under Mono with xunit's console runner.
set -e
cd "$(dirname "$0")"
dotnet build tests/tests.vbproj -nologo -v q
mono "$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')xunit.runner.console/2.9.3/tools/net472/xunit.console.exe" tests/bin/tests.dll
