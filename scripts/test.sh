#!/usr/bin/env bash
# Builds the whole solution and runs every test project under Mono; prints "N passed, N failed".
set -uo pipefail
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
dotnet build EFT.sln -nologo -v q 2>&1 | grep -E "error|rror\(s\)" | sort -u
[ "${PIPESTATUS[0]}" -eq 0 ] || { echo "build failed"; echo "0 passed, 1 failed"; exit 1; }
# The database and the SQL Server stand-in for the tests, stopped at the end
bash scripts/db.sh start || { echo "database start failed"; echo "0 passed, 1 failed"; exit 1; }
trap 'bash scripts/db.sh stop' EXIT
log=$(mktemp)
xvfb-run -a dotnet test EFT.sln --no-build -nologo -m:1 2>&1 | tee "$log"
rc=${PIPESTATUS[0]}
passed=$(grep -oE "Passed: +[0-9]+" "$log" | awk '{s+=$2} END {print s+0}')
failed=$(grep -oE "Failed: +[0-9]+" "$log" | awk '{s+=$2} END {print s+0}')
echo "$passed passed, $failed failed"
[ "$rc" -eq 0 ] && [ "$failed" -eq 0 ] && [ "$passed" -gt 0 ]
