#!/usr/bin/env bash
# Builds the whole solution and runs every test assembly with Mono under Xvfb.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build FenmeRa.sln -nologo -v quiet
packages=$(dotnet nuget locals global-packages --list | sed 's/^global-packages: *//')
runner="$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
export MONO_IOMAP=all
xvfb-run -a mono "$runner" */tests/bin/Debug/net48/*.Tests.dll -noshadow
