#!/usr/bin/env bash
# Stand-in for the Teradata server: starts, unless it is running, a local PostgreSQL server on
# localhost port 1025 (the port that db_open_source sets). Its database "teradata" holds the Teradata
# database ui_results_db as a schema, and the view dbc.allspace (each table's size in bytes as
# PostgreSQL counts it). Adds the login USER with PASSWORD, who may create and drop tables and
# views in ui_results_db. Run as root or as postgres. Usage: stubs/teradata-server.sh USER PASSWORD
set -euo pipefail
user=${1:?usage: teradata-server.sh USER PASSWORD}
password=${2:?usage: teradata-server.sh USER PASSWORD}
dir=${TERADATA_STANDIN_DIR:-/tmp/teradata-standin}
as_postgres() { if [ "$(id -u)" = 0 ]; then runuser -u postgres -- "$@"; else "$@"; fi; }

if [ ! -s "$dir/PG_VERSION" ]; then
  mkdir -p "$dir"
  [ "$(id -u)" != 0 ] || chown postgres "$dir"
  as_postgres initdb -D "$dir" -U postgres --auth-local=trust --auth-host=scram-sha-256 >/dev/null
fi
if ! as_postgres pg_ctl -D "$dir" status >/dev/null 2>&1; then
  as_postgres pg_ctl -D "$dir" -l "$dir/server.log" -w -o "-p 1025 -k $dir -c listen_addresses=localhost" start >/dev/null
fi
sql() { as_postgres psql -h "$dir" -p 1025 -U postgres -v ON_ERROR_STOP=1 -qAt "$@"; }
[ "$(sql -d postgres -c "select 1 from pg_database where datname = 'teradata'")" = 1 ] || sql -d postgres -c "create database teradata"
sql -d teradata -v user="$user" -v password="$password" <<'SQL'
set client_min_messages = warning;
create schema if not exists ui_results_db;
create schema if not exists dbc;
create or replace view dbc.allspace as
  select n.nspname::varchar(128) as databasename, c.relname::varchar(128) as tablename,
         pg_total_relation_size(c.oid) as currentperm
  from pg_class c join pg_namespace n on n.oid = c.relnamespace
  where c.relkind in ('r', 'p');
grant usage on schema dbc to public;
grant select on dbc.allspace to public;
select format('create role %I', :'user') where not exists (select from pg_roles where rolname = :'user') \gexec
alter role :"user" with login password :'password';
grant usage, create on schema ui_results_db to :"user";
SQL
echo "Teradata stand-in: localhost port 1025, login $user"
