#!/usr/bin/env bash
# Starts the stand-in server (server.py) in the background unless something answers on its port,
# waits until it answers, and prints the lines that route the program's web requests through it:
#   eval "$(stubs/server/run.sh)"      (port: $ZENVITOR_STUB_PORT, default 8765; log: $TMPDIR)
PORT=${ZENVITOR_STUB_PORT:-8765}
DIR=$(cd "$(dirname "$0")" && pwd)
up() { (exec 3<>"/dev/tcp/127.0.0.1/$PORT") 2>/dev/null; }
if ! up; then
  ZENVITOR_STUB_PORT=$PORT setsid nohup python3 "$DIR/server.py" >"${TMPDIR:-/tmp}/zenvitor-stub-$PORT.log" 2>&1 </dev/null &
  for _ in $(seq 50); do up && break; sleep 0.2; done
  up || { echo "stand-in server did not start, see ${TMPDIR:-/tmp}/zenvitor-stub-$PORT.log" >&2; exit 1; }
fi
echo "export http_proxy=http://127.0.0.1:$PORT"
echo "export no_proxy="
echo "export ZENVITOR_SERVER=http://127.0.0.1:$PORT"
