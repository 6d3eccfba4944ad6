#!/bin/bash
# Builds the solution and runs every test project under Mono (Xvfb for Windows Forms).
set -e
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build Sage.sln -nologo -v q
RUNNER=$(ls ~/.nuget/packages/nunit.consolerunner/3.16.3/tools/nunit3-console.exe)
xvfb-run -a mono "$RUNNER" --inprocess --noheader --result=TestResult.xml tests/*/bin/Debug/*.Tests.dll
