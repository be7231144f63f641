#!/bin/bash
# Builds the tests of Inside.IntegraDocs, starts the IntegraDocs stand-in (stubs/IntegraDocs/start.sh: hosts file,
# trusted test certificate, 127.0.0.1:443/80), runs the tests under Mono with xunit.runner.console
# and stops the stand-in. Usage: run.sh [XML_RESULT_FILE]. Run as root.
set -euo pipefail
HERE="$(cd "$(dirname "$0")" && pwd)"
ROOT="$(cd "$HERE/../.." && pwd)"
WORK="${INTEGRADOCS_WORK:-/tmp/integradocs-stand-in}"
XML="${1:-$WORK/xunit-integradocs.xml}"

dotnet build "$HERE/IntegraDocs.Tests.csproj" -c Release -nologo -v q
"$ROOT/stubs/IntegraDocs/start.sh" "$WORK"
trap 'kill "$(cat "$WORK/stand-in.pid")" 2>/dev/null || true' EXIT

RUNNER="$(dotnet nuget locals global-packages -l | sed 's/^[^:]*: *//')xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
mono "$RUNNER" "$HERE/bin/Release/net48/IntegraDocs.Tests.dll" -xml "$XML"
