#!/bin/bash
# Stand-in for the Oracle server: starts MariaDB on this machine when it is not running, creates the
# database MATE and its user, and loads src/HS0910.sql (in sql_mode ORACLE) when MATE has no tables.
set -e
cd "$(dirname "$0")/.."
mariadb-admin ping >/dev/null 2>&1 || service mariadb start
mariadb -u root -e "CREATE DATABASE IF NOT EXISTS MATE;
  CREATE USER IF NOT EXISTS mate@localhost IDENTIFIED BY 'mate'; GRANT ALL ON MATE.* TO mate@localhost;"
if [ "$(mariadb -u root -N -e "SELECT COUNT(*) FROM information_schema.tables WHERE table_schema = 'MATE'")" = 0 ]; then
  mariadb -u root --init-command="SET sql_mode = 'ORACLE'" MATE < src/HS0910.sql
fi
