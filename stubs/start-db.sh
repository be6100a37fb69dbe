#!/usr/bin/env bash
# Stand-in for the Informix server that Data (Globals.vb) talks to: starts a local MariaDB bound to
# 127.0.0.1 with sql_mode=ORACLE, creates the database and user that App.config's ConnectionString
# names and loads 001_DaldevikWELDETRO/src/Schema.sql (which empties the tables). Run as root; it
# may run again on a machine where it already ran.
set -eu
here=$(cd "$(dirname "$0")" && pwd)
if ! mariadb-admin ping >/dev/null 2>&1; then
    mkdir -p /run/mysqld
    chown mysql:mysql /run/mysqld
    [ -d /var/lib/mysql/mysql ] || mariadb-install-db --user=mysql >/dev/null
    setsid mariadbd --user=mysql --bind-address=127.0.0.1 --sql-mode=ORACLE >/tmp/mariadbd.log 2>&1 < /dev/null &
    for _ in $(seq 60); do
        mariadb-admin ping >/dev/null 2>&1 && break
        sleep 1
    done
fi
mariadb -uroot <<'SQL'
set global sql_mode = 'ORACLE';
create database if not exists weldetro;
create user if not exists 'weldetro'@'localhost' identified by 'weldetro';
create user if not exists 'weldetro'@'127.0.0.1' identified by 'weldetro';
grant all on weldetro.* to 'weldetro'@'localhost', 'weldetro'@'127.0.0.1';
SQL
mariadb -uroot weldetro < "$here/../001_DaldevikWELDETRO/src/Schema.sql"
