#!/bin/bash
# Starts ServiceNFSe as a user would, with the stand-ins it needs: builds the solution, starts the
# SQL Server stand-in (stubs/SqlServer) on 127.0.0.1, writes a Config.ini for it and the pointer file
# beside the .exe, and runs the program under Mono (under Xvfb when no DISPLAY is set).
# Usage: ./start.sh [WORK_DIR]   (default .run/; the database files and logs go there)
set -euo pipefail
ROOT="$(cd "$(dirname "$0")" && pwd)"
WORK="$(mkdir -p "${1:-$ROOT/.run}" && cd "${1:-$ROOT/.run}" && pwd)"
PORT="${SQL_PORT:-14330}"
export MONO_IOMAP=all LANG=pt_BR.UTF-8
export PATH="$ROOT/stubs/Desktop:$PATH" DESKTOP_ABERTOS="$WORK/desktop-abertos.txt"   # Explorer: stubs/Desktop
command -v mono >/dev/null || { apt-get update -q && DEBIAN_FRONTEND=noninteractive apt-get install -y -q mono-complete xvfb xauth; }

dotnet build "$ROOT/ServiceNFSe.sln" -c Release -nologo -v q
if ! (exec 3<>/dev/tcp/127.0.0.1/$PORT) 2>/dev/null; then
  dotnet "$ROOT/stubs/SqlServer/bin/Release/net10.0/SqlServer.dll" --port "$PORT" --data "$WORK/sqldata" > "$WORK/sqlserver.log" 2>&1 &
  for _ in $(seq 1 100); do (exec 3<>/dev/tcp/127.0.0.1/$PORT) 2>/dev/null && break; sleep 0.2; done
fi

BIN="$ROOT/src/ServiceNFSe/bin/Release/net48"
printf '[Banco de Dados]\r\nServidor=127.0.0.1,%s\r\nBanco=ERP\r\nUsuário=sa\r\nSenha=sa\r\n' "$PORT" | iconv -f utf-8 -t cp1252 > "$WORK/Config.ini"
printf '%s' "$WORK/Config.ini" > "$BIN/ServiceNFSe.cfg"

cd "$BIN"
if [ -n "${DISPLAY:-}" ]; then exec mono ServiceNFSe.exe; else exec xvfb-run -a -s "-screen 0 1280x800x24" mono ServiceNFSe.exe; fi
