#!/usr/bin/env bash
# ./run.sh test   builds, serves the gateway stand-ins on 127.0.0.1, runs every test, stops them.
# ./run.sh start  builds, serves the example store and the gateway stand-ins until Ctrl-C.
# Installs Mono, mono-fastcgi-server4 and nginx-light from Debian's packages when missing.
set -euo pipefail
cd "$(dirname "$0")"
ROOT=$PWD RUN=$PWD/.run
EXAMPLE_PORT=${EXAMPLE_PORT:-8090} GATEWAYS_PORT=${GATEWAYS_PORT:-8091}
export GATEWAYS_URL=http://127.0.0.1:$GATEWAYS_PORT

missing=()
for package in mono-complete mono-fastcgi-server4 nginx-light; do
  dpkg -s "$package" >/dev/null 2>&1 || missing+=("$package")
done
if [ ${#missing[@]} -gt 0 ]; then
  apt-get update -q && DEBIAN_FRONTEND=noninteractive apt-get install -y -q "${missing[@]}"
fi

dotnet build TorriTra.slnx

stop() {
  [ -f "$RUN/nginx.pid" ] && kill "$(cat "$RUN/nginx.pid")" 2>/dev/null || true
  [ -f "$RUN/pids" ] && xargs -r kill <"$RUN/pids" 2>/dev/null || true
  rm -f "$RUN/pids"
}
trap stop EXIT
trap "exit 130" INT TERM
stop
mkdir -p "$RUN"

# Each app runs in mono-fastcgi-server4 on PORT+1000, behind nginx on PORT.
servers=""
serve() { # DIR PORT
  fastcgi-mono-server4 /applications=/:"$ROOT/$1" /socket=tcp:127.0.0.1:$(($2 + 1000)) >"$RUN/$(basename "$1").log" 2>&1 &
  echo $! >>"$RUN/pids"
  servers+="server { listen 127.0.0.1:$2; root $ROOT/$1; location / { fastcgi_pass 127.0.0.1:$(($2 + 1000));
    include /etc/nginx/fastcgi_params; fastcgi_param PATH_INFO \"\";
    fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name; } }
"
}
serve stubs/Gateways "$GATEWAYS_PORT"
[ "${1:-}" = start ] && serve example "$EXAMPLE_PORT"
cat >"$RUN/nginx.conf" <<CONF
worker_processes 1; pid $RUN/nginx.pid; error_log $RUN/nginx-error.log;
events { worker_connections 64; }
http { access_log off; client_body_temp_path $RUN/body; fastcgi_temp_path $RUN/fastcgi;
  proxy_temp_path $RUN/proxy; uwsgi_temp_path $RUN/uwsgi; scgi_temp_path $RUN/scgi;
$servers}
CONF
nginx -p "$RUN" -c "$RUN/nginx.conf"
for _ in $(seq 60); do
  curl -sf -o /dev/null "$GATEWAYS_URL/EFSnet2.asmx?wsdl" && break
  sleep 1
done

case "${1:-}" in
  test)
    dotnet test tests/TorriTra.Tests.vbproj --no-build 2>&1 | tee "$RUN/test.log"
    # The runner's summary as a plain "N passed, N failed" line.
    sed -n 's/.*Failed: *\([0-9]*\), Passed: *\([0-9]*\).*/tests: \2 passed, \1 failed/p' "$RUN/test.log"
    ! grep -q "Failed!" "$RUN/test.log" ;;
  start)
    echo "Example store:      http://127.0.0.1:$EXAMPLE_PORT/store"
    echo "EFSnet2 stand-in:   $GATEWAYS_URL/EFSnet2.asmx (Concord EFSNet Test URL and Live URL)"
    echo "WorldPay stand-in:  $GATEWAYS_URL/wcc/authorise (WorldPay Live URL)"
    echo "Stop with Ctrl-C."
    wait ;;
  *) echo "usage: ./run.sh test|start" >&2; exit 2 ;;
esac
