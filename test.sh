#!/usr/bin/env bash
# Builds the whole solution and runs every test assembly with Mono under Xvfb.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build FenmeRa.sln -nologo -v quiet
packages=$(dotnet nuget locals global-packages --list | sed 's/^global-packages: *//')
# The runner runs from a copy whose config keeps an exception on the finalizer thread from ending
# the run: under Mono a half-built OleDbConnection throws again when it is finalized.
runner=$(mktemp -d)
trap 'rm -rf "$runner"' EXIT
cp -r "$packages/xunit.runner.console/2.9.3/tools/net48/." "$runner"
sed -i 's#<runtime>#<runtime><legacyUnhandledExceptionPolicy enabled="1" />#' "$runner/xunit.console.exe.config"
export MONO_IOMAP=all
mapfile -t assemblies < <(find . -path '*/tests/*' -path '*/bin/Debug/net48/*' -name '*.Tests.dll' | sort)
xvfb-run -a mono "$runner/xunit.console.exe" "${assemblies[@]}" -noshadow
