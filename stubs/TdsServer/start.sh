#!/usr/bin/env bash
# Starts the SQL Server stand-in: PostgreSQL 15 on 127.0.0.1:5433 (cluster in $NSDB_DIR), then TdsServer on 127.0.0.1:1433,
# and creates the application's database (009_nsServer/schema/database.sql) when it is missing.
# The login is that of 005_ZENLEVIO/src/_configServer.txt: database rifiuti, user rifiuti, pwd rifiuti.
set -euo pipefail
cd "$(dirname "$0")/../.."
D=${NSDB_DIR:-/tmp/nsrifiuti-db}
PGBIN=$(ls -d /usr/lib/postgresql/*/bin | tail -1)
PG="Host=127.0.0.1;Port=5433;Database=postgres"
as_pg() { if [ "$(id -u)" = 0 ]; then runuser -u postgres -- "$@"; else "$@"; fi; }
mkdir -p "$D"; [ "$(id -u)" = 0 ] && chown postgres "$D"
if [ ! -d "$D/data" ]; then
  echo pgadmin > "$D/pw"; [ "$(id -u)" = 0 ] && chown postgres "$D/pw"
  as_pg "$PGBIN/initdb" -D "$D/data" -U postgres --auth-host=scram-sha-256 --auth-local=trust --pwfile="$D/pw" > /dev/null
fi
if ! as_pg "$PGBIN/pg_ctl" -D "$D/data" status > /dev/null 2>&1; then
  as_pg "$PGBIN/pg_ctl" -D "$D/data" -o "-p 5433 -k $D -c listen_addresses=127.0.0.1" -l "$D/pg.log" -w start > /dev/null
fi
if ! psql -h "$D" -p 5433 -U postgres -tAc "select 1 from pg_roles where rolname = 'rifiuti'" | grep -q 1; then
  psql -h "$D" -p 5433 -U postgres -q -v ON_ERROR_STOP=1 -f stubs/TdsServer/compat.sql
  psql -h "$D" -p 5433 -U postgres -q -c "create role rifiuti login password 'rifiuti'; grant create on database postgres to rifiuti"
fi
dotnet build -v q -nologo -nr:false stubs/TdsServer/TdsServer.vbproj > /dev/null
if ! (exec 3<>/dev/tcp/127.0.0.1/1433) 2> /dev/null; then
  nohup dotnet stubs/TdsServer/bin/Debug/net10.0/TdsServer.dll 1433 "$PG" > "$D/tds.log" 2>&1 &
  for i in $(seq 50); do (exec 3<>/dev/tcp/127.0.0.1/1433) 2> /dev/null && break; sleep 0.2; done
fi
if ! psql -h "$D" -p 5433 -U postgres -tAc "select 1 from pg_namespace where nspname = 'rifiuti'" | grep -q 1; then
  dotnet stubs/TdsServer/bin/Debug/net10.0/TdsServer.dll apply 009_nsServer/schema/database.sql rifiuti rifiuti rifiuti "$PG"
fi
