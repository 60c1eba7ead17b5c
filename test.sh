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
# The SQL Server stand-in listens on a free loopback port; the tests that need it read the port
# from SQLSERVER_STUB_PORT.
port=$(shuf -i 20000-60000 -n 1)
while (exec 3<>"/dev/tcp/127.0.0.1/$port") 2>/dev/null; do port=$(shuf -i 20000-60000 -n 1); done
mono stubs/SqlServerStub/bin/Debug/net48/SqlServerStub.exe "$port" > "$runner/sqlserver.log" 2>&1 &
server=$!
trap 'kill $server 2>/dev/null; rm -rf "$runner"' EXIT
for _ in $(seq 50); do (exec 3<>"/dev/tcp/127.0.0.1/$port") 2>/dev/null && break; sleep 0.2; done
export SQLSERVER_STUB_PORT=$port
mapfile -t assemblies < <(find . -path '*/tests/*' -path '*/bin/Debug/net48/*' -name '*.Tests.dll' | sort)
xvfb-run -a mono "$runner/xunit.console.exe" "${assemblies[@]}" -noshadow
