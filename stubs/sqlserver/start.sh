#!/usr/bin/env bash
# Starts what the hallticket part reads: PostgreSQL on 127.0.0.1:5432 with the schema of
# 002_hallticket/sql, and the SQL Server stand-in on 127.0.0.1:14330, the server that the example's
# and the tests' App.config name. Run as root; PostgreSQL runs as the postgres user.
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
data=/tmp/hallticket-pg
pgbin=/usr/lib/postgresql/15/bin
if [ ! -f "$data/PG_VERSION" ]; then
  install -d -o postgres "$data"
  su postgres -c "$pgbin/initdb -D $data -A trust -U postgres" >/dev/null
fi
if ! su postgres -c "$pgbin/pg_ctl -D $data status" >/dev/null; then
  su postgres -c "$pgbin/pg_ctl -D $data -o '-h 127.0.0.1 -p 5432 -k /tmp' -l $data/log -w start" >/dev/null
fi
psql -h 127.0.0.1 -U postgres -tAc "select 1 from pg_database where datname = 'agent'" | grep -q 1 \
  || psql -h 127.0.0.1 -U postgres -qc "create database agent"
PGOPTIONS="--client-min-messages=warning" psql -h 127.0.0.1 -U postgres -d agent -v ON_ERROR_STOP=1 -q -f "$here/../../002_hallticket/sql/schema.sql"

if ! (exec 3<>/dev/tcp/127.0.0.1/14330) 2>/dev/null; then
  dotnet build "$here/SqlServerStandIn.csproj" -v q -nologo >/dev/null
  # No Npgsql pooling: one PostgreSQL session for each session of SqlClient, as pg_stat_activity shows.
  nohup mono "$here/bin/Debug/net48/SqlServerStandIn.exe" 14330 \
    "Host=127.0.0.1;Port=5432;Username=postgres;Database=agent;Pooling=false" >/tmp/sqlserver-stand-in.log 2>&1 &
  for _ in $(seq 50); do (exec 3<>/dev/tcp/127.0.0.1/14330) 2>/dev/null && break; sleep 0.2; done
fi
echo "PostgreSQL on 127.0.0.1:5432, SQL Server stand-in on 127.0.0.1:14330"
