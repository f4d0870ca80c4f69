#!/usr/bin/env bash
# Starts ZenlaRia with its stand-ins on a display (the current DISPLAY, else Xvfb :99).
set -euo pipefail
cd "$(dirname "$0")"
root=$PWD   # the traps run after the cd into the program's folder below
dotnet build src/ZenlaRia.vbproj -c Release -nologo -v q
bash stubs/standins.sh start
trap 'bash "$root/stubs/standins.sh" stop >/dev/null 2>&1 || true' EXIT
if [ -z "${DISPLAY:-}" ]; then
  Xvfb :99 -screen 0 1280x1024x24 >/dev/null 2>&1 &
  trap 'kill '$!' 2>/dev/null; bash "$root/stubs/standins.sh" stop >/dev/null 2>&1 || true' EXIT
  export DISPLAY=:99
  sleep 1
fi
export FONTCONFIG_FILE="$root/fonts.conf"
cd src/bin/Release/net48
MONO_IOMAP=all mono ZenlaRia.exe "$@"
