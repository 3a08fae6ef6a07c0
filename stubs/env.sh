#!/usr/bin/env bash
# Runs a command (the tests, or ObroLix) in the stand-ins' environment: builds the pty line-signal
# library (ptyline.c) and preloads it, keeps Mono's registry in stubs/bin/registry, maps the
# program's "\" paths (MONO_IOMAP), and puts the msiexec stand-in at /msiexec.exe.
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
mkdir -p "$here/bin/registry" "$here/bin/state"
gcc -shared -fPIC -O2 -o "$here/bin/ptyline.so" "$here/ptyline.c" -ldl
install -m 755 "$here/msiexec.exe" /msiexec.exe
export LD_PRELOAD="$here/bin/ptyline.so" MONO_IOMAP=all
export MONO_REGISTRY_PATH="$here/bin/registry" MODEM_STUB_STATE="$here/bin/state"
exec "$@"
