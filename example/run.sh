#!/usr/bin/env bash
# Serves this example site: Mono's FastCGI server runs the pages, nginx answers on
# http://127.0.0.1:${PORT:-8080}/Default.aspx. Runs in the foreground; Ctrl-C stops both.
set -e
site="$(cd "$(dirname "$0")" && pwd)"
port="${PORT:-8080}"
missing=""
command -v mono >/dev/null || missing="$missing mono-devel"
command -v fastcgi-mono-server4 >/dev/null || missing="$missing mono-fastcgi-server4"
command -v nginx >/dev/null || missing="$missing nginx-light"
if [ -n "$missing" ]; then
  apt-get update
  DEBIAN_FRONTEND=noninteractive apt-get install -y $missing
fi
dotnet build "$site/../src/MyControls.vbproj" -c Release -o "$site/bin"

conf="$(mktemp -d)"
cat > "$conf/nginx.conf" <<EOF
daemon off;
pid $conf/nginx.pid;
error_log $conf/error.log;
events {}
http {
  access_log $conf/access.log;
  server {
    listen 127.0.0.1:$port;
    location / {
      root $site;
      fastcgi_index Default.aspx;
      fastcgi_pass 127.0.0.1:9000;
      include /etc/nginx/fastcgi_params;
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_param PATH_INFO "";
    }
  }
}
EOF
# The site folder is given with a trailing slash: MyImageSlider appends its folder to ApplicationBase.
MONO_IOMAP=all fastcgi-mono-server4 /applications=/:"$site/" /socket=tcp:127.0.0.1:9000 &
fastcgi=$!
nginx -c "$conf/nginx.conf" &
nginx=$!
trap 'kill $fastcgi $nginx 2>/dev/null; rm -rf "$conf"' EXIT
trap 'exit 0' INT TERM
echo "Serving http://127.0.0.1:$port/Default.aspx"
wait $nginx
