-- Job 596 SecurityRefresh (SecurityHelper.ProcessAllSecurity) on PostgreSQL roles. A user's login is the role
-- lower(<AppNamespace>_<UserName>) (110_permissions.sql); the login is a user of this database while it is a
-- member of galroren_users (the rights on schema dbo); a user role's SQL role (DBUserRole.SQLRoleName) is a
-- NOLOGIN role that holds galroren_users and has the role's users as members. The SQL Server stand-in turns
-- SecurityHelper's CREATE / DROP USER and ROLE [name] statements into the sys functions below (logins:
-- database/master.sql).

CREATE SCHEMA IF NOT EXISTS sys;
GRANT USAGE ON SCHEMA sys TO galroren_users;

-- Helper: whether a role is a direct member of another.
CREATE FUNCTION dbo.fn_IsRoleMember(member text, role text) RETURNS boolean LANGUAGE sql STABLE AS $$
    SELECT EXISTS (SELECT 1 FROM pg_auth_members m JOIN pg_roles g ON g.oid = m.roleid JOIN pg_roles r ON r.oid = m.member
                   WHERE g.rolname = $2 AND r.rolname = $1)
$$;

-- Helper: the login role of a database user name.
CREATE FUNCTION dbo.fn_SQLUserLoginName(username text) RETURNS text LANGUAGE sql STABLE AS $$
    SELECT lower(c.AppNamespace || '_' || $1) FROM dbo.Config c ORDER BY c.ConfigID LIMIT 1
$$;

-- The database users (sys.database_principals) by the users' names.
CREATE OR REPLACE VIEW sys.database_principals AS
    SELECT u.UserName AS name, 'SQL_USER'::text AS type_desc FROM dbo.DBUser u
    WHERE dbo.fn_IsRoleMember(dbo.fn_DBUserLoginName(u.DBUserID), 'galroren_users');
GRANT SELECT ON sys.database_principals TO galroren_users;

CREATE OR REPLACE FUNCTION sys.create_user(user_name text, for_login text DEFAULT NULL)
RETURNS void LANGUAGE plpgsql SECURITY DEFINER SET search_path = dbo, public AS $$
BEGIN
    EXECUTE format('GRANT galroren_users TO %I', lower(coalesce(for_login, dbo.fn_SQLUserLoginName(user_name))));
END $$;

CREATE OR REPLACE FUNCTION sys.drop_user(user_name text)
RETURNS void LANGUAGE plpgsql SECURITY DEFINER SET search_path = dbo, public AS $$
DECLARE v_login text := dbo.fn_SQLUserLoginName(user_name); r record;
BEGIN
    IF NOT dbo.fn_IsRoleMember(v_login, 'galroren_users') THEN
        RAISE EXCEPTION 'Cannot drop the user ''%'', because it does not exist', user_name;
    END IF;
    FOR r IN SELECT DISTINCT x.SQLRoleName FROM dbo.DBUserRole x WHERE dbo.fn_IsRoleMember(v_login, x.SQLRoleName) LOOP
        EXECUTE format('REVOKE %I FROM %I', r.SQLRoleName, v_login);
    END LOOP;
    EXECUTE format('REVOKE galroren_users FROM %I', v_login);
END $$;

CREATE OR REPLACE FUNCTION sys.create_role(role_name text)
RETURNS void LANGUAGE plpgsql SECURITY DEFINER SET search_path = dbo, public AS $$
BEGIN
    EXECUTE format('CREATE ROLE %I NOLOGIN', role_name);
END $$;

CREATE OR REPLACE FUNCTION sys.drop_role(role_name text)
RETURNS void LANGUAGE plpgsql SECURITY DEFINER SET search_path = dbo, public AS $$
BEGIN
    EXECUTE format('DROP ROLE %I', role_name);
END $$;

REVOKE ALL ON FUNCTION sys.create_user(text, text), sys.drop_user(text), sys.create_role(text), sys.drop_role(text) FROM PUBLIC;
GRANT EXECUTE ON FUNCTION sys.create_user(text, text), sys.drop_user(text), sys.create_role(text), sys.drop_role(text) TO galroren_service;

-- Silos/SQLUser_Invalid: the database users of this app's logins (not a service's) whose user is gone or inactive.
CREATE FUNCTION dbo.usp_Permissions_GetSQLUser_Invalid()
RETURNS TABLE (UserName text) LANGUAGE sql STABLE AS $$
    SELECT coalesce(u.UserName, substr(r.rolname, length(p.prefix) + 1))
    FROM pg_roles r
    CROSS JOIN (SELECT lower(c.AppNamespace) || '_' AS prefix FROM dbo.Config c ORDER BY c.ConfigID LIMIT 1) p
    LEFT JOIN dbo.DBUser u ON dbo.fn_DBUserLoginName(u.DBUserID) = r.rolname
    WHERE r.rolcanlogin AND left(r.rolname, length(p.prefix)) = p.prefix AND dbo.fn_IsRoleMember(r.rolname, 'galroren_users')
      AND NOT pg_has_role(r.rolname, 'galroren_service', 'MEMBER')
      AND (u.DBUserID IS NULL OR NOT u.IsActive OR u.IsUnauthorised)
    ORDER BY 1
$$;

-- Silos/SQLUser_Missing: the active users whose login exists but is no user of this database.
CREATE FUNCTION dbo.usp_Permissions_GetSQLUser_Missing()
RETURNS TABLE (UserName text) LANGUAGE sql STABLE AS $$
    SELECT u.UserName FROM dbo.DBUser u JOIN pg_roles r ON r.rolname = dbo.fn_DBUserLoginName(u.DBUserID)
    WHERE u.IsActive AND NOT u.IsUnauthorised AND NOT dbo.fn_IsRoleMember(r.rolname, 'galroren_users')
    ORDER BY u.DBUserID
$$;

-- Silos/DBUserRole_InvalidSQLRole and _MissingSQLRole: the SQL roles of no user role, and the user roles whose
-- SQL role does not exist.
CREATE FUNCTION dbo.usp_Permissions_GetDBUserRole_InvalidSQLRole()
RETURNS TABLE (SQLRoleName text) LANGUAGE sql STABLE AS $$
    SELECT r.rolname::text FROM pg_roles r
    WHERE NOT r.rolcanlogin AND r.rolname NOT LIKE 'galroren\_%' AND dbo.fn_IsRoleMember(r.rolname, 'galroren_users')
      AND NOT EXISTS (SELECT 1 FROM dbo.DBUserRole x WHERE x.SQLRoleName = r.rolname)
    ORDER BY 1
$$;

CREATE FUNCTION dbo.usp_Permissions_GetDBUserRole_MissingSQLRole()
RETURNS TABLE (SQLRoleName text, UserRoleID integer) LANGUAGE sql STABLE AS $$
    SELECT DISTINCT ON (x.SQLRoleName) x.SQLRoleName, x.UserRoleID FROM dbo.DBUserRole x
    WHERE x.SQLRoleName IS NOT NULL AND NOT EXISTS (SELECT 1 FROM pg_roles r WHERE r.rolname = x.SQLRoleName)
    ORDER BY x.SQLRoleName, x.UserRoleID
$$;

-- Silos/SQLRoleMember_DropAll and _AddAll: every login leaves the SQL roles, then each active user's login joins
-- its user role's SQL role.
CREATE FUNCTION dbo.usp_Permissions_ProcessSQLRoleMember_DropAll()
RETURNS void LANGUAGE plpgsql SECURITY DEFINER SET search_path = dbo, public AS $$
DECLARE r record;
BEGIN
    FOR r IN SELECT g.rolname AS sqlrole, l.rolname AS login FROM pg_auth_members m JOIN pg_roles g ON g.oid = m.roleid
             JOIN pg_roles l ON l.oid = m.member
             WHERE l.rolcanlogin AND g.rolname IN (SELECT x.SQLRoleName FROM dbo.DBUserRole x) LOOP
        EXECUTE format('REVOKE %I FROM %I', r.sqlrole, r.login);
    END LOOP;
END $$;

CREATE FUNCTION dbo.usp_Permissions_ProcessSQLRoleMember_AddAll(WebUID integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql SECURITY DEFINER SET search_path = dbo, public AS $$
DECLARE r record;
BEGIN
    FOR r IN SELECT x.SQLRoleName AS sqlrole, l.rolname AS login FROM dbo.DBUser u
             JOIN dbo.DBUserRole x ON x.UserRoleID = u.UserRoleID
             JOIN pg_roles l ON l.rolname = dbo.fn_DBUserLoginName(u.DBUserID)
             WHERE u.IsActive AND NOT u.IsUnauthorised AND EXISTS (SELECT 1 FROM pg_roles g WHERE g.rolname = x.SQLRoleName)
               AND NOT dbo.fn_IsRoleMember(l.rolname, x.SQLRoleName) LOOP
        EXECUTE format('GRANT %I TO %I', r.sqlrole, r.login);
    END LOOP;
END $$;

-- Silos/RevokeAndGrant: each SQL role holds the program's rights (galroren_users); each grant it makes is told.
CREATE FUNCTION dbo.usp_Permissions_ProcessRevokeAndGrant()
RETURNS void LANGUAGE plpgsql SECURITY DEFINER SET search_path = dbo, public AS $$
DECLARE r record;
BEGIN
    FOR r IN SELECT DISTINCT x.SQLRoleName AS sqlrole FROM dbo.DBUserRole x JOIN pg_roles g ON g.rolname = x.SQLRoleName
             WHERE NOT dbo.fn_IsRoleMember(x.SQLRoleName, 'galroren_users') LOOP
        EXECUTE format('GRANT galroren_users TO %I', r.sqlrole);
        RAISE NOTICE 'GRANT galroren_users TO %', r.sqlrole;
    END LOOP;
END $$;

-- Silos/DBUser_SQLServerList: the active users who log in to the database (not web users); IsNotSystem leaves out
-- the users of system roles.
CREATE TYPE dbo.usp_permissions_getdbuser_sqlserverlist_row AS (DBUserID integer, IsNotSystem boolean, UserName text,
    IsAllPasswordResetEmailPending boolean);
CREATE FUNCTION dbo.usp_Permissions_GetDBUser_SQLServerList(IsNotSystem boolean DEFAULT NULL)
RETURNS SETOF dbo.usp_permissions_getdbuser_sqlserverlist_row LANGUAGE sql STABLE AS $$
    SELECT u.DBUserID, NOT r.IsSystem, u.UserName, coalesce(u.IsAllPasswordResetEmailPending, false)
    FROM dbo.DBUser u JOIN dbo.DBUserRole r ON r.UserRoleID = u.UserRoleID
    WHERE u.IsActive AND NOT u.IsUnauthorised AND NOT r.IsWebUser AND (NOT coalesce($1, false) OR NOT r.IsSystem)
    ORDER BY u.DBUserID
$$;

-- Silos/DBUser_AdminPasswordResetRequest (Users' Reset Password; the job for a missing login): the user gets a
-- temporary password (its login is made where missing) and waits for its e-mail, which SecurityRefresh sends;
-- a reset asked for on the screen queues that job.
CREATE FUNCTION dbo.usp_Permissions_ProcessDBUser_AdminPasswordResetRequest(DBUserID integer DEFAULT NULL,
        IsMissingLogin boolean DEFAULT NULL, WebUID integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    PERFORM dbo.fn_SetDBUserPassword($1, 'Tmp' || substr(md5(random()::text), 1, 9), true);
    UPDATE dbo.DBUser u SET IsAllPasswordResetEmailPending = true WHERE u.DBUserID = $1;
    IF NOT coalesce($2, false) THEN
        PERFORM dbo.usp_System_ProcessDBSchedule_Immediate(596);
    END IF;
END $$;

-- Silos/DBUser_IsAllPasswordResetEmailPending and _PasswordResetEmailSent: the resets waiting to be e-mailed (to
-- users with an e-mail address).
CREATE FUNCTION dbo.usp_Permissions_GetDBUser_IsAllPasswordResetEmailPending()
RETURNS TABLE (CompositeUserName text, DBUserID integer, DisplayName text, EmailAddress text, IsSQLServer boolean,
               IsWebPasswordResetRequest boolean, IsWebUser boolean, TemporaryPassword text, UserName text, ValidationCode text)
LANGUAGE sql STABLE AS $$
    SELECT u.UserName, u.DBUserID, u.DisplayName, u.EmailAddress, NOT r.IsWebUser, coalesce(u.IsWebPasswordResetRequest, false),
           r.IsWebUser, u.TemporaryPassword, u.UserName, u.ValidationCode
    FROM dbo.DBUser u JOIN dbo.DBUserRole r ON r.UserRoleID = u.UserRoleID
    WHERE u.IsActive AND u.IsAllPasswordResetEmailPending AND u.EmailAddress IS NOT NULL
    ORDER BY u.DBUserID
$$;

CREATE FUNCTION dbo.usp_Permissions_ProcessDBUser_PasswordResetEmailSent(DBUserID integer DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$
    UPDATE dbo.DBUser u SET IsAllPasswordResetEmailPending = false, IsWebPasswordResetRequest = false WHERE u.DBUserID = $1
$$;

-- Silos/DBUser_IsVerifyEmailPending and _VerifyEmailSent: the unverified users with a validation code not yet
-- e-mailed.
ALTER TABLE dbo.DBUser ADD COLUMN IF NOT EXISTS VerifyEmailSentDateTime timestamp;
CREATE FUNCTION dbo.usp_Permissions_GetDBUser_IsVerifyEmailPending()
RETURNS TABLE (CompositeUserName text, DBUserID integer, DisplayName text, EmailAddress text, IsAdminSignUp boolean,
               IsEmailAddressChanged boolean, ValidationCode text)
LANGUAGE sql STABLE AS $$
    SELECT u.UserName, u.DBUserID, u.DisplayName, u.EmailAddress, coalesce(u.IsAdminSignUp, false), coalesce(u.IsEmailAddressChanged, false),
           u.ValidationCode
    FROM dbo.DBUser u
    WHERE u.IsActive AND u.IsNotVerified AND u.ValidationCode IS NOT NULL AND u.VerifyEmailSentDateTime IS NULL AND u.EmailAddress IS NOT NULL
    ORDER BY u.DBUserID
$$;

CREATE FUNCTION dbo.usp_Permissions_ProcessDBUser_VerifyEmailSent(DBUserID integer DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$
    UPDATE dbo.DBUser u SET VerifyEmailSentDateTime = localtimestamp WHERE u.DBUserID = $1
$$;

-- Silos/DBUser_VerifyRequest (Users' Resend Verification Email): the unverified user waits for its mail again, which
-- the security job queued here sends.
CREATE FUNCTION dbo.usp_Permissions_ProcessDBUser_VerifyRequest(DBUserID integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    UPDATE dbo.DBUser u SET VerifyEmailSentDateTime = NULL, ValidationCode = coalesce(u.ValidationCode, md5(random()::text))
    WHERE u.DBUserID = $1 AND u.IsNotVerified;
    IF NOT FOUND THEN RAISE EXCEPTION '*This user has already been verified'; END IF;
    PERFORM dbo.usp_System_ProcessDBSchedule_Immediate(596);
END $$;

-- Silos/DBUser_IsTwoFactorAuthenticatorEmailPending and _TwoFactorAuthenticatorEmailSent.
CREATE FUNCTION dbo.usp_Permissions_GetDBUser_IsTwoFactorAuthenticatorEmailPending()
RETURNS TABLE (CompositeUserName text, DBUserID integer, DisplayName text, EmailAddress text) LANGUAGE sql STABLE AS $$
    SELECT u.UserName, u.DBUserID, u.DisplayName, u.EmailAddress FROM dbo.DBUser u
    WHERE u.IsActive AND u.HasTwoFactor AND u.IsTwoFactorAuthenticatorEmailPending AND u.EmailAddress IS NOT NULL
    ORDER BY u.DBUserID
$$;

CREATE FUNCTION dbo.usp_Permissions_ProcessDBUser_TwoFactorAuthenticatorEmailSent(DBUserID integer DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$
    UPDATE dbo.DBUser u SET IsTwoFactorAuthenticatorEmailPending = false, IsTwoFactorAuthenticatorEmailSent = true WHERE u.DBUserID = $1
$$;

-- Silos/DBUser_Unauthorised: a user whose login reached the database another way is made inactive.
CREATE FUNCTION dbo.usp_Permissions_ProcessDBUser_Unauthorised(DBUserID integer DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$
    UPDATE dbo.DBUser u SET IsUnauthorised = true, IsActive = false WHERE u.DBUserID = $1
$$;
