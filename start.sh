#!/usr/bin/env bash
# Builds the site and the sign-in stand-in, then serves src/ at http://127.0.0.1:PORT/ (default 8080)
# through nginx and fastcgi-mono-server4. Stop it with Ctrl-C.
set -e
port=${1:-8080}
cd "$(dirname "$0")"
dotnet build src/App.vbproj
dotnet build stubs/Login/Login.vbproj
tmp=$(mktemp -d)
fastcgi-mono-server4 /applications=/:"$PWD/src" /socket=tcp:127.0.0.1:$((port + 1)) &
trap "kill $!; rm -rf $tmp" EXIT
cat > "$tmp/nginx.conf" <<CONF
daemon off;
pid $tmp/nginx.pid;
error_log $tmp/error.log;
events {}
http {
  access_log $tmp/access.log;
  client_body_temp_path $tmp/body;
  fastcgi_temp_path $tmp/fastcgi;
  proxy_temp_path $tmp/proxy;
  uwsgi_temp_path $tmp/uwsgi;
  scgi_temp_path $tmp/scgi;
  server {
    listen 127.0.0.1:$port;
    root $PWD/src;
    location /javascript/ { alias /usr/share/javascript/; }
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_pass 127.0.0.1:$((port + 1));
    }
  }
}
CONF
nginx -p "$tmp" -c "$tmp/nginx.conf"
