#!/bin/sh
# Starts the web site (013) as the installer lays it out: builds it into <app>/web/bin, copies its
# .aspx views and web.config into <app>/web, makes the data files (create-data.sh) and serves it on
# 127.0.0.1:<port> through Debian's mono-fastcgi-server4 behind lighttpd (Debian's xsp4 4.2 cannot
# start on Mono 6.8: it needs TLS types that Mono.Security no longer has). Ctrl-C stops it.
set -eu
[ $# -ge 1 ] || { echo "usage: $0 <appfolder> [port]" >&2; exit 2; }
src=$(cd "$(dirname "$0")/.." && pwd)
mkdir -p "$1/web"
app=$(cd "$1" && pwd)
dotnet build "$src/013_ZaltaVo/src/ZaltaVo.vbproj" -o "$app/web/bin"
cp "$src"/013_ZaltaVo/src/*.aspx "$src/013_ZaltaVo/src/web.config" "$app/web/"
mkdir -p "$app/web/doc" && cp "$src"/013_ZaltaVo/doc/* "$app/web/doc/"
for d in doc template coverpage; do mkdir -p "$app/$d" && cp -n "$src/013_ZaltaVo/$d/"* "$app/$d/"; done
sh "$src/scripts/create-data.sh" "$app"
cat > "$app/lighttpd.conf" <<CONF
server.document-root = "$app/web"
server.bind = "127.0.0.1"
server.port = ${2:-8080}
server.modules = ("mod_fastcgi")
fastcgi.server = ("/" => (("socket" => "$app/web.sock", "check-local" => "disable")))
CONF
rm -f "$app/web.sock"
MONO_IOMAP=all fastcgi-mono-server4 /applications=/:"$app/web/" /socket=unix:"$app/web.sock" &
trap 'kill $!' EXIT INT TERM
while [ ! -S "$app/web.sock" ]; do sleep 1; done
lighttpd -D -f "$app/lighttpd.conf"
