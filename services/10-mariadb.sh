#!/usr/bin/env bash
# Starts MariaDB on 127.0.0.1 with a data directory of its own under .build/mariadb, creates the
# suite's database and user (services/services.env) and returns once it answers. Returns at once
# when it already answers.
set -euo pipefail
cd "$(dirname "$0")/.."
while IFS='=' read -r key value; do
  [[ "$key" =~ ^[A-Z_]+$ ]] && [ -z "${!key:-}" ] && export "$key=$value"
done < services/services.env
dir="$PWD/.build/mariadb"
answers() { mariadb-admin --host=127.0.0.1 --port="$MARIADB_PORT" --user="$MARIADB_USER" \
  --password="$MARIADB_PASSWORD" --connect-timeout=2 ping >/dev/null 2>&1; }
ping() { mariadb-admin --socket="$dir/mariadb.sock" --user="$(id -un)" ping >/dev/null 2>&1; }
answers && exit 0
mkdir -p "$dir"
opts=(--no-defaults --datadir="$dir/data" --lower-case-table-names=1 --user="$(id -un)")
if [ ! -d "$dir/data/mysql" ]; then
  mariadb-install-db "${opts[@]}" --skip-test-db >"$dir/install.log" 2>&1
fi
ping || setsid mariadbd "${opts[@]}" --bind-address=127.0.0.1 --port="$MARIADB_PORT" --skip-name-resolve \
  --socket="$dir/mariadb.sock" --pid-file="$dir/mariadb.pid" --log-error="$dir/error.log" \
  --character-set-server=utf8mb4 --collation-server=utf8mb4_general_ci </dev/null >/dev/null 2>&1 &
for _ in $(seq 60); do ping && break; sleep 1; done
ping || { echo "MariaDB did not start, see $dir/error.log" >&2; exit 1; }
mariadb --socket="$dir/mariadb.sock" -u "$(id -un)" <<SQL
CREATE DATABASE IF NOT EXISTS \`$MARIADB_DATABASE\`;
CREATE USER IF NOT EXISTS '$MARIADB_USER'@'%' IDENTIFIED BY '$MARIADB_PASSWORD';
GRANT ALL PRIVILEGES ON *.* TO '$MARIADB_USER'@'%';
SQL
