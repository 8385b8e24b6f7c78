#!/usr/bin/env bash
# Starts the SQL Server stand-in (stands in for SQL Server: speaks TDS to SqlClient, hands the SQL on
# to PostgreSQL). Idempotent; run as root.
#
#   bash stubs/SqlServer/start.sh [SCHEMA.sql]
#
# - starts Debian's PostgreSQL cluster (as the postgres user) and makes role and database test2
#   (password test2);
# - with SCHEMA.sql (SQL Server DDL): loads it into a fresh schema "dbo", which
#   drops every table and row of the last load (run it again to start the tests from a clean slate);
# - starts the stand-in in the background on 127.0.0.1:$SQLSERVER_STANDIN_PORT (default 14330),
#   unless it already listens there, and waits until it does. Log: stubs/SqlServer/bin/standin-PORT.log.
#
# Connection string for SqlClient: Data Source=127.0.0.1,14330;Initial Catalog=test2;User ID=sa;Password=x
# (any user and password are accepted). Types: int stays int, nvarchar/varchar text, datetime timestamp
# (read back as DateTime).
set -euo pipefail
schema=${1:+$(realpath "$1")}
cd "$(dirname "$0")"
port=${SQLSERVER_STANDIN_PORT:-14330}

cluster=$(pg_lsclusters -h | head -1)
if [ -z "$cluster" ]; then
  pg_createcluster "$(ls /usr/lib/postgresql | sort -V | tail -1)" main
  cluster=$(pg_lsclusters -h | head -1)
fi
read -r ver name pgport status _ <<<"$cluster"
[[ $status == online* ]] || pg_ctlcluster "$ver" "$name" start
for _ in $(seq 30); do runuser -u postgres -- pg_isready -q -p "$pgport" && break; sleep 1; done
psql_() { runuser -u postgres -- psql -p "$pgport" -v ON_ERROR_STOP=1 -tAq "$@"; }
[ "$(psql_ -c "SELECT 1 FROM pg_roles WHERE rolname = 'test2'")" = 1 ] ||
  psql_ -c "CREATE ROLE test2 LOGIN PASSWORD 'test2'"
[ "$(psql_ -c "SELECT 1 FROM pg_database WHERE datname = 'test2'")" = 1 ] ||
  psql_ -c "CREATE DATABASE test2 OWNER test2 ENCODING 'UTF8' TEMPLATE template0"
psql_ -c "ALTER ROLE test2 SET search_path = dbo, public"
export SQLSERVER_STANDIN_PG="Host=127.0.0.1;Port=$pgport;Username=test2;Password=test2;Database=test2"

listening() { (exec 3<>"/dev/tcp/127.0.0.1/$port") 2>/dev/null; }
if ! listening || [ ! -f bin/standin/SqlServer.dll ]; then
  # Runs from its own copy, so that a later build of the solution does not write over a running program.
  dotnet build -c Release -v q -nologo -clp:ErrorsOnly
  rm -rf bin/standin && cp -r bin/Release/net10.0 bin/standin
fi
if [ -n "$schema" ]; then
  dotnet bin/standin/SqlServer.dll --load-schema "$schema"
fi
if ! listening; then
  SQLSERVER_STANDIN_PORT=$port nohup dotnet bin/standin/SqlServer.dll >bin/standin-$port.log 2>&1 &
  for _ in $(seq 60); do listening && break; sleep 0.5; done
  listening || { cat bin/standin-$port.log; echo "SQL Server stand-in did not start" >&2; exit 1; }
fi
echo "SQL Server stand-in on 127.0.0.1:$port (PostgreSQL $ver/$name on port $pgport)"
