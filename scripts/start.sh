#!/bin/bash
# Starts the stand-in DNN host: MariaDB, a fresh database, the built site, then the host program
# on http://127.0.0.1:8080/ (or $PORT).
set -e
cd "$(dirname "$0")/.."
bash scripts/setup.sh
bash scripts/site.sh
MONO_IOMAP=all exec mono build/bin/DnnHost/DnnHost.exe stubs/DnnHost/site "${PORT:-8080}"
