#!/usr/bin/env bash
# Starts a scratch MariaDB on 127.0.0.1:${TEST_MYSQL_PORT:-3307} (root / root) for the tests; data in ${MARIADB_DIR:-/tmp/ixl-mariadb}.
set -e
dir=${MARIADB_DIR:-/tmp/ixl-mariadb}
if mysqladmin --protocol=tcp -h127.0.0.1 -P"${TEST_MYSQL_PORT:-3307}" -uroot -proot ping >/dev/null 2>&1; then exit 0; fi
rm -rf "$dir"; mkdir -p "$dir/data"
mariadb-install-db --no-defaults --user=root --datadir="$dir/data" --auth-root-authentication-method=normal >"$dir/install.log" 2>&1
(mariadbd --no-defaults --user=root --datadir="$dir/data" --bind-address=127.0.0.1 --port="${TEST_MYSQL_PORT:-3307}" \
  --socket="$dir/mysql.sock" --pid-file="$dir/mysql.pid" --skip-name-resolve >"$dir/server.log" 2>&1 &)
for i in $(seq 1 60); do
  mysqladmin --no-defaults --socket="$dir/mysql.sock" -uroot ping >/dev/null 2>&1 && break; sleep 0.5
done
mysql --no-defaults --socket="$dir/mysql.sock" -uroot -e "ALTER USER 'root'@'localhost' IDENTIFIED BY 'root'; CREATE USER IF NOT EXISTS 'root'@'127.0.0.1'; ALTER USER 'root'@'127.0.0.1' IDENTIFIED BY 'root'; DELETE FROM mysql.global_priv WHERE User=''; GRANT ALL ON *.* TO 'root'@'127.0.0.1' WITH GRANT OPTION; FLUSH PRIVILEGES;"
