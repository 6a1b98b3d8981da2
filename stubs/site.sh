#!/usr/bin/env bash
# Builds the module and serves it in the stand-in portal (stubs/site) on 127.0.0.1:$PORT:
# fastcgi-mono-server4 behind nginx, with PostgreSQL for the data provider.
#   bash stubs/site.sh start   serves the site until Ctrl-C
#   bash stubs/site.sh test    serves it, runs the tests against it, then stops it
set -euo pipefail
cd "$(dirname "$0")/.."
SITE=$PWD/stubs/site PORT=${PORT:-8080} FCGI_PORT=${FCGI_PORT:-9080}
export SITE_DIR=$SITE SITE_URL=http://127.0.0.1:$PORT/Default.aspx

# PostgreSQL running, with the module's role, database and table; what this starts, it stops.
command -v pg_ctlcluster >/dev/null || { apt-get update && apt-get install -y postgresql; }
STARTED=$(pg_lsclusters -h | awk '$4 != "online" { print $1 "/" $2 }')
RUN=$(mktemp -d) PIDS=
trap '[ -z "$PIDS" ] || kill $PIDS; rm -rf "$RUN"; for c in $STARTED; do pg_ctlcluster "${c%/*}" "${c#*/}" stop; done' EXIT
for c in $STARTED; do pg_ctlcluster "${c%/*}" "${c#*/}" start; done
sql() { su postgres -c "psql -tAc \"$1\""; }
[ "$(sql "SELECT 1 FROM pg_roles WHERE rolname = 'simplefeedback'")" = 1 ] || sql "CREATE ROLE simplefeedback LOGIN PASSWORD 'simplefeedback'"
[ "$(sql "SELECT 1 FROM pg_database WHERE datname = 'simplefeedback'")" = 1 ] || sql "CREATE DATABASE simplefeedback OWNER simplefeedback"
PGPASSWORD=simplefeedback psql -q -h 127.0.0.1 -U simplefeedback -d simplefeedback -f src/Providers/PostgreSqlDataProvider/SimpleFeedback.sql

dotnet build src/Providers/PostgreSqlDataProvider/PostgreSqlDataProvider.vbproj -o "$SITE/bin"
mkdir -p "$SITE/App_Data/Mail"
cat > "$RUN/nginx.conf" <<EOF
daemon off; master_process off; pid $RUN/nginx.pid; error_log $RUN/error.log;
events {}
http {
  access_log off; client_body_temp_path $RUN; fastcgi_temp_path $RUN;
  server {
    listen 127.0.0.1:$PORT;
    location / {
      root $SITE; fastcgi_index Default.aspx; fastcgi_pass 127.0.0.1:$FCGI_PORT;
      include /etc/nginx/fastcgi_params; fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
    }
  }
}
EOF
fastcgi-mono-server4 /applications=/:"$SITE" /socket=tcp:127.0.0.1:"$FCGI_PORT" > "$RUN/fastcgi.log" 2>&1 &
PIDS=$!
nginx -c "$RUN/nginx.conf" &
PIDS="$PIDS $!"
echo "Serving $SITE_URL; mail goes to $SITE/App_Data/Mail"

if [ "${1:-start}" = start ]; then wait; exit; fi
for _ in $(seq 60); do curl -sf -o /dev/null "$SITE_URL" && break; sleep 2; done
dotnet build tests/Tests.vbproj
mono "$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" tests/bin/Debug/net48/Tests.dll
