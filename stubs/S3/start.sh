#!/bin/bash
# Stand-in for the S3-compatible bucket of the program's bucket mode (not the real storage): the
# served npm package s3rver, installed into INSTALL_DIR and started in the background on
# 127.0.0.1:PORT with its files under WORK_DIR/data. No code of its own: s3rver keeps every object
# as a file and answers the S3 REST calls (PUT/GET/DELETE object, ListObjects, create bucket).
# Usage: start.sh [PORT] [WORK_DIR] [BUCKET]   (defaults 4569, /tmp/s3-stand-in, servicenfse)
# Stop it with: kill "$(cat WORK_DIR/s3rver.pid)"
# The program is pointed at it by Config.ini, section [Bucket]:
#   EndPoint=http://127.0.0.1:PORT/BUCKET   AccessKey=S3RVER   SecretKey=S3RVER   Region=us-east-1
# (s3rver accepts the access key S3RVER with the secret S3RVER.) The bucket BUCKET is made at
# start (an existing one keeps its files).
set -euo pipefail
. "$(dirname "$0")/../comum.sh"
PORT="${1:-4569}"
WORK="${2:-/tmp/s3-stand-in}"
BUCKET="${3:-servicenfse}"
INSTALL="${S3RVER_INSTALL_DIR:-$WORK/node}"
mkdir -p "$WORK/data" "$INSTALL"

if (exec 3<>/dev/tcp/127.0.0.1/"$PORT") 2>/dev/null; then
  echo "port $PORT on 127.0.0.1 is already in use" >&2; exit 1
fi
if [ ! -x "$INSTALL/node_modules/.bin/s3rver" ]; then
  npm install --prefix "$INSTALL" --no-audit --no-fund --loglevel=error s3rver@3.7.1 >/dev/null
fi

"$INSTALL/node_modules/.bin/s3rver" --address 127.0.0.1 --port "$PORT" --directory "$WORK/data" \
  --configure-bucket "$BUCKET" \
  > "$WORK/s3rver.log" 2>&1 &
PID=$!
echo $PID > "$WORK/s3rver.pid"
esperar $PID "$WORK/s3rver.log" "s3rver" 127.0.0.1:"$PORT"
echo "s3rver running on 127.0.0.1:$PORT, bucket $BUCKET (pid $PID, data in $WORK/data)"
