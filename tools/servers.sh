#!/usr/bin/env bash
# servers.sh start|stop: the throw-away PostgreSQL server on 127.0.0.1:$PGPORT (data in a temporary
# folder) with every part's schema (NNN_Part/sql/<database>.sql, loaded into <database>), and the
# SQL Server stand-in (stubs/SqlServer, built) on 127.0.0.1:$TDSPORT (default 1433) in front of it.
cd "$(dirname "${BASH_SOURCE[0]}")/.."
export LC_ALL=C.UTF-8   # psql and the server in the C locale (the runs themselves keep LANG)
export PGHOST=${PGHOST:-127.0.0.1} PGPORT=${PGPORT:-5433} PGUSER=${PGUSER:-postgres}
PGBIN=$(ls -d /usr/lib/postgresql/*/bin | sort -V | tail -1)
STATE=/tmp/kasse-servers-$PGPORT
as_pg() { if [ "$(id -u)" = 0 ]; then runuser -u postgres -- "$@"; else "$@"; fi; }
case "$1" in
start)
  "$0" stop >/dev/null 2>&1
  mkdir -p "$STATE"; DATA=$(mktemp -d /tmp/kasse-pg.XXXXXX); echo "$DATA" > "$STATE/data"
  [ "$(id -u)" = 0 ] && chown postgres "$DATA"
  as_pg "$PGBIN/initdb" -D "$DATA" -U postgres -A trust -E UTF8 --locale=C.UTF-8 >/dev/null || exit 1
  as_pg "$PGBIN/pg_ctl" -D "$DATA" -w -l "$DATA/log" -o "-h 127.0.0.1 -p $PGPORT -k $DATA" start >/dev/null || { cat "$DATA/log"; exit 1; }
  for f in $(ls */sql/*.sql 2>/dev/null); do
    db=$(basename "$f"); db=${db%%.*}; db=${db,,}
    psql -qAt -d postgres -c "SELECT 1 FROM pg_database WHERE datname='$db'" | grep -q 1 || createdb "$db"
    psql -q -v ON_ERROR_STOP=1 -d "$db" -f "$f" >/dev/null || { echo "schema $f failed"; exit 1; }
  done
  mono stubs/SqlServer/bin/Debug/net48/SqlServer.exe "${TDSPORT:-1433}" >"$DATA/sqlserver.log" 2>&1 &
  echo $! > "$STATE/sqlserver.pid"
  for i in $(seq 100); do grep -qs listening "$DATA/sqlserver.log" || ! kill -0 $! 2>/dev/null && break; sleep 0.1; done
  grep -qs listening "$DATA/sqlserver.log" || { echo "SQL Server stand-in did not start:"; cat "$DATA/sqlserver.log"; }
  ;;
stop)
  [ -f "$STATE/data" ] || exit 0
  DATA=$(cat "$STATE/data")
  [ -f "$STATE/sqlserver.pid" ] && kill "$(cat "$STATE/sqlserver.pid")" 2>/dev/null
  as_pg "$PGBIN/pg_ctl" -D "$DATA" -m fast stop >/dev/null 2>&1
  rm -rf "$DATA" "$STATE"
  ;;
esac
