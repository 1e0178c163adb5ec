-- GALROREN database: schema and tables for the program's start (login, security, configuration, logs).
-- PostgreSQL, reached by the program through the SQL Server stand-in (stubs/SqlServer, see its
-- CONVENTIONS.md): every object lives in schema dbo, names are written unquoted (folded to lower case),
-- one function per stored procedure under the procedure's own name (sql/100_*.sql).
-- Run by database/setup.sh as the owner role galroren_dbo; safe to run again (IF NOT EXISTS).

CREATE SCHEMA IF NOT EXISTS dbo;

-- ---------------------------------------------------------------------------------------------------
-- System
-- ---------------------------------------------------------------------------------------------------

-- Per-procedure settings read once by AppDBService.OpenConn (GetQueryTimeout/GetCacheExpiryMins/GetMaxRows).
CREATE TABLE IF NOT EXISTS dbo.DBProcData (
    ProcID integer PRIMARY KEY,
    ProcName text NOT NULL,
    QueryTimeout integer,
    CacheExpiryMins integer,
    MaxRows integer
);

-- Procedures whose cached results were changed by a save (usp_System_SaveDBWebCacheExpiry).
CREATE TABLE IF NOT EXISTS dbo.DBWebCacheExpiry (
    ProcID integer PRIMARY KEY,
    ExpiryDateTime timestamp NOT NULL DEFAULT localtimestamp
);

-- The version of the program the database belongs to (VersionHelper.GetVersionStatus).
CREATE TABLE IF NOT EXISTS dbo.CurrentVersion (
    CurrentVersionID integer PRIMARY KEY DEFAULT 1 CHECK (CurrentVersionID = 1),
    MajorVersion integer NOT NULL,
    MinorVersion integer NOT NULL,
    BuildVersion integer NOT NULL
);

CREATE TABLE IF NOT EXISTS dbo.ErrorType (
    ErrorTypeID integer PRIMARY KEY,
    ErrorTypeName text NOT NULL,
    AdminName text NOT NULL,
    IsError boolean NOT NULL DEFAULT true
);

CREATE TABLE IF NOT EXISTS dbo.ErrorLog (
    ErrorLogID serial PRIMARY KEY,
    ErrorDateTime timestamp NOT NULL DEFAULT localtimestamp,
    ErrorNo integer,
    ErrorText text,
    ErrorTypeID integer REFERENCES dbo.ErrorType (ErrorTypeID),
    EventName text,
    ExecutionTime integer,
    ParameterText text,
    UserName text NOT NULL DEFAULT session_user,
    WebUserName text,
    MajorVersion integer,
    MinorVersion integer
);

CREATE TABLE IF NOT EXISTS dbo.EventStatus (
    EventStatusID integer PRIMARY KEY,
    EventStatusName text NOT NULL,
    AdminName text NOT NULL,
    SortOrder integer NOT NULL
);

CREATE TABLE IF NOT EXISTS dbo.EventType (
    EventTypeID integer PRIMARY KEY,
    EventTypeName text NOT NULL
);

CREATE TABLE IF NOT EXISTS dbo.EventLog (
    EventLogID serial PRIMARY KEY,
    EventName text,
    JobID integer,
    ScheduleDateTime timestamp,
    ScheduleID integer,
    SchedulerID integer,
    UserName text,
    EventTypeID integer REFERENCES dbo.EventType (EventTypeID),
    EventStatusID integer NOT NULL DEFAULT 1 REFERENCES dbo.EventStatus (EventStatusID),
    EventDate timestamp NOT NULL DEFAULT localtimestamp,
    StartLocalDateTime timestamp NOT NULL DEFAULT localtimestamp,
    EndLocalDateTime timestamp,
    Notes text,
    IsCriticalError boolean NOT NULL DEFAULT false,
    HasNotificationEmailFailure boolean NOT NULL DEFAULT false
);

CREATE TABLE IF NOT EXISTS dbo.RemoteServerType (
    ServerTypeID integer PRIMARY KEY,
    ServerTypeName text NOT NULL
);

-- Outside servers the program talks to; row 3 is the security web service (SecurityHelper.ChangeUserPassword).
CREATE TABLE IF NOT EXISTS dbo.RemoteServer (
    RemoteServerID integer PRIMARY KEY,
    ServerTypeID integer NOT NULL REFERENCES dbo.RemoteServerType (ServerTypeID),
    AdminName text NOT NULL,
    DisplayName text,
    ServerName text,
    Port integer,
    IsSecure boolean NOT NULL DEFAULT false,
    UserName text,
    LoginPassword text,
    RootFolder text,
    UNCFolder text,
    EmailSignature text,
    IsAutoDelete boolean NOT NULL DEFAULT false,
    IsSystem boolean NOT NULL DEFAULT false,
    ClientID integer,
    TenantID text
);

-- Config: one row of system settings (usp_System_GetConfig returns it whole).
-- Columns are the Config silo's Fields (002 Silos/Config/Fields.vb); types follow how callers read them
-- (Is*/Has* Boolean, *ID/*Mins/*Hours/*Days/*Count Integer, *DateTime Date, images bytes, the rest text).
CREATE TABLE IF NOT EXISTS dbo.Config (
    ALERTEMAILADDRESS text,
    APPID integer,
    APPLICATIONCOLOR text,
    APPLICATIONIMAGE bytea,
    BACKUPDATETIME timestamp,
    CONFIGID integer PRIMARY KEY,
    CURRENTDATETIME timestamp,
    DATABASEID integer,
    DEPLOYMENTDATETIME timestamp,
    ISDEPLOYMENTINPROGRESS boolean NOT NULL DEFAULT false,
    ISSECURITYREFRESH boolean NOT NULL DEFAULT false,
    PASSWORDMAXCHANGESPERDAY integer,
    PASSWORDMAXLENGTH integer,
    PASSWORDMINLENGTH integer,
    REPORTIMAGE bytea,
    TESTEMAILADDRESS text,
    APPNAMESPACE text,
    DISPOSAL_SUMMARYEMAILTEXT text,
    DISPOSAL_SUMMARYINTROTEXT text,
    FOREIGNASSET_CONSIGNMENTCLIENTEMAILTEXT text,
    FOREIGNASSET_ORIGINATORCLIENTEMAILTEXT text,
    REPATRIATION_CONSIGNMENTCLIENTEMAILTEXT text,
    REPATRIATION_CONSIGNMENTCLIENTINTROTEXT text,
    TRIAGE_CONSIGNMENTCLIENTEMAILTEXT text,
    TRIAGE_CONSIGNMENTCLIENTINTROTEXT text,
    TRIAGE_ORIGINATORCLIENTEMAILTEXT text,
    TRIAGE_ORIGINATORCLIENTINTROTEXT text,
    REPORTADDRESSTEXT text,
    REPORTCONTACTTEXT text,
    REPORTNONCONFORMANCETEXT text,
    REPATRIATION_OWNERNOTIFICATIONEMAILTEXT text,
    REPATRIATION_UNKNOWNOWNERNOTIFICATIONEMAILTEXT text,
    CLIENTREPORTCCEMAILADDRESS text,
    DOWNLOADURL text,
    WEBAPPLICATIONHEADERBACKCOLOR text,
    WEBAPPLICATIONHEADERFORECOLOR text,
    WEBAPPLICATIONBACKCOLOR text,
    WEBAPPLICATIONBUTTONBACKCOLOR text,
    WEBAPPLICATIONBUTTONFORECOLOR text,
    WEBAPPLICATIONFILTERBACKCOLOR text,
    WEBAPPLICATIONFILTERFORECOLOR text,
    WEBAPPLICATIONFORECOLOR text,
    WEBAPPLICATIONREADONLYCOLOR text,
    WEBIMAGE bytea,
    WEBIMAGESMALL bytea,
    TWOFACTOREXPIRYDAYS integer,
    DESTRUCTIONCERTIFICATEADDRESSTEXT text,
    DESTRUCTIONCERTIFICATEDOCUMENTCONTROLTEXT text,
    DESTRUCTIONCERTIFICATENOPREFIX text,
    DESTRUCTIONCERTIFICATEIMAGE bytea,
    ISDESTRUCTIONCERTIFICATEFILEGENERATE boolean NOT NULL DEFAULT false,
    WEBICON bytea,
    WEBAPPLICATIONMENUBACKCOLOR text,
    WEBAPPLICATIONMENUFORECOLOR text,
    ISWEBSITEACTIONNOTIFICATION boolean NOT NULL DEFAULT false,
    ISWEBSITEOFFLINE boolean NOT NULL DEFAULT false,
    DELIVERYPALLETSTOCKLOCATIONID integer,
    DELIVERYPALLETSTOCKLOCATIONNAME text,
    DELIVERYPALLETSALESORDERID integer,
    FOREIGNASSETORIGINATORMAXDAYS integer,
    REPATASSETALLOWNERSMAXDAYS integer,
    REPATASSETSUGGESTEDOWNERMAXDAYS integer,
    FOREIGNASSETCCEMAILADDRESS text,
    REPATASSETCCEMAILADDRESS text,
    ISLIVEDATABASE boolean NOT NULL DEFAULT false,
    ISLIVESERVER boolean NOT NULL DEFAULT false,
    WEBAPPLICATIONBREADCRUMBCOLOR text,
    WEBFOOTERIMAGE bytea,
    PASSWORDRESETREQUESTEXPIRYMINS integer,
    SESSIONLOGOUTHOURS integer,
    SESSIONLOGOUTINACTIVITYMINS integer,
    TIMERSLEEPINACTIVITYMINS integer,
    VERIFYREQUESTEXPIRYMINS integer,
    MAXTIMERINTERVALMINS integer,
    ISFULLVALBETROCLIENTASSETIMPORT boolean NOT NULL DEFAULT false,
    SQLTIMEOUTALERTCOUNT integer,
    SMSALERTEMAILADDRESS text,
    DEFAULTAZURELEVELNAME text,
    ELEVATEDAZURELEVELNAME text,
    INVOICEFOOTERTEXT text,
    INVOICEABLEACTIVITYREPORTERROREMAILADDRESS text,
    STATEMENTFOOTERTEXT text,
    TWOFACTORACCESSCODEEXPIRYMINS integer,
    SQLTIMEOUTELEVATECOUNT integer,
    APPINSTANCEID integer,
    CONVEYORMODEID integer,
    AZURELEVELELEVATEDDATETIME timestamp,
    INSTOCKASSETREPORTERROREMAILADDRESS text,
    ISUNAUTHORISEDALERTONLY boolean NOT NULL DEFAULT false,
    LOGOSCALEFACTOR numeric(9,4),
    REPORTERROREMAILTEXT text,
    DISPATCHPICKDISPATCHORDERID integer,
    DISPATCHPICKSTOCKCAGESTOCKLOCATIONID integer,
    POSTCHECKINSTOCKTAKESTOCKLOCATIONID integer,
    STOCKTAKERESORTSTOCKTAKESTOCKLOCATIONID integer,
    DISPATCHPALLETRESORTSTOCKTAKESTOCKLOCATIONID integer,
    REPORTIMAGE2 bytea,
    REPORTIMAGE3 bytea,
    STOCKCAGEDEFAULTLAYERCOUNT integer,
    ISTHN boolean NOT NULL DEFAULT false,
    ISCLIENTINVOICEFILEGENERATE boolean NOT NULL DEFAULT false,
    CLIENTINVOICECCEMAILADDRESS text,
    ISCLIENTINVOICEEMAILER boolean NOT NULL DEFAULT false,
    CLIENTINVOICEAPPROVALEXCEEDEDEMAILTEXT text,
    CLIENTINVOICEAPPROVALWARNINGEMAILTEXT text,
    CLIENTINVOICEEMAILTEXT text,
    CLIENTINVOICEDEFAULTCREDITDAYS integer,
    INVALIDSALESORDERLINEEMAILADDRESS text,
    CLIENTSTATEMENTEMAILTEXT text,
    CLIENTINVOICEMINFROMDATE timestamp,
    CLIENTINVOICEMINSTATEMENTDATE timestamp,
    ASSETEVENTREPORTERROREMAILADDRESS text,
    SECURITYWEBSERVICEURL text,
    WEBSERVICEURL text,
    WEBURL text,
    ASSETEVENTFROMDATETIME timestamp,
    ASSETEVENTTODATETIME timestamp
);

-- ---------------------------------------------------------------------------------------------------
-- Permissions
-- ---------------------------------------------------------------------------------------------------

CREATE TABLE IF NOT EXISTS dbo.DBMenuSection (
    MenuSectionID integer PRIMARY KEY,
    MenuSectionName text NOT NULL,
    SortOrder integer NOT NULL
);

-- The groups the menus and screens ask about (SecurityContext.GetPermissionType(SecurityGroupName)).
CREATE TABLE IF NOT EXISTS dbo.DBSecurityGroup (
    SecurityGroupID integer PRIMARY KEY,
    SecurityGroupName text NOT NULL UNIQUE,
    AdminName text NOT NULL,
    MenuSectionID integer REFERENCES dbo.DBMenuSection (MenuSectionID),
    IsSystem boolean NOT NULL DEFAULT false,
    IsUniversalFullAccess boolean NOT NULL DEFAULT false,
    IsUserConfigurable boolean NOT NULL DEFAULT true,
    AppInstanceID integer
);

-- 1 Full Access, 2 Read Only, 3 Access Denied (Enums.DBPermissionType).
CREATE TABLE IF NOT EXISTS dbo.DBPermissionType (
    PermissionTypeID integer PRIMARY KEY,
    PermissionTypeName text NOT NULL,
    AdminName text NOT NULL
);

CREATE TABLE IF NOT EXISTS dbo.DBUserRoleType (
    UserRoleTypeID integer PRIMARY KEY,
    UserRoleTypeName text NOT NULL
);

CREATE TABLE IF NOT EXISTS dbo.DBUserRole (
    UserRoleID serial PRIMARY KEY,
    UserRoleName text NOT NULL UNIQUE,
    AdminName text NOT NULL,
    SQLRoleName text,
    UserRoleTypeID integer NOT NULL DEFAULT 1 REFERENCES dbo.DBUserRoleType (UserRoleTypeID),
    IsSystem boolean NOT NULL DEFAULT false,
    IsAdmin boolean NOT NULL DEFAULT false,
    IsUserDefined boolean NOT NULL DEFAULT true,
    IsOperative boolean NOT NULL DEFAULT false,
    IsWebUser boolean NOT NULL DEFAULT false,
    IsWindowsUser boolean NOT NULL DEFAULT false,
    IsWebServiceUser boolean NOT NULL DEFAULT false,
    IsAutoCollapseFilterPanel boolean NOT NULL DEFAULT false,
    IsAutoCollapseLeftMenu boolean NOT NULL DEFAULT false
);

-- One row per role and security group: what the role may do with that group.
CREATE TABLE IF NOT EXISTS dbo.DBUserRoleSecurity (
    UserRoleSecurityID serial PRIMARY KEY,
    UserRoleID integer NOT NULL REFERENCES dbo.DBUserRole (UserRoleID) ON DELETE CASCADE,
    SecurityGroupID integer NOT NULL REFERENCES dbo.DBSecurityGroup (SecurityGroupID),
    PermissionTypeID integer NOT NULL REFERENCES dbo.DBPermissionType (PermissionTypeID),
    UNIQUE (UserRoleID, SecurityGroupID)
);

CREATE TABLE IF NOT EXISTS dbo.TwoFactorType (
    TwoFactorTypeID integer PRIMARY KEY,
    TwoFactorTypeName text NOT NULL
);

-- A program user. Its database login is the PostgreSQL role <Config.AppNamespace>_<UserName>
-- lower-cased (LoginCredentials.FullUsername, lower-cased by the SQL Server stand-in), e.g. galroren_admin.
CREATE TABLE IF NOT EXISTS dbo.DBUser (
    DBUserID serial PRIMARY KEY,
    UserName text NOT NULL UNIQUE,
    DisplayName text NOT NULL,
    UserInitials text,
    EmailAddress text,
    OfficePhone text,
    UserRoleID integer NOT NULL REFERENCES dbo.DBUserRole (UserRoleID),
    ClientID integer,
    DefaultLocationID integer,
    IsActive boolean NOT NULL DEFAULT true,
    IsAutoCollapseFilterPanel boolean NOT NULL DEFAULT false,
    IsAutoCollapseLeftMenu boolean NOT NULL DEFAULT false,
    HasChangeLog boolean NOT NULL DEFAULT false,
    IsSingleSignOn boolean NOT NULL DEFAULT false,
    IsStatementLimitExceededRecipient boolean NOT NULL DEFAULT false,
    IsUseCase4Authorised boolean NOT NULL DEFAULT false,
    IsTemporaryPassword boolean NOT NULL DEFAULT false,
    TemporaryPassword text,
    -- salted SHA-256 of the password (usp_Permissions_ProcessDBUser_CheckPassword); the login role
    -- holds the password itself
    PasswordSalt text,
    PasswordHash text,
    PasswordChangedDateTime timestamp,
    IsNotVerified boolean NOT NULL DEFAULT false,
    IsUnauthorised boolean NOT NULL DEFAULT false,
    -- two-factor: HasTwoFactor asks VerifyLogin for a second step; DefaultTwoFactorTypeID 1 email, 2 app
    HasTwoFactor boolean NOT NULL DEFAULT false,
    DefaultTwoFactorTypeID integer REFERENCES dbo.TwoFactorType (TwoFactorTypeID),
    TwoFactorSecretKey text,
    TwoFactorAccessCode text,
    TwoFactorAccessCodeDateTime timestamp,
    IsTwoFactorAuthenticatorEmailSent boolean NOT NULL DEFAULT false,
    IsTwoFactorAuthenticatorEmailPending boolean NOT NULL DEFAULT false,
    SignatureImage bytea,
    ForcedLogOutDateTime timestamp,
    LogOutNotes text,
    LastLoginDateTime timestamp,
    AddedDateTime timestamp NOT NULL DEFAULT localtimestamp
);

-- One row per login through the program (usp_Permissions_ProcessLogin).
CREATE TABLE IF NOT EXISTS dbo.LoginSession (
    LoginSessionID serial PRIMARY KEY,
    DBUserID integer NOT NULL REFERENCES dbo.DBUser (DBUserID),
    SessionID integer NOT NULL,
    ProcessID integer,
    DeviceName text,
    TwoFactorTypeID integer REFERENCES dbo.TwoFactorType (TwoFactorTypeID),
    AddedDateTime timestamp NOT NULL DEFAULT localtimestamp
);

-- Devices a user chose to trust after a two-factor login (IsTrustDevice).
CREATE TABLE IF NOT EXISTS dbo.TwoFactorDevice (
    TwoFactorDeviceID serial PRIMARY KEY,
    DBUserID integer NOT NULL REFERENCES dbo.DBUser (DBUserID),
    DeviceName text NOT NULL,
    SessionID integer,
    AddedDateTime timestamp NOT NULL DEFAULT localtimestamp,
    UNIQUE (DBUserID, DeviceName)
);
