#!/usr/bin/env bash
# Starts PostgreSQL with the role, database and schema of src/ConfiguracionBD.xml, builds the service
# and serves it on http://127.0.0.1:8080/WSComprobante.asmx (fastcgi-mono-server4 behind nginx).
# "bash iniciar.sh bd" stops after the database. The PIDs of the hosts go to /tmp/ereceptor.pids.
set -e
cd "$(dirname "$0")"
pg_ctlcluster 15 main start 2>/dev/null || true
for i in $(seq 60); do su postgres -c "pg_isready -q" && break; sleep 1; done
su postgres -c "psql -qc \"CREATE ROLE ereceptor LOGIN PASSWORD 'ereceptor'\"" 2>/dev/null || true
if su postgres -c "createdb -O ereceptor ereceptor" 2>/dev/null; then
    PGPASSWORD=ereceptor psql -q -h localhost -U ereceptor -d ereceptor -v ON_ERROR_STOP=1 -f src/BaseDatos.sql
fi
[ "$1" = bd ] && exit 0
dotnet build src/eReceptorWS.vbproj -nologo -v q
nohup fastcgi-mono-server4 --applications=/:"$PWD/src" --socket=tcp:127.0.0.1:9000 > /tmp/ereceptor_fastcgi.log 2>&1 &
echo $! > /tmp/ereceptor.pids
nohup nginx -p "$PWD" -c "$PWD/nginx.conf" > /tmp/ereceptor_nginx.log 2>&1 &
echo $! >> /tmp/ereceptor.pids
for i in $(seq 120); do curl -sf -o /dev/null "http://127.0.0.1:8080/WSComprobante.asmx?WSDL" && break; sleep 1; done
echo "WSComprobante: http://127.0.0.1:8080/WSComprobante.asmx"
