#!/usr/bin/env bash
# Arranca MariaDB y crea de nuevo la base de datos utilws, su usuario, el esquema y el catálogo
set -e
cd "$(dirname "$0")"
service mariadb start >/dev/null
mariadb -u root <<SQL
DROP DATABASE IF EXISTS utilws;
CREATE DATABASE utilws CHARACTER SET utf8mb4 COLLATE utf8mb4_general_ci;
CREATE USER IF NOT EXISTS 'utilws'@'127.0.0.1' IDENTIFIED BY 'utilws';
CREATE USER IF NOT EXISTS 'utilws'@'localhost' IDENTIFIED BY 'utilws';
GRANT ALL ON utilws.* TO 'utilws'@'127.0.0.1', 'utilws'@'localhost';
SQL
mariadb -u root utilws < schema.sql
mariadb -u root utilws < catalogo.sql
