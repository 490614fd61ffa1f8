#!/bin/bash
# Stands in for the database servers the program talks to: Debian's MariaDB on loopback plays
# the SQL Server main database and the plant databases, with sqlbridge.py in front of it for the
# T-SQL forms, and opcserver.py plays the machines' OPC XML-DA server (values from
# run/opcvalues.json). Starts them if they are not running and waits until they answer;
# "servers.sh stop" stops them. Data stays in <repo>/run/db (git-ignored).
REPO=$(cd "$(dirname "$0")/.." && pwd)
RUN=$REPO/run
D=$RUN/db

answers() { mariadb --no-defaults --protocol=TCP -h127.0.0.1 -P"$1" -uroot -e 'select 1' >/dev/null 2>&1; }
listens() { (exec 3<>/dev/tcp/127.0.0.1/"$1") 2>/dev/null; }

if [ "$1" = "stop" ]; then
    if [ -f "$RUN/sqlbridge.pid" ]; then
        pid=$(cat "$RUN/sqlbridge.pid")
        if grep -q sqlbridge.py "/proc/$pid/cmdline" 2>/dev/null; then kill "$pid"; fi
        rm -f "$RUN/sqlbridge.pid"
    fi
    if [ -f "$RUN/opcserver.pid" ]; then
        pid=$(cat "$RUN/opcserver.pid")
        if grep -q opcserver.py "/proc/$pid/cmdline" 2>/dev/null; then kill "$pid"; fi
        rm -f "$RUN/opcserver.pid"
    fi
    if [ -S "$D/sock" ]; then
        mariadb-admin --no-defaults --socket="$D/sock" -uroot shutdown
    fi
    for i in $(seq 30); do listens 3399 || listens 3398 || exit 0; sleep 1; done
    exit 1
fi

mkdir -p "$RUN"
if ! listens 3399; then
    if [ ! -d "$D/mysql" ]; then
        mariadb-install-db --no-defaults --datadir="$D" --user=root --auth-root-authentication-method=normal >"$RUN/mariadb-install.log" 2>&1 || { cat "$RUN/mariadb-install.log"; exit 1; }
    fi
    mariadbd --no-defaults --datadir="$D" --socket="$D/sock" --port=3399 --bind-address=127.0.0.1 \
        --user=root --lower-case-table-names=1 --skip-ssl >"$RUN/mariadb.log" 2>&1 &
fi
if ! listens 3398; then
    python3 "$REPO/stubs/sqlbridge.py" >"$RUN/sqlbridge.log" 2>&1 &
    echo $! >"$RUN/sqlbridge.pid"
fi
if ! listens 8087; then
    [ -f "$RUN/opcvalues.json" ] || echo '{}' >"$RUN/opcvalues.json"
    python3 "$REPO/stubs/opcserver.py" --values "$RUN/opcvalues.json" >"$RUN/opcserver.log" 2>&1 &
    echo $! >"$RUN/opcserver.pid"
fi

for i in $(seq 60); do
    if answers 3399 && answers 3398 && listens 8087; then exit 0; fi
    sleep 1
done
echo "servers.sh: MariaDB (3399), the bridge (3398) or the OPC stand-in (8087) does not answer; see $RUN/*.log" >&2
exit 1
