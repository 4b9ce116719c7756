#!/usr/bin/env bash
# Starts the program: the database and the stand-ins first (later), then UserInterface.exe under Mono.
set -euo pipefail
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
dotnet build 002_UserInterface/src/UserInterface.vbproj -nologo -v q
exe=002_UserInterface/src/bin/Debug/UserInterface.exe
# --- issue 3: PostgreSQL with the EFT database and the SQL Server stand-in on 127.0.0.1,1433 (stop: bash scripts/db.sh stop)
bash scripts/db.sh start
# --- end issue 3
if [ -n "${DISPLAY:-}" ]; then mono "$exe"; else xvfb-run -a mono "$exe"; fi
