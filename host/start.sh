#!/usr/bin/env bash
# Serves a site folder with fastcgi-mono-server4 behind nginx, both on this machine only.
# Usage: host/start.sh SITE_FOLDER [PORT]   (ADDRESS and SERVER_NAME may be set; defaults 127.0.0.1 and localhost)
# Ctrl-C ends both servers.
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
site=$(cd "${1:?usage: host/start.sh SITE_FOLDER [PORT]}" && pwd)
port=${2:-8080}
address=${ADDRESS:-127.0.0.1}
server_name=${SERVER_NAME:-localhost}
run=$(mktemp -d)
sed -e "s|@RUN@|$run|g" -e "s|@SITE@|$site|g" -e "s|@PORT@|$port|g" -e "s|@USER@|$(id -un)|g" \
    -e "s|@ADDRESS@|$address|g" -e "s|@SERVER_NAME@|$server_name|g" "$here/nginx.conf" > "$run/nginx.conf"

fastcgi-mono-server4 /applications=/:"$site" /socket=unix /filename="$run/fastcgi.sock" /printlog=False &
mono_pid=$!
nginx -c "$run/nginx.conf" -p "$run" -e "$run/error.log" &
nginx_pid=$!
trap 'kill $nginx_pid $mono_pid 2>/dev/null; wait; rm -rf "$run"' EXIT
trap 'exit 0' INT TERM
echo "Serving $site at http://$address:$port/"
wait -n
