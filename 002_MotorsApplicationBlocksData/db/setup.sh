#!/usr/bin/env bash
# Stands in for the FAN database server: a local MariaDB (Debian packages mariadb-server,
# odbc-mariadb, unixodbc) reached through ODBC on the local socket.
#   setup.sh start   start MariaDB if it is not running, (re)load schema.sql, register the ODBC driver
#   setup.sh stop    shut it down
# Run as root; needs no systemd.
set -euo pipefail
here="$(cd "$(dirname "$0")" && pwd)"
sock=/run/mysqld/mysqld.sock
ping() { mariadb-admin --socket="$sock" ping >/dev/null 2>&1; }

case "${1:-start}" in
start)
  if ! ping; then
    [ -d /var/lib/mysql/mysql ] || mariadb-install-db --user=mysql --datadir=/var/lib/mysql >/dev/null
    mkdir -p /run/mysqld && chown mysql:mysql /run/mysqld
    setsid mariadbd --user=mysql --socket="$sock" </dev/null >/tmp/mariadb-fan.log 2>&1 &
    for _ in $(seq 120); do ping && break; sleep 0.5; done
    ping || { cat /tmp/mariadb-fan.log >&2; exit 1; }
  fi
  mariadb --socket="$sock" -uroot <"$here/schema.sql"
  odbcinst -q -d -n "MariaDB Unicode" >/dev/null 2>&1 ||
    printf '[MariaDB Unicode]\nDriver=libmaodbc.so\nDescription=MariaDB Connector/ODBC(Unicode)\n' | odbcinst -i -d -r >/dev/null
  ;;
stop)
  if ping; then mariadb-admin --socket="$sock" shutdown; fi
  ;;
esac
