#!/usr/bin/env bash
# Installs what is missing, restores and builds, recreates the database from schema and seed,
# starts the site in the background, runs the tests in tests/ against it, and stops the site.
# Exits non-zero on any failure. Arguments go to dotnet test (e.g. --filter LogonTests);
# PORT and DB_NAME may change the port and the database.
set -euo pipefail
ROOT="$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)"
. "$ROOT/host/common.sh"

install_packages
say "restoring NuGet packages"
dotnet restore "$SRC" -v:q
dotnet restore "$ROOT/tests" -v:q
build_site
say "building tests/"
dotnet build "$ROOT/tests" --no-restore -nologo -v:q -clp:ErrorsOnly
pg_start
db_recreate

SITE_PIDS=""
trap 'rc=$?; site_stop; [ "$rc" = 0 ] || site_logs; exit "$rc"' EXIT
site_start
site_wait

export FR_BASE_URL="http://127.0.0.1:$PORT/"
say "running the tests against $FR_BASE_URL"
dotnet test "$ROOT/tests" --no-build -nologo "$@"
