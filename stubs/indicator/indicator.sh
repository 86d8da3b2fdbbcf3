#!/usr/bin/env bash
# Stand-in for the scale indicator (a serial device): socat makes a pseudo-terminal pair, the
# program opens one end (PORT, in Manual port mode) and this script writes frames to the other.
#   indicator.sh PORT [FRAME...]   each FRAME is sent followed by CR LF, INTERVAL seconds apart
#                                  (default 1); with no FRAME, one frame per line of stdin.
# Mono opens a pty as a serial port only with ptyioctl.so preloaded: start the program, or the
# test run, through preload.sh beside this file.
set -eu
port=${1:-/tmp/ttyZR0}
[ $# -gt 0 ] && shift
rm -f "$port" "$port.dev"
socat "pty,raw,echo=0,link=$port" "pty,raw,echo=0,link=$port.dev" &
socat_pid=$!
trap 'kill $socat_pid 2>/dev/null' EXIT
while [ ! -e "$port.dev" ] || [ ! -e "$port" ]; do sleep 0.1; done
echo "indicator on $port" >&2
exec 3>"$port.dev"
if [ $# -gt 0 ]; then
    for frame in "$@"; do printf '%s\r\n' "$frame" >&3; sleep "${INTERVAL:-1}"; done
else
    while IFS= read -r frame; do printf '%s\r\n' "$frame" >&3; done
fi
