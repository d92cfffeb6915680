#!/usr/bin/env bash
# Builds the admin when needed and serves the site on 127.0.0.1 until Ctrl-C or until killed:
# nginx serves the files (the editor stand-in from stubs/ where the site has none) and passes
# *.aspx to fastcgi-mono-server4.
# Usage: ./serve.sh [port] [site root]   (or PORT, FCGI_PORT, SITE_ROOT; defaults 8080, port+1, this folder)
set -eu
here=$(cd "$(dirname "$0")" && pwd)
port=${1:-${PORT:-8080}}
root=$(cd "${2:-${SITE_ROOT:-$here}}" && pwd)
fcgi_port=${FCGI_PORT:-$((port + 1))}

dll="$here/bin/eWebEditorAdmin.dll"
if [ ! -f "$dll" ] || [ -n "$(find "$here/src" -newer "$dll" \( -name '*.vb' -o -name '*.vbproj' \))" ]; then
    dotnet build "$here/src/eWebEditorAdmin.vbproj" -nologo -v q
fi
if [ "$root" != "$here" ]; then
    mkdir -p "$root/bin"
    cp "$here"/bin/*.dll "$root/bin/"
fi

tmp=$(mktemp -d)
pids=""
stop() {
    trap - EXIT INT TERM
    [ -z "$pids" ] || kill $pids 2>/dev/null || true
    wait 2>/dev/null || true
    rm -rf "$tmp"
}
trap stop EXIT
trap 'exit 0' INT TERM

cat > "$tmp/nginx.conf" <<CONF
daemon off;
pid $tmp/nginx.pid;
error_log $tmp/error.log;
events {}
http {
    include /etc/nginx/mime.types;
    access_log $tmp/access.log;
    client_body_temp_path $tmp/body;
    fastcgi_temp_path $tmp/fastcgi;
    proxy_temp_path $tmp/proxy;
    uwsgi_temp_path $tmp/uwsgi;
    scgi_temp_path $tmp/scgi;
    server {
        listen 127.0.0.1:$port;
        root $root;
        location ~ \.aspx\$ {
            include /etc/nginx/fastcgi_params;
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_param PATH_INFO "";
            fastcgi_pass 127.0.0.1:$fcgi_port;
        }
        location / {
            try_files \$uri /stubs\$uri =404;
        }
    }
}
CONF

fastcgi-mono-server4 /applications=/:"$root" /socket=tcp:127.0.0.1:$fcgi_port > "$tmp/mono.log" 2>&1 &
pids="$pids $!"
nginx -c "$tmp/nginx.conf" -p "$tmp" &
pids="$pids $!"
echo "Serving $root at http://127.0.0.1:$port/src/login.aspx (Ctrl-C stops)"
wait
