# Shared by the stand-ins' scripts (not part of the product); sourced, not run.

# certificado DIR NAME CN SAN CA_NAME: in DIR a test CA named CA_NAME and a random suffix (made once;
# an own name each, so Mono, which looks an issuer up by name, never takes an older CA) and a server
# certificate NAME.crt/NAME.key for CN with the subjectAltName SAN, signed by it (made once); the
# machine's store and Mono's own (cert-sync) trust the CA. Run as root.
certificado() {
  local dir="$1" nome="$2" cn="$3" san="$4" ca="$5"
  mkdir -p "$dir"
  if [ ! -s "$dir/ca.crt" ] || [ ! -s "$dir/ca.key" ]; then
    openssl req -x509 -newkey rsa:2048 -nodes -sha256 -days 3650 -subj "/CN=$ca $(openssl rand -hex 4)" \
      -addext "basicConstraints=critical,CA:TRUE" -addext "keyUsage=critical,keyCertSign,cRLSign" \
      -keyout "$dir/ca.key" -out "$dir/ca.crt" 2>/dev/null
    rm -f "$dir/$nome.crt"
  fi
  if [ ! -s "$dir/$nome.crt" ] || [ ! -s "$dir/$nome.key" ]; then
    openssl req -newkey rsa:2048 -nodes -sha256 -subj "/CN=$cn" -keyout "$dir/$nome.key" -out "$dir/$nome.csr" 2>/dev/null
    printf 'subjectAltName=%s\nbasicConstraints=CA:FALSE\nkeyUsage=digitalSignature,keyEncipherment\nextendedKeyUsage=serverAuth\n' "$san" > "$dir/$nome.ext"
    openssl x509 -req -in "$dir/$nome.csr" -CA "$dir/ca.crt" -CAkey "$dir/ca.key" -CAcreateserial -days 825 -sha256 \
      -extfile "$dir/$nome.ext" -out "$dir/$nome.crt" 2>/dev/null
  fi
  local confiavel
  confiavel="/usr/local/share/ca-certificates/stand-in-ca-$(openssl x509 -in "$dir/ca.crt" -noout -hash).crt"
  if ! cmp -s "$dir/ca.crt" "$confiavel"; then
    cp "$dir/ca.crt" "$confiavel"
    update-ca-certificates >/dev/null 2>&1 || update-ca-certificates
  fi
  cert-sync --quiet /etc/ssl/certs/ca-certificates.crt >/dev/null
}

# esperar PID LOG NAME HOST:PORT...: waits (up to 30 s) until every address answers; when the
# process ends or the time runs out, shows LOG, stops PID and exits with 1.
esperar() {
  local pid="$1" log="$2" nome="$3" endereco todos
  shift 3
  for _ in $(seq 1 150); do
    todos=1
    for endereco in "$@"; do (exec 3<>"/dev/tcp/${endereco%:*}/${endereco##*:}") 2>/dev/null || todos=0; done
    [ "$todos" = 1 ] && return 0
    kill -0 "$pid" 2>/dev/null || break
    sleep 0.2
  done
  cat "$log" >&2
  echo "$nome did not start" >&2
  kill "$pid" 2>/dev/null || true
  exit 1
}
