#!/usr/bin/env bash
# Starts the program under Mono (under Xvfb when there is no display), with the serial-port shim and
# the Propellent stand-in from stubs/bin, and the browser stand-in (stubs/browser) on the PATH and as the
# help viewer. Build first with test.sh.
cd "$(dirname "$0")"
export MONO_IOMAP=all
export PATH="$PWD/stubs/browser:$PATH" MONO_HELP_VIEWER="$PWD/stubs/browser/xdg-open"
export LD_PRELOAD="$PWD/stubs/bin/libptyshim.so" LD_LIBRARY_PATH="$PWD/stubs/bin${LD_LIBRARY_PATH:+:$LD_LIBRARY_PATH}"
exe=starter/src/bin/Debug/net48/starter.exe
if [ -n "${DISPLAY:-}" ]; then exec mono "$exe" "$@"; else exec xvfb-run -a -s "-screen 0 1280x1024x24" mono "$exe" "$@"; fi
