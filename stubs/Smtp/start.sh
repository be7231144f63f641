#!/bin/bash
# Starts the SMTP sink stand-in (not a real mail server) in the background: builds it, runs
# setup-cert.sh (trusted test certificate for 127.0.0.1), listens on 127.0.0.1:PORT with STARTTLS,
# keeps each message as a .eml file in WORK_DIR/mail, and waits until it answers.
# Usage: start.sh [PORT] [WORK_DIR]  (defaults 2525 and /tmp/smtp-stand-in; certs/, mail/,
# sink.log and sink.pid go there). Stop it with: kill "$(cat WORK_DIR/sink.pid)". Run as root.
# The program is pointed at it by the sending user's Senhas row: EmailSmtp=127.0.0.1,
# PortaEmail=PORT, SSL=2 (or 0 for the EASendMail path without encryption).
set -euo pipefail
HERE="$(cd "$(dirname "$0")" && pwd)"
. "$HERE/../comum.sh"
PORT="${1:-2525}"
WORK="${2:-/tmp/smtp-stand-in}"
mkdir -p "$WORK/mail"

if (exec 3<>/dev/tcp/127.0.0.1/"$PORT") 2>/dev/null; then
  echo "port $PORT on 127.0.0.1 is already in use" >&2; exit 1
fi
dotnet build "$HERE/SmtpSinkStub.csproj" -c Release -nologo -v q >/dev/null
"$HERE/setup-cert.sh" "$WORK/certs"

# Mono's SmtpClient asks for TLS 1.0 (SslProtocols.Default), which the system's OpenSSL policy
# refuses: the sink alone runs with a policy that allows it.
cat > "$WORK/openssl-tls10.cnf" <<'CNF'
openssl_conf = default_conf
[default_conf]
ssl_conf = ssl_sect
[ssl_sect]
system_default = system_default_sect
[system_default_sect]
MinProtocol = TLSv1
CipherString = DEFAULT@SECLEVEL=0
CNF

OPENSSL_CONF="$WORK/openssl-tls10.cnf" dotnet "$HERE/bin/Release/net10.0/SmtpSinkStub.dll" --port "$PORT" \
  --cert "$WORK/certs/smtp.crt" --key "$WORK/certs/smtp.key" --dir "$WORK/mail" \
  > "$WORK/sink.log" 2>&1 &
PID=$!
echo $PID > "$WORK/sink.pid"
esperar $PID "$WORK/sink.log" "SMTP sink" 127.0.0.1:"$PORT"
echo "SMTP sink running on 127.0.0.1:$PORT (pid $PID, messages in $WORK/mail)"
