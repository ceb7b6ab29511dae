#!/usr/bin/env bash
# Installs what the build, the host and the tests need (Debian's mono-complete and mariadb-server),
# starts MariaDB and lays the database out anew.
set -euo pipefail
cd "$(dirname "$0")/.."
if ! command -v mono >/dev/null || ! command -v mariadb >/dev/null; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mono-complete mariadb-server >/dev/null
fi
service mariadb start >/dev/null 2>&1 || service mariadb restart >/dev/null
bash scripts/db.sh
