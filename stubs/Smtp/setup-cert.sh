#!/bin/bash
# Setup for the SMTP sink stand-in (not part of the product): makes a test CA and a server
# certificate for 127.0.0.1 / localhost signed by it (the address also as a DNS name: Mono checks
# the host name given to SslStream against DNS names only), and makes the machine and Mono trust
# that CA (update-ca-certificates, cert-sync), so the program's STARTTLS to 127.0.0.1 validates.
# Idempotent.
# Usage: setup-cert.sh [CERT_DIR]   (default /tmp/smtp-stand-in/certs). Run as root.
set -euo pipefail
DIR="${1:-/tmp/smtp-stand-in/certs}"

# Each folder gets a CA of its own, with a name of its own, so sinks started from other folders
# keep theirs trusted beside it.
. "$(dirname "$0")/../comum.sh"
certificado "$DIR" smtp 127.0.0.1 "IP:127.0.0.1,DNS:127.0.0.1,DNS:localhost" "SMTP sink stand-in test CA $(openssl rand -hex 4)"
echo "setup-cert: certificate for 127.0.0.1 in $DIR/smtp.crt (CA trusted by Mono)"
