#!/usr/bin/env bash
# Builds the module and serves it in the stand-in portal (stubs/site) on 127.0.0.1:$PORT:
# fastcgi-mono-server4 behind nginx, with PostgreSQL for the data provider.
#   bash stubs/site.sh start   serves the site until Ctrl-C
#   bash stubs/site.sh test    serves it, runs the tests against it, then stops it
set -euo pipefail
cd "$(dirname "$0")/.."
SITE=$PWD/stubs/site PORT=${PORT:-8080} FCGI_PORT=${FCGI_PORT:-9080}
export SITE_URL=http://127.0.0.1:$PORT/Default.aspx MAIL_DIR=$SITE/App_Data/Mail

# PostgreSQL running, with the module's role, database and table.
command -v pg_ctlcluster >/dev/null || { apt-get update && apt-get install -y postgresql; }
pg_lsclusters -h | awk '$4 != "online" { print $1, $2 }' | while read -r version cluster; do pg_ctlcluster "$version" "$cluster" start; done
sql() { su postgres -c "psql -tAc \"$1\""; }
[ "$(sql "SELECT 1 FROM pg_roles WHERE rolname = 'simplefeedback'")" = 1 ] || sql "CREATE ROLE simplefeedback LOGIN PASSWORD 'simplefeedback'"
[ "$(sql "SELECT 1 FROM pg_database WHERE datname = 'simplefeedback'")" = 1 ] || sql "CREATE DATABASE simplefeedback OWNER simplefeedback"
PGPASSWORD=simplefeedback psql -q -h 127.0.0.1 -U simplefeedback -d simplefeedback -f src/Providers/PostgreSqlDataProvider/SimpleFeedback.sql

dotnet build src/Providers/PostgreSqlDataProvider/PostgreSqlDataProvider.vbproj -o "$SITE/bin"
mkdir -p "$MAIL_DIR"
RUN=$(mktemp -d)
cat > "$RUN/nginx.conf" <<EOF
daemon off; pid $RUN/nginx.pid; error_log $RUN/error.log;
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
FCGI=$!
nginx -c "$RUN/nginx.conf" &
NGINX=$!
trap 'kill $FCGI $NGINX; rm -rf "$RUN"' EXIT
echo "Serving $SITE_URL; mail goes to $MAIL_DIR"

if [ "${1:-start}" = start ]; then wait; exit; fi
for _ in $(seq 60); do curl -sf -o /dev/null "$SITE_URL" && break; sleep 2; done
dotnet build tests/Tests.vbproj
mono "$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" tests/bin/Debug/net48/Tests.dll
