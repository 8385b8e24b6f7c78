#!/usr/bin/env bash
# Starts MariaDB if it is not running, and creates Route Management's database, user (as in
# App.config) and tables (schema.sql). Safe to run twice; run as root.
set -euo pipefail
cd "$(dirname "$0")"
mysqladmin ping >/dev/null 2>&1 || service mariadb start
for i in $(seq 60); do mysqladmin ping >/dev/null 2>&1 && break; sleep 1; done
mariadb <<'SQL'
CREATE DATABASE IF NOT EXISTS ruta;
CREATE USER IF NOT EXISTS 'ruta'@'localhost' IDENTIFIED BY 'ruta';
CREATE USER IF NOT EXISTS 'ruta'@'127.0.0.1' IDENTIFIED BY 'ruta';
GRANT ALL ON ruta.* TO 'ruta'@'localhost';
GRANT ALL ON ruta.* TO 'ruta'@'127.0.0.1';
SQL
mariadb ruta < schema.sql
