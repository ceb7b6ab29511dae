#!/bin/bash
# (Re)creates the site database ($DB_NAME, default `dnn`; user dnn/dnn): the host's tables and seed, then each
# module's script. Another database name needs SITE_SQL set to match for the host and the tests.
set -e
cd "$(dirname "$0")/.."
DB=${DB_NAME:-dnn}
mariadb -e "DROP DATABASE IF EXISTS $DB; CREATE DATABASE $DB;
  CREATE USER IF NOT EXISTS 'dnn'@'%' IDENTIFIED BY 'dnn'; CREATE USER IF NOT EXISTS 'dnn'@'localhost' IDENTIFIED BY 'dnn';
  GRANT ALL ON *.* TO 'dnn'@'%'; GRANT ALL ON *.* TO 'dnn'@'localhost';"
for f in stubs/DnnHost/host.sql 001_GaldeNoModulesContentPro/src/ContentPro.sql 002_GaldeNoModules/src/psCookieCompliancy/*.sql \
         003_GaldeNoModules/src/psPageCache/*.sql 004_GaldeNoModulespsSiteSearch/src/*.sql; do
  [ -f "$f" ] || continue
  echo "db.sh: loading $f"
  # host.sql seeds ID 0 rows (portal 0, role Administrators 0) into AUTO_INCREMENT columns.
  mariadb --init-command="SET sql_mode = CONCAT(@@sql_mode, ',NO_AUTO_VALUE_ON_ZERO')" $DB < "$f"
done
# The site answers on 127.0.0.1:$PORT: that host name is the portal's alias too.
[ "${PORT:-8080}" = 8080 ] || mariadb $DB -e "INSERT INTO PortalAlias (PortalID, HTTPAlias) VALUES (0, '127.0.0.1:$PORT'), (0, 'localhost:$PORT')"
