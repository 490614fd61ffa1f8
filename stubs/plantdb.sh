#!/bin/bash
# Creates the stand-ins for the plant databases (sanand, mirabex, telrevex) from plantdb.sql on
# the MariaDB server of servers.sh, dropping them first.
set -e
mariadb --no-defaults --protocol=TCP -h127.0.0.1 -P3399 -uroot <"$(dirname "$0")/plantdb.sql"
