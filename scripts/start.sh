#!/usr/bin/env bash
# Starts the program: the database and the stand-ins first (later), then UserInterface.exe under Mono.
set -euo pipefail
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
dotnet build 002_UserInterface/src/UserInterface.vbproj -nologo -v q
exe=002_UserInterface/src/bin/Debug/UserInterface.exe
if [ -n "${DISPLAY:-}" ]; then mono "$exe"; else xvfb-run -a mono "$exe"; fi
