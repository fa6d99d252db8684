#!/usr/bin/env bash
# Installs what a new machine lacks and starts the services the tests and the admin program need
# (MariaDB for the built-in database "D"). Sourced by scripts/test.sh and scripts/start.sh.
set -e
need=()
command -v mono >/dev/null || need+=(mono-complete)
command -v Xvfb >/dev/null || need+=(xvfb xauth)
command -v mariadbd >/dev/null || need+=(mariadb-server)
command -v slapd >/dev/null || need+=(slapd ldap-utils)
if [ ${#need[@]} -gt 0 ]; then
  apt-get update
  DEBIAN_FRONTEND=noninteractive apt-get install -y "${need[@]}"
fi
export MONO_IOMAP=all
# Mono's directory client aborts its reader thread when a connection closes; under the default hybrid suspend that
# abort now and then kills the process (assertion on ThreadAbortException), under preemptive suspend it does not.
export MONO_THREADS_SUSPEND=preemptive
# MariaDB: the old_mode that MySql.Data 6.9.5 needs, then start the server and the user of database OMLs.
cnf=/etc/mysql/mariadb.conf.d/99-om.cnf
if [ ! -f $cnf ]; then
  printf '[mariadbd]\nold_mode=UTF8_IS_UTF8MB3,NO_NULL_COLLATION_IDS\n' > $cnf
  pkill -x mariadbd 2>/dev/null && sleep 2 || true
fi
if ! mariadb-admin ping >/dev/null 2>&1; then
  mkdir -p /run/mysqld && chown mysql:mysql /run/mysqld
  (mysqld_safe >/dev/null 2>&1 &)
  for i in $(seq 30); do mariadb-admin ping >/dev/null 2>&1 && break; sleep 1; done
fi
mariadb -e "CREATE USER IF NOT EXISTS 'om'@'localhost' IDENTIFIED BY 'DB_PASSWORD'; GRANT ALL ON *.* TO 'om'@'localhost'; FLUSH PRIVILEGES;"
# The directory stand-in (slapd on 127.0.0.1:389).
bash stubs/ldap/start.sh
# A display for the Windows Forms program and its tests (Xvfb when there is none).
if [ -z "$DISPLAY" ]; then
  export DISPLAY=:99
  pgrep -f "Xvfb :99" >/dev/null || (Xvfb :99 -screen 0 1280x900x24 >/dev/null 2>&1 &)
  sleep 1
fi
# The sc command of the Services view: the stand-in in stubs/sc.
export PATH="$PWD/stubs/sc:$PATH"
