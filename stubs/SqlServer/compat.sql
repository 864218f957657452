-- Stands in for Microsoft SQL Server's built-in functions: the T-SQL built-ins that the suite's SQL uses,
-- as PostgreSQL functions and operators in schema "compat" (the stand-in's search_path is <db>, compat, public).
-- Loaded by db/setup.sh as superuser; re-runnable.
CREATE EXTENSION IF NOT EXISTS citext SCHEMA public;
CREATE SCHEMA IF NOT EXISTS compat;
GRANT USAGE ON SCHEMA compat TO PUBLIC;
SET search_path = compat, public;

-- bit is boolean: "col = 1", "col <> 0" and inserting 0/1 work as in SQL Server.
CREATE OR REPLACE FUNCTION compat.bool_eq_int(boolean, integer) RETURNS boolean
  LANGUAGE sql IMMUTABLE AS 'SELECT $1 = ($2 <> 0)';
CREATE OR REPLACE FUNCTION compat.bool_ne_int(boolean, integer) RETURNS boolean
  LANGUAGE sql IMMUTABLE AS 'SELECT $1 <> ($2 <> 0)';
DO $$ BEGIN
  IF NOT EXISTS (SELECT FROM pg_operator WHERE oprname = '=' AND oprleft = 'boolean'::regtype AND oprright = 'integer'::regtype) THEN
    CREATE OPERATOR compat.= (LEFTARG = boolean, RIGHTARG = integer, FUNCTION = compat.bool_eq_int);
    CREATE OPERATOR compat.<> (LEFTARG = boolean, RIGHTARG = integer, FUNCTION = compat.bool_ne_int);
  END IF;
END $$;
UPDATE pg_cast SET castcontext = 'a' WHERE castsource = 'integer'::regtype AND casttarget = 'boolean'::regtype;

-- nvarchar compared with a number converts the text to the number's type (e.g. "IdReciboNomina = NUM_DOC",
-- "Cancelado = 0" on text columns).
CREATE OR REPLACE FUNCTION compat.txt_num(citext) RETURNS numeric LANGUAGE sql IMMUTABLE AS 'SELECT NULLIF(trim($1::text), '''')::numeric';
-- ... and text stored into a number column is converted (UPDATE t SET n = CASE .. THEN '3' .. END).
DO $$ DECLARE t text; BEGIN
  FOREACH t IN ARRAY ARRAY['smallint', 'integer', 'bigint', 'numeric', 'double precision'] LOOP
    IF NOT EXISTS (SELECT FROM pg_cast WHERE castsource = 'text'::regtype AND casttarget = t::regtype) THEN
      EXECUTE format('CREATE CAST (text AS %s) WITH INOUT AS ASSIGNMENT', t);
    END IF;
  END LOOP;
END $$;
DO $$ DECLARE t text; o text; f text; BEGIN
  FOREACH t IN ARRAY ARRAY['integer', 'bigint', 'numeric', 'double precision'] LOOP
    FOREACH o IN ARRAY ARRAY['=', '<>', '<', '>', '<=', '>='] LOOP
      f := CASE o WHEN '=' THEN 'eq' WHEN '<>' THEN 'ne' WHEN '<' THEN 'lt' WHEN '>' THEN 'gt' WHEN '<=' THEN 'le' ELSE 'ge' END;
      EXECUTE format('CREATE OR REPLACE FUNCTION compat.txt_%s(citext, %s) RETURNS boolean LANGUAGE sql IMMUTABLE AS %L',
                     f, t, 'SELECT compat.txt_num($1) ' || o || ' $2::numeric');
      EXECUTE format('CREATE OR REPLACE FUNCTION compat.txt_%s(%s, citext) RETURNS boolean LANGUAGE sql IMMUTABLE AS %L',
                     f, t, 'SELECT $1::numeric ' || o || ' compat.txt_num($2)');
      IF NOT EXISTS (SELECT FROM pg_operator WHERE oprname = o AND oprleft = 'citext'::regtype AND oprright = t::regtype) THEN
        EXECUTE format('CREATE OPERATOR compat.%s (LEFTARG = citext, RIGHTARG = %s, FUNCTION = compat.txt_%s)', o, t, f);
        EXECUTE format('CREATE OPERATOR compat.%s (LEFTARG = %s, RIGHTARG = citext, FUNCTION = compat.txt_%s)', o, t, f);
      END IF;
    END LOOP;
  END LOOP;
END $$;

-- string + string
CREATE OR REPLACE FUNCTION compat.concat_op(text, text) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT $1 || $2';
-- UPPER/LOWER of a case-insensitive value stay case-insensitive, as under SQL Server's collation
-- ("UPPER(cve343) = 'Si'").
CREATE OR REPLACE FUNCTION compat.upper(citext) RETURNS citext LANGUAGE sql IMMUTABLE AS 'SELECT pg_catalog.upper($1::text)::citext';
CREATE OR REPLACE FUNCTION compat.lower(citext) RETURNS citext LANGUAGE sql IMMUTABLE AS 'SELECT pg_catalog.lower($1::text)::citext';
CREATE OR REPLACE FUNCTION compat.concat_op(citext, citext) RETURNS citext LANGUAGE sql IMMUTABLE AS 'SELECT ($1::text || $2::text)::citext';
DO $$ BEGIN
  IF NOT EXISTS (SELECT FROM pg_operator WHERE oprname = '+' AND oprleft = 'text'::regtype AND oprright = 'text'::regtype) THEN
    CREATE OPERATOR compat.+ (LEFTARG = text, RIGHTARG = text, FUNCTION = compat.concat_op);
    CREATE OPERATOR compat.+ (LEFTARG = citext, RIGHTARG = citext, FUNCTION = compat.concat_op);
  END IF;
END $$;

CREATE OR REPLACE FUNCTION compat.isnull(anycompatible, anycompatible) RETURNS anycompatible
  LANGUAGE sql IMMUTABLE AS 'SELECT COALESCE($1, $2)';
CREATE OR REPLACE FUNCTION compat.isnull(boolean, integer) RETURNS boolean
  LANGUAGE sql IMMUTABLE AS 'SELECT COALESCE($1, $2 <> 0)';
-- ISNULL(fecha, ''): SQL Server lee '' como 1900-01-01
CREATE OR REPLACE FUNCTION compat.isnull(timestamp, text) RETURNS timestamp
  LANGUAGE sql IMMUTABLE AS 'SELECT COALESCE($1, CASE WHEN trim($2) = '''' THEN timestamp ''1900-01-01'' ELSE $2::timestamp END)';
CREATE OR REPLACE FUNCTION compat.getdate() RETURNS timestamp LANGUAGE sql STABLE AS 'SELECT localtimestamp(3)';
CREATE OR REPLACE FUNCTION compat.len(text) RETURNS integer LANGUAGE sql IMMUTABLE AS 'SELECT length(rtrim($1))';
CREATE OR REPLACE FUNCTION compat.len(numeric) RETURNS integer LANGUAGE sql IMMUTABLE AS 'SELECT length($1::text)';
CREATE OR REPLACE FUNCTION compat.charindex(text, text, integer DEFAULT 1) RETURNS integer LANGUAGE sql IMMUTABLE AS
  'SELECT CASE WHEN strpos(lower(substr($2, greatest($3, 1))), lower($1)) = 0 THEN 0
               ELSE strpos(lower(substr($2, greatest($3, 1))), lower($1)) + greatest($3, 1) - 1 END';
CREATE OR REPLACE FUNCTION compat.replicate(text, integer) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT repeat($1, $2)';
CREATE OR REPLACE FUNCTION compat.space(integer) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT repeat('' '', $1)';
CREATE OR REPLACE FUNCTION compat.isnumeric(text) RETURNS integer LANGUAGE sql IMMUTABLE AS
  'SELECT CASE WHEN trim($1) ~ ''^[-+]?([0-9]+\.?[0-9]*|\.[0-9]+)$'' THEN 1 ELSE 0 END';
CREATE OR REPLACE FUNCTION compat.newid() RETURNS uuid LANGUAGE sql VOLATILE AS 'SELECT gen_random_uuid()';
CREATE OR REPLACE FUNCTION compat.db_name() RETURNS text LANGUAGE sql STABLE AS 'SELECT current_schema()::text';

-- Dates. The stand-in passes date arguments as text (DATEADD(dd, n, x) -> dateadd('dd', n, (x)::text)),
-- so a timestamp, a date, a 'MM/dd/yyyy' string and SQL Server's 0 (= 1900-01-01) all work.
CREATE OR REPLACE FUNCTION compat.to_dt(text) RETURNS timestamp LANGUAGE sql STABLE AS
  'SELECT CASE WHEN trim($1) ~ ''^-?[0-9]+(\.[0-9]+)?$'' THEN timestamp ''1900-01-01'' + trim($1)::numeric * interval ''1 day''
               ELSE $1::timestamp END';
CREATE OR REPLACE FUNCTION compat.date_unit(text) RETURNS text LANGUAGE sql IMMUTABLE AS $f$
  SELECT CASE lower($1)
    WHEN 'yy' THEN 'year' WHEN 'yyyy' THEN 'year' WHEN 'year' THEN 'year'
    WHEN 'qq' THEN 'quarter' WHEN 'q' THEN 'quarter' WHEN 'quarter' THEN 'quarter'
    WHEN 'mm' THEN 'month' WHEN 'm' THEN 'month' WHEN 'month' THEN 'month'
    WHEN 'dy' THEN 'doy' WHEN 'y' THEN 'doy' WHEN 'dayofyear' THEN 'doy'
    WHEN 'dd' THEN 'day' WHEN 'd' THEN 'day' WHEN 'day' THEN 'day'
    WHEN 'wk' THEN 'week' WHEN 'ww' THEN 'week' WHEN 'week' THEN 'week'
    WHEN 'dw' THEN 'dow' WHEN 'weekday' THEN 'dow'
    WHEN 'hh' THEN 'hour' WHEN 'hour' THEN 'hour'
    WHEN 'mi' THEN 'minute' WHEN 'n' THEN 'minute' WHEN 'minute' THEN 'minute'
    WHEN 'ss' THEN 'second' WHEN 's' THEN 'second' WHEN 'second' THEN 'second'
    WHEN 'ms' THEN 'millisecond' WHEN 'millisecond' THEN 'millisecond'
    ELSE lower($1) END $f$;
CREATE OR REPLACE FUNCTION compat.dateadd(part text, n numeric, d text) RETURNS timestamp LANGUAGE sql STABLE AS $f$
  SELECT CASE compat.date_unit(part)
    WHEN 'quarter' THEN compat.to_dt(d) + trunc(n) * 3 * interval '1 month'
    WHEN 'doy' THEN compat.to_dt(d) + trunc(n) * interval '1 day'
    WHEN 'dow' THEN compat.to_dt(d) + trunc(n) * interval '1 day'
    ELSE compat.to_dt(d) + trunc(n) * ('1 ' || compat.date_unit(part))::interval END $f$;
CREATE OR REPLACE FUNCTION compat.datediff(part text, a text, b text) RETURNS integer LANGUAGE sql STABLE AS $f$
  SELECT CASE compat.date_unit(part)
    WHEN 'year' THEN extract(year FROM compat.to_dt(b)) - extract(year FROM compat.to_dt(a))
    WHEN 'quarter' THEN (extract(year FROM compat.to_dt(b)) - extract(year FROM compat.to_dt(a))) * 4
                        + extract(quarter FROM compat.to_dt(b)) - extract(quarter FROM compat.to_dt(a))
    WHEN 'month' THEN (extract(year FROM compat.to_dt(b)) - extract(year FROM compat.to_dt(a))) * 12
                      + extract(month FROM compat.to_dt(b)) - extract(month FROM compat.to_dt(a))
    WHEN 'week' THEN (date_trunc('week', compat.to_dt(b) + interval '1 day')::date
                      - date_trunc('week', compat.to_dt(a) + interval '1 day')::date) / 7
    WHEN 'hour' THEN extract(epoch FROM date_trunc('hour', compat.to_dt(b)) - date_trunc('hour', compat.to_dt(a))) / 3600
    WHEN 'minute' THEN extract(epoch FROM date_trunc('minute', compat.to_dt(b)) - date_trunc('minute', compat.to_dt(a))) / 60
    WHEN 'second' THEN extract(epoch FROM date_trunc('second', compat.to_dt(b)) - date_trunc('second', compat.to_dt(a)))
    WHEN 'millisecond' THEN extract(epoch FROM compat.to_dt(b) - compat.to_dt(a)) * 1000
    ELSE compat.to_dt(b)::date - compat.to_dt(a)::date END::integer $f$;
CREATE OR REPLACE FUNCTION compat.datepart(part text, d text) RETURNS integer LANGUAGE sql STABLE AS $f$
  SELECT CASE compat.date_unit(part)
    WHEN 'dow' THEN extract(dow FROM compat.to_dt(d)) + 1
    WHEN 'week' THEN extract(week FROM compat.to_dt(d) + interval '1 day')
    ELSE date_part(compat.date_unit(part), compat.to_dt(d)) END::integer $f$;
CREATE OR REPLACE FUNCTION compat.year(text) RETURNS integer LANGUAGE sql STABLE AS 'SELECT extract(year FROM compat.to_dt($1))::integer';
CREATE OR REPLACE FUNCTION compat.month(text) RETURNS integer LANGUAGE sql STABLE AS 'SELECT extract(month FROM compat.to_dt($1))::integer';
CREATE OR REPLACE FUNCTION compat.day(text) RETURNS integer LANGUAGE sql STABLE AS 'SELECT extract(day FROM compat.to_dt($1))::integer';

-- Catalog probes: OBJECT_ID, sys.objects / sys.tables / sys.columns / sysobjects, INFORMATION_SCHEMA
-- (the stand-in rewrites sys.x to compat.sys_x and INFORMATION_SCHEMA.x to compat.information_schema_x).
CREATE OR REPLACE FUNCTION compat.object_id(name text, kind text DEFAULT NULL) RETURNS integer LANGUAGE sql STABLE AS $f$
  SELECT COALESCE(
    (SELECT c.oid::integer FROM pg_class c
      WHERE c.relkind IN ('r', 'v', 'p') AND c.relname = CASE WHEN position('#' IN name) > 0
                THEN lower(substr(name, position('#' IN name))) ELSE lower(regexp_replace(name, '^.*[.]', '')) END
        AND (c.relnamespace = pg_my_temp_schema() OR c.relnamespace = (SELECT n.oid FROM pg_namespace n
              WHERE n.nspname = CASE WHEN name ~ '^[^.#]+[.][^.]*[.]' THEN lower(split_part(name, '.', 1)) ELSE current_schema() END))
        AND (kind IS NULL OR upper(kind) IN ('U', 'V')) LIMIT 1),
    (SELECT p.oid::integer FROM pg_proc p WHERE p.proname = lower(regexp_replace(name, '^.*[.]', ''))
        AND p.pronamespace = (SELECT n.oid FROM pg_namespace n WHERE n.nspname = current_schema())
        AND (kind IS NULL OR upper(kind) IN ('P', 'FN', 'TF', 'IF')) LIMIT 1))
  FROM (SELECT translate(object_id.name, '[]', '') AS name) AS unbracketed $f$;
CREATE OR REPLACE VIEW compat.sys_objects AS
  SELECT c.oid::integer AS object_id, c.relname::citext AS name,
         (CASE c.relkind WHEN 'v' THEN 'V' ELSE 'U' END)::citext AS type,
         (CASE c.relkind WHEN 'v' THEN 'VIEW' ELSE 'USER_TABLE' END)::citext AS type_desc, 1 AS schema_id
    FROM pg_class c WHERE c.relkind IN ('r', 'v', 'p') AND c.relnamespace = current_schema()::regnamespace
  UNION ALL
  SELECT p.oid::integer, p.proname::citext, 'P'::citext, 'SQL_STORED_PROCEDURE'::citext, 1
    FROM pg_proc p WHERE p.pronamespace = current_schema()::regnamespace;
CREATE OR REPLACE VIEW compat.sys_tables AS SELECT * FROM compat.sys_objects WHERE type = 'U';
CREATE OR REPLACE VIEW compat.sys_procedures AS SELECT * FROM compat.sys_objects WHERE type = 'P';
CREATE OR REPLACE VIEW compat.sysobjects AS SELECT object_id AS id, name, type AS xtype, type FROM compat.sys_objects;
CREATE OR REPLACE VIEW compat.sys_columns AS
  SELECT a.attrelid::integer AS object_id, a.attname::citext AS name, a.attnum::integer AS column_id,
         NOT a.attnotnull AS is_nullable
    FROM pg_attribute a JOIN pg_class c ON c.oid = a.attrelid
   WHERE a.attnum > 0 AND NOT a.attisdropped AND c.relnamespace IN (current_schema()::regnamespace, pg_my_temp_schema());
CREATE OR REPLACE VIEW compat.sys_indexes AS
  SELECT i.indrelid::integer AS object_id, c.relname::citext AS name, i.indexrelid::integer AS index_id
    FROM pg_index i JOIN pg_class c ON c.oid = i.indexrelid WHERE c.relnamespace = current_schema()::regnamespace;
CREATE OR REPLACE VIEW compat.information_schema_tables AS
  SELECT current_database()::citext AS table_catalog, 'dbo'::citext AS table_schema, table_name::citext AS table_name,
         (CASE table_type WHEN 'VIEW' THEN 'VIEW' ELSE 'BASE TABLE' END)::citext AS table_type
    FROM information_schema.tables WHERE table_schema = current_schema();
CREATE OR REPLACE VIEW compat.information_schema_columns AS
  SELECT current_database()::citext AS table_catalog, 'dbo'::citext AS table_schema, table_name::citext AS table_name,
         column_name::citext AS column_name, ordinal_position::integer AS ordinal_position,
         column_default::citext AS column_default, is_nullable::citext AS is_nullable,
         (CASE WHEN udt_name = 'citext' THEN 'nvarchar' ELSE data_type END)::citext AS data_type,
         character_maximum_length::integer AS character_maximum_length,
         numeric_precision::integer AS numeric_precision, numeric_scale::integer AS numeric_scale
    FROM information_schema.columns WHERE table_schema = current_schema();
CREATE OR REPLACE VIEW compat.information_schema_routines AS
  SELECT current_database()::citext AS routine_catalog, 'dbo'::citext AS routine_schema,
         routine_name::citext AS routine_name, 'PROCEDURE'::citext AS routine_type
    FROM information_schema.routines WHERE routine_schema = current_schema();
GRANT SELECT ON ALL TABLES IN SCHEMA compat TO PUBLIC;
