#!/bin/bash
# Stops the MariaDB and PostgreSQL that start.sh started in DIR (default $ODBC_DIR or /tmp/callavel-odbc).
DIR=${1:-${ODBC_DIR:-/tmp/callavel-odbc}}
if [ -f "$DIR/pg/data/postmaster.pid" ]; then
  runuser -u postgres -- "$(ls -d /usr/lib/postgresql/*/bin | sort -V | tail -1)/pg_ctl" -D "$DIR/pg/data" -m fast -w stop >/dev/null
fi
[ -f "$DIR/mysql.pid" ] || exit 0
PID=$(cat "$DIR/mysql.pid")
kill "$PID" 2>/dev/null
for i in $(seq 100); do kill -0 "$PID" 2>/dev/null || exit 0; sleep 0.1; done
echo "mariadbd $PID did not stop" >&2; exit 1
