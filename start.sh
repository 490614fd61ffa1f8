#!/bin/bash
# Starts ProRead as a station would: the stand-in servers (MariaDB, the T-SQL bridge, the OPC
# stand-in), the database proread from the schema when it is not there yet, the plant databases
# likewise, then the program under Mono (under Xvfb with a window manager when no display is set).
set -e
REPO=$(cd "$(dirname "$0")" && pwd)
BIN=$REPO/src/bin/Debug/net48
[ -f "$BIN/libwinpath.so" ] || bash "$REPO/build.sh"
bash "$REPO/stubs/servers.sh"
SQL="mariadb --no-defaults --protocol=TCP -h127.0.0.1 -P3399 -uroot"
$SQL -e "use proread" 2>/dev/null || bash "$REPO/src/Database/createdb.sh" proread
$SQL -e "use sanand" 2>/dev/null || bash "$REPO/stubs/plantdb.sh"
cd "$BIN"
export LD_PRELOAD=$BIN/libwinpath.so
# The station's regional settings, English (United States), as the code's date and time texts expect.
export LANG=en_US.UTF-8
# Under Xvfb a window manager activates the forms (Mono raises Activated only through one).
if [ -z "$DISPLAY" ]; then
    exec xvfb-run -a bash -c 'matchbox-window-manager -use_titlebar yes & exec mono "$0"' "$BIN/ProRead.exe"
fi
exec mono "$BIN/ProRead.exe"
