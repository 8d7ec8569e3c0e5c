#!/usr/bin/env bash
# Installs MariaDB where it is missing, starts it on 127.0.0.1:3306 with a data folder of its own
# and lower_case_table_names=1, and loads schema.sql into the database named by $1 (default sqt),
# which the user sqt (password sqt) may use.
set -euo pipefail
db=${1:-sqt}
here=$(cd "$(dirname "$0")" && pwd)
data=${SQT_DB_DATA:-/var/tmp/sqt-mariadb}
sock=$data/mysqld.sock
if ! command -v mariadbd >/dev/null; then
  apt-get update -qq && DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mariadb-server >/dev/null
fi
if ! mariadb-admin --socket="$sock" ping >/dev/null 2>&1; then
  if [ ! -d "$data/mysql" ]; then
    mkdir -p "$data" && chown mysql:mysql "$data"
    mariadb-install-db --user=mysql --datadir="$data" --lower-case-table-names=1 >/dev/null
  fi
  setsid mariadbd --user=mysql --datadir="$data" --socket="$sock" --pid-file="$data/mysqld.pid" \
    --bind-address=127.0.0.1 --port=3306 --lower-case-table-names=1 --log-error="$data/error.log" \
    </dev/null >/dev/null 2>&1 &
  for _ in $(seq 60); do mariadb-admin --socket="$sock" ping >/dev/null 2>&1 && break; sleep 1; done
fi
mariadb --socket="$sock" <<SQL
CREATE DATABASE IF NOT EXISTS \`$db\`;
CREATE USER IF NOT EXISTS 'sqt'@'localhost' IDENTIFIED BY 'sqt';
CREATE USER IF NOT EXISTS 'sqt'@'127.0.0.1' IDENTIFIED BY 'sqt';
GRANT ALL ON \`$db\`.* TO 'sqt'@'localhost';
GRANT ALL ON \`$db\`.* TO 'sqt'@'127.0.0.1';
SQL
mariadb --socket="$sock" "$db" < "$here/schema.sql"
