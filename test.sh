#!/usr/bin/env bash
# Builds both parts, their examples and tests, then runs all tests under Mono.
set -euo pipefail
cd "$(dirname "$0")"
for project in 001_pelveNix/example/pelveNix.Example.vbproj 001_pelveNix/tests/pelveNix.Tests.vbproj \
  002_TelerikRadPanelbar/tests/RadPanelbar.Tests.csproj; do
  dotnet build "$project" -nologo -v q
done
packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
mono "$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
  001_pelveNix/tests/bin/Debug/net48/pelveNix.Tests.dll \
  002_TelerikRadPanelbar/tests/bin/Debug/net48/RadPanelbar.Tests.dll
