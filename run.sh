#!/usr/bin/env bash
# ./run.sh build | start | stop | test   (start: MariaDB + web host on http://127.0.0.1:8081/)
set -euo pipefail
ROOT=$(cd "$(dirname "$0")" && pwd)
RUN="$ROOT/run"
CS="Data Source=127.0.0.1,33061;Initial Catalog=iinv;User ID=root;Password="
SQL="mariadb --no-defaults -h127.0.0.1 -P33061 -uroot"
URL="http://127.0.0.1:8081/iInvMgmt/Inventory/Search.aspx"

build() {
  dotnet build "$ROOT/stubs/SqlServer/Load/SqlServerLoad.vbproj" -nologo -v q
  dotnet build "$ROOT/src/iInvMgmt.vbproj" -nologo -v q
}

wait_for() { for _ in $(seq 1 "$2"); do eval "$1" >/dev/null 2>&1 && return 0; sleep 1; done; echo "timed out: $1" >&2; return 1; }

start() {
  mkdir -p "$RUN"/{logs,images,tmp}
  if [ ! -d "$RUN/mariadb/mysql" ]; then
    mariadb-install-db --no-defaults --datadir="$RUN/mariadb" --user=root --auth-root-authentication-method=normal >"$RUN/logs/mariadb-install.log"
  fi
  if ! $SQL -e "SELECT 1" >/dev/null 2>&1; then
    mariadbd --no-defaults --datadir="$RUN/mariadb" --user=root --port=33061 --bind-address=127.0.0.1 \
      --socket="$RUN/mariadb.sock" --pid-file="$RUN/mariadb.pid" --lower-case-table-names=1 \
      --sql-mode=NO_BACKSLASH_ESCAPES --character-set-server=utf8mb4 --collation-server=utf8mb4_general_ci \
      >"$RUN/logs/mariadb.log" 2>&1 &
    wait_for "$SQL -e 'SELECT 1'" 60
  fi
  if [ "$($SQL -N -e "SELECT COUNT(*) FROM information_schema.tables WHERE table_schema='iinv'")" = 0 ]; then
    $SQL -e "CREATE DATABASE IF NOT EXISTS iinv"
    for f in schema data; do sed "s|@@RUNDIR@@|$RUN|g" "$ROOT/db/$f.sql" >"$RUN/tmp/$f.sql"; done
    mono "$ROOT/stubs/SqlServer/bin/SqlServerLoad.exe" "$CS" "$RUN/tmp/schema.sql" "$RUN/tmp/data.sql"
  fi
  # the blank image shown for items without one
  [ -f "$RUN/images/NoImage.gif" ] || printf 'GIF89a\x01\x00\x01\x00\x80\x00\x00\xff\xff\xff\x00\x00\x00!\xf9\x04\x01\x00\x00\x00\x00,\x00\x00\x00\x00\x01\x00\x01\x00\x00\x02\x02D\x01\x00;' >"$RUN/images/NoImage.gif"
  if ! [ -f "$RUN/fastcgi.pid" ] || ! kill -0 "$(cat "$RUN/fastcgi.pid")" 2>/dev/null; then
    MONO_IOMAP=all setsid mono /usr/lib/mono/4.5/fastcgi-mono-server4.exe --applications="/:$ROOT/src" --socket=tcp:127.0.0.1:9001 \
      >"$RUN/logs/fastcgi.log" 2>&1 & echo $! >"$RUN/fastcgi.pid"
  fi
  if ! [ -f "$RUN/nginx.pid" ] || ! kill -0 "$(cat "$RUN/nginx.pid")" 2>/dev/null; then
    nginx -p "$RUN" -c "$ROOT/nginx.conf" >"$RUN/logs/nginx.log" 2>&1 &
  fi
  wait_for "curl -sf -o /dev/null --max-time 120 '$URL'" 180
  echo "$URL"
}

stop() {
  for p in nginx fastcgi mariadb; do
    [ -f "$RUN/$p.pid" ] && kill "$(cat "$RUN/$p.pid")" 2>/dev/null || true
    rm -f "$RUN/$p.pid"
  done
}

case "${1:-}" in
  build) build ;;
  start) start ;;
  stop) stop ;;
  test)
    build; start; trap stop EXIT; set +e
    dotnet test "$ROOT/tests/Tests.vbproj" -nologo 2>&1 | tee "$RUN/logs/test.log"
    rc=${PIPESTATUS[0]}
    sed -nE 's/.*Failed: *([0-9]+), Passed: *([0-9]+).*/\2 passed, \1 failed/p' "$RUN/logs/test.log" | tail -1
    exit "$rc" ;;
  *) echo "usage: $0 build|start|stop|test" >&2; exit 2 ;;
esac
