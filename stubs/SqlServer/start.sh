#!/usr/bin/env bash
# Stands in for Microsoft SQL Server, which cannot run here: starts PostgreSQL, creates the catalog
# SEPABeitragNG from 001_SEPABeitragNG/db/*.sql (name order) when it does not exist or those files changed
# since it was made, builds and starts the TDS endpoint on 127.0.0.1:${SQLSTANDIN_PORT:-1433} and waits until it accepts connections. Idempotent.
#   start.sh --reset   drops the catalog and creates it again from db/*.sql
set -uo pipefail
here=$(cd "$(dirname "$0")" && pwd)
root=$(cd "$here/../.." && pwd)
port=${SQLSTANDIN_PORT:-1433}
db=SEPABeitragNG
dbdir=$root/001_SEPABeitragNG/db
exe=$here/bin/Debug/SqlServerStandIn.exe
pidfile=/tmp/sqlserver-standin.$port.pid

as_pg() { (cd / && export PGOPTIONS="-c client_min_messages=warning" && if [ "$(id -u)" = 0 ]; then runuser -u postgres -- "$@"; else sudo -n -u postgres "$@"; fi); }
listening() { (exec 3<>"/dev/tcp/127.0.0.1/$1") 2>/dev/null; }

# PostgreSQL
ver=$(ls /usr/lib/postgresql 2>/dev/null | sort -V | tail -1)
[ -n "$ver" ] || { echo "start.sh: PostgreSQL is not installed"; exit 1; }
if ! listening 5432; then
  pg_lsclusters -h 2>/dev/null | awk '{print $1" "$2}' | grep -qx "$ver main" || pg_createcluster "$ver" main >/dev/null
  pg_ctlcluster "$ver" main start || { echo "start.sh: PostgreSQL did not start"; exit 1; }
  for _ in $(seq 60); do listening 5432 && break; sleep 0.5; done
fi
as_pg psql -qX -c "ALTER USER postgres PASSWORD 'postgres'" >/dev/null || exit 1

# the catalog: made again when db/*.sql changed since it was made (or with --reset)
files=$(ls "$dbdir"/*.sql 2>/dev/null | LC_ALL=C sort)
hash=db:$(cat $files /dev/null | sha1sum | cut -c1-40)
made=$(as_pg psql -qXtA -c "SELECT coalesce(shobj_description(oid, 'pg_database'), '-') FROM pg_database WHERE datname = '$db'")
# CI (CI=true) always starts from a fresh catalog, as a new machine would.
if [ -n "$made" ] && { [ "${1:-}" = "--reset" ] || [ "$made" != "$hash" ] || [ "${CI:-}" = "true" ]; }; then
  as_pg psql -qX -c "DROP DATABASE IF EXISTS \"$db\" WITH (FORCE)" >/dev/null || exit 1
  made=
fi
if [ -z "$made" ]; then
  as_pg psql -qX -c "CREATE DATABASE \"$db\" TEMPLATE template0 ENCODING 'UTF8'" >/dev/null || exit 1
  for f in $files; do
    if ! as_pg psql -qX -v ON_ERROR_STOP=1 -d "$db" -f - < "$f" >/dev/null; then
      echo "start.sh: $f failed; catalog $db dropped"
      as_pg psql -qX -c "DROP DATABASE IF EXISTS \"$db\" WITH (FORCE)" >/dev/null
      exit 1
    fi
  done
  as_pg psql -qX -c "COMMENT ON DATABASE \"$db\" IS '$hash'" >/dev/null
fi

# the endpoint
if [ ! -f "$exe" ] || [ -n "$(find "$here" -maxdepth 1 \( -name '*.vb' -o -name '*.vbproj' \) -newer "$exe")" ]; then
  dotnet build "$here/SqlServer.vbproj" -nologo -v q >/tmp/sqlserver-standin.build 2>&1 || { cat /tmp/sqlserver-standin.build; exit 1; }
  touch "$exe"
  [ -f "$pidfile" ] && kill "$(cat "$pidfile")" 2>/dev/null && sleep 1
fi
if ! listening "$port"; then
  nohup mono "$exe" "$port" "$dbdir" >/tmp/sqlserver-standin.out 2>&1 &
  echo $! > "$pidfile"
  for _ in $(seq 60); do listening "$port" && break; sleep 0.5; done
  listening "$port" || { echo "start.sh: endpoint did not start"; cat /tmp/sqlserver-standin.out; exit 1; }
fi
echo "SQL Server stand-in on 127.0.0.1:$port (catalog $db)"
