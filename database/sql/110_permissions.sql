-- usp_Permissions_* procedures behind login, the current user, permissions, sessions and two-factor.
-- Same rules as 100_system.sql. A user's database login is the role lower(<AppNamespace>_<UserName>).

-- Helper: the role name of a DBUser (what LoginCredentials.FullUsername becomes in PostgreSQL).
CREATE FUNCTION dbo.fn_DBUserLoginName(DBUserID integer) RETURNS text LANGUAGE sql STABLE AS $$
    SELECT lower(c.AppNamespace || '_' || u.UserName)
    FROM dbo.DBUser u CROSS JOIN (SELECT AppNamespace FROM dbo.Config ORDER BY ConfigID LIMIT 1) c
    WHERE u.DBUserID = $1
$$;

-- Helper: salted SHA-256 of a password, kept beside the role's own password for
-- usp_Permissions_ProcessDBUser_CheckPassword (PostgreSQL does not let SQL test a role's password).
CREATE FUNCTION dbo.fn_PasswordHash(Salt text, UserPassword text) RETURNS text LANGUAGE sql IMMUTABLE AS $$
    SELECT encode(sha256(convert_to($1 || $2, 'UTF8')), 'hex')
$$;

-- Helper: sets a user's password: the login role's password and the DBUser hash. Runs as the owner
-- role (galroren_dbo, CREATEROLE), so a user can change a password without rights on roles; allowed
-- for the user's own login, an Admin role's user, a trusted service (galroren_service) or a superuser.
CREATE FUNCTION dbo.fn_SetDBUserPassword(DBUserID integer, UserPassword text, IsTemporary boolean)
RETURNS void LANGUAGE plpgsql SECURITY DEFINER SET search_path = dbo, public AS $$
DECLARE
    v_login text := dbo.fn_DBUserLoginName($1);
    v_salt text := md5(random()::text || clock_timestamp()::text);
BEGIN
    IF v_login IS NULL THEN
        RAISE EXCEPTION '*The user % does not exist', $1;
    END IF;
    IF NOT (session_user = v_login OR pg_has_role(session_user, 'galroren_service', 'MEMBER')
            OR EXISTS (SELECT 1 FROM dbo.DBUser u JOIN dbo.DBUserRole r ON r.UserRoleID = u.UserRoleID
                       WHERE r.IsAdmin AND dbo.fn_DBUserLoginName(u.DBUserID) = session_user)) THEN
        RAISE EXCEPTION '*You may not change the password of another user';
    END IF;
    IF NOT EXISTS (SELECT 1 FROM pg_roles r WHERE r.rolname = v_login) THEN
        EXECUTE format('CREATE ROLE %I LOGIN IN ROLE galroren_users', v_login);
    END IF;
    EXECUTE format('ALTER ROLE %I PASSWORD %L', v_login, $2);
    UPDATE dbo.DBUser u SET PasswordSalt = v_salt, PasswordHash = dbo.fn_PasswordHash(v_salt, $2),
                            IsTemporaryPassword = $3, TemporaryPassword = CASE WHEN $3 THEN $2 END,
                            PasswordChangedDateTime = localtimestamp
    WHERE u.DBUserID = $1;
END $$;

-- ---------------------------------------------------------------------------------------------------
-- Login
-- ---------------------------------------------------------------------------------------------------

-- Silos/Login: records a login through the program (after the security web service verified it).
-- DBUserID defaults to the calling role's user and comes back as the output.
CREATE FUNCTION dbo.usp_Permissions_ProcessLogin(INOUT DBUserID integer DEFAULT NULL, ProcessID integer DEFAULT NULL,
        DeviceName text DEFAULT NULL, IsTrustDevice boolean DEFAULT false, TwoFactorTypeID integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
DECLARE
    v_user dbo.DBUser;
BEGIN
    SELECT * INTO v_user FROM dbo.DBUser u
    WHERE u.DBUserID = coalesce(usp_Permissions_ProcessLogin.DBUserID, dbo.fn_CurrentDBUserID());
    IF NOT FOUND THEN
        RAISE EXCEPTION '*The user could not be found';
    END IF;
    IF NOT v_user.IsActive OR v_user.IsUnauthorised THEN
        RAISE EXCEPTION '*Your account is inactive, please contact your administrator';
    END IF;
    INSERT INTO dbo.LoginSession (DBUserID, SessionID, ProcessID, DeviceName, TwoFactorTypeID)
    VALUES (v_user.DBUserID, pg_backend_pid(), usp_Permissions_ProcessLogin.ProcessID,
            usp_Permissions_ProcessLogin.DeviceName, usp_Permissions_ProcessLogin.TwoFactorTypeID);
    IF coalesce(usp_Permissions_ProcessLogin.IsTrustDevice, false) AND usp_Permissions_ProcessLogin.DeviceName IS NOT NULL THEN
        INSERT INTO dbo.TwoFactorDevice AS d (DBUserID, DeviceName, SessionID)
        VALUES (v_user.DBUserID, usp_Permissions_ProcessLogin.DeviceName, pg_backend_pid())
        ON CONFLICT ON CONSTRAINT twofactordevice_dbuserid_devicename_key DO NOTHING;
    END IF;
    UPDATE dbo.DBUser u SET LastLoginDateTime = localtimestamp, ForcedLogOutDateTime = NULL
    WHERE u.DBUserID = v_user.DBUserID;
    usp_Permissions_ProcessLogin.DBUserID := v_user.DBUserID;
END $$;

CREATE TYPE dbo.DBUser_ByUserName_row AS (CompositeUserName text, DBUserID integer, DisplayName text, EmailAddress text,
    IsAutoCollapseFilterPanel boolean, IsAutoCollapseLeftMenu boolean, IsSystem boolean, IsTemporaryPassword boolean,
    UserName text, UserRoleID integer, UserRoleName text, IsWebUser boolean, IsWindowsUser boolean, SessionText text,
    IsValid boolean, IsAdminSignup boolean, ClientName text, ClientID integer, HasChangeLog boolean,
    HasTwoFactor boolean, IsWebServiceUser boolean, IsEmailAddressChanged boolean, IsNotVerified boolean,
    DefaultTwoFactorTypeID integer, IsTwoFactorAuthenticatorEmailSent boolean, MaskedEmailAddress text,
    IsSQLServer boolean);

-- Silos/DBUser_ByUserName: the user a login name belongs to (the name typed at login, or the full
-- login name <AppNamespace>_<UserName>).
CREATE FUNCTION dbo.usp_Permissions_GetDBUser_ByUserName(CompositeUserName text DEFAULT NULL)
RETURNS SETOF dbo.DBUser_ByUserName_row LANGUAGE sql STABLE AS $$
    SELECT u.UserName, u.DBUserID, u.DisplayName, u.EmailAddress, u.IsAutoCollapseFilterPanel,
           u.IsAutoCollapseLeftMenu, r.IsSystem, u.IsTemporaryPassword, u.UserName, u.UserRoleID, r.UserRoleName,
           r.IsWebUser, r.IsWindowsUser,
           'Logged in as ' || u.DisplayName || ' (' || r.UserRoleName || ')',
           u.IsActive AND NOT u.IsUnauthorised AND NOT u.IsNotVerified, false, NULL::text, u.ClientID,
           u.HasChangeLog, u.HasTwoFactor, r.IsWebServiceUser, false, u.IsNotVerified, u.DefaultTwoFactorTypeID,
           u.IsTwoFactorAuthenticatorEmailSent,
           regexp_replace(u.EmailAddress, '^(.).*(@.*)$', '\1***\2'),
           NOT r.IsWebUser
    FROM dbo.DBUser u JOIN dbo.DBUserRole r ON r.UserRoleID = u.UserRoleID
    WHERE lower(u.UserName) = lower($1) OR dbo.fn_DBUserLoginName(u.DBUserID) = lower($1)
$$;

CREATE TYPE dbo.DBUser_row AS (DBUserID integer, DisplayName text, EmailAddress text, IsActive boolean,
    OfficePhone text, TemporaryPassword text, UserInitials text, UserName text, UserRoleID integer,
    IsAutoCollapseFilterPanel boolean, IsAutoCollapseLeftMenu boolean, DefaultLocationID integer, IsWebUser boolean,
    CompositeUserName text, ClientID integer, IsWindowsUser boolean, HasChangeLog boolean, TwoFactorSecretKey text,
    HasTwoFactor boolean, SignatureImage bytea, IsSingleSignOn boolean, IsStatementLimitExceededRecipient boolean,
    TwoFactorAccessCode text, IsUseCase4Authorised boolean);

-- Silos/DBUser.Get: one user (or all).
CREATE FUNCTION dbo.usp_Permissions_GetDBUser(DBUserID integer DEFAULT NULL)
RETURNS SETOF dbo.DBUser_row LANGUAGE sql STABLE AS $$
    SELECT u.DBUserID, u.DisplayName, u.EmailAddress, u.IsActive, u.OfficePhone, u.TemporaryPassword, u.UserInitials,
           u.UserName, u.UserRoleID, u.IsAutoCollapseFilterPanel, u.IsAutoCollapseLeftMenu, u.DefaultLocationID,
           r.IsWebUser, u.UserName, u.ClientID, r.IsWindowsUser, u.HasChangeLog, u.TwoFactorSecretKey,
           u.HasTwoFactor, u.SignatureImage, u.IsSingleSignOn, u.IsStatementLimitExceededRecipient,
           u.TwoFactorAccessCode, u.IsUseCase4Authorised
    FROM dbo.DBUser u JOIN dbo.DBUserRole r ON r.UserRoleID = u.UserRoleID
    WHERE $1 IS NULL OR u.DBUserID = $1
    ORDER BY u.DisplayName
$$;

CREATE TYPE dbo.DBUser_DALSecurity_row AS (CompositeUserName text, DBUserID integer, HasChangeLog boolean, UserRoleID integer);

CREATE FUNCTION dbo.usp_Permissions_GetDBUser_DALSecurity(DBUserID integer DEFAULT NULL)
RETURNS SETOF dbo.DBUser_DALSecurity_row LANGUAGE sql STABLE AS $$
    SELECT u.UserName, u.DBUserID, u.HasChangeLog, u.UserRoleID FROM dbo.DBUser u
    WHERE u.DBUserID = $1 AND u.IsActive
$$;

CREATE TYPE dbo.DBUser_Options_row AS (DBUserID integer, IsAutoCollapseFilterPanel boolean, IsAutoCollapseLeftMenu boolean,
    HasChangeLog boolean, DefaultLocationID integer);

-- Silos/DBUser_Options: the user's own screen options.
CREATE FUNCTION dbo.usp_Permissions_GetDBUser_Options(DBUserID integer DEFAULT NULL)
RETURNS SETOF dbo.DBUser_Options_row LANGUAGE sql STABLE AS $$
    SELECT u.DBUserID, u.IsAutoCollapseFilterPanel, u.IsAutoCollapseLeftMenu, u.HasChangeLog, u.DefaultLocationID
    FROM dbo.DBUser u WHERE u.DBUserID = coalesce($1, dbo.fn_CurrentDBUserID())
$$;

CREATE FUNCTION dbo.usp_Permissions_SaveDBUser_Options(INOUT DBUserID integer DEFAULT NULL,
        IsAutoCollapseFilterPanel boolean DEFAULT false, IsAutoCollapseLeftMenu boolean DEFAULT false,
        DefaultLocationID integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
    UPDATE dbo.DBUser u
    SET IsAutoCollapseFilterPanel = coalesce(usp_Permissions_SaveDBUser_Options.IsAutoCollapseFilterPanel, false),
        IsAutoCollapseLeftMenu = coalesce(usp_Permissions_SaveDBUser_Options.IsAutoCollapseLeftMenu, false),
        DefaultLocationID = usp_Permissions_SaveDBUser_Options.DefaultLocationID
    WHERE u.DBUserID = coalesce(usp_Permissions_SaveDBUser_Options.DBUserID, dbo.fn_CurrentDBUserID())
    RETURNING u.DBUserID INTO usp_Permissions_SaveDBUser_Options.DBUserID;
    IF NOT FOUND THEN
        RAISE EXCEPTION '*The user could not be found';
    END IF;
END $$;

-- Silos/DBUser_CheckPassword: fails unless UserPassword is the user's current password.
CREATE FUNCTION dbo.usp_Permissions_ProcessDBUser_CheckPassword(INOUT DBUserID integer DEFAULT NULL,
        UserPassword text DEFAULT NULL, WebUID integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
    usp_Permissions_ProcessDBUser_CheckPassword.DBUserID :=
        coalesce(usp_Permissions_ProcessDBUser_CheckPassword.DBUserID, dbo.fn_CurrentDBUserID());
    IF NOT EXISTS (SELECT 1 FROM dbo.DBUser u
                   WHERE u.DBUserID = usp_Permissions_ProcessDBUser_CheckPassword.DBUserID
                     AND u.PasswordHash = dbo.fn_PasswordHash(u.PasswordSalt, usp_Permissions_ProcessDBUser_CheckPassword.UserPassword)) THEN
        RAISE EXCEPTION '*The password is incorrect';
    END IF;
END $$;

-- Silos/DBUserPassword: sets a user's new password (the login role's password too).
CREATE FUNCTION dbo.usp_Permissions_SaveDBUserPassword(INOUT DBUserID integer DEFAULT NULL,
        UserPassword text DEFAULT NULL, WebUID integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
DECLARE
    v_min integer; v_max integer;
BEGIN
    usp_Permissions_SaveDBUserPassword.DBUserID := coalesce(usp_Permissions_SaveDBUserPassword.DBUserID, dbo.fn_CurrentDBUserID());
    SELECT c.PasswordMinLength, c.PasswordMaxLength INTO v_min, v_max FROM dbo.Config c ORDER BY c.ConfigID LIMIT 1;
    IF coalesce(length(usp_Permissions_SaveDBUserPassword.UserPassword), 0) < coalesce(v_min, 1) THEN
        RAISE EXCEPTION '*The password must be at least % characters long', coalesce(v_min, 1);
    END IF;
    IF v_max IS NOT NULL AND length(usp_Permissions_SaveDBUserPassword.UserPassword) > v_max THEN
        RAISE EXCEPTION '*The password must be at most % characters long', v_max;
    END IF;
    PERFORM dbo.fn_SetDBUserPassword(usp_Permissions_SaveDBUserPassword.DBUserID, usp_Permissions_SaveDBUserPassword.UserPassword, false);
END $$;

-- Silos/DBUser_PasswordResetRequest: gives the user a new temporary password (to be changed at the
-- next login); the password reset email takes it from DBUser.TemporaryPassword.
CREATE FUNCTION dbo.usp_Permissions_ProcessDBUser_PasswordResetRequest(DBUserID integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    PERFORM dbo.fn_SetDBUserPassword(usp_Permissions_ProcessDBUser_PasswordResetRequest.DBUserID,
                                     'Tmp' || substr(md5(random()::text), 1, 9), true);
END $$;

-- ---------------------------------------------------------------------------------------------------
-- Sessions and forced log-out
-- ---------------------------------------------------------------------------------------------------

CREATE TYPE dbo.LoginSession_row AS (AddedDateTime timestamp, DBUserID integer, ProcessID integer, SessionID integer);

-- Silos/LoginSession: the user's logins through the program whose database session is still open.
CREATE FUNCTION dbo.usp_Permissions_GetLoginSession(DBUserID integer DEFAULT NULL)
RETURNS SETOF dbo.LoginSession_row LANGUAGE sql STABLE AS $$
    SELECT s.AddedDateTime, s.DBUserID, s.ProcessID, s.SessionID
    FROM dbo.LoginSession s
    WHERE ($1 IS NULL OR s.DBUserID = $1)
      AND EXISTS (SELECT 1 FROM pg_stat_activity a WHERE a.pid = s.SessionID)
    ORDER BY s.AddedDateTime DESC
$$;

CREATE TYPE dbo.UnauthorisedSession_row AS (AppName text, DBUserID integer, DisplayName text, EmailAddress text,
    LoginName text, MachineName text, UserName text, LoginDateTime timestamp, ProcessID integer, SQLSessionID smallint);

-- Silos/UnauthorisedSession: open database sessions of a user's login role by a user who has never
-- logged in through the program (no LoginSession row), i.e. the database reached another way.
CREATE FUNCTION dbo.usp_Permissions_GetUnauthorisedSession()
RETURNS SETOF dbo.UnauthorisedSession_row LANGUAGE sql STABLE AS $$
    SELECT a.application_name::text, u.DBUserID, u.DisplayName, u.EmailAddress, a.usename::text,
           coalesce(a.client_hostname, host(a.client_addr), 'local'), u.UserName,
           a.backend_start::timestamp, a.pid, (a.pid % 32768)::smallint
    FROM pg_stat_activity a
    JOIN dbo.DBUser u ON dbo.fn_DBUserLoginName(u.DBUserID) = a.usename
    WHERE a.datname = current_database()
      AND NOT EXISTS (SELECT 1 FROM dbo.LoginSession s WHERE s.DBUserID = u.DBUserID)
    ORDER BY u.DBUserID, a.backend_start
$$;

CREATE TYPE dbo.DBUser_ForcedLogOut_row AS (DBUserID integer, ForcedLogOutDateTime timestamp,
    IsDeploymentInProgress boolean, LogOutNotes text);

-- Silos/DBUser_ForcedLogOut: whether the user has been asked to log out (or a deployment is running).
CREATE FUNCTION dbo.usp_Permissions_GetDBUser_ForcedLogOut(DBUserID integer DEFAULT NULL)
RETURNS SETOF dbo.DBUser_ForcedLogOut_row LANGUAGE sql STABLE AS $$
    SELECT u.DBUserID, u.ForcedLogOutDateTime,
           coalesce((SELECT c.IsDeploymentInProgress FROM dbo.Config c ORDER BY c.ConfigID LIMIT 1), false),
           u.LogOutNotes
    FROM dbo.DBUser u WHERE u.DBUserID = coalesce($1, dbo.fn_CurrentDBUserID())
$$;

-- Silos/DBUser_ForcedLogOutDateTime: asks one user, every user of a role, or (neither given) every
-- other user to log out.
CREATE FUNCTION dbo.usp_Permissions_ProcessDBUser_ForcedLogOutDateTime(DBUserID integer DEFAULT NULL,
        LogOutNotes text DEFAULT NULL, UserRoleID integer DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$
    UPDATE dbo.DBUser u SET ForcedLogOutDateTime = localtimestamp, LogOutNotes = $2
    WHERE ($1 IS NULL OR u.DBUserID = $1)
      AND ($3 IS NULL OR u.UserRoleID = $3)
      AND ($1 IS NOT NULL OR $3 IS NOT NULL OR u.DBUserID IS DISTINCT FROM dbo.fn_CurrentDBUserID())
$$;

-- ---------------------------------------------------------------------------------------------------
-- Permissions
-- ---------------------------------------------------------------------------------------------------

CREATE TYPE dbo.Permissions_row AS (DBUserID integer, PermissionTypeID integer, PermissionTypeName text,
    SecurityGroupID integer, SecurityGroupName text, SQLRoleName text, UserName text, UserRoleAdminName text,
    UserRoleID integer, UserRoleName text, IsNotAccessDenied boolean);

-- Silos/Permissions: the calling user's permission per security group (SecurityContext reads
-- SecurityGroupName and PermissionTypeID; a group without a row is denied). UserRoleID defaults to the
-- user's role. A role with full access to a Universal Full Access group has full access to every group.
CREATE FUNCTION dbo.usp_Permissions_GetPermissions(UserRoleID integer DEFAULT NULL)
RETURNS SETOF dbo.Permissions_row LANGUAGE sql STABLE AS $$
    WITH me AS (
        SELECT u.DBUserID, u.UserName, coalesce($1, u.UserRoleID) AS UserRoleID
        FROM (SELECT NULL::integer AS x) one
        LEFT JOIN dbo.DBUser u ON u.DBUserID = dbo.fn_CurrentDBUserID()
    ), role AS (
        SELECT r.*, me.DBUserID, me.UserName,
               EXISTS (SELECT 1 FROM dbo.DBUserRoleSecurity rs JOIN dbo.DBSecurityGroup g ON g.SecurityGroupID = rs.SecurityGroupID
                       WHERE rs.UserRoleID = r.UserRoleID AND g.IsUniversalFullAccess AND rs.PermissionTypeID = 1) AS IsUniversal
        FROM me JOIN dbo.DBUserRole r ON r.UserRoleID = me.UserRoleID
    )
    SELECT role.DBUserID, p.PermissionTypeID, p.PermissionTypeName, g.SecurityGroupID, g.SecurityGroupName,
           role.SQLRoleName, role.UserName, role.AdminName, role.UserRoleID, role.UserRoleName, p.PermissionTypeID <> 3
    FROM role
    JOIN dbo.DBSecurityGroup g ON true
    LEFT JOIN dbo.DBUserRoleSecurity rs ON rs.UserRoleID = role.UserRoleID AND rs.SecurityGroupID = g.SecurityGroupID
    JOIN dbo.DBPermissionType p ON p.PermissionTypeID = CASE WHEN role.IsUniversal THEN 1 ELSE rs.PermissionTypeID END
    ORDER BY g.SecurityGroupName
$$;

-- Silos/DBUserPermission: one user's permission per security group, by user name (default the calling
-- user), as MainForm.StartSession gives SecurityContext. Same rules as usp_Permissions_GetPermissions.
CREATE TYPE dbo.DBUserPermission_row AS (DBUserID integer, IsFullAccess boolean, IsNotAccessDenied boolean,
    PermissionTypeAdminName text, PermissionTypeID integer, PermissionTypeName text, ProcName text,
    SecurityGroupAdminName text, SecurityGroupID integer, SecurityGroupName text, SQLRoleName text, UserName text,
    UserRoleID integer, UserRoleName text);

CREATE FUNCTION dbo.usp_Permissions_GetDBUserPermission(UserName text DEFAULT NULL)
RETURNS SETOF dbo.DBUserPermission_row LANGUAGE sql STABLE AS $$
    WITH role AS (
        SELECT r.*, u.DBUserID, u.UserName AS DBUserName,
               EXISTS (SELECT 1 FROM dbo.DBUserRoleSecurity rs JOIN dbo.DBSecurityGroup g ON g.SecurityGroupID = rs.SecurityGroupID
                       WHERE rs.UserRoleID = r.UserRoleID AND g.IsUniversalFullAccess AND rs.PermissionTypeID = 1) AS IsUniversal
        FROM dbo.DBUser u JOIN dbo.DBUserRole r ON r.UserRoleID = u.UserRoleID
        WHERE CASE WHEN $1 IS NULL THEN u.DBUserID = dbo.fn_CurrentDBUserID() ELSE lower(u.UserName) = lower($1) END
    )
    SELECT role.DBUserID, p.PermissionTypeID = 1, p.PermissionTypeID <> 3, p.AdminName, p.PermissionTypeID,
           p.PermissionTypeName, NULL::text, g.AdminName, g.SecurityGroupID, g.SecurityGroupName, role.SQLRoleName,
           role.DBUserName, role.UserRoleID, role.UserRoleName
    FROM role
    JOIN dbo.DBSecurityGroup g ON true
    LEFT JOIN dbo.DBUserRoleSecurity rs ON rs.UserRoleID = role.UserRoleID AND rs.SecurityGroupID = g.SecurityGroupID
    JOIN dbo.DBPermissionType p ON p.PermissionTypeID = CASE WHEN role.IsUniversal THEN 1 ELSE rs.PermissionTypeID END
    ORDER BY g.SecurityGroupName
$$;

CREATE TYPE dbo.PermissionType_row AS (AdminName text, IsAccessDenied boolean, IsFullAccess boolean,
    IsNotAccessDenied boolean, IsNotReadOnly boolean, IsReadOnly boolean, PermissionTypeID integer, PermissionTypeName text);

CREATE FUNCTION dbo.usp_Permissions_GetPermissionType(IsNotReadOnly boolean DEFAULT false, PermissionTypeID integer DEFAULT NULL)
RETURNS SETOF dbo.PermissionType_row LANGUAGE sql STABLE AS $$
    SELECT p.AdminName, p.PermissionTypeID = 3, p.PermissionTypeID = 1, p.PermissionTypeID <> 3, p.PermissionTypeID <> 2,
           p.PermissionTypeID = 2, p.PermissionTypeID, p.PermissionTypeName
    FROM dbo.DBPermissionType p
    WHERE (NOT coalesce($1, false) OR p.PermissionTypeID <> 2) AND ($2 IS NULL OR p.PermissionTypeID = $2)
    ORDER BY p.PermissionTypeID
$$;

CREATE FUNCTION dbo.usp_Permissions_GetDBMenuSection()
RETURNS TABLE (MenuSectionID integer, MenuSectionName text, SortOrder integer) LANGUAGE sql STABLE AS $$
    SELECT m.MenuSectionID, m.MenuSectionName, m.SortOrder FROM dbo.DBMenuSection m ORDER BY m.SortOrder
$$;

CREATE TYPE dbo.DBSecurityGroup_row AS (AdminName text, IsSystem boolean, IsUniversalFullAccess boolean,
    SecurityGroupID integer, SecurityGroupName text, IsUserConfigurable boolean, AppInstanceID integer);

CREATE FUNCTION dbo.usp_Permissions_GetDBSecurityGroup(IsUserConfigurable boolean DEFAULT false)
RETURNS SETOF dbo.DBSecurityGroup_row LANGUAGE sql STABLE AS $$
    SELECT g.AdminName, g.IsSystem, g.IsUniversalFullAccess, g.SecurityGroupID, g.SecurityGroupName,
           g.IsUserConfigurable, g.AppInstanceID
    FROM dbo.DBSecurityGroup g
    WHERE NOT coalesce($1, false) OR g.IsUserConfigurable
    ORDER BY g.SecurityGroupName
$$;

CREATE TYPE dbo.DBUserRole_row AS (AdminName text, IsAdmin boolean, IsNotSystem boolean, IsSystem boolean,
    IsUserDefined boolean, SQLRoleName text, UserRoleID integer, UserRoleName text, IsOperative boolean,
    IsAutoCollapseFilterPanel boolean, IsAutoCollapseLeftMenu boolean, IsWebUser boolean, IsWindowsUser boolean,
    IsWebServiceUser boolean, IsInternal boolean, IsUserRoleEditable boolean, UserRoleTypeID integer,
    UserRoleTypeName text, IsClientInternal boolean, IsNotAdmin boolean, IsAllAdminPasswordReset boolean,
    IsSuperUserOrSystem boolean);

CREATE FUNCTION dbo.usp_Permissions_GetDBUserRole(IsNotSystem boolean DEFAULT false, UserRoleID integer DEFAULT NULL,
        IsNotAdmin boolean DEFAULT false)
RETURNS SETOF dbo.DBUserRole_row LANGUAGE sql STABLE AS $$
    SELECT r.AdminName, r.IsAdmin, NOT r.IsSystem, r.IsSystem, r.IsUserDefined, r.SQLRoleName, r.UserRoleID,
           r.UserRoleName, r.IsOperative, r.IsAutoCollapseFilterPanel, r.IsAutoCollapseLeftMenu, r.IsWebUser,
           r.IsWindowsUser, r.IsWebServiceUser, r.UserRoleTypeID = 1, r.IsUserDefined AND NOT r.IsSystem,
           r.UserRoleTypeID, t.UserRoleTypeName, r.UserRoleTypeID = 2, NOT r.IsAdmin, r.IsAdmin,
           r.IsSystem OR r.AdminName = 'SuperUser'
    FROM dbo.DBUserRole r JOIN dbo.DBUserRoleType t ON t.UserRoleTypeID = r.UserRoleTypeID
    WHERE (NOT coalesce($1, false) OR NOT r.IsSystem)
      AND ($2 IS NULL OR r.UserRoleID = $2)
      AND (NOT coalesce($3, false) OR NOT r.IsAdmin)
    ORDER BY r.UserRoleName
$$;

-- Silos/DBUserRole.Save: adds or renames a role; a new role starts with Access Denied to every security group
-- (a row each, for Role Permissions to change).
CREATE FUNCTION dbo.usp_Permissions_SaveDBUserRole(INOUT UserRoleID integer DEFAULT NULL, UserRoleName text DEFAULT NULL,
        IsWebUser boolean DEFAULT false, IsWebServiceUser boolean DEFAULT false, IsWindowsUser boolean DEFAULT false,
        UserRoleTypeID integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
    IF coalesce(trim(usp_Permissions_SaveDBUserRole.UserRoleName), '') = '' THEN
        RAISE EXCEPTION '*Please enter a User Role Name';
    END IF;
    IF EXISTS (SELECT 1 FROM dbo.DBUserRole r WHERE lower(r.UserRoleName) = lower(trim(usp_Permissions_SaveDBUserRole.UserRoleName))
               AND r.UserRoleID IS DISTINCT FROM usp_Permissions_SaveDBUserRole.UserRoleID) THEN
        RAISE EXCEPTION '*The User Role Name ''%'' is already in use', trim(usp_Permissions_SaveDBUserRole.UserRoleName);
    END IF;
    IF usp_Permissions_SaveDBUserRole.UserRoleID IS NULL THEN
        INSERT INTO dbo.DBUserRole AS r (UserRoleName, AdminName, SQLRoleName, UserRoleTypeID, IsWebUser, IsWebServiceUser, IsWindowsUser)
        VALUES (trim(usp_Permissions_SaveDBUserRole.UserRoleName),
                regexp_replace(initcap(trim(usp_Permissions_SaveDBUserRole.UserRoleName)), '[^A-Za-z0-9]', '', 'g'),
                'db_' || regexp_replace(lower(trim(usp_Permissions_SaveDBUserRole.UserRoleName)), '[^a-z0-9]', '', 'g'),
                coalesce(usp_Permissions_SaveDBUserRole.UserRoleTypeID, 1),
                coalesce(usp_Permissions_SaveDBUserRole.IsWebUser, false),
                coalesce(usp_Permissions_SaveDBUserRole.IsWebServiceUser, false),
                coalesce(usp_Permissions_SaveDBUserRole.IsWindowsUser, false))
        RETURNING r.UserRoleID INTO usp_Permissions_SaveDBUserRole.UserRoleID;
        INSERT INTO dbo.DBUserRoleSecurity (UserRoleID, SecurityGroupID, PermissionTypeID)
        SELECT usp_Permissions_SaveDBUserRole.UserRoleID, g.SecurityGroupID, 3 FROM dbo.DBSecurityGroup g;
    ELSE
        UPDATE dbo.DBUserRole r SET UserRoleName = trim(usp_Permissions_SaveDBUserRole.UserRoleName),
                                    UserRoleTypeID = coalesce(usp_Permissions_SaveDBUserRole.UserRoleTypeID, r.UserRoleTypeID),
                                    IsWebUser = coalesce(usp_Permissions_SaveDBUserRole.IsWebUser, false),
                                    IsWebServiceUser = coalesce(usp_Permissions_SaveDBUserRole.IsWebServiceUser, false),
                                    IsWindowsUser = coalesce(usp_Permissions_SaveDBUserRole.IsWindowsUser, false)
        WHERE r.UserRoleID = usp_Permissions_SaveDBUserRole.UserRoleID AND NOT r.IsSystem;
        IF NOT FOUND THEN
            RAISE EXCEPTION '*This User Role cannot be changed';
        END IF;
    END IF;
END $$;

CREATE FUNCTION dbo.usp_Permissions_DeleteDBUserRole(UserRoleID integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    IF EXISTS (SELECT 1 FROM dbo.DBUser u WHERE u.UserRoleID = usp_Permissions_DeleteDBUserRole.UserRoleID) THEN
        RAISE EXCEPTION '*This User Role cannot be deleted because it has users';
    END IF;
    DELETE FROM dbo.DBUserRole r WHERE r.UserRoleID = usp_Permissions_DeleteDBUserRole.UserRoleID AND NOT r.IsSystem AND r.IsUserDefined;
    IF NOT FOUND THEN
        RAISE EXCEPTION '*This User Role cannot be deleted';
    END IF;
END $$;

CREATE TYPE dbo.DBUserRoleSecurity_row AS (UserRoleSecurityID integer, UserRoleID integer, UserRoleName text,
    SecurityGroupID integer, SecurityGroupName text, PermissionTypeID integer, PermissionTypeName text);

-- Silos/DBUserRoleSecurity: one role-and-group permission (or all).
CREATE FUNCTION dbo.usp_Permissions_GetDBUserRoleSecurity(UserRoleSecurityID integer DEFAULT NULL)
RETURNS SETOF dbo.DBUserRoleSecurity_row LANGUAGE sql STABLE AS $$
    SELECT rs.UserRoleSecurityID, r.UserRoleID, r.UserRoleName, g.SecurityGroupID, g.SecurityGroupName,
           p.PermissionTypeID, p.PermissionTypeName
    FROM dbo.DBUserRoleSecurity rs
    JOIN dbo.DBUserRole r ON r.UserRoleID = rs.UserRoleID
    JOIN dbo.DBSecurityGroup g ON g.SecurityGroupID = rs.SecurityGroupID
    JOIN dbo.DBPermissionType p ON p.PermissionTypeID = rs.PermissionTypeID
    WHERE $1 IS NULL OR rs.UserRoleSecurityID = $1
    ORDER BY r.UserRoleName, g.SecurityGroupName
$$;

CREATE FUNCTION dbo.usp_Permissions_SaveDBUserRoleSecurity(PermissionTypeID integer DEFAULT NULL,
        INOUT UserRoleSecurityID integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
    IF NOT EXISTS (SELECT 1 FROM dbo.DBPermissionType p WHERE p.PermissionTypeID = usp_Permissions_SaveDBUserRoleSecurity.PermissionTypeID) THEN
        RAISE EXCEPTION '*Please select a Permission Type';
    END IF;
    UPDATE dbo.DBUserRoleSecurity rs SET PermissionTypeID = usp_Permissions_SaveDBUserRoleSecurity.PermissionTypeID
    WHERE rs.UserRoleSecurityID = usp_Permissions_SaveDBUserRoleSecurity.UserRoleSecurityID;
    IF NOT FOUND THEN
        RAISE EXCEPTION '*The role permission % does not exist', usp_Permissions_SaveDBUserRoleSecurity.UserRoleSecurityID;
    END IF;
END $$;

-- ---------------------------------------------------------------------------------------------------
-- Two-factor
-- ---------------------------------------------------------------------------------------------------

CREATE FUNCTION dbo.usp_Permissions_GetTwoFactorType()
RETURNS TABLE (TwoFactorTypeID integer, TwoFactorTypeName text) LANGUAGE sql STABLE AS $$
    SELECT t.TwoFactorTypeID, t.TwoFactorTypeName FROM dbo.TwoFactorType t ORDER BY t.TwoFactorTypeID
$$;

CREATE TYPE dbo.TwoFactorDevice_row AS (DBUserID integer, DeviceName text, SessionID integer);

-- Silos/TwoFactorDevice: the devices the user trusts (no second step from those).
CREATE FUNCTION dbo.usp_Permissions_GetTwoFactorDevice(DBUserID integer DEFAULT NULL, DeviceName text DEFAULT NULL)
RETURNS SETOF dbo.TwoFactorDevice_row LANGUAGE sql STABLE AS $$
    SELECT d.DBUserID, d.DeviceName, d.SessionID FROM dbo.TwoFactorDevice d
    WHERE ($1 IS NULL OR d.DBUserID = $1) AND ($2 IS NULL OR d.DeviceName = $2)
    ORDER BY d.AddedDateTime DESC
$$;

-- Silos/DBUser_TwoFactorAccessCodeRequest: a new six-digit access code for the email step, valid for
-- Config.TwoFactorAccessCodeExpiryMins.
CREATE FUNCTION dbo.usp_Permissions_ProcessDBUser_TwoFactorAccessCodeRequest(DBUserID integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    UPDATE dbo.DBUser u SET TwoFactorAccessCode = lpad(floor(random() * 1000000)::integer::text, 6, '0'),
                            TwoFactorAccessCodeDateTime = localtimestamp
    WHERE u.DBUserID = usp_Permissions_ProcessDBUser_TwoFactorAccessCodeRequest.DBUserID AND u.IsActive;
    IF NOT FOUND THEN
        RAISE EXCEPTION '*The user could not be found';
    END IF;
END $$;

-- Silos/DBUser_TwoFactorAccessCode: fails unless the code is the user's current, unexpired one; a
-- code is used once.
CREATE FUNCTION dbo.usp_Permissions_ProcessDBUser_TwoFactorAccessCode(INOUT DBUserID integer DEFAULT NULL,
        TwoFactorAccessCode text DEFAULT NULL, WebUID integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
DECLARE
    v_mins integer;
BEGIN
    SELECT c.TwoFactorAccessCodeExpiryMins INTO v_mins FROM dbo.Config c ORDER BY c.ConfigID LIMIT 1;
    UPDATE dbo.DBUser u SET TwoFactorAccessCode = NULL, TwoFactorAccessCodeDateTime = NULL
    WHERE u.DBUserID = usp_Permissions_ProcessDBUser_TwoFactorAccessCode.DBUserID
      AND u.TwoFactorAccessCode = replace(usp_Permissions_ProcessDBUser_TwoFactorAccessCode.TwoFactorAccessCode, ' ', '')
      AND u.TwoFactorAccessCodeDateTime >= localtimestamp - make_interval(mins => coalesce(v_mins, 10));
    IF NOT FOUND THEN
        RAISE EXCEPTION '*The Access Code is incorrect or has expired';
    END IF;
END $$;

-- Silos/DBUser_TwoFactorAuthenticatorRequest: gives the user an authenticator secret (if none) and
-- queues the authenticator set-up email (SecurityHelper.ProcessTwoFactorSetupEmails) and the security job (596) that sends it.
CREATE FUNCTION dbo.usp_Permissions_ProcessDBUser_TwoFactorAuthenticatorRequest(DBUserID integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    UPDATE dbo.DBUser u
    SET TwoFactorSecretKey = coalesce(u.TwoFactorSecretKey, upper(substr(md5(random()::text || u.DBUserID), 1, 20))),
        IsTwoFactorAuthenticatorEmailPending = true, IsTwoFactorAuthenticatorEmailSent = false
    WHERE u.DBUserID = usp_Permissions_ProcessDBUser_TwoFactorAuthenticatorRequest.DBUserID AND u.IsActive;
    IF NOT FOUND THEN
        RAISE EXCEPTION '*The user could not be found';
    END IF;
    PERFORM dbo.usp_System_ProcessDBSchedule_Immediate(596);
END $$;
