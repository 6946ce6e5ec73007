#!/bin/bash
# Starts the local test databases on loopback and creates the test database and user in each.
# Idempotent: a server already running is left as it is; the database and user are created once.
# Connection facts (used by the tests, the example's sql.ini and the DBPipe stand-in server):
#   PostgreSQL: host 127.0.0.1, port 5432, database saltest, user sal, password sal
#     Driver={PostgreSQL Unicode};Server=127.0.0.1;Port=5432;Database=saltest;Uid=sal;Pwd=sal
#   MariaDB:    host 127.0.0.1, port 3306, database saltest, user sal, password sal
#     Driver={MariaDB Unicode};Server=127.0.0.1;Port=3306;Database=saltest;Uid=sal;Pwd=sal
# Runs as root (CI and this machine); no systemd is needed.
set -u

# PostgreSQL: the first cluster Debian created, started with pg_ctlcluster.
read -r pgver pgcluster <<<"$(pg_lsclusters -h 2>/dev/null | awk 'NR==1 {print $1, $2}')"
if [ -z "${pgver:-}" ]; then
  pgver=$(ls /usr/lib/postgresql | sort -n | tail -1); pgcluster=main
  pg_createcluster "$pgver" "$pgcluster" >/dev/null
fi
pg_lsclusters -h | awk -v v="$pgver" -v c="$pgcluster" '$1==v && $2==c {print $4}' | grep -q online \
  || pg_ctlcluster "$pgver" "$pgcluster" start
for i in $(seq 30); do su postgres -c "psql -qtAc 'select 1'" >/dev/null 2>&1 && break; sleep 1; done
su postgres -c "psql -qtAc \"select 1 from pg_roles where rolname='sal'\"" | grep -q 1 \
  || su postgres -c "psql -qc \"create user sal with password 'sal'\""
su postgres -c "psql -qtAc \"select 1 from pg_database where datname='saltest'\"" | grep -q 1 \
  || su postgres -c "createdb -O sal saltest"

# MariaDB: started through its init script when no server answers.
if ! mariadb-admin ping >/dev/null 2>&1; then
  service mariadb start >/dev/null 2>&1 || service mysql start >/dev/null 2>&1 \
    || { mkdir -p /run/mysqld; chown mysql:mysql /run/mysqld; (mysqld_safe --bind-address=127.0.0.1 >/dev/null 2>&1 &); }
  for i in $(seq 30); do mariadb-admin ping >/dev/null 2>&1 && break; sleep 1; done
fi
mariadb -e "CREATE DATABASE IF NOT EXISTS saltest;
  CREATE USER IF NOT EXISTS 'sal'@'localhost' IDENTIFIED BY 'sal';
  CREATE USER IF NOT EXISTS 'sal'@'127.0.0.1' IDENTIFIED BY 'sal';
  GRANT ALL ON saltest.* TO 'sal'@'localhost';
  GRANT ALL ON saltest.* TO 'sal'@'127.0.0.1';"
