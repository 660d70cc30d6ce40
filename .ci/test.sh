#!/usr/bin/env bash
# Builds the solution and runs every test: starts a scratch MariaDB on 127.0.0.1:3307, points
# LocalApplicationData at a scratch folder (XDG_DATA_HOME) and lets Mono take the code's backslash paths.
set -e
cd "$(dirname "$0")/.."
export TEST_MYSQL_HOST=127.0.0.1 TEST_MYSQL_PORT=${TEST_MYSQL_PORT:-3307} TEST_MYSQL_USER=root TEST_MYSQL_PASSWORD=root
if ! mysqladmin --protocol=tcp -h127.0.0.1 -P"$TEST_MYSQL_PORT" -uroot -proot ping >/dev/null 2>&1; then
  bash .ci/mariadb-start.sh
  trap 'bash .ci/mariadb-stop.sh' EXIT
fi
export XDG_DATA_HOME=$(mktemp -d /tmp/ixl-appdata.XXXXXX)
export MONO_IOMAP=all LANG=en_US.UTF-8
dotnet build Project.sln -nologo -v q
dotnet test Project.sln --no-build -nologo "$@"
