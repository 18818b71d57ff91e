#!/usr/bin/env bash
# The stock card page on this machine: MariaDB, the site on fastcgi-mono-server4 (Mono's ASP.NET) and nginx in front of it.
#   bash run.sh start   install what is missing, build, start MariaDB (db/schema.sql on first start) and the site; they keep running
#   bash run.sh test    the same on a fresh database holding tests/data.sql, run the tests, stop everything, print the result
#   bash run.sh stop    stop what start left running
set -eu
top=$(cd "$(dirname "$0")" && pwd)
run=/tmp/stockcard
DB_PORT=3316 FCGI_PORT=9016 WEB_PORT=8080
URL="http://127.0.0.1:$WEB_PORT/Inventory/stock.aspx?InvenID=1&LangID=2&StaffID=2&StaffRoleID=1"
export MONO_IOMAP=all

sql() { mariadb --socket="$run/mysql.sock" -uroot "$@"; }

stop() {
  for file in "$run"/*.pid; do
    local pid; pid=$(cat "$file" 2>/dev/null) || continue
    kill "$pid" 2>/dev/null && while kill -0 "$pid" 2>/dev/null; do sleep 0.2; done
    rm -f "$file"
  done
}

start() {  # $1: the database's folder under $run
  dpkg -s mono-complete mono-fastcgi-server4 nginx-light mariadb-server curl >/dev/null 2>&1 ||
    { apt-get update && DEBIAN_FRONTEND=noninteractive apt-get install -y mono-complete mono-fastcgi-server4 nginx-light mariadb-server curl; }
  dotnet build "$top/src/App.vbproj" -nologo -v q
  mkdir -p "$run" && chown mysql "$run"
  local db=$run/$1 fresh=
  [ -d "$db" ] || { mariadb-install-db --user=mysql --datadir="$db" >"$run/mariadb.log"; fresh=1; }
  mariadbd --user=mysql --datadir="$db" --socket="$run/mysql.sock" --port=$DB_PORT --bind-address=127.0.0.1 --skip-name-resolve \
    --pid-file="$run/mariadb.pid" >>"$run/mariadb.log" 2>&1 &
  for _ in $(seq 60); do sql -e 'SELECT 1' >/dev/null 2>&1 && break; sleep 0.5; done
  if [ -n "$fresh" ]; then
    sql -e "CREATE DATABASE stockcard CHARACTER SET utf8mb4; CREATE USER stock@'%' IDENTIFIED BY 'stock'; GRANT ALL ON stockcard.* TO stock@'%';"
    sql stockcard <"$top/db/schema.sql"
  fi
  fastcgi-mono-server4 /applications=/:"$top/src" /socket=tcp:127.0.0.1:$FCGI_PORT >"$run/fastcgi.log" 2>&1 &
  echo $! >"$run/fastcgi.pid"
  cat >"$run/nginx.conf" <<CONF
pid $run/nginx.pid;
error_log $run/nginx.log;
events {}
http {
  access_log off;
  server {
    listen 127.0.0.1:$WEB_PORT;
    root $top/src;
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_pass 127.0.0.1:$FCGI_PORT;
    }
  }
}
CONF
  nginx -c "$run/nginx.conf"
  for _ in $(seq 120); do curl -sf -o /dev/null "$URL" && return; sleep 1; done
  echo "the site did not answer: see $run/*.log" >&2
  return 1
}

case "${1:-}" in
  start)
    stop; start site-db
    echo "Serving $URL"
    echo "Stop it with: bash $0 stop" ;;
  test)
    stop; rm -rf "$run/test-db"; start test-db
    sql stockcard <"$top/tests/data.sql"
    set +e
    dotnet test "$top/tests/Tests.vbproj" -nologo | tee "$run/test.log"
    rc=${PIPESTATUS[0]}
    stop
    sed -n 's/.*Failed: *\([0-9]*\), Passed: *\([0-9]*\).*/\2 passed, \1 failed/p' "$run/test.log"
    exit $rc ;;
  stop) stop ;;
  *) echo "usage: bash $0 start|test|stop" >&2; exit 2 ;;
esac
