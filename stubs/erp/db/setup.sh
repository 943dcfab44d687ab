#!/usr/bin/env bash
# Local stand-in for the ERP's databases, on PostgreSQL (Debian package "postgresql", version 15 here).
#
# What it stands in for: the ERP's Pervasive SQL server with the company database GLOBAL<co> and the common
# database GLOBALCOMMON, as BOM_WO_Compare reaches them through gsDataAccess (src/gsDataAccess.vb:301-447) and
# the provider stand-in stubs/Pervasive.Data.SqlClient (PostgreSQL via Npgsql). Only the tables and columns the
# program and the GSSTASK/BMJ501 stand-in read or write exist, with a small sample company.
#
# What it does, each run (idempotent, a few seconds; fine as root in CI):
#   1. installs PostgreSQL if pg_lsclusters is missing and we are root; starts the first cluster (creates one
#      if there is none) and waits until it accepts connections on 127.0.0.1;
#   2. (re)creates the login the program falls back to when no encrypted credentials are set:
#      role "Master" with password "YOUR_PASSWORD" (gsDataAccess.vb:337-338, 425-426) — leave the env vars
#      EPPUSER/EPPPASS/COMMONEPPUSER/COMMONEPPPASS unset;
#   3. drops and recreates, owned by "Master":
#      * the company DB, named exactly as the program sends it: env GSCMPNYDB, else env GSSDBNAME<co>, else
#        GLOBAL<co> (e.g. "GLOBALABC": PostgreSQL database names are case-sensitive and Npgsql sends the name
#        as given) — schema erp_schema.sql, the program's own table src/Sql/Y_BOM_WO_COMPARE.sql, then
#        sample_data.sql;
#      * the common DB: env COMMONDB, else "GlobalCommon" — common_schema.sql, then sample_common.sql;
#   4. prints the environment the program needs to reach them.
# The company code <co> is the first argument, else env COMPANYCODE, else ABC (the launch file's COMPANYCODE).
#
# Usage:  bash stubs/erp/db/setup.sh [COMPANYCODE]
# The program then needs (besides its launch file): CDBSERVER=127.0.0.1 (host[:port] if the cluster does not
# listen on 5432) and, if set at all, the same GSCMPNYDB / GSSDBNAME<co> / COMMONDB as when this script ran.

set -euo pipefail

here=$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)
repo=$(cd "$here/../../.." && pwd)

co=${1:-${COMPANYCODE:-ABC}}
if [ -n "${GSCMPNYDB:-}" ]; then
    company_db=$GSCMPNYDB
else
    dbname_var="GSSDBNAME$co"
    company_db=${!dbname_var:-}
    [ -n "$company_db" ] || company_db="GLOBAL$co"
fi
common_db=${COMMONDB:-GlobalCommon}
db_user=Master
db_pass=YOUR_PASSWORD

log() { echo "setup.sh: $*" >&2; }
die() { log "error: $*"; exit 1; }

# --- 1. server ---------------------------------------------------------------------------------------------
if ! command -v pg_lsclusters >/dev/null 2>&1; then
    [ "$(id -u)" = 0 ] || die "PostgreSQL is not installed (apt-get install postgresql)"
    log "installing PostgreSQL (apt-get install postgresql)"
    apt-get update -qq
    DEBIAN_FRONTEND=noninteractive apt-get install -y -qq postgresql >/dev/null
fi

cluster=$(pg_lsclusters --no-header 2>/dev/null | head -n 1 || true)
if [ -z "$cluster" ]; then
    version=$(ls /usr/lib/postgresql | sort -V | tail -n 1)
    log "no cluster found, creating $version/main"
    pg_createcluster "$version" main >/dev/null
    cluster=$(pg_lsclusters --no-header | head -n 1)
fi
read -r pg_version pg_cluster pg_port pg_status _ <<<"$cluster"
if [[ "$pg_status" != online* ]]; then
    # A socket lock left by a server that no longer answers (killed, still exiting, or its PID now another
    # process's) stops the start: drop it when nothing answers on its socket.
    lock=/var/run/postgresql/.s.PGSQL.$pg_port.lock
    ready=0
    pg_isready -q -h /var/run/postgresql -p "$pg_port" || ready=$?
    if [ -f "$lock" ] && [ "$ready" = 2 ]; then
        log "removing stale $lock"
        rm -f "$lock" "${lock%.lock}"
    fi
    log "starting PostgreSQL cluster $pg_version/$pg_cluster (port $pg_port)"
    pg_ctlcluster "$pg_version" "$pg_cluster" start
fi
for _ in $(seq 1 60); do
    pg_isready -q -h 127.0.0.1 -p "$pg_port" && break
    sleep 0.5
done
pg_isready -q -h 127.0.0.1 -p "$pg_port" || die "PostgreSQL does not answer on 127.0.0.1:$pg_port"

# psql as the superuser (local socket, peer authentication); SQL comes on stdin, so no file needs to be
# readable by the postgres user.
as_superuser() {
    local -a cmd=(psql -X -q -v ON_ERROR_STOP=1 -p "$pg_port" -d postgres)
    if [ "$(id -u)" = 0 ]; then
        (cd / && runuser -u postgres -- "${cmd[@]}")
    elif [ "$(id -un)" = postgres ]; then
        "${cmd[@]}"
    else
        (cd / && sudo -n -u postgres "${cmd[@]}")
    fi
}

# psql as the program's login over TCP, the way the program connects.
as_program() {
    local db=$1; shift
    PGPASSWORD=$db_pass psql -X -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -p "$pg_port" -U "$db_user" -d "$db" "$@"
}

ident() { printf '"%s"' "${1//\"/\"\"}"; }

# --- 2. login and 3. databases -----------------------------------------------------------------------------
log "recreating databases $(ident "$company_db") and $(ident "$common_db") for login $(ident "$db_user")"
{
    cat <<SQL
SET client_min_messages = warning;
DO \$\$ BEGIN
    IF NOT EXISTS (SELECT FROM pg_roles WHERE rolname = '$db_user') THEN
        CREATE ROLE $(ident "$db_user") LOGIN;
    END IF;
END \$\$;
ALTER ROLE $(ident "$db_user") LOGIN PASSWORD '$db_pass';
DROP DATABASE IF EXISTS $(ident "$company_db") WITH (FORCE);
CREATE DATABASE $(ident "$company_db") OWNER $(ident "$db_user");
-- An empty company ZZZ under the underscore name only, which the program falls back to.
DROP DATABASE IF EXISTS "GLOBAL_ZZZ" WITH (FORCE);
CREATE DATABASE "GLOBAL_ZZZ" OWNER $(ident "$db_user");
SQL
    if [ "$common_db" != "$company_db" ]; then
        cat <<SQL
DROP DATABASE IF EXISTS $(ident "$common_db") WITH (FORCE);
CREATE DATABASE $(ident "$common_db") OWNER $(ident "$db_user");
SQL
    fi
} | as_superuser

export PGOPTIONS="-c client_min_messages=warning"
as_program "$company_db" -f "$here/erp_schema.sql" -f "$repo/src/Sql/Y_BOM_WO_COMPARE.sql" -f "$here/sample_data.sql"
as_program "$common_db" -f "$here/common_schema.sql" -f "$here/sample_common.sql"

# --- 4. summary --------------------------------------------------------------------------------------------
jobs=$(as_program "$company_db" -At -c "select count(*) from JOB_HEADER")
boms=$(as_program "$company_db" -At -c "select count(*) from BOM_MSTR where SEQUENCE_BOM='0000'")
reports=$(as_program "$common_db" -At -c "select count(*) from BIR_USER")
host=127.0.0.1
[ "$pg_port" = 5432 ] || host="127.0.0.1:$pg_port"
cat <<EOF
PostgreSQL $pg_version/$pg_cluster ready on 127.0.0.1:$pg_port
  company DB "$company_db" (company $co): $boms BOMs, $jobs job headers, table Y_BOM_WO_COMPARE
  common DB  "$common_db": $reports reports registered
  login "$db_user" / "$db_pass" (the program's fallback; leave EPPUSER/EPPPASS/COMMONEPPUSER/COMMONEPPPASS unset)
Program environment: CDBSERVER=$host${GSCMPNYDB:+ GSCMPNYDB=$GSCMPNYDB}${COMMONDB:+ COMMONDB=$COMMONDB}, launch file COMPANYCODE::$co
EOF
