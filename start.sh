#!/usr/bin/env bash
# Builds the site and serves src/ at http://127.0.0.1:${PORT:-8080}/ until stopped:
# Mono's FastCGI server runs the application, nginx passes every request to it.
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
port=${PORT:-8080}
fastcgi_port=${FASTCGI_PORT:-9000}

dotnet build "$here/src/App.vbproj" -nologo -verbosity:quiet

run=$(mktemp -d)
cat > "$run/nginx.conf" <<CONF
daemon off;
pid $run/nginx.pid;
error_log stderr;
events {}
http {
    access_log off;
    server {
        listen 127.0.0.1:$port;
        root $here/src;
        location / {
            include /etc/nginx/fastcgi.conf;
            fastcgi_param PATH_INFO "";
            fastcgi_pass 127.0.0.1:$fastcgi_port;
        }
    }
}
CONF

pids=()
stop() {
    trap - EXIT INT TERM
    kill "${pids[@]}" 2>/dev/null || true
    wait 2>/dev/null || true
    rm -rf "$run"
}
trap stop EXIT INT TERM

fastcgi-mono-server4 --applications="/:$here/src" --socket="tcp:127.0.0.1:$fastcgi_port" &
pids+=($!)
nginx -c "$run/nginx.conf" -p "$run" &
pids+=($!)
echo "Serving http://127.0.0.1:$port/error/blockedipaddress.aspx"
wait -n
