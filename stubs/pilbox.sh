#!/usr/bin/env bash
# Starts the PIL-Box and disc drive stand-in (stubs/PilBox.vb) on a pseudo-terminal pair, with the
# Mono config that lets SerialPort open a pty, and prints the port to type into the window.
# Usage: stubs/pilbox.sh IMAGE [COMMAND...]   (IMAGE "" for no disc)
# With a COMMAND (the program) it runs it and stops the stand-in after it; else it waits.
set -e
here=$(cd "$(dirname "$0")" && pwd)
image=$1
shift || true
mkdir -p ~/.mono && cp "$here/mono.config" ~/.mono/config
dir=$(mktemp -d)
trap 'kill $(jobs -p) 2>/dev/null; rm -rf "$dir"' EXIT
trap 'exit 1' INT TERM
socat pty,raw,echo=0,link="$dir/A" pty,raw,echo=0,link="$dir/B" &
while [ ! -e "$dir/B" ]; do sleep 0.1; done
mono "$here/bin/Debug/net48/PilBox.exe" "$dir/B" ${image:+"$image"} > "$dir/ready" &
until [ -s "$dir/ready" ]; do kill -0 $! || exit 1; sleep 0.1; done
echo "$dir/A"
if [ $# -gt 0 ]; then "$@"; else wait; fi
