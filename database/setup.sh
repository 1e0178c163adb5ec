#!/usr/bin/env bash
# Builds the GALROREN database from nothing and starts it: PostgreSQL, reached by the program through
# the SQL Server stand-in (stubs/SqlServer). Safe to run again: an existing data directory is reused,
# a running server is left running, tables and seed rows are kept, functions are recreated.
#
#   database/setup.sh [--datadir DIR] [--port PORT] [--database NAME] [--user NAME] [--password PW]
#                     [--security-host HOST] [--security-port PORT] [--service-password PW]
#                     [--scheduler-password PW] [--sftp-port PORT]
#                     [--conveyor-host HOST] [--conveyor-port PORT]
#                     [--smtp-host HOST] [--smtp-port PORT] [--blob-url URL] [--blob-account NAME] [--blob-key KEY]
#                     [--blob-container NAME] [--reset] [--stop]
#
#   --datadir           PostgreSQL data directory, created with initdb when empty (GALROREN_PGDATA,
#                       default /var/tmp/galroren/pgdata)
#   --port              loopback port PostgreSQL listens on (GALROREN_PGPORT, default 54320)
#   --database          database name, as the program's app instance names it; lower-cased like the
#                       SQL Server stand-in does (GALROREN_DATABASE, default GALROREN_THN -> galroren_thn)
#   --user, --password  the first program user and its password (GALROREN_USER / GALROREN_PASSWORD,
#                       default admin / Galroren#2024); its database login is the role galroren_<user>
#   --security-host, --security-port
#                       where the security web service stand-in listens (GALROREN_SECURITY_HOST /
#                       GALROREN_SECURITY_PORT, default 127.0.0.1 / 54380); kept in Config and RemoteServer 3
#   --service-password  password of galroren_securityservice, the stand-in's own login
#                       (GALROREN_SERVICE_PASSWORD, default SecurityService#1)
#   --scheduler-password
#                       password of galroren_scheduler, the scheduler stand-in's login (stubs/Scheduler;
#                       GALROREN_SCHEDULER_PASSWORD, default Scheduler#1)
#   --conveyor-host, --conveyor-port
#                       where the conveyor web service stand-in listens (GALROREN_CONVEYOR_HOST /
#                       GALROREN_CONVEYOR_PORT, default 127.0.0.1 / 54390); kept in RemoteServer 6
#   --smtp-host, --smtp-port
#                       the SMTP server the e-mails go to (GALROREN_SMTP_HOST / GALROREN_SMTP_PORT, default
#                       127.0.0.1 / 54325, e.g. python3 -m aiosmtpd); kept in RemoteServer 1, 9, 10 and 13
#   --sftp-port         the SFTP server on 127.0.0.1 (stubs/Sftp/sftp.sh; GALROREN_SFTP_PORT, default 54322, its login
#                       GALROREN_SFTP_USER / GALROREN_SFTP_PASSWORD); kept in RemoteServer 11 and 12
#   --blob-url, --blob-account, --blob-key, --blob-container
#                       the blob storage service (GALROREN_BLOB_URL / _ACCOUNT / _KEY / _CONTAINER, default
#                       azurite's on 127.0.0.1:10000 with its development account, container galroren);
#                       kept in RemoteServer 5
#   --reset             drop the database first and build it again
#   --stop              stop the server of --datadir and exit
#
# As root, PostgreSQL runs as the user postgres (runuser); otherwise as the calling user.
set -euo pipefail

HERE="$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)"
DATADIR="${GALROREN_PGDATA:-/var/tmp/galroren/pgdata}"
PORT="${GALROREN_PGPORT:-54320}"
DATABASE="${GALROREN_DATABASE:-GALROREN_THN}"
APP_USER="${GALROREN_USER:-admin}"
APP_PASSWORD="${GALROREN_PASSWORD:-Galroren#2024}"
SECURITY_HOST="${GALROREN_SECURITY_HOST:-127.0.0.1}"
SECURITY_PORT="${GALROREN_SECURITY_PORT:-54380}"
SERVICE_PASSWORD="${GALROREN_SERVICE_PASSWORD:-SecurityService#1}"
SCHEDULER_PASSWORD="${GALROREN_SCHEDULER_PASSWORD:-Scheduler#1}"
CONVEYOR_HOST="${GALROREN_CONVEYOR_HOST:-127.0.0.1}"
CONVEYOR_PORT="${GALROREN_CONVEYOR_PORT:-54390}"
SMTP_HOST="${GALROREN_SMTP_HOST:-127.0.0.1}"
SFTP_PORT="${GALROREN_SFTP_PORT:-54322}"
SMTP_PORT="${GALROREN_SMTP_PORT:-54325}"
BLOB_URL="${GALROREN_BLOB_URL:-http://127.0.0.1:10000/devstoreaccount1}"
BLOB_ACCOUNT="${GALROREN_BLOB_ACCOUNT:-devstoreaccount1}"
BLOB_KEY="${GALROREN_BLOB_KEY:-Eby8vdM02xNOcqFlqUwJPLlmEtlCDXJ1OUzFT50uSRZ6IFsuFq2UVErCz4I6tq/K1SZFPTOtr/KBHBeksoGMGw==}"
BLOB_CONTAINER="${GALROREN_BLOB_CONTAINER:-galroren}"
RESET=0
STOP=0

while [ $# -gt 0 ]; do
    case "$1" in
        --datadir) DATADIR="$2"; shift 2 ;;
        --port) PORT="$2"; shift 2 ;;
        --database) DATABASE="$2"; shift 2 ;;
        --user) APP_USER="$2"; shift 2 ;;
        --password) APP_PASSWORD="$2"; shift 2 ;;
        --security-host) SECURITY_HOST="$2"; shift 2 ;;
        --security-port) SECURITY_PORT="$2"; shift 2 ;;
        --service-password) SERVICE_PASSWORD="$2"; shift 2 ;;
        --scheduler-password) SCHEDULER_PASSWORD="$2"; shift 2 ;;
        --conveyor-host) CONVEYOR_HOST="$2"; shift 2 ;;
        --conveyor-port) CONVEYOR_PORT="$2"; shift 2 ;;
        --smtp-host) SMTP_HOST="$2"; shift 2 ;;
        --sftp-port) SFTP_PORT="$2"; shift 2 ;;
        --smtp-port) SMTP_PORT="$2"; shift 2 ;;
        --blob-url) BLOB_URL="$2"; shift 2 ;;
        --blob-account) BLOB_ACCOUNT="$2"; shift 2 ;;
        --blob-key) BLOB_KEY="$2"; shift 2 ;;
        --blob-container) BLOB_CONTAINER="$2"; shift 2 ;;
        --reset) RESET=1; shift ;;
        --stop) STOP=1; shift ;;
        -h|--help) sed -n '2,39p' "$0"; exit 0 ;;
        *) echo "setup.sh: unknown option $1" >&2; exit 2 ;;
    esac
done

DATABASE="$(echo "$DATABASE" | tr '[:upper:]' '[:lower:]')"
APP_LOGIN="galroren_$(echo "$APP_USER" | tr '[:upper:]' '[:lower:]')"
mkdir -p "$DATADIR"
DATADIR="$(cd "$DATADIR" && pwd)"

# PostgreSQL binaries: /usr/lib/postgresql/<newest>/bin, else /usr/local/bin or PATH.
BIN=""
for d in $(ls -d /usr/lib/postgresql/*/bin 2>/dev/null | sort -V -r) /usr/local/bin; do
    if [ -x "$d/initdb" ] && [ -x "$d/pg_ctl" ]; then BIN="$d"; break; fi
done
if [ -z "$BIN" ] && command -v pg_ctl >/dev/null; then BIN="$(dirname "$(command -v pg_ctl)")"; fi
[ -n "$BIN" ] || { echo "setup.sh: PostgreSQL (initdb, pg_ctl) not found; install postgresql" >&2; exit 1; }
PSQL="$BIN/psql"; [ -x "$PSQL" ] || PSQL="$(command -v psql)"

# Run as the PostgreSQL owner: postgres when we are root.
if [ "$(id -u)" = 0 ]; then
    PGOWNER=postgres
    id "$PGOWNER" >/dev/null 2>&1 || useradd --system --home-dir /var/lib/postgresql --shell /bin/bash "$PGOWNER"
    chown "$PGOWNER" "$DATADIR"
    chmod 700 "$DATADIR"
    as_pg() { runuser -u "$PGOWNER" -- "$@"; }
    as_pg test -w "$DATADIR" || { echo "setup.sh: $PGOWNER cannot write $DATADIR (check the parent folders' permissions)" >&2; exit 1; }
else
    PGOWNER="$(id -un)"
    chmod 700 "$DATADIR"
    as_pg() { "$@"; }
fi

# Unix socket beside the data (short paths only: a socket path is limited to ~100 characters).
if [ ${#DATADIR} -le 80 ]; then SOCKDIR="$DATADIR"; else SOCKDIR=/tmp; fi

if [ "$STOP" = 1 ]; then
    if [ -f "$DATADIR/postmaster.pid" ]; then as_pg "$BIN/pg_ctl" -D "$DATADIR" -m fast -w stop; fi
    exit 0
fi

if [ ! -f "$DATADIR/PG_VERSION" ]; then
    echo "setup.sh: initdb $DATADIR"
    as_pg "$BIN/initdb" -D "$DATADIR" -U postgres -E UTF8 --locale=C.UTF-8 \
        --auth-local=trust --auth-host=scram-sha-256 >/dev/null
fi

if as_pg "$BIN/pg_ctl" -D "$DATADIR" status >/dev/null 2>&1; then
    RUNNING_PORT="$(sed -n 4p "$DATADIR/postmaster.pid")"
    if [ "$RUNNING_PORT" != "$PORT" ]; then
        echo "setup.sh: the server of $DATADIR is already running on port $RUNNING_PORT, not $PORT" >&2; exit 1
    fi
else
    echo "setup.sh: starting PostgreSQL on 127.0.0.1:$PORT"
    as_pg "$BIN/pg_ctl" -D "$DATADIR" -l "$DATADIR/server.log" -w -t 60 \
        -o "-p $PORT -c listen_addresses=127.0.0.1 -k $SOCKDIR" start >/dev/null
fi

psql_su() { as_pg "$PSQL" -X -q -v ON_ERROR_STOP=1 -h "$SOCKDIR" -p "$PORT" -U postgres "$@"; }

if [ "$RESET" = 1 ]; then
    psql_su -d postgres -v db="$DATABASE" >/dev/null <<'SQL'
SELECT count(pg_terminate_backend(pid)) FROM pg_stat_activity WHERE datname = :'db' AND pid <> pg_backend_pid();
DROP DATABASE IF EXISTS :"db";
SQL
fi

# Cluster-wide roles: the owner of every object (CREATEROLE, to set user passwords), the group of all
# program users, the group of trusted services, the security web service stand-in's login, the first user.
psql_su -d postgres -v db="$DATABASE" -v app_login="$APP_LOGIN" -v app_password="$APP_PASSWORD" \
        -v service_password="$SERVICE_PASSWORD" -v scheduler_password="$SCHEDULER_PASSWORD" <<'SQL'
SET client_min_messages = warning;
SELECT NOT EXISTS (SELECT 1 FROM pg_roles WHERE rolname = 'galroren_dbo') AS need_dbo,
       NOT EXISTS (SELECT 1 FROM pg_roles WHERE rolname = 'galroren_users') AS need_users,
       NOT EXISTS (SELECT 1 FROM pg_roles WHERE rolname = 'galroren_service') AS need_service,
       NOT EXISTS (SELECT 1 FROM pg_roles WHERE rolname = 'galroren_securityservice') AS need_securityservice,
       NOT EXISTS (SELECT 1 FROM pg_roles WHERE rolname = 'galroren_scheduler') AS need_scheduler,
       NOT EXISTS (SELECT 1 FROM pg_roles WHERE rolname = :'app_login') AS need_app,
       NOT EXISTS (SELECT 1 FROM pg_database WHERE datname = :'db') AS need_db \gset
\if :need_dbo
CREATE ROLE galroren_dbo NOLOGIN CREATEROLE;
\endif
\if :need_users
CREATE ROLE galroren_users NOLOGIN;
\endif
\if :need_service
CREATE ROLE galroren_service NOLOGIN;
\endif
GRANT galroren_users TO galroren_dbo WITH ADMIN OPTION;
GRANT galroren_service TO galroren_dbo WITH ADMIN OPTION;
\if :need_securityservice
CREATE ROLE galroren_securityservice LOGIN IN ROLE galroren_users, galroren_service;
\endif
ALTER ROLE galroren_securityservice PASSWORD :'service_password';
\if :need_scheduler
CREATE ROLE galroren_scheduler LOGIN IN ROLE galroren_users, galroren_service;
\endif
ALTER ROLE galroren_scheduler PASSWORD :'scheduler_password';
\if :need_app
CREATE ROLE :"app_login" LOGIN IN ROLE galroren_users;
\endif
\if :need_db
CREATE DATABASE :"db" OWNER galroren_dbo ENCODING 'UTF8' TEMPLATE template0;
\endif
ALTER DATABASE :"db" SET search_path = dbo, public;
SQL

# SQL Server's master database (the logins the security job reads and changes): PostgreSQL's postgres database.
psql_su -d postgres -1 -c "SET client_min_messages = warning" -f "$HERE/master.sql"

# Schema, functions and seed rows, in one transaction, as the owner role.
SQL_FILES=()
for f in "$HERE"/sql/*.sql; do SQL_FILES+=(-f "$f"); done
psql_su -d "$DATABASE" -1 -v app_user="$APP_USER" -v app_display_name="Administrator" \
        -v security_host="$SECURITY_HOST" -v security_port="$SECURITY_PORT" \
        -v conveyor_host="$CONVEYOR_HOST" -v conveyor_port="$CONVEYOR_PORT" \
        -v smtp_host="$SMTP_HOST" -v smtp_port="$SMTP_PORT" -v blob_url="$BLOB_URL" -v sftp_port="$SFTP_PORT" \
        -v sftp_user="${GALROREN_SFTP_USER:-galrorensftp}" -v sftp_password="${GALROREN_SFTP_PASSWORD:-Sftp#2024}" \
        -v blob_account="$BLOB_ACCOUNT" -v blob_key="$BLOB_KEY" -v blob_container="$BLOB_CONTAINER" \
        -c "SET client_min_messages = warning" -c "SET ROLE galroren_dbo" "${SQL_FILES[@]}" \
        -f - <<'SQL'
GRANT USAGE ON SCHEMA dbo TO galroren_users;
GRANT SELECT, INSERT, UPDATE, DELETE ON ALL TABLES IN SCHEMA dbo TO galroren_users;
GRANT USAGE, SELECT, UPDATE ON ALL SEQUENCES IN SCHEMA dbo TO galroren_users;
GRANT EXECUTE ON ALL FUNCTIONS IN SCHEMA dbo TO galroren_users;
SQL

# The first user's password: its login role and the DBUser row.
psql_su -d "$DATABASE" -v app_user="$APP_USER" -v app_password="$APP_PASSWORD" >/dev/null <<'SQL'
SELECT dbo.fn_SetDBUserPassword((SELECT DBUserID FROM dbo.DBUser WHERE UserName = :'app_user'), :'app_password', false);
SQL

echo "setup.sh: database $DATABASE ready on 127.0.0.1:$PORT (user $APP_USER, login role $APP_LOGIN)"
