-- Stand-in for SQL Server (and the monitoring server behind it) used by ZenlaRia's client:
-- the T-SQL built-ins the client relies on, as PostgreSQL functions. Loaded before schema.sql.

CREATE FUNCTION getdate() RETURNS timestamp
LANGUAGE sql STABLE AS $$ SELECT localtimestamp(3) $$;

-- DATEADD(part, n, d); the stand-in sends the part as a string: dateadd('day', -30, getdate())
CREATE FUNCTION dateadd(part text, n int, d timestamp) RETURNS timestamp
LANGUAGE sql IMMUTABLE AS $$
  SELECT d + n * CASE lower(part)
    WHEN 'year' THEN interval '1 year' WHEN 'yy' THEN interval '1 year' WHEN 'yyyy' THEN interval '1 year'
    WHEN 'quarter' THEN interval '3 months' WHEN 'qq' THEN interval '3 months' WHEN 'q' THEN interval '3 months'
    WHEN 'month' THEN interval '1 month' WHEN 'mm' THEN interval '1 month' WHEN 'm' THEN interval '1 month'
    WHEN 'week' THEN interval '7 days' WHEN 'wk' THEN interval '7 days' WHEN 'ww' THEN interval '7 days'
    WHEN 'hour' THEN interval '1 hour' WHEN 'hh' THEN interval '1 hour'
    WHEN 'minute' THEN interval '1 minute' WHEN 'mi' THEN interval '1 minute' WHEN 'n' THEN interval '1 minute'
    WHEN 'second' THEN interval '1 second' WHEN 'ss' THEN interval '1 second' WHEN 's' THEN interval '1 second'
    WHEN 'millisecond' THEN interval '1 millisecond' WHEN 'ms' THEN interval '1 millisecond'
    ELSE interval '1 day' END
$$;

-- DATEDIFF(part, a, b) as SQL Server counts it: the number of part boundaries crossed from a to b.
CREATE FUNCTION datediff(part text, a timestamp, b timestamp) RETURNS int
LANGUAGE sql IMMUTABLE AS $$
  SELECT (CASE lower(part)
    WHEN 'year' THEN extract(year FROM b) - extract(year FROM a)
    WHEN 'yy' THEN extract(year FROM b) - extract(year FROM a)
    WHEN 'yyyy' THEN extract(year FROM b) - extract(year FROM a)
    WHEN 'month' THEN (extract(year FROM b) - extract(year FROM a)) * 12 + extract(month FROM b) - extract(month FROM a)
    WHEN 'mm' THEN (extract(year FROM b) - extract(year FROM a)) * 12 + extract(month FROM b) - extract(month FROM a)
    WHEN 'week' THEN ((b::date - extract(dow FROM b)::int) - (a::date - extract(dow FROM a)::int)) / 7
    WHEN 'wk' THEN ((b::date - extract(dow FROM b)::int) - (a::date - extract(dow FROM a)::int)) / 7
    WHEN 'hour' THEN extract(epoch FROM date_trunc('hour', b) - date_trunc('hour', a)) / 3600
    WHEN 'hh' THEN extract(epoch FROM date_trunc('hour', b) - date_trunc('hour', a)) / 3600
    WHEN 'minute' THEN extract(epoch FROM date_trunc('minute', b) - date_trunc('minute', a)) / 60
    WHEN 'mi' THEN extract(epoch FROM date_trunc('minute', b) - date_trunc('minute', a)) / 60
    WHEN 'n' THEN extract(epoch FROM date_trunc('minute', b) - date_trunc('minute', a)) / 60
    WHEN 'second' THEN extract(epoch FROM date_trunc('second', b) - date_trunc('second', a))
    WHEN 'ss' THEN extract(epoch FROM date_trunc('second', b) - date_trunc('second', a))
    WHEN 's' THEN extract(epoch FROM date_trunc('second', b) - date_trunc('second', a))
    WHEN 'millisecond' THEN extract(epoch FROM date_trunc('milliseconds', b) - date_trunc('milliseconds', a)) * 1000
    WHEN 'ms' THEN extract(epoch FROM date_trunc('milliseconds', b) - date_trunc('milliseconds', a)) * 1000
    ELSE b::date - a::date END)::int
$$;

-- COL_LENGTH('dbo.tbl_X', 'COL'): the column's size in bytes (-1 for unbounded), NULL when it does not exist.
CREATE FUNCTION col_length(tbl text, col text) RETURNS int
LANGUAGE sql STABLE AS $$
  SELECT CASE WHEN a.attlen > 0 THEN a.attlen::int WHEN a.atttypmod > 4 THEN a.atttypmod - 4 ELSE -1 END
  FROM pg_attribute a JOIN pg_class c ON c.oid = a.attrelid
  WHERE c.relname = lower(regexp_replace(translate(tbl, '[]"', ''), '^.*\.', ''))
    AND pg_table_is_visible(c.oid)
    AND a.attname = lower(translate(col, '[]"', '')) AND a.attnum > 0 AND NOT a.attisdropped
$$;

-- string + string (NULL when either side is NULL, like || )
CREATE FUNCTION tsql_concat(a text, b text) RETURNS text
LANGUAGE sql IMMUTABLE AS $$ SELECT a || b $$;
CREATE OPERATOR + (LEFTARG = text, RIGHTARG = text, FUNCTION = tsql_concat);
