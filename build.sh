#!/usr/bin/env bash
# Builds every part of Program (Program.sln) and runs the tests under Mono.
# Prints the closing line "N passed, N failed"; exits non-zero when the build or a test fails.
set -u
cd "$(dirname "$0")"
export MONO_IOMAP=all
# the label-scale library stand-ins are native (stubs/SMScaleAPI, stubs/PBusDrv); 001 ships them beside TALVIREN.dll
mkdir -p stubs/SMScaleAPI/bin && gcc -shared -fPIC -o stubs/SMScaleAPI/bin/libSMScaleAPI.so stubs/SMScaleAPI/SMScaleAPI.c -ldl || exit 1
mkdir -p stubs/PBusDrv/bin && gcc -shared -fPIC -o stubs/PBusDrv/bin/libPBusDrv.so stubs/PBusDrv/PBusDrv.c -ldl || exit 1
dotnet build Program.sln -nologo -v q -clp:ErrorsOnly || exit 1
# the SQL Server stand-in (stubs/SqlServerStandIn) serves the SQL Server tests on 127.0.0.1:14330, fresh data each run
sqldata=$(mktemp -d /tmp/sqlstandin.XXXXXX)
mono stubs/SqlServerStandIn/bin/Debug/SqlServerStandIn.exe 14330 "$sqldata" >"$sqldata/standin.log" 2>&1 &
sqlpid=$!
# the market-server stand-in (stubs/MarketServer) serves the discovery test on 127.0.0.1:18080; the test adds its rows
# to the data file MARKET_DATA
export MARKET_DATA="$sqldata/market.db"
mono stubs/MarketServer/bin/Debug/MarketServer.exe 18080 "$MARKET_DATA" >"$sqldata/market.log" 2>&1 &
marketpid=$!
trap 'kill $sqlpid $marketpid 2>/dev/null; rm -rf "$sqldata"' EXIT
for port in 14330 18080; do
  for i in $(seq 50); do (exec 3<>/dev/tcp/127.0.0.1/$port) 2>/dev/null && break; sleep 0.2; done
done
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe)
out=tests/bin/Debug
rm -f "$out/results.xml"
mono "$runner" "$out/Tests.dll" -noshadow -xml "$out/results.xml"
rc=$?
total=$(grep -o 'total="[0-9]*"' "$out/results.xml" | head -1 | grep -o '[0-9]*')
failed=$(grep -o 'failed="[0-9]*"' "$out/results.xml" | head -1 | grep -o '[0-9]*')
errors=$(grep -o 'errors="[0-9]*"' "$out/results.xml" | head -1 | grep -o '[0-9]*')
skipped=$(grep -o 'skipped="[0-9]*"' "$out/results.xml" | head -1 | grep -o '[0-9]*')
echo "$((total - failed - skipped)) passed, $((failed + errors)) failed"
exit $rc
