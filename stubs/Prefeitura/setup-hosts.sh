#!/bin/bash
# Setup for the Prefeitura stand-in (not part of the product): points the host names that
# PadraoNFSeNacional calls directly (publica.cnpj.ws, sefin.nfse.gov.br), the national API hosts
# and the SIAP cities' validation hosts (SiapNetWS) at 127.0.0.2 (127.0.0.1:443 is the IntegraDocs
# stand-in's), and makes Mono trust a test certificate for them. Idempotent.
# Usage: setup-hosts.sh [CERT_DIR]  (default /tmp/prefeitura-certs)
# Run as root: it edits /etc/hosts and the machine's CA store.
set -euo pipefail
DIR="${1:-/tmp/prefeitura-certs}"
HOSTS="publica.cnpj.ws sefin.nfse.gov.br sefin.producaorestrita.nfse.gov.br"
# The SIAP cities' NFS-e validation pages that SiapNetWS calls by name (SiapNetWs.cs).
HOSTS="$HOSTS siapegov.pindamonhangaba.sp.gov.br siap.lorena.sp.gov.br egov.jacarei.sp.gov.br pmguaratingueta.geosiap.net.br"

# A test CA, and one server certificate for all the host names signed by it (made once); both trusted.
. "$(dirname "$0")/../comum.sh"
# A certificate made before a host name was added is made again, so that it covers every name.
for h in $HOSTS; do
  [ -s "$DIR/nacional.crt" ] && ! openssl x509 -in "$DIR/nacional.crt" -noout -ext subjectAltName 2>/dev/null | grep -q "DNS:$h\b" && rm -f "$DIR/nacional.crt"
done
certificado "$DIR" nacional sefin.nfse.gov.br "$(for h in $HOSTS; do printf 'DNS:%s,' "$h"; done)IP:127.0.0.2" "Prefeitura stand-in test CA"

# The host names -> 127.0.0.2 (one line, replaced if already there).
# /etc/hosts may be a bind mount, so it is rewritten in place rather than replaced.
TMP="$(mktemp)"
grep -v '# prefeitura-stand-in$' /etc/hosts > "$TMP" || true
echo "127.0.0.2 $HOSTS # prefeitura-stand-in" >> "$TMP"
cat "$TMP" > /etc/hosts
rm -f "$TMP"

echo "setup-hosts: $HOSTS -> 127.0.0.2; certificate in $DIR/nacional.crt (CA trusted by Mono)"
