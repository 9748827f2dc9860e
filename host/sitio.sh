#!/usr/bin/env bash
# Starts or stops the site: nginx on 127.0.0.1:$PUERTO (8080 by default) in front of
# fastcgi-mono-server4, with pid files, logs and temp files in run/ beside this folder.
# "start" first installs what is missing (Debian packages, the npm libraries) and builds.
#   host/sitio.sh start      host/sitio.sh stop
set -euo pipefail
cd "$(dirname "$0")/.."
top=$(pwd)
run="$top/run"
puerto=${PUERTO:-8080}
fastcgi=${PUERTO_FASTCGI:-$((puerto + 1000))}
case "${1:-start}" in
start)
    paquetes="mono-fastcgi-server4 nginx-light mono-mcs libmono-system-web-extensions4.0-cil libmono-sqlite4.0-cil curl"
    faltan=$(for p in $paquetes; do dpkg -s "$p" >/dev/null 2>&1 || echo "$p"; done)
    if [ -n "$faltan" ]; then
        apt-get update -qq && DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $faltan >/dev/null
    fi
    [ -d src/node_modules ] || (cd src && npm ci --no-audit --no-fund)
    dotnet build -nologo -v q src/App.vbproj
    mkdir -p "$run/tmp"
    sed -e "s|@PUERTO@|$puerto|; s|@FASTCGI@|$fastcgi|; s|@RAIZ@|$top/src|; s|@RUN@|$run|" host/nginx.conf > "$run/nginx.conf"
    MONO_IOMAP=all nohup fastcgi-mono-server4 --applications=/:"$top/src" --socket=tcp:127.0.0.1:"$fastcgi" \
        > "$run/fastcgi.log" 2>&1 &
    echo $! > "$run/fastcgi.pid"
    nginx -p "$run" -c "$run/nginx.conf"
    for _ in $(seq 60); do
        curl -sf -o /dev/null "http://127.0.0.1:$puerto/About.aspx" && break
        sleep 1
    done
    echo "http://127.0.0.1:$puerto/WFPrimerVistazo.aspx"
    ;;
stop)
    [ -f "$run/nginx.pid" ] && nginx -p "$run" -c "$run/nginx.conf" -s stop || true
    [ -f "$run/fastcgi.pid" ] && kill "$(cat "$run/fastcgi.pid")" 2>/dev/null || true
    rm -f "$run/fastcgi.pid"
    ;;
esac
