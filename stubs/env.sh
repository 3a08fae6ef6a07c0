#!/usr/bin/env bash
# Runs a command (the tests, or ObroLix) in the stand-ins' environment: builds the pty line-signal
# library (ptyline.c) and preloads it, keeps Mono's registry in stubs/bin/registry, maps the
# program's "\" paths (MONO_IOMAP), and puts the msiexec stand-in at /msiexec.exe. Where there is
# no display, it starts Xvfb on the first free one (-displayfd) for the command and stops it after.
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
mkdir -p "$here/bin/registry" "$here/bin/state"
gcc -shared -fPIC -O2 -o "$here/bin/ptyline.so" "$here/ptyline.c" -ldl
install -m 755 "$here/msiexec.exe" /msiexec.exe
if [ -z "${DISPLAY:-}" ]; then
    rm -f "$here/bin/display"
    Xvfb -displayfd 3 -screen 0 1024x768x24 -nolisten tcp 3> "$here/bin/display" 2> "$here/bin/xvfb.log" &
    xvfb=$!
    trap 'kill $xvfb' EXIT
    until [ -s "$here/bin/display" ]; do
        kill -0 $xvfb 2> /dev/null || { cat "$here/bin/xvfb.log" >&2; exit 1; }
        sleep 0.1
    done
    export DISPLAY=:$(cat "$here/bin/display")
fi
export LD_PRELOAD="$here/bin/ptyline.so" MONO_IOMAP=all
export MONO_REGISTRY_PATH="$here/bin/registry" MODEM_STUB_STATE="$here/bin/state"
"$@"
