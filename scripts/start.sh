#!/usr/bin/env bash
# Starts the program: the database and the stand-ins first (later), then UserInterface.exe under Mono.
set -euo pipefail
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
dotnet build 002_UserInterface/src/UserInterface.vbproj -nologo -v q
exe=002_UserInterface/src/bin/Debug/UserInterface.exe
# PostgreSQL with the EFT database and the SQL Server stand-in on 127.0.0.1,1433 (stop: bash scripts/db.sh stop)
bash scripts/db.sh start
# Basemap tile service stand-in on loopback; the basemap address setting in the exe.config points at it.
tile_port=${EFT_TILE_PORT:-8765}
dotnet build stubs/TileServer/TileServer.vbproj -nologo -v q
mono stubs/TileServer/bin/Debug/TileServer.exe "$tile_port" > "${TMPDIR:-/tmp}/eft-tileserver.log" 2>&1 &
tile_pid=$!
trap 'kill "$tile_pid" 2>/dev/null' EXIT
[ -f "$exe.config" ] && sed -i "s#http://[^<\"]*/ArcGIS/rest/services/#http://127.0.0.1:$tile_port/ArcGIS/rest/services/#g" "$exe.config"
# Windows Explorer stand-in for Reports > Finished Reports (explorer.exe on PATH)
dotnet build stubs/Explorer/Explorer.vbproj -nologo -v q
export PATH="$(pwd)/stubs/Explorer:$PATH"
if [ -n "${DISPLAY:-}" ]; then mono "$exe"; else xvfb-run -a mono "$exe"; fi
