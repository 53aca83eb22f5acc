#!/usr/bin/env bash
# Stand-in for the Windows desktop: runs the given program under a window manager (Debian's openbox;
# Mono raises a form's Activated only under one), on a new Xvfb display when none is set.
# Use: stubs/desktop.sh mono bin/ADChangeTracker.exe
[ -n "${DISPLAY:-}" ] || exec xvfb-run -a -s "-screen 0 1280x1024x24" "$0" "$@"
ready=$(mktemp -u)
openbox --sm-disable --startup "touch $ready" >/dev/null 2>&1 & wm=$!
# an openbox already running on this display leaves the new one to exit at once
for i in $(seq 50); do [ -e "$ready" ] || ! kill -0 $wm 2>/dev/null && break; sleep 0.1; done
rm -f "$ready"
"$@"; rc=$?
kill $wm 2>/dev/null
exit $rc
