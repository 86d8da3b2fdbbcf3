#!/usr/bin/env bash
# Part of the indicator stand-in: runs a command (the program, or the test run) with
# ptyioctl.so preloaded, building it with gcc first when it is missing, so that Mono's
# SerialPort can open the pseudo-terminal that indicator.sh makes.
#   stubs/indicator/preload.sh COMMAND [ARG...]
set -eu
here=$(cd "$(dirname "$0")" && pwd)
[ -f "$here/ptyioctl.so" ] || gcc -shared -fPIC -o "$here/ptyioctl.so" "$here/ptyioctl.c" -ldl
export LD_PRELOAD="$here/ptyioctl.so${LD_PRELOAD:+:$LD_PRELOAD}"
exec "$@"
