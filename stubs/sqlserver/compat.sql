-- Stand-in for SQL Server's T-SQL dialect on PostgreSQL 15: the objects that let the plug-in's
-- T-SQL run unchanged (what PostgreSQL cannot parse is rewritten by the stand-in data source,
-- stubs/Host/XMLStructure/SqlServerCompat.vb). Loaded by start.sh before src/Database/schema.sql.
SET check_function_bodies = false;

-- Schemas as on SQL Server: unqualified names live in dbo; rkv holds the room register views.
CREATE SCHEMA dbo;
CREATE SCHEMA rkv;
DO $$ BEGIN EXECUTE format('ALTER DATABASE %I SET search_path = dbo, public', current_database()); END $$;
SET search_path = dbo, public;

-- Case-insensitive text, as the default collation of SQL Server compares.
CREATE EXTENSION citext SCHEMA public;

-- Built-in functions
CREATE FUNCTION getdate() RETURNS timestamp LANGUAGE sql STABLE AS $$SELECT localtimestamp$$;
CREATE FUNCTION isnull(anycompatible, anycompatible) RETURNS anycompatible LANGUAGE sql IMMUTABLE AS $$SELECT coalesce($1, $2)$$;
CREATE FUNCTION len(text) RETURNS integer LANGUAGE sql IMMUTABLE STRICT AS $$SELECT length(rtrim($1))$$;
CREATE FUNCTION charindex(text, text) RETURNS integer LANGUAGE sql IMMUTABLE STRICT AS $$SELECT strpos($2, $1)$$;
-- lower() of a number: SQL Server converts the number to text first.
CREATE FUNCTION lower(integer) RETURNS text LANGUAGE sql IMMUTABLE STRICT AS $$SELECT $1::text$$;
-- FORMAT(number, 'N<d>', culture): grouped with d decimals; 'de-de' swaps the separators.
CREATE FUNCTION format(numeric, text, text) RETURNS text LANGUAGE sql IMMUTABLE STRICT AS $$
    SELECT CASE WHEN lower($3) = 'de-de' THEN translate(s, ',.', '.,') ELSE s END
    FROM (SELECT to_char($1, 'FM999,999,999,999,990' || CASE WHEN d > 0 THEN '.' || repeat('0', d) ELSE '' END) AS s
          FROM (SELECT coalesce(nullif(substr($2, 2), '')::integer, 2) AS d) p) f
$$;

-- CONVERT(DateTime, x[, style]) is rewritten to dbo.convert_datetime(x[, style]).
-- Blank text gives NULL; style 104 is dd.mm.yyyy (German).
CREATE FUNCTION dbo.convert_datetime(text, integer) RETURNS timestamp LANGUAGE sql IMMUTABLE AS $$
    SELECT CASE WHEN $1 IS NULL OR btrim($1) = '' THEN NULL
                WHEN $2 = 104 THEN to_timestamp(btrim($1), 'DD.MM.YYYY HH24:MI:SS')::timestamp
                ELSE btrim($1)::timestamp END
$$;
CREATE FUNCTION dbo.convert_datetime(text) RETURNS timestamp LANGUAGE sql IMMUTABLE AS $$SELECT dbo.convert_datetime($1, 0)$$;
CREATE FUNCTION dbo.convert_datetime(timestamp, integer) RETURNS timestamp LANGUAGE sql IMMUTABLE AS $$SELECT $1$$;
CREATE FUNCTION dbo.convert_datetime(timestamp) RETURNS timestamp LANGUAGE sql IMMUTABLE AS $$SELECT $1$$;

-- '+' joins text.
CREATE OPERATOR + (LEFTARG = text, RIGHTARG = text, FUNCTION = textcat);

-- bit columns (boolean here) compared with 0 / 1 / -1.
CREATE FUNCTION bool_eq_int(boolean, integer) RETURNS boolean LANGUAGE sql IMMUTABLE AS $$SELECT $1 = ($2 <> 0)$$;
CREATE FUNCTION bool_ne_int(boolean, integer) RETURNS boolean LANGUAGE sql IMMUTABLE AS $$SELECT $1 <> ($2 <> 0)$$;
CREATE OPERATOR = (LEFTARG = boolean, RIGHTARG = integer, FUNCTION = bool_eq_int, NEGATOR = <>);
CREATE OPERATOR <> (LEFTARG = boolean, RIGHTARG = integer, FUNCTION = bool_ne_int, NEGATOR = =);

-- Text compared with integers: the text is converted to a number, as SQL Server does.
CREATE FUNCTION int_eq_text(integer, text) RETURNS boolean LANGUAGE sql IMMUTABLE AS $$SELECT $1 = $2::integer$$;
CREATE FUNCTION int_ne_text(integer, text) RETURNS boolean LANGUAGE sql IMMUTABLE AS $$SELECT $1 <> $2::integer$$;
CREATE FUNCTION text_eq_int(text, integer) RETURNS boolean LANGUAGE sql IMMUTABLE AS $$SELECT $1::integer = $2$$;
CREATE FUNCTION text_ne_int(text, integer) RETURNS boolean LANGUAGE sql IMMUTABLE AS $$SELECT $1::integer <> $2$$;
CREATE OPERATOR = (LEFTARG = integer, RIGHTARG = text, FUNCTION = int_eq_text, COMMUTATOR = =, NEGATOR = <>);
CREATE OPERATOR <> (LEFTARG = integer, RIGHTARG = text, FUNCTION = int_ne_text, COMMUTATOR = <>, NEGATOR = =);
CREATE OPERATOR = (LEFTARG = text, RIGHTARG = integer, FUNCTION = text_eq_int, COMMUTATOR = =, NEGATOR = <>);
CREATE OPERATOR <> (LEFTARG = text, RIGHTARG = integer, FUNCTION = text_ne_int, COMMUTATOR = <>, NEGATOR = =);

-- Text written into an integer column (e.g. a parameter given as a string).
CREATE CAST (text AS integer) WITH INOUT AS ASSIGNMENT;
CREATE CAST (varchar AS integer) WITH INOUT AS ASSIGNMENT;

-- User functions of the database
-- A date kept as text ('ddmmyyyy' or 'dd.mm.yyyy') as timestamp; NULL when blank or not a date.
CREATE FUNCTION dbo.FromX8Date_DDMMYYYY(text) RETURNS timestamp LANGUAGE sql IMMUTABLE AS $$
    SELECT CASE WHEN $1 ~ '^\s*\d{2}\.?\d{2}\.?\d{4}\s*$'
                THEN to_timestamp(regexp_replace($1, '\D', '', 'g'), 'DDMMYYYY')::timestamp END
$$;
-- Names (IDENT) of the persons in a list of PNRs split by sep, joined by outsep, in list order;
-- a PNR without a person stays as it is. The fourth argument is not used.
CREATE FUNCTION dbo.PnrsToNames(list text, sep text, outsep text, opt text) RETURNS text LANGUAGE sql STABLE AS $$
    SELECT string_agg(coalesce((SELECT rtrim(p.IDENT) FROM dbo.T_FMS_PERSON p WHERE p.PNR = btrim(x.pnr) ORDER BY p.DVERNR LIMIT 1),
                               btrim(x.pnr)), outsep ORDER BY x.n)
    FROM unnest(string_to_array(list, sep)) WITH ORDINALITY AS x(pnr, n)
    WHERE btrim(x.pnr) <> ''
$$;
