#!/usr/bin/env bash
# Builds part 001 and the SQL Server stand-in, starts the stand-in on a fresh data folder and runs the tests against it.
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
run=$(mktemp -d)
dotnet build ../stubs/SqlServer/SqlServer.csproj -c Release -o "$run/standin" -v q -nologo
dotnet build tests/BELNOTECDatabaseUI.Tests.vbproj -c Release -v q -nologo
dotnet build example/BELNOTECDatabaseUI.Example.vbproj -c Release -v q -nologo
dotnet "$run/standin/SqlServer.dll" 0 "$run/data" > "$run/standin.log" 2>&1 &
standin=$!
trap 'kill $standin; rm -rf "$run"' EXIT
for i in $(seq 100); do grep -q "Listening on" "$run/standin.log" && break; sleep 0.2; done
export BELNOTEC_SERVER="127.0.0.1,$(sed -n 's/^Listening on 127.0.0.1:\([0-9]*\).*/\1/p' "$run/standin.log")" BELNOTEC_DATA="$run/data"
# The runner sits beside the tests, so the program's folder (Application.StartupPath) is theirs; settings and temporary folders go to $run.
cp -r "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/." tests/bin/Release/net48/
HOME="$run" TMPDIR="$run" xvfb-run -a mono tests/bin/Release/net48/xunit.console.exe tests/bin/Release/net48/BELNOTECDatabaseUI.Tests.dll
