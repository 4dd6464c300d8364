#!/usr/bin/env bash
# Starts the program: creates the SQLite database when it is missing, runs fastcgi-mono-server4 for
# Projects/src and nginx in front of it on 127.0.0.1:$PORT (8080 by default), and stops both
# when it ends.
set -e
root=$(cd "$(dirname "$0")" && pwd)
app=$root/Projects/src
port=${PORT:-8080}
run=$(mktemp -d)
mkdir -p "$app/App_Data"
[ -f "$app/App_Data/Projects.db" ] || sqlite3 "$app/App_Data/Projects.db" < "$app/Projects.sql"
export PATH="$root/stubs:$PATH"
trap 'kill $(jobs -p) 2>/dev/null; wait; rm -rf "$run"' EXIT
trap 'exit 0' INT TERM
fastcgi-mono-server4 --applications=/:"$app" --socket=unix --filename="$run/fastcgi.sock" &
sed -e "s|@PORT@|$port|g; s|@RUN@|$run|g" "$root/nginx.conf" > "$run/nginx.conf"
nginx -c "$run/nginx.conf" -p "$run" &
echo "Listening on http://127.0.0.1:$port/default.aspx"
wait -n
