-- Stand-in for SQL Server: the TDS stand-in (TdsStandIn) hands T-SQL statements to PostgreSQL unchanged
-- apart from [brackets]; this file gives PostgreSQL what those statements use and it lacks.
-- Loaded into database actpayee before db/schema.sql.
CREATE SCHEMA IF NOT EXISTS dbo;
DO $$ BEGIN EXECUTE format('ALTER DATABASE %I SET search_path = public, dbo', current_database()); END $$;
SET search_path = public, dbo;

-- STR(n [, length [, decimals]]): n rounded to decimals, right-justified in length characters (default 10);
-- '*' repeated when it does not fit. LTRIM(STR(n)) gives the number as text.
CREATE OR REPLACE FUNCTION dbo.str(n numeric, len integer DEFAULT 10, decimals integer DEFAULT 0)
RETURNS text LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE WHEN length(round(n, decimals)::text) > len THEN repeat('*', len)
              ELSE lpad(round(n, decimals)::text, len) END
$$;

-- text + text concatenates (NULL when either side is NULL, as in T-SQL).
CREATE OPERATOR dbo.+ (LEFTARG = text, RIGHTARG = text, FUNCTION = pg_catalog.textcat);
