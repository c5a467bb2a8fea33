#!/usr/bin/env bash
# bash run.sh start : installs what is missing, starts PostgreSQL (schema and sample data), builds,
#                     lays out the web root and serves it with fastcgi-mono-server4 behind nginx.
# bash run.sh test  : the same, then builds and runs the tests against the served site.
# Settings (environment): ADDRESS (127.0.0.1) that nginx and fastcgi listen on, DB_PORT (5432),
# WEB_PORT (8080), FCGI_PORT (9000), WEBROOT (./webroot).
set -euo pipefail
cd "$(dirname "$0")"
top=$(pwd)
ADDRESS=${ADDRESS:-127.0.0.1}
DB_PORT=${DB_PORT:-5432}
WEB_PORT=${WEB_PORT:-8080}
FCGI_PORT=${FCGI_PORT:-9000}
WEBROOT=${WEBROOT:-$top/webroot}
export DOTNET_CLI_TELEMETRY_OPTOUT=1 DOTNET_NOLOGO=1

# --- install ---
need=()
for pair in mono:mono-devel mcs:mono-devel fastcgi-mono-server4:mono-fastcgi-server4 nginx:nginx \
            pg_ctlcluster:postgresql llvm-rc:llvm curl:curl; do
  command -v "${pair%%:*}" >/dev/null || need+=("${pair#*:}")
done
if [ ${#need[@]} -gt 0 ]; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq "${need[@]}" >/dev/null
fi

# --- database: a fresh one with the schema and sample data ---
cluster=$(pg_lsclusters -h | awk 'NR==1 {print $1" "$2}')
if [ -z "$cluster" ]; then
  cluster="$(ls /usr/lib/postgresql | sort -n | tail -1) main"
  pg_createcluster $cluster >/dev/null
fi
pg_conftool $cluster set port "$DB_PORT"
pg_ctlcluster $cluster restart
pgsu() { runuser -u postgres -- psql -p "$DB_PORT" -v ON_ERROR_STOP=1 -qc "$1"; }
pgsu "DROP DATABASE IF EXISTS ayurveda WITH (FORCE)"
pgsu "DROP ROLE IF EXISTS ayurveda"
pgsu "CREATE ROLE ayurveda LOGIN PASSWORD 'ayurveda'"
pgsu "CREATE DATABASE ayurveda OWNER ayurveda"
export CAS_DB="Host=127.0.0.1;Port=$DB_PORT;Database=ayurveda;Username=ayurveda;Password=ayurveda"
for f in schema sample; do
  PGPASSWORD=ayurveda psql -h 127.0.0.1 -p "$DB_PORT" -U ayurveda -d ayurveda -v ON_ERROR_STOP=1 -q -f "src/Database/$f.sql"
done

# --- build and lay out the web root ---
dotnet build src/App.vbproj -c Release -nologo -v q
dotnet build stubs/Stubs.vbproj -c Release -nologo -v q
rm -rf "$WEBROOT"
mkdir -p "$WEBROOT"
cp -r src/Web/. "$WEBROOT/"
cp src/bin/Release/net48/*.dll stubs/bin/Release/net48/Stubs.dll "$WEBROOT/bin/"
sed -i "s/Port=5432;/Port=$DB_PORT;/" "$WEBROOT/Web.config"

# --- serve ---
pkill -f "fastcgi-mono-server4.*tcp:$ADDRESS:$FCGI_PORT" || true
[ -f "$top/.nginx.pid" ] && kill "$(cat "$top/.nginx.pid")" 2>/dev/null || true
mkdir -p "$top/.nginx"
cat > "$top/.nginx/nginx.conf" <<CONF
worker_processes 1;
pid $top/.nginx.pid;
error_log $top/.nginx/error.log;
events {}
http {
  access_log off;
  client_body_temp_path $top/.nginx/body;
  fastcgi_temp_path $top/.nginx/fastcgi;
  proxy_temp_path $top/.nginx/proxy;
  uwsgi_temp_path $top/.nginx/uwsgi;
  scgi_temp_path $top/.nginx/scgi;
  server {
    listen $ADDRESS:$WEB_PORT;
    root $WEBROOT;
    location / {
      fastcgi_pass $ADDRESS:$FCGI_PORT;
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
    }
  }
}
CONF
sleep 1
nginx -c "$top/.nginx/nginx.conf"
nohup fastcgi-mono-server4 /applications=/:"$WEBROOT" /socket=tcp:"$ADDRESS:$FCGI_PORT" > "$top/.nginx/fastcgi.log" 2>&1 &
export SITE_URL="http://$ADDRESS:$WEB_PORT"
for _ in $(seq 60); do
  curl -sf -o /dev/null "$SITE_URL/SignIn.axd" && break
  sleep 1
done
curl -sf -o /dev/null "$SITE_URL/SignIn.axd" || { echo "the site did not come up; see .nginx/fastcgi.log"; exit 1; }
echo "Sign in: $SITE_URL/SignIn.axd?UserCode=U01&UserName=Demo%20User&HoCode=H01"
echo "Page:    $SITE_URL/Ayurveda/AyurvedaHome.aspx"

if [ "${1:-start}" = test ]; then
  dotnet build tests/Tests.vbproj -c Release -nologo -v q
  runner=$(ls -d ~/.nuget/packages/nunit.consolerunner/*/tools | tail -1)
  set +e
  mono "$runner/nunit3-console.exe" tests/bin/Release/net48/Tests.dll --noresult | tee "$top/.nginx/tests.log"
  status=${PIPESTATUS[0]}
  set -e
  sed -n 's/.*Test Count: [0-9]*, Passed: \([0-9]*\), Failed: \([0-9]*\).*/\1 passed, \2 failed/p' "$top/.nginx/tests.log"
  exit "$status"
fi
