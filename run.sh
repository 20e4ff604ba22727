#!/usr/bin/env bash
# Builds FondoAhorro and serves it on http://127.0.0.1:8080/ until stopped (Ctrl+C).
# AHORRO_DB names the database file (default data/AHORRO.db); a new one gets src/AHORRO.sql.
set -e
cd "$(dirname "$0")"
dotnet build src -nologo -v q
mkdir -p tmp data
trap 'kill $(jobs -p) 2>/dev/null' EXIT INT TERM
python3 stubs/tds_server.py "${AHORRO_DB:-data/AHORRO.db}" src/AHORRO.sql &
fastcgi-mono-server4 /applications=/:"$PWD/src" /socket=tcp:127.0.0.1:9000 &
nginx -p "$PWD/" -c nginx.conf &
wait
