# Shared steps of ./start.sh and ./test.sh (sourced, not run). Debian, as root.
# ROOT must be set to the repository root before sourcing.

PORT="${PORT:-8080}"
FCGI_PORT="${FCGI_PORT:-$((PORT + 1000))}"
DB_NAME="${DB_NAME:-mugshot}"
DB_ROLE=PELLETO
DB_PASSWORD='<DB_PASSWORD>'
SRC="$ROOT/src"
SCRATCH="${TMPDIR:-/tmp}/facialrecognition-site-$PORT"
PACKAGES="mono-complete mono-fastcgi-server4 nginx-light unixodbc odbc-postgresql postgresql curl"

export DEBIAN_FRONTEND=noninteractive
export DOTNET_CLI_TELEMETRY_OPTOUT=1 DOTNET_NOLOGO=1

say() { echo "[$(date +%H:%M:%S)] $*" >&2; }

# Debian packages: install only what is missing, with one apt-get update first.
install_packages() {
    local missing="" p
    for p in $PACKAGES; do
        dpkg-query -W -f='${Status}' "$p" 2>/dev/null | grep -q "install ok installed" || missing="$missing $p"
    done
    if [ -n "$missing" ]; then
        say "installing:$missing"
        apt-get update -qq
        # shellcheck disable=SC2086
        apt-get install -y -qq --no-install-recommends $missing >/dev/null
    fi
    command -v dotnet >/dev/null || { say "dotnet (the .NET SDK) is not on PATH"; return 1; }
}

build_site() {
    say "building src/"
    dotnet build "$SRC" -nologo -v:q -clp:ErrorsOnly
}

# PostgreSQL: start the cluster if it is down; make one if there is none.
pg_start() {
    local ver
    if [ -z "$(pg_lsclusters -h 2>/dev/null)" ]; then
        ver="$(ls /usr/lib/postgresql | sort -V | tail -1)"
        say "creating PostgreSQL cluster $ver/main"
        pg_createcluster "$ver" main >/dev/null
    fi
    pg_lsclusters -h | while read -r ver name port status rest; do
        case "$status" in
            online*) ;;
            *) say "starting PostgreSQL $ver/$name"; pg_ctlcluster "$ver" "$name" start ;;
        esac
    done
    local i
    for i in $(seq 1 30); do
        echo "SELECT 1" | pg_admin >/dev/null 2>&1 && return 0
        sleep 1
    done
    say "PostgreSQL does not answer"
    return 1
}

# SQL on standard input, run as the postgres superuser
pg_admin() { (cd / && su postgres -c "psql -qAtX -v ON_ERROR_STOP=1"); }

db_role() {
    pg_admin <<SQL
DO \$\$ BEGIN
    IF NOT EXISTS (SELECT FROM pg_roles WHERE rolname = '$DB_ROLE') THEN
        CREATE ROLE "$DB_ROLE" LOGIN PASSWORD '$DB_PASSWORD';
    END IF;
END \$\$;
SQL
}

db_exists() { [ "$(echo "SELECT 1 FROM pg_database WHERE datname = '$DB_NAME'" | pg_admin)" = 1 ]; }

db_create() { (cd / && su postgres -c "createdb -O $DB_ROLE $DB_NAME"); }

db_drop() { (cd / && su postgres -c "dropdb --if-exists --force $DB_NAME"); }

db_psql() { (cd "$ROOT/db" && PGPASSWORD="$DB_PASSWORD" psql -qX -v ON_ERROR_STOP=1 -h localhost -U "$DB_ROLE" -d "$DB_NAME" "$@"); }

db_has_schema() { [ "$(db_psql -At -c "SELECT to_regclass('public.sites') IS NOT NULL")" = t ]; }

# schema.sql, seed.sql, then db/parts/*.sql and after them db/parts/*.seed.sql, run from db/
# (the seed files read images/ with psql backticks). A failed fresh database is dropped again.
db_apply() {
    local f files="schema.sql seed.sql"
    for f in "$ROOT"/db/parts/*.sql; do
        [ -e "$f" ] || continue
        case "$f" in *.seed.sql) ;; *) files="$files parts/${f##*/}" ;; esac
    done
    for f in "$ROOT"/db/parts/*.seed.sql; do
        [ -e "$f" ] && files="$files parts/${f##*/}"
    done
    say "applying to $DB_NAME: $files"
    for f in $files; do
        if ! db_psql -f "$f" >/dev/null; then
            say "$f failed; dropping $DB_NAME so the next run starts again"
            db_drop
            return 1
        fi
    done
}

# role and database if missing; the schema and seed only where the schema is absent
db_ensure() {
    db_role
    db_exists || { say "creating database $DB_NAME"; db_create; }
    if db_has_schema; then
        say "database $DB_NAME has its schema; nothing applied"
    else
        db_apply
    fi
}

db_recreate() {
    db_role
    say "recreating database $DB_NAME"
    db_drop
    db_create
    db_apply
}

# fastcgi-mono-server4 and nginx, both in the background; their pids in SITE_PIDS
site_start() {
    mkdir -p "$SRC/xml" "$SRC/images" "$SCRATCH"
    sed -e "s|@SCRATCH@|$SCRATCH|g" -e "s|@PORT@|$PORT|g" -e "s|@FCGI_PORT@|$FCGI_PORT|g" \
        -e "s|@SRC@|$SRC|g" "$ROOT/host/nginx.conf.in" >"$SCRATCH/nginx.conf"
    say "serving $SRC on http://127.0.0.1:$PORT/ (FastCGI on 127.0.0.1:$FCGI_PORT, logs in $SCRATCH)"
    sed "s|^Database = .*|Database = $DB_NAME|" "$ROOT/host/odbc.ini" >"$SCRATCH/odbc.ini"
    (cd "$SRC" && MONO_IOMAP=all ODBCINI="$SCRATCH/odbc.ini" exec fastcgi-mono-server4 \
        /applications=/:"$SRC"/ /socket=tcp:127.0.0.1:"$FCGI_PORT" \
        /logfile="$SCRATCH/fastcgi.log" /loglevels=Standard "$@") &
    SITE_PIDS="$!"
    nginx -p "$SCRATCH" -e "$SCRATCH/nginx-error.log" -c "$SCRATCH/nginx.conf" &
    SITE_PIDS="$SITE_PIDS $!"
}

site_stop() {
    local p
    for p in $SITE_PIDS; do
        kill "$p" 2>/dev/null || true
    done
    for p in $SITE_PIDS; do
        wait "$p" 2>/dev/null || true
    done
    SITE_PIDS=""
}

# the end of the servers' logs, after a failure
site_logs() {
    local f
    for f in "$SCRATCH/fastcgi.log" "$SCRATCH/nginx-error.log"; do
        [ -s "$f" ] && { echo "--- last lines of $f" >&2; tail -n 30 "$f" >&2; }
    done
    return 0
}

# waits until the start page answers (the first request compiles the pages)
site_wait() {
    local i code
    for i in $(seq 1 120); do
        code="$(curl -s -o /dev/null -w '%{http_code}' --max-time 60 "http://127.0.0.1:$PORT/" || true)"
        case "$code" in
            2??|3??) say "site answers ($code)"; return 0 ;;
        esac
        for p in $SITE_PIDS; do
            kill -0 "$p" 2>/dev/null || { say "the site stopped; see $SCRATCH"; return 1; }
        done
        sleep 1
    done
    say "the site does not answer (last status $code); see $SCRATCH"
    return 1
}
