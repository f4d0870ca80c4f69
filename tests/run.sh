#!/usr/bin/env bash
# Builds the program and its tests, starts the stand-ins, runs every test under Mono on a display
# (the current DISPLAY, else Xvfb) and ends with the line "N passed, N failed".
set -euo pipefail
cd "$(dirname "$0")/.."
root=$PWD   # the traps run after the cd into the test output folder below
dotnet build tests/ZenlaRia.Tests.vbproj -c Release -nologo -v q
bash stubs/standins.sh start
trap 'bash "$root/stubs/standins.sh" stop >/dev/null 2>&1 || true' EXIT
if [ -z "${DISPLAY:-}" ]; then
  Xvfb :97 -screen 0 1280x1024x24 >/dev/null 2>&1 &
  xvfb=$!
  trap 'kill $xvfb 2>/dev/null; bash "$root/stubs/standins.sh" stop >/dev/null 2>&1 || true' EXIT
  export DISPLAY=:97
  sleep 1
fi
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
# The program's user settings (My.Settings) start fresh in this run's own folder: the user.config
# under the shared HOME is written by every run at once and gets truncated.
export XDG_DATA_HOME="${ZR_RUN:-/tmp/zenlaria-run}/settings"
rm -rf "$XDG_DATA_HOME"
export FONTCONFIG_FILE="$root/fonts.conf"
# Mono's file dialogs open on the desktop folder and stop on an error box where it is missing.
mkdir -p "$HOME/Desktop"
out=$(mktemp)
cd tests/bin/Release/net48
status=0
MONO_IOMAP=all mono "$runner" ZenlaRia.Tests.dll -noshadow 2>&1 | tee "$out" || status=$?
total=$(grep -oP 'Total: \K[0-9]+' "$out" | tail -1)
failed=$(grep -oP 'Failed: \K[0-9]+' "$out" | tail -1)
errors=$(grep -oP 'Errors: \K[0-9]+' "$out" | tail -1)
skipped=$(grep -oP 'Skipped: \K[0-9]+' "$out" | tail -1)
total=${total:-0}; failed=$(( ${failed:-0} + ${errors:-0} )); skipped=${skipped:-0}
[ "$total" -gt 0 ] || failed=$(( failed + 1 ))
echo "$(( total - failed - skipped )) passed, $failed failed"
[ "$status" -eq 0 ] && [ "$failed" -eq 0 ]
