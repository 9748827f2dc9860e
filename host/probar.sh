#!/usr/bin/env bash
# The test run: installs what is missing, builds, starts the site on a free port with a new
# example database, runs the tests against it and stops the site.
set -euo pipefail
cd "$(dirname "$0")/.."
libre() { python3 -c 'import socket; s=socket.socket(); s.bind(("127.0.0.1", 0)); print(s.getsockname()[1])'; }
export PUERTO=$(libre) PUERTO_FASTCGI=$(libre)
rm -f src/App_Data/plan.db
trap 'host/sitio.sh stop' EXIT
host/sitio.sh start
# Built after the site is up, so no rebuild of App.dll restarts it under the tests.
dotnet build -nologo -v q tests/Pruebas.vbproj
SITIO_URL="http://127.0.0.1:$PUERTO/" dotnet test --no-build tests/Pruebas.vbproj
