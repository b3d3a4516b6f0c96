#!/bin/bash
# Starts the stand-in for the ERP's database: Debian's PostgreSQL cluster (localhost only), role
# and database jk_optima when absent, then loads optima.sql (resets all data). Run as root; rerunnable.
set -euo pipefail

DIR="$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)"
ROLA=jk_optima
HASLO=jk_optima
BAZA=jk_optima

blad() { echo "start-db.sh: $*" >&2; exit 1; }
command -v pg_lsclusters >/dev/null || blad "PostgreSQL (postgresql-common) is not installed"

# The first existing cluster, or a new one of the newest installed version on port 5432.
read -r VER NAZWA PORT STATUS _ < <(pg_lsclusters -h | head -n 1) || true
if [ -z "${VER:-}" ]; then
    VER="$(ls /usr/lib/postgresql | sort -V | tail -n 1)"
    [ -n "$VER" ] || blad "no PostgreSQL server version found in /usr/lib/postgresql"
    NAZWA=main
    PORT=5432
    pg_createcluster --encoding=UTF8 --locale=C.UTF-8 -p "$PORT" "$VER" "$NAZWA" >/dev/null
    STATUS=down
fi
[ "$PORT" = 5432 ] || echo "start-db.sh: warning: cluster $VER/$NAZWA listens on port $PORT, not 5432" >&2

# Listen on localhost only.
if [ "$(pg_conftool -s "$VER" "$NAZWA" show listen_addresses 2>/dev/null || true)" != "localhost" ]; then
    pg_conftool "$VER" "$NAZWA" set listen_addresses localhost
    if [ "$STATUS" = online ]; then pg_ctlcluster "$VER" "$NAZWA" restart; fi
fi
if [ "$(pg_lsclusters -h | awk -v v="$VER" -v n="$NAZWA" '$1 == v && $2 == n {print $4}')" != online ]; then
    pg_ctlcluster "$VER" "$NAZWA" start
fi
for _ in $(seq 1 30); do
    pg_isready -q -h localhost -p "$PORT" && break
    sleep 1
done
pg_isready -q -h localhost -p "$PORT" || blad "PostgreSQL $VER/$NAZWA does not answer on localhost:$PORT"

jako_postgres() { runuser -u postgres -- psql -X -q -v ON_ERROR_STOP=1 -p "$PORT" -d postgres "$@"; }

if [ "$(jako_postgres -tAc "SELECT 1 FROM pg_roles WHERE rolname = '$ROLA'")" != 1 ]; then
    jako_postgres -c "CREATE ROLE $ROLA LOGIN PASSWORD '$HASLO'"
fi
jako_postgres -c "ALTER ROLE $ROLA SET search_path = dbo, cdn, public"
if [ "$(jako_postgres -tAc "SELECT 1 FROM pg_database WHERE datname = '$BAZA'")" != 1 ]; then
    jako_postgres -c "CREATE DATABASE $BAZA OWNER $ROLA ENCODING 'UTF8' TEMPLATE template0 LC_COLLATE 'C.UTF-8' LC_CTYPE 'C.UTF-8'"
fi

PGPASSWORD="$HASLO" psql -X -q -v ON_ERROR_STOP=1 -h localhost -p "$PORT" -U "$ROLA" -d "$BAZA" -f "$DIR/optima.sql" \
    || blad "loading optima.sql failed"
echo "start-db.sh: database $BAZA ready on localhost:$PORT (PostgreSQL $VER/$NAZWA)"
