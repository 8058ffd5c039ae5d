#!/usr/bin/env bash
# Creates the stand-in databases in the local MariaDB: inlislite_old (the old system, loaded from
# source.sql) and inlislite_new (the new system, loaded from target.sql), both dropped and made
# anew, and the user inlislite (password inlislite) that the program connects with.
# Installs mariadb.cnf and starts MariaDB first when it is not running.
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
conf=/etc/mysql/mariadb.conf.d/99-inlislite.cnf
if ! cmp -s "$here/mariadb.cnf" "$conf"; then
  cp "$here/mariadb.cnf" "$conf"
  mariadb-admin ping >/dev/null 2>&1 && { mariadb-admin shutdown; sleep 2; }
fi
if ! mariadb-admin ping >/dev/null 2>&1; then
  mkdir -p /run/mysqld && chown mysql:mysql /run/mysqld
  (mysqld_safe >/dev/null 2>&1 &)
  for _ in $(seq 60); do mariadb-admin ping >/dev/null 2>&1 && break; sleep 1; done
fi
mariadb <<SQL
DROP DATABASE IF EXISTS inlislite_old;
DROP DATABASE IF EXISTS inlislite_new;
CREATE DATABASE inlislite_old CHARACTER SET utf8mb4;
CREATE DATABASE inlislite_new CHARACTER SET utf8mb4;
CREATE USER IF NOT EXISTS 'inlislite'@'localhost' IDENTIFIED BY 'inlislite';
CREATE USER IF NOT EXISTS 'inlislite'@'127.0.0.1' IDENTIFIED BY 'inlislite';
GRANT ALL ON inlislite_old.* TO 'inlislite'@'localhost';
GRANT ALL ON inlislite_new.* TO 'inlislite'@'localhost';
GRANT ALL ON inlislite_old.* TO 'inlislite'@'127.0.0.1';
GRANT ALL ON inlislite_new.* TO 'inlislite'@'127.0.0.1';
SQL
mariadb inlislite_old < "$here/source.sql"
mariadb inlislite_new < "$here/target.sql"
