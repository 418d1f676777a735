#!/usr/bin/env bash
# Builds the service and serves it at http://127.0.0.1:$PORT/wAudio.asmx (PORT defaults to 8080):
# fastcgi-mono-server4 runs the ASMX application in src/, behind nginx; both listen on 127.0.0.1
# only. Stops both on Ctrl+C or when it is killed.
set -e
cd "$(dirname "$0")"
PORT=${PORT:-8080}
FASTCGI_PORT=${FASTCGI_PORT:-9080}
APP=$PWD/src
RUN=$(mktemp -d)

dotnet build src/App.vbproj -nologo -v quiet -clp:ErrorsOnly

cat > "$RUN/nginx.conf" <<CONF
daemon off;
pid $RUN/nginx.pid;
error_log $RUN/error.log;
events {}
http {
  access_log off;
  client_body_temp_path $RUN/body;
  fastcgi_temp_path $RUN/fastcgi;
  server {
    listen 127.0.0.1:$PORT;
    location / {
      root $APP;
      fastcgi_pass 127.0.0.1:$FASTCGI_PORT;
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
    }
  }
}
CONF

cd "$APP"
fastcgi-mono-server4 /applications=/:"$APP" /socket=tcp:127.0.0.1:$FASTCGI_PORT &
FASTCGI=$!
nginx -c "$RUN/nginx.conf" &
NGINX=$!
trap 'kill $NGINX $FASTCGI 2>/dev/null; rm -rf "$RUN"' EXIT
trap 'exit 0' TERM INT
echo "Serving http://127.0.0.1:$PORT/wAudio.asmx"
wait
