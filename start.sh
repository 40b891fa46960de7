#!/usr/bin/env bash
# Builds the service and serves it at http://127.0.0.1:8080/Platges.asmx until stopped, with the
# SQL Server stand-in (stubs/SqlServer) on 127.0.0.1:1433. "./start.sh test" runs the tests against it, then stops.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build src/ServicioWebSOAP.vbproj -nologo -v q
dotnet build stubs/SqlServer -nologo -v q
trap 'kill $(jobs -p) 2>/dev/null || true' EXIT
dotnet stubs/SqlServer/bin/Debug/net10.0/SqlServer.dll src/App_Data/DBPLATGES.sql &
MONO_IOMAP=all fastcgi-mono-server4 /applications=/:"$PWD/src/" /socket=tcp:127.0.0.1:9000 &
nginx -p "$PWD/" -c nginx.conf &
for try in $(seq 120); do
    curl -sf -o /dev/null 'http://127.0.0.1:8080/Platges.asmx?WSDL' && break
    sleep 1
done
echo "Serving http://127.0.0.1:8080/Platges.asmx"
if [ "${1:-}" = test ]; then
    dotnet test tests
else
    wait
fi
