#!/usr/bin/env bash
# Starts the services that the export tests use: MariaDB with the database, user and tables that
# the ODBC export's default field names need, and the ODBC data source "VisionMate" on it (its
# initial statement sets sql_mode MSSQL, for the [table] quoting of the program's SQL).
set -u
if ! mysqladmin ping --silent 2>/dev/null; then
  mkdir -p /run/mysqld && chown mysql:mysql /run/mysqld
  (mysqld_safe >/dev/null 2>&1 &)
  for i in $(seq 1 30); do mysqladmin ping --silent 2>/dev/null && break; sleep 1; done
fi
COLS=""
for r in A B C D E F G H; do for c in $(seq 1 12); do COLS="$COLS, $r$c VARCHAR(64)"; done; done
mysql -u root <<SQL
CREATE DATABASE IF NOT EXISTS vmsr;
CREATE USER IF NOT EXISTS 'vm'@'localhost' IDENTIFIED BY 'vm';
GRANT ALL ON vmsr.* TO 'vm'@'localhost';
CREATE TABLE IF NOT EXISTS vmsr.Tubes (Scan_Date VARCHAR(32), Scan_Time VARCHAR(32), Rack_ID VARCHAR(64), Tube_Location VARCHAR(8), Tube_Row VARCHAR(4), Tube_Col VARCHAR(4), Tube_Code VARCHAR(64));
CREATE TABLE IF NOT EXISTS vmsr.Racks (Scan_Date VARCHAR(32), Scan_Time VARCHAR(32), Rack_ID VARCHAR(64)$COLS);
SQL
grep -q "^\[VisionMate\]" /etc/odbc.ini 2>/dev/null || cat >> /etc/odbc.ini <<'INI'
[VisionMate]
Driver=MariaDB Unicode
Server=localhost
Database=vmsr
Socket=/run/mysqld/mysqld.sock
InitStmt=SET sql_mode='MSSQL'
INI
# CUPS with a PDF printer as the default printer; its pages land in ~/PDF.
pgrep -x cupsd >/dev/null || cupsd
for i in $(seq 1 10); do lpstat -r >/dev/null 2>&1 && break; sleep 1; done
lpstat -p PDF >/dev/null 2>&1 || lpadmin -p PDF -E -v cups-pdf:/ -m lsb/usr/cups-pdf/CUPS-PDF_opt.ppd 2>/dev/null
lpadmin -d PDF
