#!/usr/bin/env bash
# Starts the service on 127.0.0.1:8080: PostgreSQL with the role, the database and the schema,
# the build, then fastcgi-mono-server4 behind nginx. Run as root; Ctrl+C stops it.
set -euo pipefail
raiz="$(cd "$(dirname "$0")/.." && pwd)"
app="$raiz/002_SiMovilOficina/src"

pg_lsclusters -h | grep -q '^15 main' || pg_createcluster 15 main
# A server that the machine starts by itself may still be starting, or may stop: wait until it answers.
for intento in $(seq 30); do
    pg_isready -q && break
    pg_ctlcluster 15 main status >/dev/null || pg_ctlcluster 15 main start || true
    sleep 1
done
consulta() { su postgres -c "psql -tAc \"$1\""; }
[ "$(consulta "SELECT 1 FROM pg_roles WHERE rolname = 'simovil'")" = 1 ] || consulta "CREATE ROLE simovil LOGIN PASSWORD 'simovil'"
[ "$(consulta "SELECT 1 FROM pg_database WHERE datname = 'simovil'")" = 1 ] || su postgres -c "createdb -O simovil simovil"
PGPASSWORD=simovil psql -q -h localhost -U simovil -d simovil -f "$app/App_Data/Esquema.sql"

dotnet build "$raiz/SiMovilOficina.sln"

mkdir -p "$raiz/.run/temp"
nginx -p "$raiz/.run/" -c "$raiz/scripts/nginx.conf" &
exec fastcgi-mono-server4 --applications=/:"$app" --socket=tcp:127.0.0.1:9000
