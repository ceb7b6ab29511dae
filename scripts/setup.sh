#!/usr/bin/env bash
# Installs what the build, the host and the tests need (Debian's mono-complete, mariadb-server, and
# chromium with libjs-jquery for the browser test),
# starts MariaDB and lays the database out anew.
set -euo pipefail
cd "$(dirname "$0")/.."
if ! command -v mono >/dev/null || ! command -v mariadb >/dev/null || ! command -v chromium >/dev/null \
   || [ ! -f /usr/share/javascript/jquery/jquery.min.js ]; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mono-complete mariadb-server chromium libjs-jquery >/dev/null
fi
service mariadb start >/dev/null 2>&1 || service mariadb restart >/dev/null
bash scripts/db.sh
