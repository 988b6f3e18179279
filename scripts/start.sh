#!/bin/sh
# Builds ValraNix, makes the database if it is missing, starts fastcgi-mono-server4 and nginx on
# 127.0.0.1:${PORT:-8080} (NO_BUILD=1 skips the build). Stop with scripts/stop.sh (same PORT).
set -e
ROOT=$(cd "$(dirname "$0")/.." && pwd)
PORT=${PORT:-8080}
RUN=$ROOT/run
WEB=$ROOT/ValraNix.UI
cd "$ROOT"
if [ -z "$NO_BUILD" ]; then dotnet build ValraNix.sln -nologo -v q; fi
mkdir -p "$WEB/App_Data" "$RUN/tmp-$PORT"
DB=$WEB/App_Data/ValraNix.db
if [ ! -s "$DB" ]; then
  rm -f "$DB.new"; sqlite3 "$DB.new" < database/ValraNix.sql; mv "$DB.new" "$DB"
fi
"$ROOT/scripts/stop.sh" >/dev/null 2>&1 || true
SOCK=$RUN/mono-$PORT.sock
rm -f "$SOCK"
MONO_IOMAP=all TMPDIR="$RUN/tmp-$PORT" nohup fastcgi-mono-server4 --applications=/:"$WEB" --socket=unix:"$SOCK" \
  --logfile="$RUN/mono-$PORT.log" --loglevels=Standard >"$RUN/mono-$PORT.out" 2>&1 &
echo $! > "$RUN/mono-$PORT.pid"
# nginx's workers run as the user who starts the site (nginx sets a user only when started by root).
USER_LINE=; [ "$(id -u)" != 0 ] || USER_LINE="user $(id -un) $(id -gn);"
sed -e "s|@USER@|$USER_LINE|" -e "s|@PORT@|$PORT|g" -e "s|@RUN@|$RUN|g" -e "s|@WEBROOT@|$WEB|g" \
  "$ROOT/scripts/nginx.conf.in" > "$RUN/nginx-$PORT.conf"
i=0
while [ ! -S "$SOCK" ]; do
  i=$((i+1)); [ $i -le 100 ] || { echo "fastcgi-mono-server4 did not start; see $RUN/mono-$PORT.out" >&2; exit 1; }
  sleep 0.2
done
nginx -p "$RUN" -c "$RUN/nginx-$PORT.conf" -e "$RUN/nginx-$PORT-error.log" || { "$ROOT/scripts/stop.sh"; exit 1; }
echo "ValraNix is running: http://127.0.0.1:$PORT/"
