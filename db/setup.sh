#!/bin/bash
# Crea y carga la base PostgreSQL que sirve el stand-in de SQL Server (stubs/SqlServer).
# Uso (como root, con postgresql instalado): db/setup.sh [--fresh]
#   rol y base "lorvavex" (contraseña lorvavex), stubs/SqlServer/compat.sql, y luego db/*.sql en orden de nombre.
#   --fresh borra antes la base. Se puede correr de nuevo: cada archivo de db/ es re-ejecutable.
#   LORVAVEX_DB=<nombre> carga otra base (el stand-in la lee con LORVAVEX_PG="...;Database=<nombre>;...").
set -euo pipefail
db_dir=$(cd "$(dirname "$0")" && pwd)
root=$(dirname "$db_dir")
db=${LORVAVEX_DB:-lorvavex}
read -r ver cluster _ status _ < <(pg_lsclusters -h | head -n1)
if [ "$status" != "online" ]; then pg_ctlcluster "$ver" "$cluster" start; fi
for _ in $(seq 30); do runuser -u postgres -- pg_isready -q && break; sleep 1; done
pg() { PGOPTIONS="-c client_min_messages=warning" runuser -u postgres -- psql -X -q -v ON_ERROR_STOP=1 "$@"; }
if [ "${1:-}" = "--fresh" ]; then pg -c "DROP DATABASE IF EXISTS $db WITH (FORCE)"; fi
pg -c "DO \$\$ BEGIN IF NOT EXISTS (SELECT FROM pg_roles WHERE rolname = 'lorvavex') THEN
         CREATE ROLE lorvavex LOGIN PASSWORD 'lorvavex'; END IF; END \$\$"
if [ -z "$(pg -tAc "SELECT 1 FROM pg_database WHERE datname = '$db'")" ]; then
  pg -c "CREATE DATABASE $db OWNER lorvavex ENCODING 'UTF8' TEMPLATE template0"
fi
pg -d "$db" -f "$root/stubs/SqlServer/compat.sql"
for f in "$db_dir"/*.sql; do
  echo "setup.sh: $(basename "$f")"
  pg -d "$db" -c "SET ROLE lorvavex" -c "SET search_path = public, compat" -f "$f"
done
echo "setup.sh: base $db lista"
