#!/usr/bin/env bash
# Installs what a new machine lacks, builds, and starts the report: PostgreSQL with db/schema.sql,
# the SQL Server stand-in (stubs/SqlServer), Xvfb on :99 for the message boxes, Mono's FastCGI
# server and nginx on 127.0.0.1:8080. `bash start.sh stop` stops them all.
set -euo pipefail
root=$(cd "$(dirname "$0")" && pwd)
run=$root/.run
mkdir -p "$run"

stop() {
  for name in nginx fastcgi stub xvfb; do
    [ -f "$run/$name.pid" ] && kill "$(cat "$run/$name.pid")" 2>/dev/null || true
    rm -f "$run/$name.pid"
  done
}
if [ "${1:-}" = stop ]; then stop; pg_ctlcluster 15 main stop 2>/dev/null || true; exit 0; fi
stop

need=""
for pair in /usr/lib/postgresql/15/bin/postgres:postgresql mono:mono-complete fastcgi-mono-server4:mono-fastcgi-server4 nginx:nginx-light Xvfb:xvfb xdotool:xdotool xdpyinfo:x11-utils; do
  command -v "${pair%%:*}" >/dev/null || need="$need ${pair#*:}"
done
if [ -n "$need" ]; then
  apt-get update -q && DEBIAN_FRONTEND=noninteractive apt-get install -y -q $need
fi
(cd "$root" && npm install --no-audit --no-fund --silent)
dotnet build "$root/src/RptGlobalesRensalix.vbproj" -nologo -v q
dotnet build "$root/stubs/SqlServer/SqlServer.vbproj" -nologo -v q -o "$root/stubs/SqlServer/bin"

# PostgreSQL: the role rpt owns the database conciliacion_qv; the schema and data are (re)loaded.
pg_ctlcluster 15 main start >/dev/null 2>&1 || true
runuser -u postgres -- psql -qtc "SELECT 1 FROM pg_roles WHERE rolname = 'rpt'" | grep -q 1 ||
  runuser -u postgres -- psql -qc "CREATE ROLE rpt LOGIN PASSWORD 'rpt'"
runuser -u postgres -- psql -qtc "SELECT 1 FROM pg_database WHERE datname = 'conciliacion_qv'" | grep -q 1 ||
  runuser -u postgres -- createdb -O rpt conciliacion_qv
PGPASSWORD=rpt psql -q -h 127.0.0.1 -U rpt -d conciliacion_qv -v ON_ERROR_STOP=1 -f "$root/db/schema.sql"

wait_port() { for _ in $(seq 60); do (exec 3<>"/dev/tcp/127.0.0.1/$1") 2>/dev/null && return 0; sleep 1; done; echo "port $1 did not open" >&2; return 1; }

nohup dotnet "$root/stubs/SqlServer/bin/SqlServer.dll" > "$run/stub.log" 2>&1 &
echo $! > "$run/stub.pid"
wait_port 1433

# -noreset: a server that resets when its last client leaves refuses connections meanwhile, and
# Mono, refused once, shows no message box again until it restarts.
if ! xdpyinfo -display :99 >/dev/null 2>&1; then
  rm -f /tmp/.X99-lock /tmp/.X11-unix/X99
  nohup Xvfb :99 -noreset -screen 0 1024x768x24 > "$run/xvfb.log" 2>&1 &
  echo $! > "$run/xvfb.pid"
  for _ in $(seq 30); do xdpyinfo -display :99 >/dev/null 2>&1 && break; sleep 1; done
fi
xdpyinfo -display :99 >/dev/null 2>&1 || { cat "$run/xvfb.log" >&2; echo "no X server on :99" >&2; exit 1; }

DISPLAY=:99 nohup fastcgi-mono-server4 "/applications=/:$root/src/" /socket=tcp:127.0.0.1:9000 > "$run/fastcgi.log" 2>&1 &
echo $! > "$run/fastcgi.pid"
wait_port 9000

sed "s|@ROOT@|$root|g; s|@RUN@|$run|g" "$root/nginx.conf" > "$run/nginx.conf"
nginx -c "$run/nginx.conf" -p "$run"
wait_port 8080
echo "http://127.0.0.1:8080/Rpt_VentasGlobales.aspx"
