#!/bin/sh
# Stops the nginx and fastcgi-mono-server4 that scripts/start.sh started on ${PORT:-8080}.
ROOT=$(cd "$(dirname "$0")/.." && pwd)
PORT=${PORT:-8080}
RUN=$ROOT/run
for f in "$RUN/nginx-$PORT.pid" "$RUN/mono-$PORT.pid"; do
  [ -f "$f" ] || continue
  p=$(cat "$f"); kill "$p" 2>/dev/null
  i=0; while kill -0 "$p" 2>/dev/null && [ $i -lt 50 ]; do sleep 0.1; i=$((i+1)); done
  rm -f "$f"
done
rm -f "$RUN/mono-$PORT.sock"
