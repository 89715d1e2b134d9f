#!/usr/bin/env bash
# Serves the four example pages on 127.0.0.1: one fastcgi-mono-server4 per application (each its
# own application root) behind one nginx, one port per application. Build the solution first.
# Usage: host/run.sh [first-port]   (default 18906; FastCGI uses first-port+100..+103)
# Ctrl+C or SIGTERM ends everything it started.
set -u
root=$(cd "$(dirname "$0")/.." && pwd)
base=${1:-18906}
export MONO_IOMAP=all
tmp=$(mktemp -d)
chmod 755 "$tmp"
pids=()
stop() {
  trap '' INT TERM; trap - EXIT
  for p in "${pids[@]}"; do kill "$p" 2>/dev/null; done
  wait
  rm -rf "$tmp"
  exit 0
}
trap stop INT TERM EXIT
apps=(PngUserPaletteExample/PngImageWithUserPalette.aspx GifImageExample/GifWithWebPalette.aspx
      PngRgbImageExample/PngRgbImage.aspx PngImageExample/PngImageWithUserPalette.aspx)
servers=""
for i in 0 1 2 3; do
  dir=$root/Examples/${apps[i]%%/*}
  fcgi=$((base + 100 + i))
  # ASP.NET runs shadow copies of bin/; LD_LIBRARY_PATH lets them find bin/libpdfium.so.
  LD_LIBRARY_PATH=$dir/bin fastcgi-mono-server4 /applications=/:"$dir" \
    /socket=tcp:127.0.0.1:$fcgi >"$tmp/mono$i.log" 2>&1 &
  pids+=($!)
  servers+="server { listen 127.0.0.1:$((base + i)); root $dir; location / {
    fastcgi_pass 127.0.0.1:$fcgi; include /etc/nginx/fastcgi_params; fastcgi_param PATH_INFO \"\";
    fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name; } }
"
done
cat >"$tmp/nginx.conf" <<CONF
pid $tmp/nginx.pid;
error_log $tmp/error.log;
events {}
http {
  access_log off;
  client_body_temp_path $tmp/body; fastcgi_temp_path $tmp/fastcgi; proxy_temp_path $tmp/proxy;
  uwsgi_temp_path $tmp/uwsgi; scgi_temp_path $tmp/scgi;
$servers}
CONF
nginx -p "$tmp" -e "$tmp/error.log" -c "$tmp/nginx.conf" -g 'daemon off;' &
pids+=($!)
# Wait until nginx and every FastCGI server listen.
for i in 0 1 2 3; do
  for port in $((base + i)) $((base + 100 + i)); do
    for _ in $(seq 100); do (: </dev/tcp/127.0.0.1/$port) 2>/dev/null && break; sleep 0.2; done
  done
done
for i in 0 1 2 3; do echo "http://127.0.0.1:$((base + i))/${apps[i]#*/}"; done
echo "Serving; logs in $tmp. Ctrl+C stops."
wait
