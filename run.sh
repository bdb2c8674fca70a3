#!/usr/bin/env bash
# eLeave: ./run.sh        installs, builds and starts the site on http://127.0.0.1:8080/ (Ctrl-C stops all)
#         ./run.sh test   the same stack, then the tests in tests/, then stops
#         ./run.sh build  installs and builds only
#         ./run.sh reload reloads the database of a running stack from src/App_Data
set -euo pipefail
cd "$(dirname "$0")"
ROOT=$PWD
RUN=$ROOT/.run
WEB_PORT=8080 FCGI_PORT=9000 PG_PORT=54320 SQL_PORT=14330 SMTP_PORT=2525
export MONO_IOMAP=all
ulimit -n 65536 2>/dev/null || true   # the code leaves many connections to the garbage collector

install() {
  local need=()
  for p in mono-complete mono-fastcgi-server4 nginx-light python3-aiosmtpd postgresql; do
    dpkg -s "$p" >/dev/null 2>&1 || need+=("$p")
  done
  if [ ${#need[@]} -gt 0 ]; then
    apt-get update -q
    DEBIAN_FRONTEND=noninteractive apt-get install -y -q "${need[@]}"
  fi
  (cd src && npm ci --no-audit --no-fund --loglevel=error)
}

build() {
  dotnet build src/App.vbproj -nologo -v q
  dotnet build stubs/SqlServer/SqlServer.vbproj -c Release -nologo -v q
}

stop() {
  [ -f "$RUN/nginx.pid" ] && kill "$(cat "$RUN/nginx.pid")" 2>/dev/null || true
  for f in "$RUN"/*.bgpid; do [ -f "$f" ] && kill "$(cat "$f")" 2>/dev/null || true; done
  [ -d "$RUN/pg" ] && su postgres -c "/usr/lib/postgresql/15/bin/pg_ctl -D '$RUN/pg' -m fast stop" >/dev/null 2>&1 || true
  return 0
}

bg() { # name command...: runs in the background, logs in .run/name.log
  local name=$1; shift
  "$@" >"$RUN/$name.log" 2>&1 &
  echo $! >"$RUN/$name.bgpid"
}

wait_port() {
  for _ in $(seq 1 120); do (echo >/dev/tcp/127.0.0.1/"$1") 2>/dev/null && return 0; sleep 0.5; done
  echo "port $1 did not open" >&2; return 1
}

load_db() { # (re)creates the eleave database from src/App_Data/*.sql
  psql -q -h 127.0.0.1 -p $PG_PORT -U postgres -c "DROP DATABASE IF EXISTS eleave WITH (FORCE)" -c "CREATE DATABASE eleave"
  for f in src/App_Data/*.sql; do psql -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -p $PG_PORT -U postgres eleave -f "$f" >/dev/null; done
}

start() {
  stop
  rm -rf "$RUN"; mkdir -p "$RUN"/mail/{tmp,new,cur}
  # PostgreSQL, loaded from src/App_Data on each start
  mkdir -p "$RUN/pg" && chown postgres "$RUN" "$RUN/pg"
  su postgres -c "/usr/lib/postgresql/15/bin/initdb -D '$RUN/pg' -U postgres --auth=trust" >"$RUN/initdb.log"
  su postgres -c "/usr/lib/postgresql/15/bin/pg_ctl -D '$RUN/pg' -o '-p $PG_PORT -k $RUN -c listen_addresses=127.0.0.1 -c max_connections=500' -l '$RUN/pg.log' -w start" >/dev/null
  load_db
  # SQL Server stand-in, mail server, web server
  bg sqlserver dotnet stubs/SqlServer/bin/Release/net10.0/SqlServer.dll
  bg smtp /usr/bin/python3 -m aiosmtpd -n -l 127.0.0.1:$SMTP_PORT -c aiosmtpd.handlers.Mailbox "$RUN/mail"
  bg fastcgi fastcgi-mono-server4 /applications=/:"$ROOT/src/" /socket=tcp:127.0.0.1:$FCGI_PORT
  cat >"$RUN/nginx.conf" <<NGINX
pid $RUN/nginx.pid;
error_log $RUN/nginx-error.log;
events {}
http {
  include /etc/nginx/mime.types;
  access_log off;
  client_max_body_size 10m;
  server {
    listen 127.0.0.1:$WEB_PORT;
    root $ROOT/src;
    location ~ /(bin|obj|App_Data)/ { deny all; }
    location / {
      index Login.aspx;
      try_files \$uri @mono;
    }
    location ~ \.(aspx|asmx|ashx|axd)$ { try_files /nonexistent @mono; }
    location @mono {
      include /etc/nginx/fastcgi_params;
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_param PATH_INFO "";
      fastcgi_pass 127.0.0.1:$FCGI_PORT;
    }
  }
}
NGINX
  nginx -c "$RUN/nginx.conf"
  wait_port $SQL_PORT; wait_port $SMTP_PORT; wait_port $FCGI_PORT; wait_port $WEB_PORT
  # the first request compiles the markup
  curl -s -o /dev/null --max-time 300 "http://127.0.0.1:$WEB_PORT/Login.aspx" || true
  echo "eLeave is at http://127.0.0.1:$WEB_PORT/Login.aspx (mail in $RUN/mail)"
}

case "${1:-start}" in
  build) install; build ;;
  test)
    install; build; start
    trap stop EXIT
    dotnet test tests/Tests.vbproj -nologo ;;
  start)
    install; build; start
    trap stop EXIT INT TERM
    echo "Ctrl-C stops it."; while sleep 3600; do :; done ;;
  stop) stop ;;
  reload) load_db ;;
  *) echo "usage: $0 [start|test|build|reload|stop]" >&2; exit 2 ;;
esac
