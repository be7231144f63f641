#!/bin/bash
# Setup for the IntegraDocs stand-in (not part of the product): points the two host names that
# 001_InsideIntegraDocs names at this machine and makes Mono trust a test certificate for
# https://shortlink.example. Idempotent. Usage: setup-hosts.sh [CERT_DIR]   (default /tmp/integradocs-certs)
# Run as root: it edits /etc/hosts and the machine's CA store.
set -euo pipefail
DIR="${1:-/tmp/integradocs-certs}"
HOSTS="shortlink.example oraculo.vendorapps.example"
mkdir -p "$DIR"
cd "$DIR"

# A test CA, and a server certificate for shortlink.example signed by it (made once).
if [ ! -s ca.crt ] || [ ! -s ca.key ]; then
  openssl req -x509 -newkey rsa:2048 -nodes -sha256 -days 3650 -subj "/CN=IntegraDocs stand-in test CA" \
    -addext "basicConstraints=critical,CA:TRUE" -addext "keyUsage=critical,keyCertSign,cRLSign" \
    -keyout ca.key -out ca.crt 2>/dev/null
  rm -f shortlink.crt
fi
if [ ! -s shortlink.crt ] || [ ! -s shortlink.key ]; then
  openssl req -newkey rsa:2048 -nodes -sha256 -subj "/CN=shortlink.example" -keyout shortlink.key -out shortlink.csr 2>/dev/null
  printf 'subjectAltName=DNS:shortlink.example\nbasicConstraints=CA:FALSE\nkeyUsage=digitalSignature,keyEncipherment\nextendedKeyUsage=serverAuth\n' > shortlink.ext
  openssl x509 -req -in shortlink.csr -CA ca.crt -CAkey ca.key -CAcreateserial -days 825 -sha256 \
    -extfile shortlink.ext -out shortlink.crt 2>/dev/null
fi

# The host names -> 127.0.0.1 (one line, replaced if already there).
# /etc/hosts may be a bind mount, so it is rewritten in place rather than replaced.
TMP="$(mktemp)"
grep -v '# integradocs-stand-in$' /etc/hosts > "$TMP" || true
echo "127.0.0.1 $HOSTS # integradocs-stand-in" >> "$TMP"
cat "$TMP" > /etc/hosts
rm -f "$TMP"

# Trust the CA: the system store and Mono's own (cert-sync).
if ! cmp -s ca.crt /usr/local/share/ca-certificates/integradocs-stand-in-ca.crt; then
  cp ca.crt /usr/local/share/ca-certificates/integradocs-stand-in-ca.crt
  update-ca-certificates >/dev/null 2>&1 || update-ca-certificates
fi
cert-sync --quiet /etc/ssl/certs/ca-certificates.crt >/dev/null
echo "setup-hosts: $HOSTS -> 127.0.0.1; certificate in $DIR/shortlink.crt (CA trusted by Mono)"
