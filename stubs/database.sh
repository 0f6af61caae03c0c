#!/usr/bin/env bash
# Stand-in for the larger program's SQL Server: starts the machine's PostgreSQL 15 on loopback
# when it isn't running, creates the role modic (password modic) and the database named by the
# first argument (default modicviewldgr), and loads db/schema.sql and stubs/sqlserver.sql into it.
# Running it twice is harmless.
set -euo pipefail
db=${1:-modicviewldgr}
top=$(cd "$(dirname "$0")/.." && pwd)
pg_isready -q -h localhost || pg_ctlcluster 15 main start
for i in $(seq 30); do pg_isready -q -h localhost && break; sleep 1; done
sql() { su postgres -c "psql -q -v ON_ERROR_STOP=1 -d ${1}" ; }
echo "do \$\$ begin if not exists (select 1 from pg_roles where rolname = 'modic') then
  create role modic login password 'modic'; end if; end \$\$;" | sql postgres
su postgres -c "psql -tAc \"select 1 from pg_database where datname = '$db'\"" | grep -q 1 \
  || su postgres -c "createdb -O modic $db"
cat "$top/stubs/sqlserver.sql" | sql "$db"
PGPASSWORD=modic PGOPTIONS="-c client_min_messages=warning" psql -q -v ON_ERROR_STOP=1 -h localhost -U modic -d "$db" -f "$top/db/schema.sql"
