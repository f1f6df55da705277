#!/usr/bin/env bash
# Starts or stops the portal on 127.0.0.1: the SQL Server stand-in, Mono's FastCGI server with the
# site, and nginx in front of it.   bash site.sh start | stop
# SITE_PORT (default 8080) is the one place the site's port is set. The site folder is the portal's
# BasePath (Data, ReportFolders, logs; web.config's "." is the folder the site is started from), and the
# SMTP stand-in (port 2525, as in the configs) writes the mail as .eml files into its Data/Mail.
# SITE_DIR, DB_PORT, DB_FILE and RUN_DIR let the tests run a copy of the site on their own database;
# DB_PORT=none starts no stand-ins.
set -uo pipefail
cd "$(dirname "$0")"
ROOT=$PWD
SITE_PORT=${SITE_PORT:-8080}
SITE_DIR=${SITE_DIR:-$ROOT/MelraVel}
DB_PORT=${DB_PORT:-14330}
DB_FILE=${DB_FILE:-$ROOT/run/Dorveno.db}
RUN_DIR=${RUN_DIR:-$ROOT/run}
FCGI_PORT=${FCGI_PORT:-$((SITE_PORT + 1000))}

stop() {
  for name in nginx fastcgi sqlserver smtp; do
    [ -f "$RUN_DIR/$name.pid" ] && kill "$(cat "$RUN_DIR/$name.pid")" 2>/dev/null
    rm -f "$RUN_DIR/$name.pid"
  done
  return 0
}

case "${1:-start}" in
start)
  mkdir -p "$RUN_DIR" "$SITE_DIR/Data/Mail" "$SITE_DIR/Data/ScheduledOutput" "$SITE_DIR/ReportFolders/Reports" "$SITE_DIR/logs" "$SITE_DIR/Style"
  if [ "$DB_PORT" != none ]; then
    dotnet stubs/SqlServer/bin/Debug/net10.0/SqlServer.dll "$DB_PORT" "$DB_FILE" JalnoNix/Database/Dorveno.sql > "$RUN_DIR/sqlserver.log" 2>&1 &
    echo $! > "$RUN_DIR/sqlserver.pid"
    for i in $(seq 50); do grep -q listening "$RUN_DIR/sqlserver.log" && break; sleep 0.2; done
    dotnet stubs/Smtp/bin/Debug/net10.0/Smtp.dll 2525 "$SITE_DIR/Data/Mail" > "$RUN_DIR/smtp.log" 2>&1 &
    echo $! > "$RUN_DIR/smtp.pid"
  fi
  (cd "$SITE_DIR" && MONO_IOMAP=all exec fastcgi-mono-server4 /applications=/:"$SITE_DIR" /socket=tcp:127.0.0.1:$FCGI_PORT > "$RUN_DIR/fastcgi.log" 2>&1) &
  echo $! > "$RUN_DIR/fastcgi.pid"
  cat > "$RUN_DIR/nginx.conf" <<CONF
daemon off;
pid $RUN_DIR/nginx.nginxpid;
error_log $RUN_DIR/nginx-error.log;
events { worker_connections 64; }
http {
  access_log off;
  client_body_temp_path $RUN_DIR/body;
  fastcgi_temp_path $RUN_DIR/fastcgi_temp;
  client_max_body_size 50m;
  server {
    listen 127.0.0.1:$SITE_PORT;
    root $SITE_DIR;
    location / {
      index Default.aspx;
      fastcgi_pass 127.0.0.1:$FCGI_PORT;
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
    }
  }
}
CONF
  nginx -c "$RUN_DIR/nginx.conf" -p "$RUN_DIR" > /dev/null 2>&1 &
  echo $! > "$RUN_DIR/nginx.pid"
  echo "site: http://127.0.0.1:$SITE_PORT/  (stop: bash site.sh stop)"
  ;;
stop) stop ;;
esac
