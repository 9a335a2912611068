-- Stand-in for SQL Server: the PostgreSQL objects that the translated T-SQL relies on. Run once per cluster as superuser (psql -f).
set client_min_messages = warning;
create schema if not exists tsql;
create schema if not exists master;
create extension if not exists citext schema tsql;

-- bit: compared with 0/1 and assigned from integers, as T-SQL allows
update pg_cast set castcontext = 'a' where castsource = 'integer'::regtype and casttarget = 'boolean'::regtype;
create or replace function tsql.booleq(boolean, integer) returns boolean language sql immutable as 'select $1 = ($2 <> 0)';
create or replace function tsql.boolne(boolean, integer) returns boolean language sql immutable as 'select $1 <> ($2 <> 0)';
drop operator if exists tsql.= (boolean, integer);
drop operator if exists tsql.<> (boolean, integer);
create operator tsql.= (leftarg = boolean, rightarg = integer, function = tsql.booleq);
create operator tsql.<> (leftarg = boolean, rightarg = integer, function = tsql.boolne);

-- T-SQL functions the code calls
create or replace function tsql.getdate() returns timestamp language sql stable as $$select date_trunc('milliseconds', localtimestamp)$$;
create or replace function tsql.year(timestamp) returns integer language sql immutable as 'select extract(year from $1)::integer';
create or replace function tsql.month(timestamp) returns integer language sql immutable as 'select extract(month from $1)::integer';
create or replace function tsql.day(timestamp) returns integer language sql immutable as 'select extract(day from $1)::integer';
-- object_id('[dbo].[name]') of a table or view of the current database, and the schema of an object id
create or replace function tsql.object_id(tsql.citext) returns integer language sql stable as $$select c.oid::bigint::integer from pg_class c
  where c.relkind in ('r', 'v', 'p') and c.relnamespace = current_schema()::regnamespace
    and coalesce(obj_description(c.oid, 'pg_class'), c.relname)::tsql.citext = btrim(regexp_replace($1::text, '^.*\.', ''), '[]') limit 1$$;
create or replace function tsql.object_schema_name(integer) returns tsql.citext language sql stable as
  $$select 'dbo'::tsql.citext from pg_class where oid = $1::bigint::oid$$;

-- columns of the current database (= schema) with their declared names and T-SQL types, kept by the stand-in in comments 'name|type|length|precision|scale'
create or replace view tsql.cols as
select c.oid as relid, c.relkind, coalesce(obj_description(c.oid, 'pg_class'), c.relname)::tsql.citext as tab, a.attnum,
       coalesce(nullif(split_part(d, '|', 1), ''), a.attname)::tsql.citext as col,
       coalesce(nullif(split_part(d, '|', 2), ''), case format_type(a.atttypid, null) when 'boolean' then 'bit' when 'smallint' then 'smallint'
         when 'integer' then 'int' when 'bigint' then 'bigint' when 'real' then 'real' when 'double precision' then 'float' when 'numeric' then 'decimal'
         when 'timestamp without time zone' then 'datetime' when 'date' then 'date' when 'time without time zone' then 'time'
         when 'bytea' then 'varbinary' else 'nvarchar' end)::tsql.citext as tipo,
       coalesce(nullif(split_part(d, '|', 3), '')::int, case when format_type(a.atttypid, null) in ('text', 'citext', 'bytea', 'character varying') then -1 end) as len,
       nullif(split_part(d, '|', 4), '')::int as prec, nullif(split_part(d, '|', 5), '')::int as scale,
       not a.attnotnull as nullable, pg_get_expr(ad.adbin, ad.adrelid) as def
from pg_class c join pg_attribute a on a.attrelid = c.oid and a.attnum > 0 and not a.attisdropped
     left join pg_attrdef ad on ad.adrelid = c.oid and ad.adnum = a.attnum
     cross join lateral (select col_description(c.oid, a.attnum) as d) x
where c.relkind in ('r', 'v', 'p') and c.relnamespace = current_schema()::regnamespace;

create or replace view tsql.tables as
select current_schema()::tsql.citext as table_catalog, 'dbo'::tsql.citext as table_schema,
       coalesce(obj_description(c.oid, 'pg_class'), c.relname)::tsql.citext as table_name,
       (case c.relkind when 'v' then 'VIEW' else 'BASE TABLE' end)::tsql.citext as table_type
from pg_class c where c.relkind in ('r', 'v', 'p') and c.relnamespace = current_schema()::regnamespace;

create or replace view tsql.columns as
select current_schema()::tsql.citext as table_catalog, 'dbo'::tsql.citext as table_schema, tab as table_name, col as column_name,
       row_number() over (partition by relid order by attnum)::int as ordinal_position, def::tsql.citext as column_default,
       (case when nullable then 'YES' else 'NO' end)::tsql.citext as is_nullable, tipo as data_type,
       case when tipo in ('text', 'image') then 2147483647 when tipo = 'ntext' then 1073741823
            when tipo in ('char', 'varchar', 'nchar', 'nvarchar', 'binary', 'varbinary', 'sysname') then len end as character_maximum_length,
       case when tipo in ('text', 'image', 'ntext') then 2147483647 when tipo in ('nchar', 'nvarchar', 'sysname') and len > 0 then len * 2
            when tipo in ('char', 'varchar', 'nchar', 'nvarchar', 'binary', 'varbinary') then len end as character_octet_length,
       case tipo when 'tinyint' then 3 when 'smallint' then 5 when 'int' then 10 when 'bigint' then 19 when 'real' then 24 when 'float' then 53
            when 'money' then 19 when 'smallmoney' then 10 when 'decimal' then coalesce(prec, 18) when 'numeric' then coalesce(prec, 18) end as numeric_precision,
       case when tipo in ('real', 'float') then 2 when tipo in ('tinyint', 'smallint', 'int', 'bigint', 'money', 'smallmoney', 'decimal', 'numeric') then 10 end as numeric_precision_radix,
       case when tipo in ('tinyint', 'smallint', 'int', 'bigint') then 0 when tipo in ('money', 'smallmoney') then 4
            when tipo in ('decimal', 'numeric') then coalesce(scale, 0) end as numeric_scale,
       case tipo when 'datetime' then 3 when 'smalldatetime' then 0 when 'date' then 0 when 'time' then 7 when 'datetime2' then 7 end as datetime_precision,
       null::tsql.citext as character_set_name, null::tsql.citext as collation_name
from tsql.cols;

-- what SqlConnection.GetSchema("Columns") calls on SQL Server 2008 and later
create or replace function tsql.sp_columns_managed(p_catalog text, p_owner text, p_table text, p_column text, p_schematype int)
returns setof tsql.columns language sql stable as
$$select * from tsql.columns where ($3 is null or table_name = $3::tsql.citext) and ($4 is null or column_name = $4::tsql.citext)
  order by table_name, ordinal_position$$;

-- sys.objects: the views and routines of the current database, as ndRefreshDefinition lists them (sp_refresh* are no-ops here)
create or replace view tsql.objects as
select coalesce(obj_description(c.oid, 'pg_class'), c.relname)::tsql.citext as name, 'V'::tsql.citext as type, 0 as is_ms_shipped
from pg_class c where c.relkind = 'v' and c.relnamespace = current_schema()::regnamespace
union all
select p.proname::tsql.citext, (case p.prokind when 'p' then 'P' else 'FN' end)::tsql.citext, 0
from pg_proc p where p.pronamespace = current_schema()::regnamespace;

grant usage on schema tsql to public;
grant select on all tables in schema tsql to public;
grant usage, create on schema master to public;

-- LIKE on a number, as T-SQL converts it to a string
create or replace function tsql.like(anynonarray, text) returns boolean language sql immutable as 'select $1::text like $2';
drop operator if exists tsql.~~ (anynonarray, text);
create operator tsql.~~ (leftarg = anynonarray, rightarg = text, function = tsql.like);
