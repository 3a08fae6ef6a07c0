#!/usr/bin/env bash
# Starts the ZALDEDOR module stand-in (options as in Modem/Modem.vb, e.g. --busy 555) unless it
# runs already, then ObroLix in the same folder (env.sh gives it Xvfb when there is no display). The stand-in
# keeps running, and a call stays up, while the program is closed and started again.
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
dotnet build "$here/../src" -v q -nologo
dotnet build "$here/Modem" -v q -nologo
cd "$here/../src/bin/Debug/net48"
run() {
    if ! pgrep -f "net48/Modem.exe" > /dev/null; then
        nohup mono "$here/Modem/bin/Debug/net48/Modem.exe" "$@" > modem.log 2>&1 &
        sleep 2
    fi
    mono ObroLix.exe
}
export -f run
export here
bash "$here/env.sh" bash -c 'run "$@"' run "$@"
