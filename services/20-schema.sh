#!/usr/bin/env bash
# Loads the tables of 009's model (009_LorvatorDataModelsHumanResources/schema/humanresources.sql)
# into the suite's MariaDB database that services/10-mariadb.sh starts (services/services.env).
# The script only creates what is missing, so it can run again on a loaded database.
set -euo pipefail
cd "$(dirname "$0")/.."
while IFS='=' read -r key value; do
  [[ "$key" =~ ^[A-Z_]+$ ]] && [ -z "${!key:-}" ] && export "$key=$value"
done < services/services.env
MYSQL_PWD="$MARIADB_PASSWORD" mariadb --host=127.0.0.1 --port="$MARIADB_PORT" --user="$MARIADB_USER" \
  "$MARIADB_DATABASE" < 009_LorvatorDataModelsHumanResources/schema/humanresources.sql
