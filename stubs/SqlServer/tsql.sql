-- Stand-in for SQL Server for this project: the T-SQL functions, operators and collation that
-- PostgreSQL lacks, created in schema tsql of the stand-in's database (idempotent).
CREATE SCHEMA IF NOT EXISTS tsql;
CREATE SCHEMA IF NOT EXISTS master;
DO $$BEGIN
  IF NOT EXISTS (SELECT 1 FROM pg_collation WHERE collname = 'ci' AND collnamespace = 'tsql'::regnamespace) THEN
    CREATE COLLATION tsql.ci (provider = icu, locale = 'und-u-ks-level2', deterministic = false);
  END IF;
END$$;
-- 1 and 0 are stored into bit (boolean) columns as SQL Server does.
UPDATE pg_cast SET castcontext = 'a' WHERE castsource = 'int4'::regtype AND casttarget = 'bool'::regtype;

CREATE OR REPLACE FUNCTION tsql.getdate() RETURNS timestamp LANGUAGE sql STABLE AS $$ SELECT statement_timestamp()::timestamp(3) $$;
CREATE OR REPLACE FUNCTION tsql.getutcdate() RETURNS timestamp LANGUAGE sql STABLE AS $$ SELECT (statement_timestamp() AT TIME ZONE 'UTC')::timestamp(3) $$;

-- conversions
CREATE OR REPLACE FUNCTION tsql.tonum(text) RETURNS numeric LANGUAGE sql IMMUTABLE AS
$$ SELECT CASE WHEN btrim($1) = '' THEN 0 ELSE numeric_in(textout(btrim($1)), 0, -1) END $$;
CREATE OR REPLACE FUNCTION tsql.trunc0(numeric) RETURNS numeric LANGUAGE sql IMMUTABLE AS $$ SELECT trunc($1) $$;
CREATE OR REPLACE FUNCTION tsql.trunc0(float8) RETURNS numeric LANGUAGE sql IMMUTABLE AS $$ SELECT trunc($1::numeric) $$;
CREATE OR REPLACE FUNCTION tsql.trunc0(text) RETURNS numeric LANGUAGE sql IMMUTABLE AS
$$ SELECT CASE WHEN btrim($1) = '' THEN 0 ELSE int8in(textout(btrim($1)))::numeric END $$;
CREATE OR REPLACE FUNCTION tsql.trunc0(boolean) RETURNS numeric LANGUAGE sql IMMUTABLE AS $$ SELECT $1::int::numeric $$;

CREATE OR REPLACE FUNCTION tsql.todatetime(s text, style int DEFAULT 103) RETURNS timestamp LANGUAGE sql STABLE AS $$
  SELECT CASE
    WHEN btrim(s) = '' THEN timestamp '1900-01-01'
    WHEN btrim(s) COLLATE "C" ~ '^\d{8}$' THEN to_timestamp(btrim(s), 'YYYYMMDD')::timestamp
    WHEN style % 100 IN (1, 10) THEN to_timestamp(btrim(s), CASE WHEN style >= 100 THEN 'MM/DD/YYYY HH24:MI:SS' ELSE 'MM/DD/YY HH24:MI:SS' END)::timestamp
    ELSE timestamp_in(textout(regexp_replace(btrim(s) COLLATE "C", '([aApP])\.? ?[mM]\.?$', '\1M')), 0, 3) END $$;
CREATE OR REPLACE FUNCTION tsql.todatetime(timestamp, int DEFAULT 0) RETURNS timestamp LANGUAGE sql IMMUTABLE AS $$ SELECT $1::timestamp(3) $$;
CREATE OR REPLACE FUNCTION tsql.todatetime(date, int DEFAULT 0) RETURNS timestamp LANGUAGE sql IMMUTABLE AS $$ SELECT $1::timestamp $$;
CREATE OR REPLACE FUNCTION tsql.todatetime(timestamptz, int DEFAULT 0) RETURNS timestamp LANGUAGE sql STABLE AS $$ SELECT $1::timestamp(3) $$;
CREATE OR REPLACE FUNCTION tsql.todatetime(numeric, int DEFAULT 0) RETURNS timestamp LANGUAGE sql IMMUTABLE AS
$$ SELECT timestamp '1900-01-01' + $1 * interval '1 day' $$;

-- text assigned to datetime and number columns converts as in SQL Server (dd/mm/yyyy)
CREATE OR REPLACE FUNCTION tsql.text2ts(text) RETURNS timestamp LANGUAGE sql STABLE AS $$ SELECT tsql.todatetime($1) $$;
CREATE OR REPLACE FUNCTION tsql.text2ts(bpchar) RETURNS timestamp LANGUAGE sql STABLE AS $$ SELECT tsql.todatetime($1::text) $$;
CREATE OR REPLACE FUNCTION tsql.text2num(text) RETURNS numeric LANGUAGE sql IMMUTABLE AS $$ SELECT numeric_in(textout(btrim($1)), 0, -1) $$;
CREATE OR REPLACE FUNCTION tsql.text2num(bpchar) RETURNS numeric LANGUAGE sql IMMUTABLE AS $$ SELECT tsql.text2num($1::text) $$;
CREATE OR REPLACE FUNCTION tsql.text2int(text) RETURNS int4 LANGUAGE sql IMMUTABLE AS $$ SELECT int4in(textout(btrim($1))) $$;
CREATE OR REPLACE FUNCTION tsql.text2int(bpchar) RETURNS int4 LANGUAGE sql IMMUTABLE AS $$ SELECT tsql.text2int($1::text) $$;
DO $$DECLARE s text; t text; f text; BEGIN
  FOREACH s IN ARRAY ARRAY['text','bpchar','varchar'] LOOP
    FOREACH t IN ARRAY ARRAY['timestamp','numeric','int4'] LOOP
      f := CASE t WHEN 'timestamp' THEN 'text2ts' WHEN 'numeric' THEN 'text2num' ELSE 'text2int' END;
      IF NOT EXISTS (SELECT 1 FROM pg_cast WHERE castsource = s::regtype AND casttarget = t::regtype) THEN
        EXECUTE format('CREATE CAST (%s AS %s) WITH FUNCTION tsql.%s(%s) AS ASSIGNMENT', s, t, f, CASE s WHEN 'bpchar' THEN 'bpchar' ELSE 'text' END);
      END IF;
    END LOOP;
  END LOOP;
END$$;

-- '' (or blanks) read as a datetime is 1900-01-01, as in SQL Server (a UNION column, a comparison, an insert),
-- and a time written with "a. m."/"p. m." (the es-PY designators) reads as AM/PM:
-- the input function of timestamp becomes tsql.timestamp_in. An SQL function may not declare a cstring
-- argument, so it is declared with text, its argument type is set afterwards, and so is its body.
DO $$BEGIN
  IF to_regprocedure('tsql.timestamp_in(cstring, oid, int4)') IS NULL THEN
    CREATE FUNCTION tsql.timestamp_in(text, oid, int4) RETURNS timestamp LANGUAGE sql STABLE STRICT AS 'SELECT NULL::timestamp';
    UPDATE pg_proc SET proargtypes = '2275 26 23' WHERE oid = 'tsql.timestamp_in(text, oid, int4)'::regprocedure;
  END IF;
  UPDATE pg_proc SET prosrc = $f$ SELECT CASE WHEN btrim(textin($1)) = '' THEN make_timestamp(1900, 1, 1, 0, 0, 0)
    ELSE pg_catalog.timestamp_in(textout(regexp_replace(btrim(textin($1)) COLLATE "C", '([aApP])\. ?[mM]\.$', '\1M')), $2, $3) END $f$
  WHERE oid = 'tsql.timestamp_in(cstring, oid, int4)'::regprocedure;
  UPDATE pg_type SET typinput = 'tsql.timestamp_in(cstring, oid, int4)'::regprocedure WHERE oid = 'timestamp'::regtype;
END$$;

-- text of a value, with CONVERT styles for dates
CREATE OR REPLACE FUNCTION tsql.totext(anyelement) RETURNS text LANGUAGE sql STABLE AS $$ SELECT $1::text $$;
CREATE OR REPLACE FUNCTION tsql.totext(text) RETURNS text LANGUAGE sql IMMUTABLE AS $$ SELECT $1 $$;
CREATE OR REPLACE FUNCTION tsql.totext(boolean) RETURNS text LANGUAGE sql IMMUTABLE AS $$ SELECT CASE WHEN $1 THEN '1' ELSE '0' END $$;
CREATE OR REPLACE FUNCTION tsql.totext(anyelement, int) RETURNS text LANGUAGE sql STABLE AS $$ SELECT tsql.totext($1) $$;
CREATE OR REPLACE FUNCTION tsql.totext(text, int) RETURNS text LANGUAGE sql IMMUTABLE AS $$ SELECT $1 $$;
CREATE OR REPLACE FUNCTION tsql.totext(d timestamp, style int DEFAULT 0) RETURNS text LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE style
    WHEN 1 THEN to_char(d, 'MM/DD/YY') WHEN 101 THEN to_char(d, 'MM/DD/YYYY')
    WHEN 2 THEN to_char(d, 'YY.MM.DD') WHEN 102 THEN to_char(d, 'YYYY.MM.DD')
    WHEN 3 THEN to_char(d, 'DD/MM/YY') WHEN 103 THEN to_char(d, 'DD/MM/YYYY')
    WHEN 4 THEN to_char(d, 'DD.MM.YY') WHEN 104 THEN to_char(d, 'DD.MM.YYYY')
    WHEN 5 THEN to_char(d, 'DD-MM-YY') WHEN 105 THEN to_char(d, 'DD-MM-YYYY')
    WHEN 6 THEN to_char(d, 'DD Mon YY') WHEN 106 THEN to_char(d, 'DD Mon YYYY')
    WHEN 7 THEN to_char(d, 'Mon DD, YY') WHEN 107 THEN to_char(d, 'Mon DD, YYYY')
    WHEN 8 THEN to_char(d, 'HH24:MI:SS') WHEN 108 THEN to_char(d, 'HH24:MI:SS')
    WHEN 10 THEN to_char(d, 'MM-DD-YY') WHEN 110 THEN to_char(d, 'MM-DD-YYYY')
    WHEN 11 THEN to_char(d, 'YY/MM/DD') WHEN 111 THEN to_char(d, 'YYYY/MM/DD')
    WHEN 12 THEN to_char(d, 'YYMMDD') WHEN 112 THEN to_char(d, 'YYYYMMDD')
    WHEN 13 THEN to_char(d, 'DD Mon YYYY HH24:MI:SS:MS') WHEN 113 THEN to_char(d, 'DD Mon YYYY HH24:MI:SS:MS')
    WHEN 14 THEN to_char(d, 'HH24:MI:SS:MS') WHEN 114 THEN to_char(d, 'HH24:MI:SS:MS')
    WHEN 20 THEN to_char(d, 'YYYY-MM-DD HH24:MI:SS') WHEN 120 THEN to_char(d, 'YYYY-MM-DD HH24:MI:SS')
    WHEN 21 THEN to_char(d, 'YYYY-MM-DD HH24:MI:SS.MS') WHEN 121 THEN to_char(d, 'YYYY-MM-DD HH24:MI:SS.MS')
    WHEN 23 THEN to_char(d, 'YYYY-MM-DD') WHEN 126 THEN to_char(d, 'YYYY-MM-DD"T"HH24:MI:SS.MS')
    WHEN 9 THEN to_char(d, 'Mon ') || lpad(to_char(d, 'FMDD'), 2) || to_char(d, ' YYYY ') || lpad(to_char(d, 'FMHH12:MI:SS:MS'), 12) || to_char(d, 'AM')
    WHEN 109 THEN to_char(d, 'Mon ') || lpad(to_char(d, 'FMDD'), 2) || to_char(d, ' YYYY ') || lpad(to_char(d, 'FMHH12:MI:SS:MS'), 12) || to_char(d, 'AM')
    ELSE to_char(d, 'Mon ') || lpad(to_char(d, 'FMDD'), 2) || to_char(d, ' YYYY ') || lpad(to_char(d, 'FMHH12:MI'), 5) || to_char(d, 'AM') END $$;
CREATE OR REPLACE FUNCTION tsql.totext(date, int DEFAULT 0) RETURNS text LANGUAGE sql IMMUTABLE AS $$ SELECT tsql.totext($1::timestamp, $2) $$;

-- ISNULL: the result has the type of the first argument (text <-> number conversions as SQL Server makes them)
DO $$DECLARE t text; BEGIN
  FOREACH t IN ARRAY ARRAY['text','int2','int4','int8','numeric','float8','float4','timestamp','date','boolean','bytea','uuid','time'] LOOP
    EXECUTE format('CREATE OR REPLACE FUNCTION tsql.isnull(%s, %s) RETURNS %s LANGUAGE sql IMMUTABLE AS $f$ SELECT coalesce($1, $2) $f$', t, t, t);
  END LOOP;
  FOREACH t IN ARRAY ARRAY['int2','int4','int8','numeric','float8','timestamp','date','boolean'] LOOP
    EXECUTE format('CREATE OR REPLACE FUNCTION tsql.isnull(text, %s) RETURNS text LANGUAGE sql STABLE AS $f$ SELECT coalesce($1, tsql.totext($2)) $f$', t);
  END LOOP;
  FOREACH t IN ARRAY ARRAY['int2','int4','int8','numeric','float8'] LOOP
    EXECUTE format('CREATE OR REPLACE FUNCTION tsql.isnull(%s, text) RETURNS %s LANGUAGE sql IMMUTABLE AS $f$ SELECT coalesce($1, tsql.tonum($2)::%s) $f$', t, t, t);
  END LOOP;
END$$;
CREATE OR REPLACE FUNCTION tsql.isnull(timestamp, text) RETURNS timestamp LANGUAGE sql STABLE AS $$ SELECT coalesce($1, tsql.todatetime($2)) $$;
CREATE OR REPLACE FUNCTION tsql.isnull(date, text) RETURNS date LANGUAGE sql STABLE AS $$ SELECT coalesce($1, tsql.todatetime($2)::date) $$;
CREATE OR REPLACE FUNCTION tsql.isnull(boolean, int4) RETURNS boolean LANGUAGE sql IMMUTABLE AS $$ SELECT coalesce($1, $2::boolean) $$;
CREATE OR REPLACE FUNCTION tsql.isnull(boolean, text) RETURNS boolean LANGUAGE sql IMMUTABLE AS $$ SELECT coalesce($1, $2::boolean) $$;

-- string functions
CREATE OR REPLACE FUNCTION tsql.len(text) RETURNS int LANGUAGE sql IMMUTABLE AS $$ SELECT length(rtrim($1)) $$;
CREATE OR REPLACE FUNCTION tsql.len(numeric) RETURNS int LANGUAGE sql IMMUTABLE AS $$ SELECT length($1::text) $$;
CREATE OR REPLACE FUNCTION tsql.len(timestamp) RETURNS int LANGUAGE sql IMMUTABLE AS $$ SELECT length(tsql.totext($1)) $$;
CREATE OR REPLACE FUNCTION tsql.rtrim(text) RETURNS text LANGUAGE sql IMMUTABLE AS $$ SELECT rtrim($1) $$;
CREATE OR REPLACE FUNCTION tsql.rtrim(numeric) RETURNS text LANGUAGE sql IMMUTABLE AS $$ SELECT $1::text $$;
CREATE OR REPLACE FUNCTION tsql.rtrim(timestamp) RETURNS text LANGUAGE sql IMMUTABLE AS $$ SELECT tsql.totext($1) $$;
CREATE OR REPLACE FUNCTION tsql.ltrim(text) RETURNS text LANGUAGE sql IMMUTABLE AS $$ SELECT ltrim($1) $$;
CREATE OR REPLACE FUNCTION tsql.ltrim(numeric) RETURNS text LANGUAGE sql IMMUTABLE AS $$ SELECT $1::text $$;
CREATE OR REPLACE FUNCTION tsql.ltrim(timestamp) RETURNS text LANGUAGE sql IMMUTABLE AS $$ SELECT tsql.totext($1) $$;
CREATE OR REPLACE FUNCTION tsql.replicate(text, int) RETURNS text LANGUAGE sql IMMUTABLE AS
$$ SELECT CASE WHEN $2 < 0 THEN NULL ELSE repeat($1, $2) END $$;
CREATE OR REPLACE FUNCTION tsql.replicate(text, numeric) RETURNS text LANGUAGE sql IMMUTABLE AS $$ SELECT tsql.replicate($1, trunc($2)::int) $$;
CREATE OR REPLACE FUNCTION tsql.space(int) RETURNS text LANGUAGE sql IMMUTABLE AS $$ SELECT tsql.replicate(' ', $1) $$;
CREATE OR REPLACE FUNCTION tsql.charindex(text, text, int DEFAULT 1) RETURNS int LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE WHEN strpos(lower(substr($2, greatest($3, 1)) COLLATE "und-x-icu") COLLATE "C", lower($1 COLLATE "und-x-icu") COLLATE "C") = 0 THEN 0
    ELSE strpos(lower(substr($2, greatest($3, 1)) COLLATE "und-x-icu") COLLATE "C", lower($1 COLLATE "und-x-icu") COLLATE "C") + greatest($3, 1) - 1 END $$;
CREATE OR REPLACE FUNCTION tsql.replace(text, text, text) RETURNS text LANGUAGE sql IMMUTABLE AS
$$ SELECT regexp_replace($1 COLLATE "C", regexp_replace($2 COLLATE "C", '([^\w\s])', '\\\1', 'g'), replace($3 COLLATE "C", '\', '\\'), 'gi') $$;
CREATE OR REPLACE FUNCTION tsql.str(numeric, int DEFAULT 10, int DEFAULT 0) RETURNS text LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE WHEN length(s) > $2 THEN repeat('*', $2) ELSE lpad(s, $2) END
  FROM (SELECT round($1, least($3, 16))::text AS s) x $$;
CREATE OR REPLACE FUNCTION tsql.isnumeric(text) RETURNS int LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE WHEN $1 COLLATE "C" ~ '^\s*[-+]?\$?\s*([0-9][0-9,]*\.?[0-9]*|\.[0-9]+)([eEdD][-+]?[0-9]+)?\s*$' THEN 1 ELSE 0 END $$;
CREATE OR REPLACE FUNCTION tsql.isnumeric(numeric) RETURNS int LANGUAGE sql IMMUTABLE AS $$ SELECT CASE WHEN $1 IS NULL THEN 0 ELSE 1 END $$;
CREATE OR REPLACE FUNCTION tsql.isdate(text) RETURNS int LANGUAGE plpgsql STABLE AS $$
  BEGIN PERFORM tsql.todatetime($1); RETURN CASE WHEN btrim($1) = '' THEN 0 ELSE 1 END; EXCEPTION WHEN others THEN RETURN 0; END $$;
CREATE OR REPLACE FUNCTION tsql.object_id(text, text DEFAULT NULL) RETURNS int LANGUAGE sql STABLE AS $$
  SELECT to_regclass(lower(regexp_replace(regexp_replace($1 COLLATE "C", '[\[\]"]', '', 'g'), '^.*\.', '')))::oid::int $$;
CREATE OR REPLACE FUNCTION tsql.db_name() RETURNS text LANGUAGE sql STABLE AS $$ SELECT current_setting('application_name') $$;
CREATE OR REPLACE FUNCTION tsql.suser_sname() RETURNS text LANGUAGE sql STABLE AS $$ SELECT 'sa'::text $$;
CREATE OR REPLACE FUNCTION tsql.host_name() RETURNS text LANGUAGE sql STABLE AS $$ SELECT coalesce(inet_client_addr()::text, 'localhost') $$;

-- numbers
CREATE OR REPLACE FUNCTION tsql.round(numeric, int, int DEFAULT 0) RETURNS numeric LANGUAGE sql IMMUTABLE AS
$$ SELECT CASE WHEN $3 <> 0 THEN trunc($1, $2) ELSE round($1, $2) END $$;
CREATE OR REPLACE FUNCTION tsql.round(float8, int, int DEFAULT 0) RETURNS float8 LANGUAGE sql IMMUTABLE AS
$$ SELECT tsql.round($1::numeric, $2, $3)::float8 $$;
CREATE OR REPLACE FUNCTION tsql.round(int4, int, int DEFAULT 0) RETURNS int4 LANGUAGE sql IMMUTABLE AS
$$ SELECT tsql.round($1::numeric, $2, $3)::int4 $$;
CREATE OR REPLACE FUNCTION tsql.round(int8, int, int DEFAULT 0) RETURNS int8 LANGUAGE sql IMMUTABLE AS
$$ SELECT tsql.round($1::numeric, $2, $3)::int8 $$;

-- dates (language Spanish: DATEFIRST 1, Spanish month and day names)
CREATE OR REPLACE FUNCTION tsql.month(timestamp) RETURNS int LANGUAGE sql IMMUTABLE AS $$ SELECT extract(month FROM $1)::int $$;
CREATE OR REPLACE FUNCTION tsql.year(timestamp) RETURNS int LANGUAGE sql IMMUTABLE AS $$ SELECT extract(year FROM $1)::int $$;
CREATE OR REPLACE FUNCTION tsql.day(timestamp) RETURNS int LANGUAGE sql IMMUTABLE AS $$ SELECT extract(day FROM $1)::int $$;
CREATE OR REPLACE FUNCTION tsql.part(text) RETURNS text LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE lower($1) WHEN 'yy' THEN 'year' WHEN 'yyyy' THEN 'year' WHEN 'qq' THEN 'quarter' WHEN 'q' THEN 'quarter'
    WHEN 'mm' THEN 'month' WHEN 'm' THEN 'month' WHEN 'dy' THEN 'dayofyear' WHEN 'y' THEN 'dayofyear'
    WHEN 'dd' THEN 'day' WHEN 'd' THEN 'day' WHEN 'wk' THEN 'week' WHEN 'ww' THEN 'week' WHEN 'dw' THEN 'weekday' WHEN 'w' THEN 'weekday'
    WHEN 'hh' THEN 'hour' WHEN 'mi' THEN 'minute' WHEN 'n' THEN 'minute' WHEN 'ss' THEN 'second' WHEN 's' THEN 'second'
    WHEN 'ms' THEN 'millisecond' ELSE lower($1) END $$;
CREATE OR REPLACE FUNCTION tsql.dateadd(text, numeric, timestamp) RETURNS timestamp LANGUAGE plpgsql IMMUTABLE AS $$
  DECLARE n int := trunc($2); p text := tsql.part($1); BEGIN
  RETURN CASE p WHEN 'year' THEN $3 + make_interval(years => n) WHEN 'quarter' THEN $3 + make_interval(months => 3 * n)
    WHEN 'month' THEN $3 + make_interval(months => n) WHEN 'week' THEN $3 + make_interval(weeks => n)
    WHEN 'day' THEN $3 + make_interval(days => n) WHEN 'dayofyear' THEN $3 + make_interval(days => n) WHEN 'weekday' THEN $3 + make_interval(days => n)
    WHEN 'hour' THEN $3 + make_interval(hours => n) WHEN 'minute' THEN $3 + make_interval(mins => n)
    WHEN 'second' THEN $3 + make_interval(secs => n) WHEN 'millisecond' THEN $3 + n * interval '1 millisecond'
    ELSE NULL END; END $$;
CREATE OR REPLACE FUNCTION tsql.datepart(text, timestamp) RETURNS int LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE tsql.part($1) WHEN 'year' THEN extract(year FROM $2) WHEN 'quarter' THEN extract(quarter FROM $2)
    WHEN 'month' THEN extract(month FROM $2) WHEN 'dayofyear' THEN extract(doy FROM $2) WHEN 'day' THEN extract(day FROM $2)
    WHEN 'week' THEN extract(week FROM $2) WHEN 'weekday' THEN extract(isodow FROM $2) WHEN 'hour' THEN extract(hour FROM $2)
    WHEN 'minute' THEN extract(minute FROM $2) WHEN 'second' THEN trunc(extract(second FROM $2))
    WHEN 'millisecond' THEN trunc(extract(milliseconds FROM $2)) % 1000 END::int $$;
CREATE OR REPLACE FUNCTION tsql.datename(text, timestamp) RETURNS text LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE tsql.part($1)
    WHEN 'month' THEN (ARRAY['Enero','Febrero','Marzo','Abril','Mayo','Junio','Julio','Agosto','Septiembre','Octubre','Noviembre','Diciembre'])[extract(month FROM $2)::int]
    WHEN 'weekday' THEN (ARRAY['Lunes','Martes','Miércoles','Jueves','Viernes','Sábado','Domingo'])[extract(isodow FROM $2)::int]
    ELSE tsql.datepart($1, $2)::text END $$;
CREATE OR REPLACE FUNCTION tsql.datediff(text, timestamp, timestamp) RETURNS int LANGUAGE sql IMMUTABLE AS $$
  SELECT (CASE tsql.part($1)
    WHEN 'year' THEN extract(year FROM $3) - extract(year FROM $2)
    WHEN 'quarter' THEN (extract(year FROM $3) * 4 + extract(quarter FROM $3)) - (extract(year FROM $2) * 4 + extract(quarter FROM $2))
    WHEN 'month' THEN (extract(year FROM $3) * 12 + extract(month FROM $3)) - (extract(year FROM $2) * 12 + extract(month FROM $2))
    WHEN 'week' THEN (date_trunc('week', $3 + interval '1 day')::date - date_trunc('week', $2 + interval '1 day')::date) / 7
    WHEN 'hour' THEN extract(epoch FROM date_trunc('hour', $3) - date_trunc('hour', $2)) / 3600
    WHEN 'minute' THEN extract(epoch FROM date_trunc('minute', $3) - date_trunc('minute', $2)) / 60
    WHEN 'second' THEN extract(epoch FROM date_trunc('second', $3) - date_trunc('second', $2))
    WHEN 'millisecond' THEN extract(epoch FROM $3 - $2) * 1000
    ELSE $3::date - $2::date END)::int $$;

-- operators: + joins text; text compared with numbers as numbers; datetime +/- days; bit compared with 1/0
DO $$DECLARE o text; t text; BEGIN
  IF NOT EXISTS (SELECT 1 FROM pg_operator WHERE oprname = '+' AND oprleft = 'text'::regtype AND oprright = 'text'::regtype) THEN
    CREATE OPERATOR tsql.+ (LEFTARG = text, RIGHTARG = text, FUNCTION = textcat);
  END IF;
  FOREACH t IN ARRAY ARRAY['int4','numeric'] LOOP
    EXECUTE format('CREATE OR REPLACE FUNCTION tsql.add(text, %s) RETURNS numeric LANGUAGE sql IMMUTABLE AS $f$ SELECT $1::numeric + $2 $f$', t);
    EXECUTE format('CREATE OR REPLACE FUNCTION tsql.add(%s, text) RETURNS numeric LANGUAGE sql IMMUTABLE AS $f$ SELECT $1 + $2::numeric $f$', t);
    EXECUTE format('CREATE OR REPLACE FUNCTION tsql.dadd(timestamp, %s) RETURNS timestamp LANGUAGE sql IMMUTABLE AS $f$ SELECT $1 + $2 * interval ''1 day'' $f$', t);
    EXECUTE format('CREATE OR REPLACE FUNCTION tsql.dsub(timestamp, %s) RETURNS timestamp LANGUAGE sql IMMUTABLE AS $f$ SELECT $1 - $2 * interval ''1 day'' $f$', t);
    IF NOT EXISTS (SELECT 1 FROM pg_operator WHERE oprname = '+' AND oprleft = 'text'::regtype AND oprright = t::regtype) THEN
      EXECUTE format('CREATE OPERATOR tsql.+ (LEFTARG = text, RIGHTARG = %s, FUNCTION = tsql.add)', t);
      EXECUTE format('CREATE OPERATOR tsql.+ (LEFTARG = %s, RIGHTARG = text, FUNCTION = tsql.add)', t);
      EXECUTE format('CREATE OPERATOR tsql.+ (LEFTARG = timestamp, RIGHTARG = %s, FUNCTION = tsql.dadd)', t);
      EXECUTE format('CREATE OPERATOR tsql.- (LEFTARG = timestamp, RIGHTARG = %s, FUNCTION = tsql.dsub)', t);
    END IF;
    FOREACH o IN ARRAY ARRAY['=','<>','<','>','<=','>='] LOOP
      EXECUTE format('CREATE OR REPLACE FUNCTION tsql.%s(text, %s) RETURNS boolean LANGUAGE sql IMMUTABLE AS $f$ SELECT $1::numeric %s $2 $f$',
        CASE o WHEN '=' THEN 'eq' WHEN '<>' THEN 'ne' WHEN '<' THEN 'lt' WHEN '>' THEN 'gt' WHEN '<=' THEN 'le' ELSE 'ge' END, t, o);
      EXECUTE format('CREATE OR REPLACE FUNCTION tsql.%s(%s, text) RETURNS boolean LANGUAGE sql IMMUTABLE AS $f$ SELECT $1 %s $2::numeric $f$',
        CASE o WHEN '=' THEN 'eq' WHEN '<>' THEN 'ne' WHEN '<' THEN 'lt' WHEN '>' THEN 'gt' WHEN '<=' THEN 'le' ELSE 'ge' END, t, o);
      IF NOT EXISTS (SELECT 1 FROM pg_operator WHERE oprname = o AND oprleft = 'text'::regtype AND oprright = t::regtype) THEN
        EXECUTE format('CREATE OPERATOR tsql.%s (LEFTARG = text, RIGHTARG = %s, FUNCTION = tsql.%s)', o, t,
          CASE o WHEN '=' THEN 'eq' WHEN '<>' THEN 'ne' WHEN '<' THEN 'lt' WHEN '>' THEN 'gt' WHEN '<=' THEN 'le' ELSE 'ge' END);
        EXECUTE format('CREATE OPERATOR tsql.%s (LEFTARG = %s, RIGHTARG = text, FUNCTION = tsql.%s)', o, t,
          CASE o WHEN '=' THEN 'eq' WHEN '<>' THEN 'ne' WHEN '<' THEN 'lt' WHEN '>' THEN 'gt' WHEN '<=' THEN 'le' ELSE 'ge' END);
      END IF;
    END LOOP;
  END LOOP;
  CREATE OR REPLACE FUNCTION tsql.eq(boolean, int4) RETURNS boolean LANGUAGE sql IMMUTABLE AS $f$ SELECT $1 = $2::boolean $f$;
  CREATE OR REPLACE FUNCTION tsql.ne(boolean, int4) RETURNS boolean LANGUAGE sql IMMUTABLE AS $f$ SELECT $1 <> $2::boolean $f$;
  CREATE OR REPLACE FUNCTION tsql.eq(int4, boolean) RETURNS boolean LANGUAGE sql IMMUTABLE AS $f$ SELECT $1::boolean = $2 $f$;
  CREATE OR REPLACE FUNCTION tsql.ne(int4, boolean) RETURNS boolean LANGUAGE sql IMMUTABLE AS $f$ SELECT $1::boolean <> $2 $f$;
  IF NOT EXISTS (SELECT 1 FROM pg_operator WHERE oprname = '=' AND oprleft = 'boolean'::regtype AND oprright = 'int4'::regtype) THEN
    CREATE OPERATOR tsql.= (LEFTARG = boolean, RIGHTARG = int4, FUNCTION = tsql.eq);
    CREATE OPERATOR tsql.<> (LEFTARG = boolean, RIGHTARG = int4, FUNCTION = tsql.ne);
    CREATE OPERATOR tsql.= (LEFTARG = int4, RIGHTARG = boolean, FUNCTION = tsql.eq);
    CREATE OPERATOR tsql.<> (LEFTARG = int4, RIGHTARG = boolean, FUNCTION = tsql.ne);
  END IF;
END$$;
