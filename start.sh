#!/bin/bash
# Installs what the site needs, builds it and serves src/ at http://127.0.0.1:$PORT (default 8080):
# nginx in front of fastcgi-mono-server4 (on 127.0.0.1:$MONO_PORT, default 9080). Ctrl-C stops both.
set -e
cd "$(dirname "$0")"
SRC=$PWD/src RUN=$PWD/.run PORT=${PORT:-8080} MONO_PORT=${MONO_PORT:-9080}
SUDO=$([ "$(id -u)" = 0 ] || echo sudo)

PACKAGES="mono-runtime libmono-system-web4.0-cil libmono-system-web-extensions4.0-cil libmono-sqlite4.0-cil
  mono-fastcgi-server4 nginx-light sqlite3"
if ! dpkg -s $PACKAGES >/dev/null 2>&1; then
  $SUDO apt-get update -q && DEBIAN_FRONTEND=noninteractive $SUDO apt-get install -y -q --no-install-recommends $PACKAGES
fi

# Front-end files from npm, at the paths the page names (the npm files' CommonJS lines dropped).
npm ci --no-audit --no-fund --loglevel=error
UI=node_modules/jquery-ui
mkdir -p src/theme/PlugIn/AutoComplete src/Theme/PlugIn/AutoComplete
cp node_modules/jquery/dist/jquery.min.js src/theme/PlugIn/jquery-1.11.0.min.js
for part in core widget datepicker; do sed '/require(/d' $UI/$part.js > src/theme/PlugIn/AutoComplete/jquery.ui.$part.js; done
cp -r $UI/themes/base/jquery-ui.css $UI/themes/base/images src/Theme/PlugIn/AutoComplete/
rm -rf src/ckeditor && cp -r node_modules/ckeditor4 src/ckeditor
ln -sfn ../stubs/Host src/Host

dotnet build src/App.vbproj -nologo -v:q
[ -f src/App_Data/NursingNotes.db ] || sqlite3 src/App_Data/NursingNotes.db < src/App_Data/schema.sql

# Mono compiles the VB pages with vbnc, which Debian does not ship: the SDK's Roslyn compiler stands in.
mkdir -p "$RUN/bin"
SDK=$(dotnet --list-sdks | tail -1 | sed 's/^\([^ ]*\) \[\(.*\)\]$/\2\/\1/')
printf '#!/bin/sh\nexec dotnet %s/Roslyn/bincore/vbc.dll -sdkpath:/usr/lib/mono/4.5 "$@"\n' "$SDK" > "$RUN/bin/vbnc"
chmod +x "$RUN/bin/vbnc"

sed -e "s|@RUN@|$RUN|g" -e "s|@SRC@|$SRC|g" -e "s|@PORT@|$PORT|g" -e "s|@MONO_PORT@|$MONO_PORT|g" <<'CONF' > "$RUN/nginx.conf"
daemon off;
pid @RUN@/nginx.pid;
error_log @RUN@/nginx.log;
events {}
http {
  access_log off;
  client_body_temp_path @RUN@/body;
  fastcgi_temp_path @RUN@/fastcgi;
  server {
    listen 127.0.0.1:@PORT@;
    root @SRC@;
    client_max_body_size 10m;
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME $document_root$fastcgi_script_name;
      fastcgi_pass 127.0.0.1:@MONO_PORT@;
    }
  }
}
CONF

PATH="$RUN/bin:$PATH" fastcgi-mono-server4 --applications=/:"$SRC" --socket=tcp --address=127.0.0.1 --port=$MONO_PORT \
  > "$RUN/mono.log" 2>&1 &
MONO_PID=$!
nginx -c "$RUN/nginx.conf" -p "$RUN" &
NGINX_PID=$!
trap 'kill $NGINX_PID $MONO_PID 2>/dev/null; wait; exit 0' INT TERM
echo "Serving http://127.0.0.1:$PORT/ (Ctrl-C stops)"
wait
