#!/bin/sh
# STAND-IN, not Elotech's WSProxy client: sets the web-service address that enviar.bat posts to,
# `config.bat URL` (run in the company's folder), by writing `url=URL` into client.properties.
[ -n "$1" ] || { echo "uso: config.bat URL" >&2; exit 1; }
printf 'url=%s\n' "$1" > client.properties
