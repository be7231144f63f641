#!/bin/bash
# Starts the Prefeitura stand-in (not the real city-hall services) in the background: builds it,
# runs setup-hosts.sh (hosts file + trusted test certificate for the national hosts), listens on
# http://127.0.0.1:PORT (every family; point ParametrosNFSe.URLWebService here) and on
# https://127.0.0.2:443 (the hard-coded national hosts), and waits until both answer.
# Usage: start.sh [PORT] [WORK_DIR]   (defaults 8085, /tmp/prefeitura-stand-in; certs/, the data file
# prefeitura.json, stand-in.log and stand-in.pid go to WORK_DIR). Stop: kill "$(cat WORK_DIR/stand-in.pid)".
# Run as root.
set -euo pipefail
HERE="$(cd "$(dirname "$0")" && pwd)"
PORT="${1:-8085}"
WORK="${2:-/tmp/prefeitura-stand-in}"
mkdir -p "$WORK"

dotnet build "$HERE/PrefeituraStub.csproj" -c Release -nologo -v q
"$HERE/setup-hosts.sh" "$WORK/certs"

dotnet "$HERE/bin/Release/net10.0/PrefeituraStub.dll" --port "$PORT" --data "$WORK" \
  --https-port 443 --https-ip 127.0.0.2 --cert "$WORK/certs/nacional.crt" --key "$WORK/certs/nacional.key" \
  > "$WORK/stand-in.log" 2>&1 &
PID=$!
echo $PID > "$WORK/stand-in.pid"
for _ in $(seq 1 150); do
  if (exec 3<>/dev/tcp/127.0.0.1/"$PORT") 2>/dev/null && (exec 3<>/dev/tcp/127.0.0.2/443) 2>/dev/null; then
    echo "Prefeitura stand-in running (pid $PID): http://127.0.0.1:$PORT, https://127.0.0.2:443"; exit 0
  fi
  kill -0 $PID 2>/dev/null || break
  sleep 0.2
done
cat "$WORK/stand-in.log" >&2
echo "Prefeitura stand-in did not start" >&2
kill $PID 2>/dev/null || true
exit 1
