#!/bin/bash
# (Re)creates the site database `dnn` (user dnn/dnn): the host's tables and seed, then each module's script.
set -e
cd "$(dirname "$0")/.."
mariadb -e "DROP DATABASE IF EXISTS dnn; CREATE DATABASE dnn;
  CREATE OR REPLACE USER 'dnn'@'%' IDENTIFIED BY 'dnn'; CREATE OR REPLACE USER 'dnn'@'localhost' IDENTIFIED BY 'dnn';
  GRANT ALL ON dnn.* TO 'dnn'@'%'; GRANT ALL ON dnn.* TO 'dnn'@'localhost';"
for f in stubs/DnnHost/host.sql 001_GaldeNoModulesContentPro/src/ContentPro.sql 002_GaldeNoModules/src/psCookieCompliancy/*.sql \
         003_GaldeNoModules/src/psPageCache/*.sql 004_GaldeNoModulespsSiteSearch/src/*.sql; do
  [ -f "$f" ] || continue
  echo "db.sh: loading $f"
  # host.sql seeds ID 0 rows (portal 0, role Administrators 0) into AUTO_INCREMENT columns.
  mariadb --init-command="SET sql_mode = CONCAT(@@sql_mode, ',NO_AUTO_VALUE_ON_ZERO')" dnn < "$f"
done
