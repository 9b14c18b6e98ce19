#!/usr/bin/env bash
# Builds the program and its tests, then runs each test class under Mono in a process of its own:
# Start holds the machine's one watchdog mutex until its process ends.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build -nologo -v q ProgramWDTVB.Tests.vbproj
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe"
for class in *Tests.vb; do
    mono "$runner" bin/Debug/net48/ProgramWDTVB.Tests.dll -noshadow -nologo -class "ProgramWDT_VB.Tests.${class%.vb}"
done
