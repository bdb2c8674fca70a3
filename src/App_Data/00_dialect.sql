-- T-SQL dialect helpers that the code's inline SQL needs, as PostgreSQL objects.

-- 'a' + 'b' on text concatenates; NULL on either side gives NULL, as in SQL Server.
CREATE FUNCTION tsql_concat(a text, b text) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT a || b';
CREATE OPERATOR + (LEFTARG = text, RIGHTARG = text, FUNCTION = tsql_concat);

-- CONVERT(CHAR(n) | VARCHAR(n), value, style): the SQL Server stand-in passes the type as text.
-- Style 101 formats a date as MM/dd/yyyy; the result is cut to the type's length.
CREATE FUNCTION convert(typ text, val timestamp, style int) RETURNS text LANGUAGE sql IMMUTABLE AS $$
  SELECT left(CASE style WHEN 101 THEN to_char(val, 'MM/DD/YYYY') ELSE to_char(val, 'YYYY-MM-DD HH24:MI:SS') END,
              coalesce(substring(typ from '\((\d+)\)')::int, 30))
$$;
CREATE FUNCTION convert(typ text, val text, style int) RETURNS text LANGUAGE sql IMMUTABLE AS $$
  SELECT left(val, coalesce(substring(typ from '\((\d+)\)')::int, 30))
$$;

CREATE FUNCTION getdate() RETURNS timestamp LANGUAGE sql STABLE AS 'SELECT localtimestamp';
