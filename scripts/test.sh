#!/usr/bin/env bash
# Builds and starts the service (start.sh), runs every test against it, then stops it.
set -uo pipefail
raiz="$(cd "$(dirname "$0")/.." && pwd)"
mkdir -p "$raiz/.run"
setsid "$raiz/scripts/start.sh" > "$raiz/.run/servicio.log" 2>&1 &
servicio=$!
trap 'kill -- -$servicio 2>/dev/null' EXIT

for intento in $(seq 300); do
    curl -sf -o /dev/null http://127.0.0.1:8080/api/Version && break
    kill -0 $servicio 2>/dev/null || break
    sleep 2
done
if ! curl -sf -o /dev/null http://127.0.0.1:8080/api/Version; then
    cat "$raiz/.run/servicio.log"; echo "the service did not start"; exit 1
fi
dotnet test "$raiz/SiMovilOficina.sln" --no-build
