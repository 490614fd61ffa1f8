#!/bin/bash
# Creates the database NAME from ProRead.sql on the MariaDB server of stubs/servers.sh
# (127.0.0.1:3399), dropping any database of that name first.
# Usage: createdb.sh NAME
set -e
[ -n "$1" ] || { echo "usage: $0 NAME" >&2; exit 2; }
DIR=$(cd "$(dirname "$0")" && pwd)
SQL="mariadb --no-defaults --protocol=TCP -h127.0.0.1 -P3399 -uroot"
$SQL -e "DROP DATABASE IF EXISTS \`$1\`; CREATE DATABASE \`$1\` CHARACTER SET utf8mb4 COLLATE utf8mb4_general_ci"
$SQL "$1" <"$DIR/ProRead.sql"
