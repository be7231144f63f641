#!/bin/bash
# Starts the IntegraDocs stand-in (not the real services) in the background: builds it, runs
# setup-hosts.sh (hosts file + trusted test certificate), listens on 127.0.0.1:443 (https) and
# 127.0.0.1:80 (http), and waits until both answer. Usage: start.sh [WORK_DIR]  (default
# /tmp/integradocs-stand-in; certs/, links.tsv, stand-in.log and stand-in.pid go there).
# Stop it with: kill "$(cat WORK_DIR/stand-in.pid)". Run as root.
set -euo pipefail
HERE="$(cd "$(dirname "$0")" && pwd)"
. "$HERE/../comum.sh"
WORK="${1:-/tmp/integradocs-stand-in}"
mkdir -p "$WORK"

dotnet build "$HERE/IntegraDocsStub.csproj" -c Release -nologo -v q
"$HERE/setup-hosts.sh" "$WORK/certs"

dotnet "$HERE/bin/Release/net10.0/IntegraDocsStub.dll" --https-port 443 --http-port 80 \
  --cert "$WORK/certs/shortlink.crt" --key "$WORK/certs/shortlink.key" --store "$WORK/links.tsv" \
  > "$WORK/stand-in.log" 2>&1 &
PID=$!
echo $PID > "$WORK/stand-in.pid"
esperar $PID "$WORK/stand-in.log" "IntegraDocs stand-in" 127.0.0.1:443 127.0.0.1:80
echo "IntegraDocs stand-in running (pid $PID)"
