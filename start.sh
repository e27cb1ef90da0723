#!/usr/bin/env bash
# Starts the site on 127.0.0.1: fastcgi-mono-server4 on the site root, nginx in front.
#   ./start.sh         build, start and print the address (port: SECURITY_PORT, default 8080)
#   ./start.sh stop    stop both servers
set -e
top=$(cd "$(dirname "$0")" && pwd)
site="$top/App"
run="${SECURITY_RUN:-$top/.run}"
port="${SECURITY_PORT:-8080}"
mkdir -p "$run"

stop() {
    [ -f "$run/nginx.pid" ] && kill "$(cat "$run/nginx.pid")" 2>/dev/null || true
    [ -f "$run/fastcgi.pid" ] && kill "$(cat "$run/fastcgi.pid")" 2>/dev/null || true
    rm -f "$run/nginx.pid" "$run/fastcgi.pid" "$run/fastcgi.sock"
    sleep 1
}
stop
[ "$1" = "stop" ] && exit 0

dotnet build "$site/App.vbproj" -nologo -v q >/dev/null
# The directory stand-in works on a copy of its seed, named by SECURITY_DIRECTORY.
export SECURITY_DIRECTORY="${SECURITY_DIRECTORY:-$run/directory.ldif}"
[ -f "$SECURITY_DIRECTORY" ] || cp "$top/stubs/DirectoryServices/seed.ldif" "$SECURITY_DIRECTORY"
# Every Windows machine has HKLM\SOFTWARE\Microsoft; Mono's registry has to be given it.
mkdir -p /etc/mono/registry/LocalMachine/software/microsoft

cat > "$run/nginx.conf" <<CONF
pid $run/nginx.pid;
error_log $run/nginx-error.log;
events {}
http {
    access_log off;
    client_body_temp_path $run;
    fastcgi_temp_path $run;
    server {
        listen 127.0.0.1:$port;
        root $site;
        index Default.aspx;
        location / {
            fastcgi_pass unix:$run/fastcgi.sock;
            include /etc/nginx/fastcgi_params;
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_param PATH_INFO "";
            fastcgi_index Default.aspx;
        }
    }
}
CONF

cd "$site"
nohup fastcgi-mono-server4 /applications=/:"$site" /socket=unix:"$run/fastcgi.sock" \
    /logfile="$run/fastcgi.log" /loglevels=Standard > "$run/fastcgi.out" 2>&1 &
echo $! > "$run/fastcgi.pid"
for i in $(seq 50); do [ -S "$run/fastcgi.sock" ] && break; sleep 0.2; done
chmod 666 "$run/fastcgi.sock" 2>/dev/null || true
nginx -c "$run/nginx.conf"
echo "Security is at http://127.0.0.1:$port/login.aspx"
