#!/usr/bin/env bash
# Builds PmsUpdater and its tests and runs them under Mono, against the stand-in server of
# stubs/update_server.py on a temporary root that the tests fill. Starts Xvfb when there is no
# DISPLAY. Arguments go to dotnet test.
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
dotnet build "$here/PmsUpdater.Tests/PmsUpdater.Tests.vbproj" -nologo -v q
work=$(mktemp -d)
pids=()
trap 'kill "${pids[@]}" 2>/dev/null || true; rm -rf "$work"' EXIT
if [ -z "${DISPLAY:-}" ]; then
  Xvfb :87 -screen 0 1280x800x24 -nolisten tcp >/dev/null 2>&1 &
  pids+=($!)
  export DISPLAY=:87
  sleep 1
fi
mkdir "$work/root"
python3 "$here/../stubs/update_server.py" 0 "$work/root" > "$work/port" 2> "$work/server.log" &
pids+=($!)
until [ -s "$work/port" ]; do sleep 0.2; done
export PMS_STUB_ROOT="$work/root" MONO_IOMAP=all http_proxy="http://127.0.0.1:$(cat "$work/port")"
dotnet test "$here/PmsUpdater.Tests/PmsUpdater.Tests.vbproj" --no-build "$@"
