#!/usr/bin/env bash
# Builds everything and runs all tests: starts the SQL Server stand-in (destination, loaded from
# db/destination.sql) and the text export source (the stand-in in CSV mode behind stubs/odbc.ini),
# runs the xunit tests under mono and Xvfb, then stops both.
set -uo pipefail
top=$(cd "$(dirname "$0")/.." && pwd)
cd "$top" || exit 2
dotnet build stubs/SqlServer -v q -nologo || exit 1
dotnet build tests/BellaRex.Tests -v q -nologo || exit 1

work=$(mktemp -d)
mkdir -p "$work/export"
server=stubs/SqlServer/bin/Debug/net10.0/SqlServer.dll
dotnet "$server" --port 14331 --schema db/destination.sql --db "$work/dest.db" > "$work/dest.log" 2>&1 &
dest=$!
dotnet "$server" --port 14330 --csv "$work/export" > "$work/csv.log" 2>&1 &
csv=$!
trap 'kill $dest $csv 2>/dev/null; rm -rf "$work"' EXIT
for log in dest csv; do
  for _ in $(seq 100); do grep -q "listening" "$work/$log.log" && break; sleep 0.2; done
done

export BELLAREX_DEST="Data Source=127.0.0.1,14331;Initial Catalog=BellaRex;User ID=sa;Password=x"
export BELLAREX_EXPORT="$work/export" ODBCINI="$top/stubs/odbc.ini" MONO_IOMAP=all
runner=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe
xvfb-run -a mono "$runner" tests/BellaRex.Tests/bin/Debug/net48/BellaRex.Tests.dll -parallel none "$@" | tee "$work/out"
rc=${PIPESTATUS[0]}
# The plain closing line: N passed, N failed.
sed -nE 's/.*Total: ([0-9]+), Errors: ([0-9]+), Failed: ([0-9]+), Skipped: ([0-9]+).*/\1 \2 \3 \4/p' "$work/out" | tail -n 1 |
  awk '{print ($1-$2-$3-$4) " passed, " ($2+$3) " failed, " $4 " skipped"}'
exit $rc
