#!/usr/bin/env bash
# Starts Debian's MariaDB on 127.0.0.1:3307 (root, no password), data under /tmp, installing it
# when missing, and makes the example database posidandcode from src/schema.sql when there is none.
# With a command after it (bash db.sh dotnet test tests), it runs that command, then stops the
# server if it started it.
set -e
cd "$(dirname "$0")"
data=/tmp/posidandcode-db
db() { mariadb -h 127.0.0.1 -P 3307 -u root "$@"; }
if ! command -v mariadbd >/dev/null; then
  apt-get update && DEBIAN_FRONTEND=noninteractive apt-get install -y mariadb-server
fi
[ -d $data/mysql ] || mariadb-install-db --datadir=$data --auth-root-authentication-method=normal >/dev/null
pid=
if ! db -e 'select 1' >/dev/null 2>&1; then
  mariadbd --user=root --datadir=$data --bind-address=127.0.0.1 --port=3307 --socket=$data/mysqld.sock \
    --pid-file=$data/mariadbd.pid >/tmp/posidandcode-db.log 2>&1 &
  pid=$!
  for i in $(seq 60); do db -e 'select 1' >/dev/null 2>&1 && break; sleep 1; done
  db -e 'select 1' >/dev/null
fi
db -e 'use posidandcode' 2>/dev/null || { db -e 'create database posidandcode' && db posidandcode < src/schema.sql; }
[ $# -gt 0 ] || exit 0
[ -z "$pid" ] || trap 'kill $pid; wait $pid' EXIT
"$@"
