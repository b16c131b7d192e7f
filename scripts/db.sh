#!/usr/bin/env bash
# Starts MariaDB and creates the database and account that FrmIngresso's defaults name
# (localhost:3306, root, Dalnovio_Aplicador), loading db/schema.sql when the database is new.
set -e
cd "$(dirname "$0")/.."
cnf=/etc/mysql/mariadb.conf.d/99-zenvevan.cnf
# The code spells table names in mixed case; each station and test opens many connections.
want='[mysqld]
lower_case_table_names=1
max_connections=1000'
if [ "$(cat $cnf 2>/dev/null)" != "$want" ]; then
  echo "$want" > $cnf
  mysqladmin ping >/dev/null 2>&1 && mysqladmin shutdown && sleep 2
fi
if ! mysqladmin ping >/dev/null 2>&1; then
  service mariadb start >/dev/null 2>&1 || (mysqld_safe >/dev/null 2>&1 &)
  for i in $(seq 30); do mysqladmin ping >/dev/null 2>&1 && break; sleep 1; done
fi
pw='<DB_PASSWORD>'
mysql <<SQL
ALTER USER root@localhost IDENTIFIED VIA unix_socket OR mysql_native_password USING PASSWORD('$pw');
CREATE USER IF NOT EXISTS root@'127.0.0.1' IDENTIFIED BY '$pw';
GRANT ALL ON *.* TO root@'127.0.0.1' WITH GRANT OPTION;
CREATE DATABASE IF NOT EXISTS Dalnovio_Aplicador;
SQL
if [ "$(mysql -N -e "select count(*) from information_schema.tables where table_schema='dalnovio_aplicador'")" = 0 ]; then
  mysql Dalnovio_Aplicador < db/schema.sql
fi
