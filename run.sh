#!/usr/bin/env bash
# ./run.sh start: builds, starts MariaDB if it is not running, loads the database script, and starts
#   SQL Server's stand-in (127.0.0.1:1433), fastcgi-mono-server4 and nginx (127.0.0.1:8080).
# ./run.sh stop: stops what start started.
# ./run.sh test: start, load the tests' data, dotnet test, stop.
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
mkdir -p .run

start() {
  dotnet build src/ZenlaNia.vbproj -nologo -v q
  dotnet build stubs/TdsStub/TdsStub.vbproj -nologo -v q -o .run/TdsStub
  if ! mysqladmin ping --silent 2>/dev/null; then service mariadb start; touch .run/mariadb.started; fi
  mysql < src/App_Data/ZenlaNia.sql
  nohup dotnet .run/TdsStub/TdsStub.dll 1433 > .run/tds.log 2>&1 &
  echo $! > .run/tds.pid
  (cd src && exec nohup fastcgi-mono-server4 /applications=/:"$PWD" /socket=tcp:127.0.0.1:9000 > ../.run/fastcgi.log 2>&1) &
  echo $! > .run/fastcgi.pid
  nginx -p "$PWD/" -c conf/nginx.conf
  for _ in $(seq 60); do
    curl -sf -o /dev/null 'http://127.0.0.1:8080/Details.asmx?WSDL' && { echo "Services on http://127.0.0.1:8080/"; return; }
    sleep 1
  done
  echo "The services did not answer; see .run/*.log" >&2; return 1
}

stop() {
  nginx -p "$PWD/" -c conf/nginx.conf -s stop 2>/dev/null || true
  for f in .run/tds.pid .run/fastcgi.pid; do [ -f "$f" ] && kill "$(cat "$f")" 2>/dev/null; rm -f "$f"; done
  if [ -f .run/mariadb.started ]; then service mariadb stop; rm -f .run/mariadb.started; fi
}

case "${1:-}" in
  start) start ;;
  stop) stop ;;
  test)
    trap stop EXIT
    start
    mysql < tests/data.sql
    dotnet test tests/ZenlaNia.Tests.vbproj -nologo ;;
  *) echo "usage: $0 start|stop|test" >&2; exit 2 ;;
esac
