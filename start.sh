#!/bin/bash
# Builds the site and serves it on http://127.0.0.1:${PORT:-8080}/ with a fresh copy of the sample
# data: Mono's FastCGI server behind nginx. An argument names another web root holding the site.
set -e
here=$(cd "$(dirname "$0")" && pwd)
root=$(cd "${1:-$here/src}" && pwd)
dotnet build "$here/src" -nologo -v q
run=$(mktemp -d)
trap 'kill $mono 2>/dev/null; rm -rf "$run"' EXIT
trap 'exit 1' INT TERM
cp -r "$here/stubs/data" "$run/data"
# Mono's own web.config registers the tag prefix that Page.vb looks for: leave that to the site's.
cp -r /etc/mono "$run/mono"
sed -i '/namespace="System.Web.UI.WebControls" /d' "$run/mono/4.5/web.config"
cat > "$run/nginx.conf" <<CONF
daemon off;
user root;
pid $run/nginx.pid;
error_log stderr;
events {}
http {
  access_log off;
  client_body_temp_path $run/body;
  fastcgi_temp_path $run/fastcgi;
  server {
    listen 127.0.0.1:${PORT:-8080};
    root $root;
    index Default.aspx;
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_param PATH_INFO "";
      fastcgi_pass unix:$run/fastcgi.sock;
    }
  }
}
CONF
export CYLATIA_DATA=$run/data MONO_CFG_DIR=$run MONO_IOMAP=all PATH=$here/stubs:$PATH
fastcgi-mono-server4 /applications=/:"$root" /socket=unix:"$run/fastcgi.sock" &
mono=$!
nginx -c "$run/nginx.conf"
