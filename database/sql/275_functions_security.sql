-- Users (Silos/DBUser, screen DBUser.Editor): adding, editing and deleting a program user, written by
-- hand because a user is also a database login (110_permissions.sql, fn_DBUserLoginName). A new user
-- gets that login with a temporary password, as a password reset gives one (to be changed at the first
-- login) and waits for its email, which the security job (596, queued here) sends from DBUser.TemporaryPassword,
-- as for an admin's password reset; a new user of a role with web access is instead not verified, with a validation
-- code, and that job mails it the verification link (396). A change of Active or User Role queues that job too, which keeps the
-- login's role memberships in step; a web user whose address changes is not verified again, with a new code, and is mailed
-- the link for the new address as Resend Verification Email does (396). Messages starting with '*' are the screen's validation messages.

CREATE FUNCTION dbo.usp_Permissions_SaveDBUser(INOUT DBUserID integer DEFAULT NULL, DisplayName text DEFAULT NULL,
        EmailAddress text DEFAULT NULL, IsActive boolean DEFAULT true, OfficePhone text DEFAULT NULL,
        UserInitials text DEFAULT NULL, UserName text DEFAULT NULL, UserRoleID integer DEFAULT NULL,
        HasTwoFactor boolean DEFAULT false, ClientID integer DEFAULT NULL, DefaultLocationID integer DEFAULT NULL,
        IsAutoCollapseFilterPanel boolean DEFAULT false, IsAutoCollapseLeftMenu boolean DEFAULT false,
        SignatureImage bytea DEFAULT NULL, IsStatementLimitExceededRecipient boolean DEFAULT false,
        IsUseCase4Authorised boolean DEFAULT false)
LANGUAGE plpgsql AS $$
#variable_conflict use_variable
BEGIN
    IF coalesce(trim(UserName), '') = '' THEN RAISE EXCEPTION '*Please enter a Username'; END IF;
    IF coalesce(trim(DisplayName), '') = '' THEN RAISE EXCEPTION '*Please enter a Display Name'; END IF;
    IF NOT EXISTS (SELECT 1 FROM dbo.DBUserRole r WHERE r.UserRoleID = usp_Permissions_SaveDBUser.UserRoleID) THEN
        RAISE EXCEPTION '*Please select a User Role';
    END IF;
    IF EXISTS (SELECT 1 FROM dbo.DBUser u WHERE lower(u.UserName) = lower(trim(usp_Permissions_SaveDBUser.UserName))
               AND u.DBUserID IS DISTINCT FROM usp_Permissions_SaveDBUser.DBUserID) THEN
        RAISE EXCEPTION '*The Username % is already in use', trim(UserName);
    END IF;
    IF DBUserID IS NULL OR DBUserID = 0 THEN
        INSERT INTO dbo.DBUser AS u (UserName, DisplayName, UserInitials, EmailAddress, OfficePhone, UserRoleID, ClientID,
            DefaultLocationID, IsActive, HasTwoFactor, IsAutoCollapseFilterPanel, IsAutoCollapseLeftMenu, SignatureImage,
            IsStatementLimitExceededRecipient, IsUseCase4Authorised)
        VALUES (trim(UserName), DisplayName, UserInitials, EmailAddress, OfficePhone, UserRoleID, ClientID,
            DefaultLocationID, coalesce(IsActive, true), coalesce(HasTwoFactor, false), coalesce(IsAutoCollapseFilterPanel, false),
            coalesce(IsAutoCollapseLeftMenu, false), SignatureImage, coalesce(IsStatementLimitExceededRecipient, false),
            coalesce(IsUseCase4Authorised, false))
        RETURNING u.DBUserID INTO DBUserID;
        PERFORM dbo.fn_SetDBUserPassword(DBUserID, 'Tmp' || substr(md5(random()::text), 1, 9), true);
        UPDATE dbo.DBUser AS u SET IsAllPasswordResetEmailPending = NOT r.IsWebUser, IsNotVerified = r.IsWebUser,
            IsAdminSignUp = r.IsWebUser, ValidationCode = CASE WHEN r.IsWebUser THEN md5(random()::text) END
        FROM dbo.DBUserRole r WHERE r.UserRoleID = u.UserRoleID AND u.DBUserID = usp_Permissions_SaveDBUser.DBUserID;
        PERFORM dbo.usp_System_ProcessDBSchedule_Immediate(596);
    ELSE
        IF EXISTS (SELECT 1 FROM dbo.DBUser u WHERE u.DBUserID = usp_Permissions_SaveDBUser.DBUserID
                   AND lower(u.UserName) <> lower(trim(usp_Permissions_SaveDBUser.UserName))) THEN
            RAISE EXCEPTION '*The Username of a saved user cannot be changed';
        END IF;
        IF EXISTS (SELECT 1 FROM dbo.DBUser u WHERE u.DBUserID = usp_Permissions_SaveDBUser.DBUserID
                   AND (u.IsActive IS DISTINCT FROM coalesce(usp_Permissions_SaveDBUser.IsActive, true)
                        OR u.UserRoleID IS DISTINCT FROM usp_Permissions_SaveDBUser.UserRoleID)) THEN
            PERFORM dbo.usp_System_ProcessDBSchedule_Immediate(596);
        END IF;
        IF EXISTS (SELECT 1 FROM dbo.DBUser u JOIN dbo.DBUserRole r ON r.UserRoleID = usp_Permissions_SaveDBUser.UserRoleID
                   WHERE u.DBUserID = usp_Permissions_SaveDBUser.DBUserID AND r.IsWebUser
                   AND u.EmailAddress IS DISTINCT FROM usp_Permissions_SaveDBUser.EmailAddress) THEN
            UPDATE dbo.DBUser AS u SET IsNotVerified = true, IsEmailAddressChanged = true, ValidationCode = md5(random()::text)
            WHERE u.DBUserID = usp_Permissions_SaveDBUser.DBUserID;
            PERFORM dbo.usp_Permissions_ProcessDBUser_VerifyRequest(DBUserID);
        END IF;
        UPDATE dbo.DBUser AS u SET DisplayName = usp_Permissions_SaveDBUser.DisplayName,
            UserInitials = usp_Permissions_SaveDBUser.UserInitials, EmailAddress = usp_Permissions_SaveDBUser.EmailAddress,
            OfficePhone = usp_Permissions_SaveDBUser.OfficePhone, UserRoleID = usp_Permissions_SaveDBUser.UserRoleID,
            ClientID = usp_Permissions_SaveDBUser.ClientID, DefaultLocationID = usp_Permissions_SaveDBUser.DefaultLocationID,
            IsActive = coalesce(usp_Permissions_SaveDBUser.IsActive, true),
            HasTwoFactor = coalesce(usp_Permissions_SaveDBUser.HasTwoFactor, false),
            IsAutoCollapseFilterPanel = coalesce(usp_Permissions_SaveDBUser.IsAutoCollapseFilterPanel, false),
            IsAutoCollapseLeftMenu = coalesce(usp_Permissions_SaveDBUser.IsAutoCollapseLeftMenu, false),
            SignatureImage = usp_Permissions_SaveDBUser.SignatureImage,
            IsStatementLimitExceededRecipient = coalesce(usp_Permissions_SaveDBUser.IsStatementLimitExceededRecipient, false),
            IsUseCase4Authorised = coalesce(usp_Permissions_SaveDBUser.IsUseCase4Authorised, false)
        WHERE u.DBUserID = usp_Permissions_SaveDBUser.DBUserID;
        IF NOT FOUND THEN RAISE EXCEPTION '*The user % does not exist', DBUserID; END IF;
    END IF;
END $$;

-- A user who has logged in keeps the rows that name it; such a user is made inactive instead.
CREATE FUNCTION dbo.usp_Permissions_DeleteDBUser(DBUserID integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    IF EXISTS (SELECT 1 FROM dbo.DBUser u WHERE u.DBUserID = usp_Permissions_DeleteDBUser.DBUserID AND u.LastLoginDateTime IS NOT NULL) THEN
        RAISE EXCEPTION '*This user has logged in and cannot be deleted; please make it inactive';
    END IF;
    DELETE FROM dbo.DBUser u WHERE u.DBUserID = usp_Permissions_DeleteDBUser.DBUserID;
END $$;
