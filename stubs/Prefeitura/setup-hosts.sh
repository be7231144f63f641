#!/bin/bash
# Setup for the Prefeitura stand-in (not part of the product): points the host names that
# PadraoNFSeNacional calls directly (publica.cnpj.ws, sefin.nfse.gov.br) and the national API hosts
# at 127.0.0.2 (127.0.0.1:443 is the IntegraDocs stand-in's), and makes Mono trust a test
# certificate for them. Idempotent. Usage: setup-hosts.sh [CERT_DIR]  (default /tmp/prefeitura-certs)
# Run as root: it edits /etc/hosts and the machine's CA store.
set -euo pipefail
DIR="${1:-/tmp/prefeitura-certs}"
HOSTS="publica.cnpj.ws sefin.nfse.gov.br sefin.producaorestrita.nfse.gov.br"
mkdir -p "$DIR"
cd "$DIR"

# A test CA, and one server certificate for all the host names signed by it (made once).
if [ ! -s ca.crt ] || [ ! -s ca.key ]; then
  openssl req -x509 -newkey rsa:2048 -nodes -sha256 -days 3650 -subj "/CN=Prefeitura stand-in test CA" \
    -addext "basicConstraints=critical,CA:TRUE" -addext "keyUsage=critical,keyCertSign,cRLSign" \
    -keyout ca.key -out ca.crt 2>/dev/null
  rm -f nacional.crt
fi
if [ ! -s nacional.crt ] || [ ! -s nacional.key ]; then
  SAN="$(for h in $HOSTS; do printf 'DNS:%s,' "$h"; done)IP:127.0.0.2"
  openssl req -newkey rsa:2048 -nodes -sha256 -subj "/CN=sefin.nfse.gov.br" -keyout nacional.key -out nacional.csr 2>/dev/null
  printf 'subjectAltName=%s\nbasicConstraints=CA:FALSE\nkeyUsage=digitalSignature,keyEncipherment\nextendedKeyUsage=serverAuth\n' "$SAN" > nacional.ext
  openssl x509 -req -in nacional.csr -CA ca.crt -CAkey ca.key -CAcreateserial -days 825 -sha256 \
    -extfile nacional.ext -out nacional.crt 2>/dev/null
fi

# The host names -> 127.0.0.2 (one line, replaced if already there).
# /etc/hosts may be a bind mount, so it is rewritten in place rather than replaced.
TMP="$(mktemp)"
grep -v '# prefeitura-stand-in$' /etc/hosts > "$TMP" || true
echo "127.0.0.2 $HOSTS # prefeitura-stand-in" >> "$TMP"
cat "$TMP" > /etc/hosts
rm -f "$TMP"

# Trust the CA: the system store and Mono's own (cert-sync).
if ! cmp -s ca.crt /usr/local/share/ca-certificates/prefeitura-stand-in-ca.crt; then
  cp ca.crt /usr/local/share/ca-certificates/prefeitura-stand-in-ca.crt
  update-ca-certificates >/dev/null 2>&1 || update-ca-certificates
fi
cert-sync --quiet /etc/ssl/certs/ca-certificates.crt >/dev/null
echo "setup-hosts: $HOSTS -> 127.0.0.2; certificate in $DIR/nacional.crt (CA trusted by Mono)"
