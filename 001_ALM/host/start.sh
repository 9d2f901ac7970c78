#!/usr/bin/env bash
# Starts the ALM site on 127.0.0.1: builds the site's bin/ (001_ALM/src/ALM.vbproj), starts
# PostgreSQL with its schema and seed (.ci/start.d/10-postgres.sh), then fastcgi-mono-server4
# and nginx (host/nginx.conf). Idempotent: what already runs is left running.
set -euo pipefail
ROOT="$(cd "$(dirname "$0")/../.." && pwd)"
RUN=/tmp/alm-site
URL=http://127.0.0.1:8480
export MONO_IOMAP=all
cd "$ROOT"
dotnet build 001_ALM/src/ALM.vbproj -v q -nologo -clp:ErrorsOnly
bash .ci/start.d/10-postgres.sh
mkdir -p "$RUN"
if ! { [ -f "$RUN/fastcgi.pid" ] && kill -0 "$(cat "$RUN/fastcgi.pid")" 2>/dev/null; }; then
  nohup setsid fastcgi-mono-server4 /applications=/:"$ROOT/001_ALM/src" /socket=tcp:127.0.0.1:9480 \
    >"$RUN/fastcgi.log" 2>&1 </dev/null &
  echo $! >"$RUN/fastcgi.pid"
fi
if ! { [ -f "$RUN/nginx.pid" ] && kill -0 "$(cat "$RUN/nginx.pid")" 2>/dev/null; }; then
  nginx -p "$ROOT/001_ALM/" -c host/nginx.conf -e "$RUN/nginx-error.log"
fi
# The first request compiles the site, which takes a while under Mono.
for i in $(seq 1 120); do
  if curl -sf -o /dev/null -m 60 "$URL/UI_login.aspx"; then
    echo "ALM site: $URL/UI_login.aspx"
    exit 0
  fi
  sleep 1
done
echo "ALM site did not answer; see $RUN/fastcgi.log" >&2
exit 1
