#!/bin/bash
# Builds everything, starts the stand-in servers and runs the tests under Xvfb with xunit's
# console runner; ends with the line "N passed, N failed".
set -e
REPO=$(cd "$(dirname "$0")" && pwd)
bash "$REPO/build.sh"
bash "$REPO/stubs/servers.sh"
BIN=$REPO/tests/bin/Debug/net48
# The station's regional settings, English (United States), as in start.sh.
export LANG=en_US.UTF-8
cd "$BIN"
set +e
rm -f "$BIN/results.xml"
LD_PRELOAD=$BIN/libwinpath.so xvfb-run -a mono "$HOME/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
    ProRead.Tests.dll -noshadow -xml "$BIN/results.xml" "$@"
rc=$?
python3 - "$BIN/results.xml" <<'PY'
import sys, xml.etree.ElementTree as ET
a = ET.parse(sys.argv[1]).getroot().find("assembly")
print(f"{a.get('passed')} passed, {a.get('failed')} failed, {a.get('skipped')} skipped")
PY
[ $? -eq 0 ] || rc=1
exit $rc
