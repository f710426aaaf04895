#!/usr/bin/env bash
# Installs what is missing, builds, prepares the database and serves the site on
# http://127.0.0.1:${PORT:-8080}/ in the foreground (Ctrl-C stops it).
# RESET_DB=1 recreates the database from schema and seed first.
set -euo pipefail
ROOT="$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)"
. "$ROOT/host/common.sh"

install_packages
build_site
pg_start
if [ -n "${RESET_DB:-}" ]; then db_recreate; else db_ensure; fi

SITE_PIDS=""
trap 'site_stop' EXIT
trap 'exit 130' INT TERM
site_start
# runs until one of the two servers stops
wait -n $SITE_PIDS || true
