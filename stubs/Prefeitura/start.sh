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
. "$HERE/../comum.sh"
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
esperar $PID "$WORK/stand-in.log" "Prefeitura stand-in" 127.0.0.1:"$PORT" 127.0.0.2:443
echo "Prefeitura stand-in running (pid $PID): http://127.0.0.1:$PORT, https://127.0.0.2:443"
