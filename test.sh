#!/bin/bash
# Builds the solution and runs every test project under Mono (Xvfb for Windows Forms).
set -e
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build Sage.sln -nologo -v q
RUNNER=$(ls ~/.nuget/packages/nunit.consolerunner/3.16.3/tools/nunit3-console.exe)
# The grid agents' keyboard tests run first: once other assemblies' forms have had the X focus,
# Mono's keyboard no longer reaches their grid (seen under Xvfb with no window manager).
FIRST=tests/Sage.Windows.Forms.AOF.Tests/bin/Debug/Sage.Windows.Forms.AOF.Tests.dll
xvfb-run -a mono "$RUNNER" --inprocess --noheader --result=TestResult.xml $FIRST $(ls tests/*/bin/Debug/*.Tests.dll | grep -v "$FIRST")
