#!/usr/bin/env bash
# Starts the program with its stand-ins: the SQL Server stand-in as the destination (loaded from
# db/destination.sql, resource_path set to a local folder) and the text export source (the
# stand-in in CSV mode over the export folder given, behind the DSN of stubs/odbc.ini).
# Usage: bash stubs/start.sh EXPORT_FOLDER [RESOURCE_FOLDER]
set -euo pipefail
top=$(cd "$(dirname "$0")/.." && pwd)
export_folder=$(cd "${1:?usage: bash stubs/start.sh EXPORT_FOLDER [RESOURCE_FOLDER]}" && pwd)
resources=${2:-$top/resources}
mkdir -p "$resources"
cd "$top"
dotnet build stubs/SqlServer -v q -nologo
dotnet build src/BellaRex.vbproj -v q -nologo

work=$(mktemp -d)
{ cat db/destination.sql; echo "UPDATE Options SET OptionValue = '$resources' WHERE OptionKey = 'resource_path';"; } > "$work/start.sql"
server=stubs/SqlServer/bin/Debug/net10.0/SqlServer.dll
dotnet "$server" --port 14331 --schema "$work/start.sql" --db "$work/dest.db" > "$work/dest.log" 2>&1 &
dest=$!
dotnet "$server" --port 14330 --csv "$export_folder" > "$work/csv.log" 2>&1 &
csv=$!
trap 'kill $dest $csv 2>/dev/null; rm -rf "$work"' EXIT
for log in dest csv; do
  for _ in $(seq 100); do grep -q "listening" "$work/$log.log" && break; sleep 0.2; done
done

export ODBCINI="$top/stubs/odbc.ini" MONO_IOMAP=all
if [ -n "${DISPLAY:-}" ]; then mono src/bin/Debug/net48/BellaRex.exe; else xvfb-run -a mono src/bin/Debug/net48/BellaRex.exe; fi
