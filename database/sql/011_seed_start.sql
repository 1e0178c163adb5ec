-- Seed rows for the start: the config row, the version row, the roles, the full-access role's
-- permissions, the first user and the security web service's remote server row.
-- psql variables (database/setup.sh passes them): app_user, app_display_name, security_host, security_port.

-- The one config row AppDBService.OpenConn requires.
INSERT INTO dbo.Config (ConfigID, AppNamespace, AlertEmailAddress, TestEmailAddress, ApplicationColor,
        PasswordMinLength, PasswordMaxLength, PasswordMaxChangesPerDay, PasswordResetRequestExpiryMins,
        VerifyRequestExpiryMins, SessionLogOutHours, SessionLogOutInactivityMins, TimerSleepInactivityMins,
        MaxTimerIntervalMins, TwoFactorExpiryDays, TwoFactorAccessCodeExpiryMins, IsLiveDatabase, IsLiveServer,
        IsUnauthorisedAlertOnly, SecurityWebServiceURL, StockCageDefaultLayerCount, LogoScaleFactor)
VALUES (1, 'GALROREN', 'alerts@localhost', 'test@localhost', '#1F4E79',
        8, 128, 5, 60,
        1440, 12, 60, 5,
        5, 30, 10, false, false,
        true, 'http://' || :'security_host' || ':' || :'security_port' || '/', 4, 1)
ON CONFLICT (ConfigID) DO NOTHING;

-- VersionHelper compares the running assembly's version with this row; the build sets no assembly
-- version (0.0.0.0), so 0.0 build 0 is current.
INSERT INTO dbo.CurrentVersion (CurrentVersionID, MajorVersion, MinorVersion, BuildVersion)
VALUES (1, 0, 0, 0)
ON CONFLICT (CurrentVersionID) DO NOTHING;

-- Roles with the ids of Enums.DBUserRole.
INSERT INTO dbo.DBUserRole (UserRoleID, UserRoleName, AdminName, SQLRoleName, UserRoleTypeID, IsSystem, IsAdmin, IsUserDefined)
VALUES (1, 'Admin', 'Admin', 'db_admin', 1, false, true, false),
       (2, 'System', 'System', 'db_system', 1, true, true, false),
       (3, 'Operative', 'Operative', 'db_operative', 1, false, false, false)
ON CONFLICT (UserRoleID) DO NOTHING;
SELECT setval(pg_get_serial_sequence('dbo.dbuserrole', 'userroleid'), greatest(100, (SELECT max(UserRoleID) FROM dbo.DBUserRole))) AS userroleid_next \gset

-- Admin and System: full access to every security group.
INSERT INTO dbo.DBUserRoleSecurity (UserRoleID, SecurityGroupID, PermissionTypeID)
SELECT r.UserRoleID, g.SecurityGroupID, 1
FROM dbo.DBUserRole r CROSS JOIN dbo.DBSecurityGroup g
WHERE r.UserRoleID IN (1, 2)
ON CONFLICT (UserRoleID, SecurityGroupID) DO NOTHING;

-- The first user (role Admin). setup.sh gives its login role galroren_<name> the password.
INSERT INTO dbo.DBUser (UserName, DisplayName, UserInitials, EmailAddress, UserRoleID)
VALUES (:'app_user', :'app_display_name', upper(left(:'app_user', 2)), :'app_user' || '@localhost', 1)
ON CONFLICT (UserName) DO NOTHING;

INSERT INTO dbo.RemoteServerType (ServerTypeID, ServerTypeName) VALUES (4, 'Security Web Service')
ON CONFLICT (ServerTypeID) DO NOTHING;

-- Remote server 3: the security web service (SecurityHelper.ChangeUserPassword posts passwordchange
-- there). Points at this machine's stand-in (stubs/SecurityWebService); setup.sh keeps host and port current.
INSERT INTO dbo.RemoteServer (RemoteServerID, ServerTypeID, AdminName, DisplayName, ServerName, Port, IsSecure, IsSystem)
VALUES (3, 4, 'SecurityWebService', 'Security Web Service', :'security_host', (:'security_port')::integer, false, true)
ON CONFLICT (RemoteServerID) DO UPDATE SET ServerName = EXCLUDED.ServerName, Port = EXCLUDED.Port;
UPDATE dbo.Config SET SecurityWebServiceURL = 'http://' || :'security_host' || ':' || :'security_port' || '/';

-- MainForm.StartSession reads the config row's AppInstanceID; the database GALROREN_THN is the THN
-- instance (Enums.DBAppInstance.THN = 2).
UPDATE dbo.Config SET AppInstanceID = 2 WHERE AppInstanceID IS NULL;

-- Remote servers 1 MainEmail, 9 ForeignAssetEmail, 10 RepatAssetEmail and 13 ClientInvoiceEmail: the SMTP
-- server EmailHelper sends through (USERNAME is the sender's address; no LOGINPASSWORD, no log-in), and
-- 5 BlobStorage: the blob service BlobStorageHelper stores files in (SERVERNAME the service URL, USERNAME the
-- account, LOGINPASSWORD its key, ROOTFOLDER the container). setup.sh keeps them pointed at --smtp-host/
-- --smtp-port and --blob-url/--blob-account/--blob-key/--blob-container (this machine's aiosmtpd and azurite).
INSERT INTO dbo.RemoteServerType (ServerTypeID, ServerTypeName) VALUES (2, 'Blob'), (3, 'Email')
ON CONFLICT (ServerTypeID) DO NOTHING;
INSERT INTO dbo.RemoteServer (RemoteServerID, ServerTypeID, AdminName, DisplayName, ServerName, Port, IsSecure, UserName, IsSystem)
VALUES (1, 3, 'MainEmail', 'GALROREN', :'smtp_host', (:'smtp_port')::integer, false, 'galroren@localhost', true),
       (9, 3, 'ForeignAssetEmail', 'GALROREN Foreign Assets', :'smtp_host', (:'smtp_port')::integer, false, 'foreignassets@localhost', true),
       (10, 3, 'RepatAssetEmail', 'GALROREN Repatriation', :'smtp_host', (:'smtp_port')::integer, false, 'repatriation@localhost', true),
       (13, 3, 'ClientInvoiceEmail', 'GALROREN Invoicing', :'smtp_host', (:'smtp_port')::integer, false, 'invoicing@localhost', true)
ON CONFLICT (RemoteServerID) DO UPDATE SET ServerName = EXCLUDED.ServerName, Port = EXCLUDED.Port;
INSERT INTO dbo.RemoteServer (RemoteServerID, ServerTypeID, AdminName, DisplayName, ServerName, IsSecure, UserName, LoginPassword, RootFolder, IsSystem)
VALUES (5, 2, 'BlobStorage', 'Blob Storage', :'blob_url', false, :'blob_account', :'blob_key', :'blob_container', true)
ON CONFLICT (RemoteServerID) DO UPDATE SET ServerName = EXCLUDED.ServerName, UserName = EXCLUDED.UserName,
    LoginPassword = EXCLUDED.LoginPassword, RootFolder = EXCLUDED.RootFolder;
