#!/usr/bin/env bash
# Sets up the MariaDB database that stands in for the project's SQL Server databases.
#   - installs mariadb-server, odbc-mariadb and unixodbc when the server is missing (apt-get);
#   - starts the server when it is not running (no systemd needed);
#   - creates database `landavel` and user landavel/landavel (@127.0.0.1 and @localhost);
#   - drops and re-creates the database from db/schema.sql and db/data.sql;
#   - registers the MariaDB ODBC driver with unixODBC under the name "MariaDB".
# Run as root; safe to run again (each run leaves a clean database).
#
# .NET connection string:  Server=127.0.0.1;Port=3306;Database=landavel;User ID=landavel;Password=landavel
# ODBC (GRMSDatabase):     Driver={MariaDB};Server=127.0.0.1;Port=3306;Database=landavel;User=landavel;
#                          Password=landavel;InitStmt=SET SESSION sql_mode=CONCAT(@@sql_mode,',PIPES_AS_CONCAT')
set -euo pipefail

here="$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)"
db_name=landavel
db_user=landavel
db_password=landavel
export DEBIAN_FRONTEND=noninteractive

# 1. Packages
if ! command -v mariadbd >/dev/null 2>&1 && ! command -v mysqld >/dev/null 2>&1 \
   && [ ! -x /usr/sbin/mariadbd ] && [ ! -x /usr/sbin/mysqld ]; then
  apt-get update </dev/null
  apt-get install -y --no-install-recommends mariadb-server odbc-mariadb unixodbc </dev/null
fi
if ! command -v odbcinst >/dev/null 2>&1 || ! ls /usr/lib/*/odbc/libmaodbc.so >/dev/null 2>&1; then
  apt-get update </dev/null
  apt-get install -y --no-install-recommends odbc-mariadb unixodbc </dev/null
fi

# 2. Server
server_up() { mariadb-admin ping --silent >/dev/null 2>&1; }
wait_for_server() {
  for _ in $(seq 1 "$1"); do
    server_up && return 0
    sleep 1
  done
  server_up
}
if ! server_up; then
  mkdir -p /run/mysqld
  chown mysql:mysql /run/mysqld 2>/dev/null || true
  # setsid: the server gets its own session, so it outlives the shell that started it.
  if [ -x /etc/init.d/mariadb ] && command -v service >/dev/null 2>&1; then
    setsid service mariadb start </dev/null >/dev/null 2>&1 || true
  fi
  if ! wait_for_server 15; then
    setsid -f mysqld_safe </dev/null >/dev/null 2>&1
  fi
  if ! wait_for_server 60; then
    echo "setup.sh: MariaDB did not start" >&2
    exit 1
  fi
fi

# 3. Database, user, schema, data
mariadb <<SQL
DROP DATABASE IF EXISTS ${db_name};
CREATE DATABASE ${db_name} CHARACTER SET utf8mb4 COLLATE utf8mb4_general_ci;
CREATE USER IF NOT EXISTS '${db_user}'@'127.0.0.1' IDENTIFIED BY '${db_password}';
CREATE USER IF NOT EXISTS '${db_user}'@'localhost' IDENTIFIED BY '${db_password}';
ALTER USER '${db_user}'@'127.0.0.1' IDENTIFIED BY '${db_password}';
ALTER USER '${db_user}'@'localhost' IDENTIFIED BY '${db_password}';
GRANT ALL PRIVILEGES ON ${db_name}.* TO '${db_user}'@'127.0.0.1';
GRANT ALL PRIVILEGES ON ${db_name}.* TO '${db_user}'@'localhost';
-- read access to procedure definitions, so a client can learn the parameter order of a procedure
GRANT SELECT ON mysql.proc TO '${db_user}'@'127.0.0.1';
GRANT SELECT ON mysql.proc TO '${db_user}'@'localhost';
FLUSH PRIVILEGES;
SQL
mariadb "${db_name}" < "${here}/schema.sql"
mariadb "${db_name}" < "${here}/data.sql"

# 4. ODBC driver "MariaDB"
if ! odbcinst -q -d 2>/dev/null | grep -qx '\[MariaDB\]'; then
  driver_lib="$(ls /usr/lib/*/odbc/libmaodbc.so 2>/dev/null | head -n 1)"
  if [ -z "${driver_lib}" ]; then
    echo "setup.sh: libmaodbc.so not found" >&2
    exit 1
  fi
  driver_ini="$(mktemp)"
  printf '[MariaDB]\nDescription=MariaDB Connector/ODBC\nDriver=%s\n' "${driver_lib}" > "${driver_ini}"
  odbcinst -i -d -f "${driver_ini}" >/dev/null
  rm -f "${driver_ini}"
fi

echo "setup.sh: database ${db_name} ready on 127.0.0.1:3306 (user ${db_user}); ODBC driver MariaDB registered"
