-- Needed by the SQL Server stand-in (stubs/SqlServer), which hands the program's T-SQL to PostgreSQL:
-- T-SQL's ISNULL, GETDATE, LEN, CHARINDEX, ISNUMERIC, ROUND on float, `+` between strings and bit columns
-- (boolean here) compared with or assigned 0/1.

CREATE OR REPLACE FUNCTION isnull(anycompatible, anycompatible) RETURNS anycompatible
    LANGUAGE sql IMMUTABLE AS 'SELECT coalesce($1, $2)';
CREATE OR REPLACE FUNCTION isnull(text, text) RETURNS text
    LANGUAGE sql IMMUTABLE AS 'SELECT coalesce($1, $2)';
CREATE OR REPLACE FUNCTION isnull(integer, text) RETURNS integer
    LANGUAGE sql IMMUTABLE AS $$SELECT coalesce($1, coalesce(nullif(trim($2), ''), '0')::integer)$$;
CREATE OR REPLACE FUNCTION isnull(boolean, integer) RETURNS boolean
    LANGUAGE sql IMMUTABLE AS 'SELECT coalesce($1, $2 <> 0)';
CREATE OR REPLACE FUNCTION getdate() RETURNS timestamp
    LANGUAGE sql STABLE AS 'SELECT localtimestamp(3)';
CREATE OR REPLACE FUNCTION len(text) RETURNS integer
    LANGUAGE sql IMMUTABLE AS 'SELECT length(rtrim($1))';
CREATE OR REPLACE FUNCTION charindex(text, text) RETURNS integer
    LANGUAGE sql IMMUTABLE AS 'SELECT strpos($2, $1)';
CREATE OR REPLACE FUNCTION isnumeric(text) RETURNS integer
    LANGUAGE sql IMMUTABLE AS $$SELECT CASE WHEN trim($1) ~ '^[+-]?([0-9]+[.,]?[0-9]*|[.,][0-9]+)$' THEN 1 ELSE 0 END$$;
CREATE OR REPLACE FUNCTION round(double precision, integer) RETURNS double precision
    LANGUAGE sql IMMUTABLE AS 'SELECT round($1::numeric, $2)::double precision';

-- 'a' + b between strings
CREATE OR REPLACE FUNCTION tsql_concat(text, text) RETURNS text
    LANGUAGE sql IMMUTABLE AS 'SELECT $1 || $2';
DROP OPERATOR IF EXISTS + (text, text);
CREATE OPERATOR + (LEFTARG = text, RIGHTARG = text, FUNCTION = tsql_concat);

-- bit = 0/1
CREATE OR REPLACE FUNCTION tsql_bool_eq(boolean, integer) RETURNS boolean
    LANGUAGE sql IMMUTABLE AS 'SELECT $1 = ($2 <> 0)';
CREATE OR REPLACE FUNCTION tsql_bool_ne(boolean, integer) RETURNS boolean
    LANGUAGE sql IMMUTABLE AS 'SELECT $1 <> ($2 <> 0)';
CREATE OR REPLACE FUNCTION tsql_int_eq(integer, boolean) RETURNS boolean
    LANGUAGE sql IMMUTABLE AS 'SELECT $2 = ($1 <> 0)';
CREATE OR REPLACE FUNCTION tsql_int_ne(integer, boolean) RETURNS boolean
    LANGUAGE sql IMMUTABLE AS 'SELECT $2 <> ($1 <> 0)';
DROP OPERATOR IF EXISTS = (boolean, integer);
DROP OPERATOR IF EXISTS <> (boolean, integer);
DROP OPERATOR IF EXISTS = (integer, boolean);
DROP OPERATOR IF EXISTS <> (integer, boolean);
CREATE OPERATOR = (LEFTARG = boolean, RIGHTARG = integer, FUNCTION = tsql_bool_eq);
CREATE OPERATOR <> (LEFTARG = boolean, RIGHTARG = integer, FUNCTION = tsql_bool_ne);
CREATE OPERATOR = (LEFTARG = integer, RIGHTARG = boolean, FUNCTION = tsql_int_eq);
CREATE OPERATOR <> (LEFTARG = integer, RIGHTARG = boolean, FUNCTION = tsql_int_ne);
-- INSERT/UPDATE of 0/1 into a bit column, and of a bit into an int column
UPDATE pg_cast SET castcontext = 'a'
 WHERE (castsource = 'integer'::regtype AND casttarget = 'boolean'::regtype)
    OR (castsource = 'boolean'::regtype AND casttarget = 'integer'::regtype);
