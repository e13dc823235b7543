#!/usr/bin/env bash
# servers.sh start|stop: the throw-away PostgreSQL server on 127.0.0.1:$PGPORT (data in a temporary
# folder) with every part's schema (NNN_Part/sql/<database>.sql, loaded into <database>).
cd "$(dirname "${BASH_SOURCE[0]}")/.."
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
  ;;
stop)
  [ -f "$STATE/data" ] || exit 0
  DATA=$(cat "$STATE/data")
  as_pg "$PGBIN/pg_ctl" -D "$DATA" -m fast stop >/dev/null 2>&1
  rm -rf "$DATA" "$STATE"
  ;;
esac
