#!/usr/bin/env bash
# The book site: `site/site.sh start` builds src/App.vbproj, creates App_Data/books.db from
# App_Data/books.sql where it is missing, and serves src/ on http://127.0.0.1:$SITE_PORT (8080)
# through fastcgi-mono-server4 behind nginx; `site/site.sh stop` ends both by their pids.
# Pids, logs, nginx's temp files and Mono's compiled pages go to run/site/.
set -euo pipefail
root=$(cd "$(dirname "$0")/.." && pwd)
src=$root/src
run=$root/run/site
port=${SITE_PORT:-8080}
fcgi_port=${SITE_FASTCGI_PORT:-9080}

stop() {
    for name in nginx mono; do
        if [ -f "$run/$name.pid" ]; then
            kill "$(cat "$run/$name.pid")" 2>/dev/null || true
            rm -f "$run/$name.pid"
        fi
    done
}

start() {
    stop
    mkdir -p "$run/tmp"
    rm -rf "$run/tmp/"*
    dotnet build "$src/App.vbproj" -nologo -v quiet
    [ -f "$src/App_Data/books.db" ] || sqlite3 "$src/App_Data/books.db" < "$src/App_Data/books.sql"

    cat > "$run/nginx.conf" <<CONF
daemon off;
pid $run/nginx.pid;
error_log $run/nginx-error.log;
events {}
http {
    access_log $run/nginx-access.log;
    client_body_temp_path $run/tmp/client_body;
    fastcgi_temp_path $run/tmp/fastcgi;
    proxy_temp_path $run/tmp/proxy;
    client_max_body_size 20m;
    server {
        listen 127.0.0.1:$port;
        root $src;
        index Default.aspx;
        location / {
            include /etc/nginx/fastcgi_params;
            fastcgi_pass 127.0.0.1:$fcgi_port;
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_param PATH_INFO "";
        }
    }
}
CONF

    cd "$src"
    TMPDIR=$run/tmp MONO_IOMAP=all setsid fastcgi-mono-server4 /applications=/:"$src" \
        /socket=tcp:127.0.0.1:$fcgi_port > "$run/mono.log" 2>&1 < /dev/null &
    echo $! > "$run/mono.pid"
    setsid nginx -p "$run" -e "$run/nginx-error.log" -c "$run/nginx.conf" > "$run/nginx.log" 2>&1 < /dev/null &

    # The first request compiles the pages, which takes a while.
    for _ in $(seq 120); do
        if curl -sf -o /dev/null "http://127.0.0.1:$port/Default.aspx"; then
            echo "The book site is served on http://127.0.0.1:$port/"
            return 0
        fi
        sleep 1
    done
    echo "The book site did not answer; see $run/" >&2
    return 1
}

case "${1:-}" in
    start) start ;;
    stop) stop ;;
    *) echo "usage: $0 start|stop" >&2; exit 2 ;;
esac
