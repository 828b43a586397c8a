#!/usr/bin/env bash
# Starts the WELNONO cashier module on this machine: PostgreSQL (cluster, role, database, schema
# and seed, created when missing), then the site (fastcgi-mono-server4 behind nginx) on 127.0.0.1.
#   ./start.sh            start in the background and print the start page's address
#   ./start.sh stop       stop the site
# PORT (default 8080) and FCGI_PORT (default 9000) choose the ports; RELOAD_DB=1 reloads the seed.
set -euo pipefail
root=$(cd "$(dirname "$0")" && pwd)
run="$root/run"
PORT=${PORT:-8080}
FCGI_PORT=${FCGI_PORT:-9000}

stop_site() {
  local pid
  for f in "$run/nginx.pid" "$run/mono.pid"; do
    [ -f "$f" ] || continue
    pid=$(cat "$f"); rm -f "$f"
    kill "$pid" 2>/dev/null || continue
    for _ in $(seq 50); do kill -0 "$pid" 2>/dev/null || break; sleep 0.2; done
  done
}
if [ "${1:-}" = "stop" ]; then stop_site; exit 0; fi

# PostgreSQL
pg_lsclusters -h | grep -q . || pg_createcluster 15 main >/dev/null
pg_ctlcluster 15 main start 2>/dev/null || true
for _ in $(seq 30); do pg_isready -q -h 127.0.0.1 && break; sleep 1; done
runuser -u postgres -- psql -q -v ON_ERROR_STOP=1 <<'SQL'
do $$ begin
  if not exists (select from pg_roles where rolname = 'welnono') then
    create role welnono login password 'welnono';
  end if;
end $$;
SQL
if ! runuser -u postgres -- psql -tAc "select 1 from pg_database where datname = 'welnono'" | grep -q 1; then
  runuser -u postgres -- createdb -O welnono welnono
  RELOAD_DB=1
fi
if [ "${RELOAD_DB:-0}" = 1 ]; then
  PGPASSWORD=welnono psql -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -U welnono -d welnono -f "$root/db/welnono.sql" >/dev/null
fi

# Build
[ -f "$root/src/bin/WELNONO.dll" ] || dotnet build "$root/src/WELNONO.vbproj" -c Release -nologo -v q

# Site
stop_site
mkdir -p "$run/tmp"
cat > "$run/nginx.conf" <<CONF
daemon on; user root; worker_processes 1;
pid $run/nginx.pid; error_log $run/nginx-error.log;
events { worker_connections 64; }
http {
  access_log $run/nginx-access.log;
  client_body_temp_path $run/tmp/body; proxy_temp_path $run/tmp/proxy; fastcgi_temp_path $run/tmp/fcgi;
  uwsgi_temp_path $run/tmp/uwsgi; scgi_temp_path $run/tmp/scgi;
  include /etc/nginx/mime.types;
  server {
    listen 127.0.0.1:$PORT; root $root/src; index UI_login.aspx;
    location ~* ^/(bin|obj|app_data|app_code)(/|\$) { return 404; }
    location ~* \.(js|css|png|gif|ico)\$ { }
    location / {
      fastcgi_pass 127.0.0.1:$FCGI_PORT; include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO ""; fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
    }
  }
}
CONF
MONO_IOMAP=all LANG=C.UTF-8 nohup fastcgi-mono-server4 /applications=/:"$root/src/" /socket=tcp:127.0.0.1:$FCGI_PORT /printlog \
  > "$run/mono.log" 2>&1 &
echo $! > "$run/mono.pid"
nginx -c "$run/nginx.conf"
for _ in $(seq 60); do curl -sf -o /dev/null "http://127.0.0.1:$PORT/UI_login.aspx" && break; sleep 1; done
echo "WELNONO is served at http://127.0.0.1:$PORT/UI_login.aspx"
