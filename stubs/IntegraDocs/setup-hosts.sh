#!/bin/bash
# Setup for the IntegraDocs stand-in (not part of the product): points the two host names that
# Inside.IntegraDocs names at this machine and makes Mono trust a test certificate for
# https://shortlink.example. Idempotent. Usage: setup-hosts.sh [CERT_DIR]   (default /tmp/integradocs-certs)
# Run as root: it edits /etc/hosts and the machine's CA store.
set -euo pipefail
DIR="${1:-/tmp/integradocs-certs}"
HOSTS="shortlink.example oraculo.vendorapps.example"

# A test CA, and a server certificate for shortlink.example signed by it (made once); both trusted.
. "$(dirname "$0")/../comum.sh"
certificado "$DIR" shortlink shortlink.example "DNS:shortlink.example" "IntegraDocs stand-in test CA"

# The host names -> 127.0.0.1 (one line, replaced if already there).
# /etc/hosts may be a bind mount, so it is rewritten in place rather than replaced.
TMP="$(mktemp)"
grep -v '# integradocs-stand-in$' /etc/hosts > "$TMP" || true
echo "127.0.0.1 $HOSTS # integradocs-stand-in" >> "$TMP"
cat "$TMP" > /etc/hosts
rm -f "$TMP"

echo "setup-hosts: $HOSTS -> 127.0.0.1; certificate in $DIR/shortlink.crt (CA trusted by Mono)"
