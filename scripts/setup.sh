#!/usr/bin/env bash
# Installs the Debian packages the build, the program and the tests need (Mono 6.8, WinForms, GDI+, Xvfb, PostgreSQL).
set -euo pipefail
PKGS="mono-devel mono-utils libmono-system-windows-forms4.0-cil libmono-system-management4.0-cil libmono-system-configuration-install4.0-cil libgdiplus xvfb xauth postgresql"
missing=""
for p in $PKGS; do dpkg -s "$p" >/dev/null 2>&1 || missing="$missing $p"; done
if [ -n "$missing" ]; then
  export DEBIAN_FRONTEND=noninteractive
  apt-get update -qq
  apt-get install -y -qq --no-install-recommends $missing >/dev/null
fi
command -v dotnet >/dev/null || { echo "the dotnet SDK is needed" >&2; exit 1; }
