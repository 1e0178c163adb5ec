-- SQL Server's master database as the SQL Server stand-in (stubs/SqlServer) takes it: PostgreSQL's postgres
-- database, where the logins are (login roles are the cluster's). SecurityHelper (job 596 SecurityRefresh) reads
-- sys.sql_logins here, and the stand-in turns CREATE / ALTER / DROP LOGIN [name] into calls of these functions,
-- which run as galroren_dbo (CREATEROLE). A login is a role with a password; PostgreSQL has no password policy.
-- setup.sh loads this on every run.
CREATE SCHEMA IF NOT EXISTS sys AUTHORIZATION galroren_dbo;
SET ROLE galroren_dbo;
GRANT USAGE ON SCHEMA sys TO galroren_users;

CREATE OR REPLACE VIEW sys.sql_logins AS
    SELECT r.rolname::text AS name, 'SQL_LOGIN'::text AS type_desc, 0 AS is_policy_checked, (NOT r.rolcanlogin)::int AS is_disabled
    FROM pg_roles r WHERE r.rolpassword IS NOT NULL AND NOT r.rolsuper;
GRANT SELECT ON sys.sql_logins TO galroren_users;

CREATE OR REPLACE FUNCTION sys.create_login(login_name text, password text DEFAULT NULL)
RETURNS void LANGUAGE plpgsql SECURITY DEFINER SET search_path = pg_catalog AS $$
BEGIN
    EXECUTE format('CREATE ROLE %I LOGIN PASSWORD %L', login_name, password);
END $$;

CREATE OR REPLACE FUNCTION sys.alter_login(login_name text, password text DEFAULT NULL, enable boolean DEFAULT NULL)
RETURNS void LANGUAGE plpgsql SECURITY DEFINER SET search_path = pg_catalog AS $$
BEGIN
    IF password IS NOT NULL THEN EXECUTE format('ALTER ROLE %I PASSWORD %L', login_name, password); END IF;
    IF enable IS NOT NULL THEN EXECUTE format('ALTER ROLE %I %s', login_name, CASE WHEN enable THEN 'LOGIN' ELSE 'NOLOGIN' END); END IF;
END $$;

CREATE OR REPLACE FUNCTION sys.drop_login(login_name text)
RETURNS void LANGUAGE plpgsql SECURITY DEFINER SET search_path = pg_catalog AS $$
BEGIN
    EXECUTE format('DROP ROLE %I', login_name);
END $$;

REVOKE ALL ON FUNCTION sys.create_login(text, text), sys.alter_login(text, text, boolean), sys.drop_login(text) FROM PUBLIC;
GRANT EXECUTE ON FUNCTION sys.create_login(text, text), sys.alter_login(text, text, boolean), sys.drop_login(text) TO galroren_service;
