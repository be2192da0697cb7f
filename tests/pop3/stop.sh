#!/bin/bash
# Stops the dovecot that start.sh started in DIR (default /tmp/callavel-pop3).
DIR=${1:-${POP3_DIR:-/tmp/callavel-pop3}}
[ -f "$DIR/run/master.pid" ] || exit 0
PID=$(cat "$DIR/run/master.pid")
kill "$PID" 2>/dev/null
for i in $(seq 50); do kill -0 "$PID" 2>/dev/null || exit 0; sleep 0.1; done
echo "dovecot $PID did not stop" >&2; exit 1
