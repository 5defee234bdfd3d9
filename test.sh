#!/usr/bin/env bash
# Builds everything, starts the SQL Server stand-in on 127.0.0.1 for the run, runs the tests under
# Mono inside Xvfb, and ends the stand-in by its process id.
set -eu
cd "$(dirname "$0")"
dotnet build tests/Tests.vbproj -nologo -v q -clp:ErrorsOnly
dotnet build stubs/SqlServer/SqlServer.vbproj -nologo -v q -clp:ErrorsOnly
port=${SQLSERVER_STANDIN_PORT:-14330}
data=$(mktemp -d)
mono stubs/SqlServer/bin/Debug/net48/SqlServer.exe "$port" "$data" &
server=$!
trap 'kill $server; rm -rf "$data"' EXIT
until (echo > "/dev/tcp/127.0.0.1/$port") 2>/dev/null; do kill -0 $server; sleep 0.2; done
runner=${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe
SQLSERVER_STANDIN_PORT=$port xvfb-run -a mono "$runner" tests/bin/Debug/net48/Tests.dll -noshadow
