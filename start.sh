#!/usr/bin/env bash
# start.sh <program.exe, relative to the root> [arguments]: builds, starts the servers, runs the program under Mono
# in the caller's folder or $KASSE_WORKDIR (in Xvfb with a window manager and a system tray when no display is set) and stops the servers after.
source "$(dirname "$0")/tools/setup.sh" || exit 1
"$ROOT/tools/servers.sh" start || exit 1
[ -z "$DISPLAY" ] && start_x wm
trap '"$ROOT/tools/servers.sh" stop; [ -n "$XVFB_PID" ] && kill $XVFB_PID' EXIT
prog=$(readlink -f "$ROOT/$1"); shift
cd "${KASSE_WORKDIR:-$CALLER_PWD}"
mono "$prog" "$@"
