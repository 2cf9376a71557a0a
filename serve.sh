#!/bin/bash
# Serves src/ on 127.0.0.1:PORT (default 8080): fastcgi-mono-server4 on PORT+1000 behind nginx.
set -e
PORT=${1:-8080}; FCGI_PORT=$((PORT + 1000))
SITE="$(cd "$(dirname "$0")" && pwd)/src"
mkdir -p "$SITE/App_Data"
[ -f "$SITE/bin/samm_web.dll" ] || dotnet build "$SITE/sammweb.vbproj" -v q
[ -f "$SITE/App_Data/samm.db" ] || sqlite3 "$SITE/App_Data/samm.db" < "$SITE/App_Data/samm.sql"
T=$(mktemp -d); chmod 755 "$T"; export TMPDIR="$T"
cat > "$T/nginx.conf" <<CONF
daemon off; pid $T/nginx.pid; error_log $T/error.log;
events {}
http {
  access_log off;
  client_body_temp_path $T/body; proxy_temp_path $T/proxy; fastcgi_temp_path $T/fastcgi;
  uwsgi_temp_path $T/uwsgi; scgi_temp_path $T/scgi;
  include /etc/nginx/mime.types;
  server {
    listen 127.0.0.1:$PORT; root $SITE;
    location / { fastcgi_pass 127.0.0.1:$FCGI_PORT; include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO ""; fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name; }
  }
}
CONF
MONO_IOMAP=all fastcgi-mono-server4 /applications=/:$SITE/ /socket=tcp:127.0.0.1:$FCGI_PORT & M=$!
nginx -c "$T/nginx.conf" & N=$!
trap 'kill $M $N 2>/dev/null; wait; rm -rf "$T"' EXIT
trap 'exit 0' INT TERM
echo "http://127.0.0.1:$PORT/"
wait -n
