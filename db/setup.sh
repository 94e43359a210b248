#!/usr/bin/env bash
# Creates the screen's database and user on this machine's MariaDB (as root, through its socket)
# and loads the schema and the sample data. The names match the connection string of src/App.config.
set -euo pipefail
cd "$(dirname "$0")"
mariadb <<'SQL'
CREATE DATABASE IF NOT EXISTS prtdemo;
CREATE USER IF NOT EXISTS 'prtuser'@'localhost' IDENTIFIED BY 'prtpass';
CREATE USER IF NOT EXISTS 'prtuser'@'127.0.0.1' IDENTIFIED BY 'prtpass';
GRANT ALL ON prtdemo.* TO 'prtuser'@'localhost';
GRANT ALL ON prtdemo.* TO 'prtuser'@'127.0.0.1';
SQL
mariadb prtdemo < schema.sql
mariadb prtdemo < sample.sql
