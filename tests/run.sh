#!/usr/bin/env bash
# The test command: lays out a stick with the README's command, starts the update server stand-in on a
# free port of 127.0.0.1 (and Xvfb when no DISPLAY is set), runs every test on a copy of that stick.
#   bash tests/run.sh [part of a test name]
set -e
repo=$(cd "$(dirname "$0")/.." && pwd)
work=$(mktemp -d)
bash "$repo/stick.sh" layout "$work/stick"
dotnet build -c Release -nologo -v q "$repo/tests/StickTests/StickTests.vbproj" | grep -E "error|rror(s)" || true
port=$(python3 -c 'import socket; s = socket.socket(); s.bind(("127.0.0.1", 0)); print(s.getsockname()[1])')
bash "$repo/stubs/update-server.sh" "$work/server" "$port" > "$work/server.log" 2>&1 &
pids=$!
if [ -z "$DISPLAY" ]; then
  export DISPLAY=:$((90 + RANDOM % 100))
  Xvfb "$DISPLAY" -screen 0 1600x1000x24 > /dev/null 2>&1 &
  pids="$pids $!"
  for i in $(seq 50); do xdotool getdisplaygeometry > /dev/null 2>&1 && break; sleep 0.2; done
fi
trap 'kill $pids; rm -rf "$work"' EXIT
for i in $(seq 50); do curl -sf "http://127.0.0.1:$port/installupdate.txt" > /dev/null && break; sleep 0.2; done
mono "$repo/tests/StickTests/bin/Release/net48/StickTests.exe" "$work/stick" "http://127.0.0.1:$port" "$repo" $1
