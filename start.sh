#!/usr/bin/env bash
# Builds the solution, lays out the two web apps under .run/ and serves them on 127.0.0.1 with nginx
# in front of fastcgi-mono-server4:
#   ./start.sh          build, lay out, start, print the URLs
#   ./start.sh stop     stop nginx and the FastCGI server
# Settings (environment): PORT (default 8080) for nginx, FASTCGI_PORT (default PORT+1000) for the
# FastCGI server, CONFIGURATION (default Debug).
set -euo pipefail
cd "$(dirname "$0")"
ROOT="$(pwd)"
RUN="$ROOT/.run"
PORT="${PORT:-8080}"
FASTCGI_PORT="${FASTCGI_PORT:-$((PORT + 1000))}"
CONFIGURATION="${CONFIGURATION:-Debug}"
export MONO_IOMAP=all
# Mono's EventLog keeps no entries unless pointed at a store: the site's event-log entries (051's eSync
# plug-in, EkException.WriteToEventLog) go to .run/eventlog/<log name>/, one file an entry.
export MONO_EVENTLOG_TYPE="${MONO_EVENTLOG_TYPE:-local:$RUN/eventlog}"

# Each app: URL path, folder under .run/, its project's folder, the folder holding Global.asax and
# Web.config, and what goes into its bin/: "all" built parts and stand-ins (the site, where the parts
# join through its Web.config) or only its "own" build output (the dashboard).
APPS=(
  "/|site|029_JallavikCmsUXSiteWeb/src|029_JallavikCmsUXSiteWeb|all"
  "/dashboard|dashboard|049_Jallavik/src|049_Jallavik|own"
)

stop() {
  if [ -f "$RUN/nginx/nginx.pid" ]; then
    nginx -p "$RUN/nginx" -c "$RUN/nginx/nginx.conf" -s stop 2>/dev/null || true
  fi
  if [ -f "$RUN/fastcgi.pid" ]; then
    kill "$(cat "$RUN/fastcgi.pid")" 2>/dev/null || true
    rm -f "$RUN/fastcgi.pid"
  fi
}

if [ "${1:-}" = "stop" ]; then
  stop
  echo "stopped"
  exit 0
fi

for tool in dotnet mono fastcgi-mono-server4 nginx; do
  command -v "$tool" >/dev/null || { echo "missing $tool (apt-get install -y mono-complete mono-fastcgi-server4 nginx-light)" >&2; exit 1; }
done

stop
dotnet build Jallavik.slnx -c "$CONFIGURATION" -nologo -v quiet

# Lay out each app: bin/ gets the built parts and stand-ins, then the app's own output on top
# (so its versions win), beside its Global.asax and Web.config.
mkdir -p "$RUN"
applications=""
for app in "${APPS[@]}"; do
  IFS='|' read -r vpath name project web dlls <<<"$app"
  dir="$RUN/$name"
  rm -rf "$dir"
  mkdir -p "$dir/bin"
  if [ "$dlls" = "all" ]; then
    find . \( -path ./tests -o -path ./.run -o -path ./.git \) -prune -o -type d -path "*/bin/$CONFIGURATION/net48" -print |
      while read -r out; do cp -f "$out"/*.dll "$dir/bin/" 2>/dev/null || true; done
  fi
  cp -f "$project/bin/$CONFIGURATION/net48/"*.dll "$dir/bin/"
  # The app's own files beside its bin/: Global.asax, Web.config, web services (.asmx): its folder but src/.
  tar -C "$web" --exclude=./src -cf - . | tar -C "$dir" -xf -
  sed -i "s|//127.0.0.1:8080/|//127.0.0.1:$PORT/|g" "$dir/Web.config"
  applications="${applications:+$applications,}$vpath:$dir"
done

mkdir -p "$RUN/nginx/logs" "$RUN/nginx/tmp"
cat > "$RUN/nginx/nginx.conf" <<CONF
worker_processes 1;
pid $RUN/nginx/nginx.pid;
error_log $RUN/nginx/logs/error.log;
events { worker_connections 64; }
http {
  access_log $RUN/nginx/logs/access.log;
  client_body_temp_path $RUN/nginx/tmp/body;
  fastcgi_temp_path $RUN/nginx/tmp/fastcgi;
  proxy_temp_path $RUN/nginx/tmp/proxy;
  server {
    listen 127.0.0.1:$PORT;
    server_name localhost;
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_pass 127.0.0.1:$FASTCGI_PORT;
    }
  }
}
CONF

nohup fastcgi-mono-server4 --applications="$applications" --socket="tcp:127.0.0.1:$FASTCGI_PORT" \
  --logfile="$RUN/fastcgi.log" --loglevels=Standard >"$RUN/fastcgi.out" 2>&1 &
echo $! > "$RUN/fastcgi.pid"
nginx -p "$RUN/nginx" -c "$RUN/nginx/nginx.conf"
sleep 1
if ! kill -0 "$(cat "$RUN/fastcgi.pid")" 2>/dev/null; then
  echo "fastcgi-mono-server4 did not start:" >&2
  cat "$RUN/fastcgi.out" >&2
  stop
  exit 1
fi

echo "site:      http://127.0.0.1:$PORT/api/ux/site/DevicePreviews"
echo "           http://127.0.0.1:$PORT/NotificationService.asmx"
echo "dashboard: http://127.0.0.1:$PORT/dashboard/api/ux/dashboard/query"
echo "           http://127.0.0.1:$PORT/dashboard/api/ux/dashboard/topics"
echo "stop with: ./start.sh stop"
