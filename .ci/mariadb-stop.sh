#!/usr/bin/env bash
# Stops the scratch MariaDB started by mariadb-start.sh.
dir=${MARIADB_DIR:-/tmp/ixl-mariadb}
[ -f "$dir/mysql.pid" ] && kill "$(cat "$dir/mysql.pid")" 2>/dev/null
exit 0
