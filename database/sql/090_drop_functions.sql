-- Functions are (re)created on every setup run: drop every function of schema dbo and the row types
-- made for them (dbo.*_row), so a changed signature or result never meets an old one.
DO $$
DECLARE f record;
BEGIN
    FOR f IN SELECT p.oid::regprocedure AS sig FROM pg_proc p JOIN pg_namespace n ON n.oid = p.pronamespace
             WHERE n.nspname = 'dbo' AND p.prokind = 'f' LOOP
        EXECUTE format('DROP FUNCTION %s CASCADE', f.sig);
    END LOOP;
    FOR f IN SELECT t.typname FROM pg_type t JOIN pg_namespace n ON n.oid = t.typnamespace
             WHERE n.nspname = 'dbo' AND t.typtype = 'c' AND t.typname LIKE '%\_row' LOOP
        EXECUTE format('DROP TYPE dbo.%I CASCADE', f.typname);
    END LOOP;
END $$;
