#!/bin/bash
# Starts the tests' MariaDB (127.0.0.1:13306) and PostgreSQL (127.0.0.1:15432) as root, with private data
# folders under DIR, each with database "callavel" owned by user "callavel" (password "callavel"), and writes
# DIR/odbcinst.ini and DIR/odbc.ini with the data sources CallaVelMySQL and CallaVelPostgre. Point unixODBC
# at them with ODBCSYSINI=DIR ODBCINI=DIR/odbc.ini. The system instances and their config files are not used.
# Usage: start.sh [DIR]   (DIR defaults to $ODBC_DIR or /tmp/callavel-odbc; MYSQL_PORT, PG_PORT change the ports)
# Prints nothing but errors.
set -e
DIR=${1:-${ODBC_DIR:-/tmp/callavel-odbc}}
MY=${MYSQL_PORT:-13306} PG=${PG_PORT:-15432}
HERE=$(cd "$(dirname "$0")" && pwd)
bash "$HERE/stop.sh" "$DIR"
rm -rf "$DIR" && mkdir -p "$DIR/pg" && chmod 755 "$DIR" && chown postgres:postgres "$DIR/pg"
LIB=$(dirname "$(ls /usr/lib/*/odbc/libmaodbc.so | head -1)")
cat > "$DIR/odbcinst.ini" <<INI
[MariaDB]
Driver=$LIB/libmaodbc.so
[PostgreSQL Unicode]
Driver=$LIB/psqlodbcw.so
INI
cat > "$DIR/odbc.ini" <<INI
[CallaVelMySQL]
Driver=MariaDB
Server=127.0.0.1
Port=$MY
Database=callavel
Charset=utf8mb4
[CallaVelPostgre]
Driver=PostgreSQL Unicode
Servername=127.0.0.1
Port=$PG
Database=callavel
INI
# MariaDB
mariadb-install-db --no-defaults --user=root --datadir="$DIR/mysql" --auth-root-authentication-method=normal \
  --skip-test-db >"$DIR/mysql-install.log" 2>&1 || { cat "$DIR/mysql-install.log" >&2; exit 1; }
mariadbd --no-defaults --user=root --datadir="$DIR/mysql" --socket="$DIR/mysql.sock" --port=$MY \
  --bind-address=127.0.0.1 --pid-file="$DIR/mysql.pid" --log-error="$DIR/mysql.log" \
  --character-set-server=utf8mb4 --collation-server=utf8mb4_general_ci >/dev/null 2>&1 &
# PostgreSQL
PGBIN=$(ls -d /usr/lib/postgresql/*/bin | sort -V | tail -1)
runuser -u postgres -- "$PGBIN/initdb" -D "$DIR/pg/data" -E UTF8 --no-locale -A scram-sha-256 --auth-local=trust \
  >"$DIR/pg-init.log" 2>&1 || { cat "$DIR/pg-init.log" >&2; exit 1; }
runuser -u postgres -- "$PGBIN/pg_ctl" -D "$DIR/pg/data" -l "$DIR/pg/pg.log" -w \
  -o "-p $PG -k $DIR/pg -c listen_addresses=127.0.0.1" start >/dev/null
runuser -u postgres -- psql -q -h "$DIR/pg" -p $PG -d postgres \
  -c "CREATE USER callavel PASSWORD 'callavel'" -c "CREATE DATABASE callavel OWNER callavel" >/dev/null
for i in $(seq 100); do [ -S "$DIR/mysql.sock" ] && break; sleep 0.1; done
mariadb --no-defaults -uroot --socket="$DIR/mysql.sock" -e "CREATE DATABASE callavel CHARACTER SET utf8mb4;
  CREATE USER callavel@'%' IDENTIFIED BY 'callavel'; CREATE USER callavel@localhost IDENTIFIED BY 'callavel';
  GRANT ALL ON callavel.* TO callavel@'%'; GRANT ALL ON callavel.* TO callavel@localhost;" \
  || { echo "MariaDB did not start; see $DIR/mysql.log" >&2; exit 1; }
