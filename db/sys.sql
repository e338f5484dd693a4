-- Stands in for SQL Server's sys catalog (sys.objects, sys.schemas) and its + on strings, present in every database.

-- SQL Server compares names without regard to case; citext gives the LIKE on sys.objects.name the
-- same behaviour (PostgreSQL stores unquoted function names in lower case).
CREATE EXTENSION citext SCHEMA public;

CREATE SCHEMA sys;

CREATE VIEW sys.schemas AS
    SELECT n.nspname::text AS name,
           n.oid::integer AS schema_id
    FROM pg_catalog.pg_namespace n;

-- Every function or procedure of a non-system schema counts as a stored procedure (type 'P').
-- Functions that belong to an extension (citext's) are left out.
CREATE VIEW sys.objects AS
    SELECT p.proname::text::public.citext AS name,
           p.pronamespace::integer AS schema_id,
           'P'::text AS type
    FROM pg_catalog.pg_proc p
    INNER JOIN pg_catalog.pg_namespace n ON (n.oid = p.pronamespace)
    WHERE p.prokind IN ('f', 'p')
      AND n.nspname NOT IN ('pg_catalog', 'information_schema', 'sys')
      AND n.nspname NOT LIKE 'pg\_%'
      AND NOT EXISTS (SELECT 1 FROM pg_catalog.pg_depend d
                      WHERE d.classid = 'pg_catalog.pg_proc'::regclass
                        AND d.objid = p.oid
                        AND d.deptype = 'e');

-- T-SQL's string concatenation 'a' + 'b'. In public, so that the default search_path finds it.
CREATE OPERATOR public.+ (LEFTARG = text, RIGHTARG = text, FUNCTION = pg_catalog.textcat);
