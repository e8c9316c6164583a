#!/bin/bash
# Starts MariaDB and PostgreSQL on 127.0.0.1 for the HisSqlLib tests and creates their users and
# databases (idempotent, run as root). Names and passwords follow the tests' environment defaults.
set -e
MDB_USER=${HIS_MARIADB_USER:-hissql}; MDB_PWD=${HIS_MARIADB_PASSWORD:-hissql}; MDB_DB=${HIS_MARIADB_DB:-hissqllib}
PG_USER=${HIS_PG_USER:-hissql}; PG_PWD=${HIS_PG_PASSWORD:-hissql}; PG_DB=${HIS_PG_DB:-hissqllib}

# MariaDB: listen on 127.0.0.1 only
if ! mysqladmin ping >/dev/null 2>&1; then
  printf '[mysqld]\nbind-address = 127.0.0.1\n' > /etc/mysql/mariadb.conf.d/99-his.cnf
  service mariadb start >/dev/null
fi
mysql -u root <<SQL
CREATE DATABASE IF NOT EXISTS \`$MDB_DB\`;
CREATE USER IF NOT EXISTS '$MDB_USER'@'127.0.0.1' IDENTIFIED BY '$MDB_PWD';
CREATE USER IF NOT EXISTS '$MDB_USER'@'localhost' IDENTIFIED BY '$MDB_PWD';
GRANT ALL PRIVILEGES ON *.* TO '$MDB_USER'@'127.0.0.1' WITH GRANT OPTION;
GRANT ALL PRIVILEGES ON *.* TO '$MDB_USER'@'localhost' WITH GRANT OPTION;
-- the helper functions are created with DEFINER root@127.0.0.1: that account has to exist
CREATE USER IF NOT EXISTS 'root'@'127.0.0.1' IDENTIFIED VIA unix_socket;
GRANT ALL PRIVILEGES ON *.* TO 'root'@'127.0.0.1' WITH GRANT OPTION;
FLUSH PRIVILEGES;
SQL

# PostgreSQL: the Debian cluster (listen_addresses 'localhost' by default)
PGVER=$(ls /etc/postgresql | sort -n | tail -1)
if ! pg_lsclusters -h | awk '{print $4}' | grep -q online; then
  pg_ctlcluster "$PGVER" main start
fi
for i in $(seq 1 30); do pg_isready -h 127.0.0.1 -q && break; sleep 1; done
su postgres -c "psql -q -v ON_ERROR_STOP=1" <<SQL
DO \$\$ BEGIN
  IF NOT EXISTS (SELECT 1 FROM pg_roles WHERE rolname = '$PG_USER') THEN
    CREATE ROLE "$PG_USER" LOGIN SUPERUSER PASSWORD '$PG_PWD';
  END IF;
END \$\$;
SQL
su postgres -c "psql -tAc \"SELECT 1 FROM pg_database WHERE datname = '$PG_DB'\"" | grep -q 1 || \
  su postgres -c "createdb -O \"$PG_USER\" \"$PG_DB\""
echo "servers ready: mariadb 127.0.0.1:3306 db $MDB_DB, postgresql 127.0.0.1:5432 db $PG_DB"
