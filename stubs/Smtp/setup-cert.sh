#!/bin/bash
# Setup for the SMTP sink stand-in (not part of the product): makes a test CA and a server
# certificate for 127.0.0.1 / localhost signed by it (the address also as a DNS name: Mono checks
# the host name given to SslStream against DNS names only), and makes the machine and Mono trust
# that CA (update-ca-certificates, cert-sync), so the program's STARTTLS to 127.0.0.1 validates.
# Idempotent.
# Usage: setup-cert.sh [CERT_DIR]   (default /tmp/smtp-stand-in/certs). Run as root.
set -euo pipefail
DIR="${1:-/tmp/smtp-stand-in/certs}"
mkdir -p "$DIR"
cd "$DIR"

# Each folder gets a CA of its own, with a name of its own, so sinks started from other folders
# keep theirs trusted beside it.
if [ ! -s ca.crt ] || [ ! -s ca.key ]; then
  openssl req -x509 -newkey rsa:2048 -nodes -sha256 -days 3650 -subj "/CN=SMTP sink stand-in test CA $(openssl rand -hex 4)" \
    -addext "basicConstraints=critical,CA:TRUE" -addext "keyUsage=critical,keyCertSign,cRLSign" \
    -keyout ca.key -out ca.crt 2>/dev/null
  rm -f smtp.crt
fi
if [ ! -s smtp.crt ] || [ ! -s smtp.key ]; then
  openssl req -newkey rsa:2048 -nodes -sha256 -subj "/CN=127.0.0.1" -keyout smtp.key -out smtp.csr 2>/dev/null
  printf 'subjectAltName=IP:127.0.0.1,DNS:127.0.0.1,DNS:localhost\nbasicConstraints=CA:FALSE\nkeyUsage=digitalSignature,keyEncipherment\nextendedKeyUsage=serverAuth\n' > smtp.ext
  openssl x509 -req -in smtp.csr -CA ca.crt -CAkey ca.key -CAcreateserial -days 825 -sha256 \
    -extfile smtp.ext -out smtp.crt 2>/dev/null
fi

# Trust the CA: the system store and Mono's own (cert-sync).
CONFIAVEL="/usr/local/share/ca-certificates/smtp-stand-in-ca-$(openssl x509 -in ca.crt -noout -hash).crt"
if ! cmp -s ca.crt "$CONFIAVEL"; then
  cp ca.crt "$CONFIAVEL"
  update-ca-certificates >/dev/null 2>&1 || update-ca-certificates
fi
cert-sync --quiet /etc/ssl/certs/ca-certificates.crt >/dev/null
echo "setup-cert: certificate for 127.0.0.1 in $DIR/smtp.crt (CA trusted by Mono)"
