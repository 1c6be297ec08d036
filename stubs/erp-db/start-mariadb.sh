#!/bin/bash
# Stand-in for the ERP's MySQL server host: starts Debian's MariaDB on 127.0.0.1:3306 unless it
# answers already. Table names are case-insensitive (lower_case_table_names=1) as on the ERP's
# Windows server, since the code writes e.g. KalenderTermine and kalendertermine.
# Run as root (no systemd needed). Log: /tmp/mariadb.err
if mysqladmin ping --silent >/dev/null 2>&1; then
  [ "$(mysql -uroot -N -e 'SELECT @@lower_case_table_names')" = 1 ] && exit 0
  # started by the package without case-insensitive names: restart it as below
  mysqladmin -uroot shutdown; sleep 2
fi
# none answers: end one left over and drop its pid file, else mysqld_safe takes any process that
# now holds that pid and whose command names mariadbd (even its own grep) for a running server
pkill -9 -x mysqld_safe; pkill -9 -x 'mariadbd|mysqld'; rm -f /run/mysqld/mysqld.pid
D=/var/lib/mysql
[ -d $D/mysql ] || mariadb-install-db --user=mysql --datadir=$D >>/tmp/mariadb.err 2>&1 || exit 1
mkdir -p /run/mysqld && chown mysql:mysql /run/mysqld
setsid mysqld_safe --user=mysql --datadir=$D --bind-address=127.0.0.1 --port=3306 --lower-case-table-names=1 \
  --skip-syslog --log-error=/tmp/mariadb.err </dev/null >/dev/null 2>&1 &
for i in $(seq 60); do mysqladmin ping --silent >/dev/null 2>&1 && exit 0; sleep 1; done
echo "MariaDB did not answer, see /tmp/mariadb.err" >&2; exit 1
