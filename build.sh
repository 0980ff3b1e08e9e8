#!/usr/bin/env bash
# Builds both parts (Photo.sln) and runs every test under Mono; the WinForms tests need a
# display, so they run under xvfb-run. Ends with NUnit's passed and failed counts and fails
# when a test fails.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build Photo.sln -c Release
export MONO_IOMAP=all PATH="$PWD/stubs:$PATH"
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/nunit.consolerunner/3.22.0/tools/nunit3-console.exe"
xvfb-run -a mono "$runner" --inprocess --noresult \
  tests/VbTests/bin/Release/net48/VbTests.dll \
  tests/ModTests/bin/Release/net48/ModTests.dll
