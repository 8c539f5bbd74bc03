#!/usr/bin/env bash
# Builds PmsUpdater and starts it under Mono from its build output (the install folder), with the
# vendor's hosts played by update_server.py on the sample data of stubs/www. Arguments go to
# the program. Needs a display: DISPLAY, or run it through xvfb-run.
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
dotnet build "$here/../src/PmsUpdater.vbproj" -nologo -v q
dotnet build "$here/Scripting/Scripting.vbproj" -nologo -v q
out="$here/../src/bin/Debug/net48"
cp "$here/Scripting/bin/Debug/net48/Scripting.dll" "$out/"
[ -e "$out/Pmsw_Gst.exe" ] || cp "$here/product/Pmsw_Gst.exe" "$out/"
portfile=$(mktemp)
python3 "$here/update_server.py" 0 "$here/www" > "$portfile" &
server=$!
trap 'kill $server; rm -f "$portfile"' EXIT
until [ -s "$portfile" ]; do sleep 0.2; done
cd "$out"
MONO_IOMAP=all http_proxy="http://127.0.0.1:$(cat "$portfile")" mono PmsUpdater.exe "$@"
