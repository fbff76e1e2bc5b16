#!/bin/bash
# Builds both parts, the example and the macro host, and runs all tests.
set -e
cd "$(dirname "$0")"
dotnet build 001_part/example
dotnet test 001_part/tests
dotnet build 002_MacroProject20080116/tests
xvfb-run -a mono "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
  002_MacroProject20080116/tests/bin/Debug/net48/MacroTests.dll
