#!/bin/bash
# Starts the tests' dovecot (see dovecot.conf) as root: plain POP3 on 127.0.0.1:11110, implicit
# TLS on 11995 (and on 995 when POP3_PORT995=1), user alice / secret, APOP on. POP3_DIR, POP3_PORT and
# POP3S_PORT change the folder and the ports.
# Usage: start.sh [DIR]   (DIR defaults to /tmp/callavel-pop3; mail goes into DIR/mail/alice/new)
# The self-signed certificate (CN localhost) is made once per HOME, kept in ~/.cache/callavel-pop3
# and put into that user's Mono certificate store, so SslStream accepts it for the server name
# "localhost" (not "127.0.0.1"). Prints nothing but errors.
set -e
DIR=${1:-${POP3_DIR:-/tmp/callavel-pop3}}
HERE=$(cd "$(dirname "$0")" && pwd)
[ -f "$DIR/run/master.pid" ] && bash "$HERE/stop.sh" "$DIR"
mkdir -p "$DIR/run" "$DIR/state" "$DIR/mail/alice/new" "$DIR/mail/alice/cur" "$DIR/mail/alice/tmp"
CERTS=$HOME/.cache/callavel-pop3
if [ ! -f "$CERTS/cert.pem" ]; then
  mkdir -p "$CERTS"
  openssl req -x509 -newkey rsa:2048 -nodes -keyout "$CERTS/key.pem" -out "$CERTS/cert.pem" \
    -days 3650 -subj /CN=localhost -addext "subjectAltName=DNS:localhost,IP:127.0.0.1" 2>/dev/null
  cert-sync --quiet --user "$CERTS/cert.pem" >/dev/null
fi
cp "$CERTS/cert.pem" "$CERTS/key.pem" "$DIR/"
echo 'alice:{PLAIN}secret' > "$DIR/users"
sed -e "s|@DIR@|$DIR|g" -e "s|@PORT995@|$([ "${POP3_PORT995:-0}" = 1 ] && echo 995 || echo 0)|" \
  -e "s/@PORT@/${POP3_PORT:-11110}/" -e "s/@PORTS@/${POP3S_PORT:-11995}/" "$HERE/dovecot.conf" > "$DIR/dovecot.conf"
chown -R dovecot:dovecot "$DIR/mail"
dovecot -c "$DIR/dovecot.conf"
for i in $(seq 50); do (exec 3<>/dev/tcp/127.0.0.1/${POP3_PORT:-11110}) 2>/dev/null && exit 0; sleep 0.1; done
echo "dovecot did not start; see $DIR/dovecot.log" >&2; exit 1
