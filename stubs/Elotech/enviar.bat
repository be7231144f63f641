#!/bin/sh
# STAND-IN, not Elotech's WSProxy client: the enviar.bat that ServiceNFSe's Elotech class starts in
# the company's folder (ELOTECH_pathEmpresa) as `enviar.bat OPERACAO REQUISICAO RESPOSTA`. It posts
# the request document (the ABRASF XML the program wrote) as the body of a SOAP 1.1 envelope, with
# SOAPAction OPERACAO, to the URL of client.properties (key `url`) in the working folder, which the
# program sets to the company's folder, and writes the reply as received to RESPOSTA (paths written
# with Windows separators, as the program names them, are read with /). The request is
# sent unsigned (the stand-in city accepts it so). Errors go to Logs/enviar.log and stderr; no
# RESPOSTA is then written, as the program expects of a failed send. Needs sh, sed and curl.
caminho() { printf '%s' "$1" | tr '\\' '/'; }
operacao="$1"; requisicao=$(caminho "$2"); resposta=$(caminho "$3")
url=$(sed -n 's/^[[:space:]]*url[[:space:]]*[=:][[:space:]]*//p' client.properties 2>/dev/null | tr -d '\r' | head -n 1)
log="Logs/enviar.log"; [ -d Logs ] || log=/dev/null
falha() { echo "$(date '+%F %T') $operacao: $1" | tee -a "$log" >&2; exit 1; }
[ -n "$url" ] || falha "client.properties sem url"
[ -f "$requisicao" ] || falha "requisição $requisicao não encontrada"
envelope=$(mktemp) || falha "sem arquivo temporário"
temporario=$(mktemp) || falha "sem arquivo temporário"
trap 'rm -f "$envelope" "$temporario"' EXIT
{
  printf '<soapenv:Envelope xmlns:soapenv="http://schemas.xmlsoap.org/soap/envelope/"><soapenv:Body>'
  sed '1s/^\xEF\xBB\xBF//; 1s/<?xml[^>]*?>//' "$requisicao"
  printf '</soapenv:Body></soapenv:Envelope>'
} > "$envelope"
curl -sS --max-time 120 -H 'Content-Type: text/xml; charset=utf-8' -H "SOAPAction: \"$operacao\"" \
  --data-binary @"$envelope" -o "$temporario" "$url" || falha "falha ao enviar a $url"
[ -s "$temporario" ] || falha "resposta vazia de $url"
mv "$temporario" "$resposta" || falha "não gravou $resposta"
echo "$(date '+%F %T') $operacao: $requisicao -> $resposta" >> "$log"
