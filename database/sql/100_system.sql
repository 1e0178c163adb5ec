-- usp_System_* procedures the program calls from the start: AppDBService initialisation (DBProcData,
-- Config, CurrentVersion, dates, DBWebCacheExpiry), the error and event logs, remote servers.
-- One function per procedure under the procedure's name; parameters named as the Silo sends them
-- (stubs/SqlServer/CONVENTIONS.md). Output parameters come back as the column of the same name.

-- Helper: the DBUser row of the PostgreSQL role running the call (<AppNamespace>_<UserName>, lower case).
CREATE FUNCTION dbo.fn_CurrentDBUserID() RETURNS integer LANGUAGE sql STABLE AS $$
    SELECT u.DBUserID FROM dbo.DBUser u CROSS JOIN dbo.Config c
    WHERE lower(c.AppNamespace || '_' || u.UserName) = session_user
    ORDER BY c.ConfigID LIMIT 1
$$;

-- Helper: that user's initials (who added or last updated a row).
CREATE FUNCTION dbo.fn_CurrentUserInitials() RETURNS text LANGUAGE sql STABLE AS $$
    SELECT u.UserInitials FROM dbo.DBUser u WHERE u.DBUserID = dbo.fn_CurrentDBUserID()
$$;

-- The who/when text the lists show (Added By, Last Updated By, Created By): the user's initials and the date and time.
CREATE FUNCTION dbo.SavedByText() RETURNS text LANGUAGE sql STABLE AS $$
    SELECT concat_ws(' ', dbo.fn_CurrentUserInitials(), to_char(localtimestamp, 'DD/MM/YYYY HH24:MI'))
$$;

-- ---------------------------------------------------------------------------------------------------
-- Initialisation
-- ---------------------------------------------------------------------------------------------------

-- Silos/DBProcData: the whole list, once per AppDBService (ProcID is filtered in the Silo).
CREATE FUNCTION dbo.usp_System_GetDBProcData() RETURNS SETOF dbo.DBProcData LANGUAGE sql STABLE AS $$
    SELECT * FROM dbo.DBProcData ORDER BY ProcID
$$;

-- Silos/Config: the config row(s); AppDBService.OpenConn needs exactly one.
CREATE FUNCTION dbo.usp_System_GetConfig() RETURNS SETOF dbo.Config LANGUAGE sql STABLE AS $$
    SELECT * FROM dbo.Config ORDER BY ConfigID
$$;

CREATE FUNCTION dbo.usp_System_SaveConfig(INOUT ConfigID integer DEFAULT NULL, CurrentDateTime timestamp DEFAULT NULL,
        TestEmailAddress text DEFAULT NULL, IsWebsiteOffline boolean DEFAULT false)
LANGUAGE plpgsql AS $$
BEGIN
    UPDATE dbo.Config c SET CurrentDateTime = usp_System_SaveConfig.CurrentDateTime,
                            TestEmailAddress = usp_System_SaveConfig.TestEmailAddress,
                            IsWebsiteOffline = coalesce(usp_System_SaveConfig.IsWebsiteOffline, false)
    WHERE c.ConfigID = usp_System_SaveConfig.ConfigID;
    IF NOT FOUND THEN
        RAISE EXCEPTION '*The configuration record % does not exist', usp_System_SaveConfig.ConfigID;
    END IF;
END $$;

-- Silos/CurrentVersion: the version row VersionHelper.GetVersionStatus compares with.
CREATE FUNCTION dbo.usp_System_GetCurrentVersion()
RETURNS TABLE (MajorVersion integer, MinorVersion integer, BuildVersion integer) LANGUAGE sql STABLE AS $$
    SELECT v.MajorVersion, v.MinorVersion, v.BuildVersion FROM dbo.CurrentVersion v
$$;

CREATE FUNCTION dbo.usp_System_SaveCurrentVersion(BuildVersion integer DEFAULT NULL, INOUT MajorVersion integer DEFAULT NULL,
        MinorVersion integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
    INSERT INTO dbo.CurrentVersion AS v (CurrentVersionID, MajorVersion, MinorVersion, BuildVersion)
    VALUES (1, usp_System_SaveCurrentVersion.MajorVersion, usp_System_SaveCurrentVersion.MinorVersion,
            usp_System_SaveCurrentVersion.BuildVersion)
    ON CONFLICT (CurrentVersionID) DO UPDATE SET MajorVersion = EXCLUDED.MajorVersion,
        MinorVersion = EXCLUDED.MinorVersion, BuildVersion = EXCLUDED.BuildVersion;
END $$;

-- Silos/SysDate, SysDateTime, LocalDateTime: the server's date, date and time, and local (UK) time.
CREATE FUNCTION dbo.usp_System_GetSysDate() RETURNS TABLE (SysDate timestamp) LANGUAGE sql STABLE AS $$
    SELECT current_date::timestamp
$$;

CREATE FUNCTION dbo.usp_System_GetSysDateTime() RETURNS TABLE (SysDateTime timestamp) LANGUAGE sql STABLE AS $$
    SELECT localtimestamp::timestamp(3)
$$;

CREATE FUNCTION dbo.usp_System_GetLocalDateTime() RETURNS TABLE (LocalDateTime timestamp) LANGUAGE sql STABLE AS $$
    SELECT (now() AT TIME ZONE 'Europe/London')::timestamp(3)
$$;

-- Silos/DBWebCacheExpiry: the ProcIDs whose cached data a save has made stale.
CREATE FUNCTION dbo.usp_System_GetDBWebCacheExpiry()
RETURNS TABLE (ProcID integer, ExpiryDateTime timestamp) LANGUAGE sql STABLE AS $$
    SELECT e.ProcID, e.ExpiryDateTime FROM dbo.DBWebCacheExpiry e ORDER BY e.ProcID
$$;

CREATE FUNCTION dbo.usp_System_SaveDBWebCacheExpiry(INOUT ProcID integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
    IF usp_System_SaveDBWebCacheExpiry.ProcID IS NULL THEN
        RETURN;
    END IF;
    INSERT INTO dbo.DBWebCacheExpiry AS e (ProcID, ExpiryDateTime)
    VALUES (usp_System_SaveDBWebCacheExpiry.ProcID, localtimestamp)
    ON CONFLICT ON CONSTRAINT dbwebcacheexpiry_pkey DO UPDATE SET ExpiryDateTime = EXCLUDED.ExpiryDateTime;
END $$;

CREATE FUNCTION dbo.usp_System_DeleteDBWebCacheExpiry() RETURNS void LANGUAGE sql AS $$
    DELETE FROM dbo.DBWebCacheExpiry
$$;

-- ---------------------------------------------------------------------------------------------------
-- Error log and event log
-- ---------------------------------------------------------------------------------------------------

CREATE TYPE dbo.ErrorLog_row AS (ErrorDateTime timestamp, ErrorLogID integer, ErrorNo integer, ErrorText text,
    ErrorTypeID integer, ErrorTypeName text, EventName text, ExecutionTime integer, FullUserName text,
    FullVersionNo text, IsError boolean, MajorVersion integer, MinorVersion integer, ParameterText text,
    ShortErrorText text, UserName text, WebUserName text);

-- Silos/ErrorLog.Get: filtered by date range, text and the Silo's keys.
CREATE FUNCTION dbo.usp_System_GetErrorLog(DateFrom date DEFAULT NULL, DateTo date DEFAULT NULL,
        DBSearchText text DEFAULT NULL, ErrorLogID integer DEFAULT NULL, ErrorNo integer DEFAULT NULL,
        ErrorTypeID integer DEFAULT NULL, IsError boolean DEFAULT NULL, MajorVersion integer DEFAULT NULL,
        MinorVersion integer DEFAULT NULL, UserName text DEFAULT NULL, WebUserName text DEFAULT NULL)
RETURNS SETOF dbo.ErrorLog_row LANGUAGE sql STABLE AS $$
    SELECT e.ErrorDateTime, e.ErrorLogID, e.ErrorNo, e.ErrorText, e.ErrorTypeID, t.ErrorTypeName, e.EventName,
           e.ExecutionTime, e.UserName, concat_ws('.', e.MajorVersion, e.MinorVersion), t.IsError,
           e.MajorVersion, e.MinorVersion, e.ParameterText, left(e.ErrorText, 200),
           regexp_replace(e.UserName, '^[^_]*_', ''), e.WebUserName
    FROM dbo.ErrorLog e LEFT JOIN dbo.ErrorType t ON t.ErrorTypeID = e.ErrorTypeID
    WHERE ($1 IS NULL OR e.ErrorDateTime >= $1)
      AND ($2 IS NULL OR e.ErrorDateTime < $2 + 1)
      AND ($3 IS NULL OR e.ErrorText ILIKE '%' || $3 || '%' OR e.EventName ILIKE '%' || $3 || '%')
      AND ($4 IS NULL OR e.ErrorLogID = $4)
      AND ($5 IS NULL OR e.ErrorNo = $5)
      AND ($6 IS NULL OR e.ErrorTypeID = $6)
      AND ($7 IS NULL OR NOT $7 OR t.IsError)
      AND ($8 IS NULL OR e.MajorVersion = $8)
      AND ($9 IS NULL OR e.MinorVersion = $9)
      AND ($10 IS NULL OR upper(regexp_replace(e.UserName, '^[^_]*_', '')) = upper($10))
      AND ($11 IS NULL OR e.WebUserName = $11)
    ORDER BY e.ErrorLogID DESC
$$;

-- Silos/ErrorLog.Save: a new entry (the program never edits one); the id comes back in ErrorLogID.
CREATE FUNCTION dbo.usp_System_SaveErrorLog(INOUT ErrorLogID integer DEFAULT NULL, ErrorNo integer DEFAULT NULL,
        ErrorText text DEFAULT NULL, ErrorTypeID integer DEFAULT NULL, EventName text DEFAULT NULL,
        ExecutionTime integer DEFAULT NULL, ParameterText text DEFAULT NULL, WebUserName text DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
    INSERT INTO dbo.ErrorLog AS e (ErrorNo, ErrorText, ErrorTypeID, EventName, ExecutionTime, ParameterText, WebUserName)
    VALUES (usp_System_SaveErrorLog.ErrorNo, usp_System_SaveErrorLog.ErrorText,
            (SELECT t.ErrorTypeID FROM dbo.ErrorType t WHERE t.ErrorTypeID = usp_System_SaveErrorLog.ErrorTypeID),
            usp_System_SaveErrorLog.EventName, usp_System_SaveErrorLog.ExecutionTime,
            usp_System_SaveErrorLog.ParameterText, usp_System_SaveErrorLog.WebUserName)
    RETURNING e.ErrorLogID INTO usp_System_SaveErrorLog.ErrorLogID;
END $$;

CREATE TYPE dbo.ErrorType_row AS (AdminName text, ErrorTypeID integer, ErrorTypeName text, IsDALExecution boolean,
    IsError boolean, IsLoginValidation boolean, IsSQLException boolean, IsSQLPerformance boolean,
    IsSQLRetrySuccess boolean, IsSQLTimeout boolean, IsMissingWebUID boolean, IsMalwareIdentified boolean,
    IsScreenRuntimeError boolean, IsSecurityIssue boolean, IsLogin boolean);

CREATE FUNCTION dbo.usp_System_GetErrorType(ErrorTypeID integer DEFAULT NULL)
RETURNS SETOF dbo.ErrorType_row LANGUAGE sql STABLE AS $$
    SELECT t.AdminName, t.ErrorTypeID, t.ErrorTypeName, t.AdminName IN ('DALError', 'DALValidation'), t.IsError,
           t.AdminName = 'LoginValidation', t.AdminName = 'SQLException', t.AdminName = 'SQLPerformance',
           t.AdminName = 'SQLRetrySuccess', t.AdminName = 'SQLTimeout', t.AdminName = 'MissingWebUID',
           t.AdminName = 'MalwareIdentified', t.AdminName = 'ScreenRuntimeError', t.AdminName = 'SecurityIssue',
           t.AdminName = 'Login'
    FROM dbo.ErrorType t
    WHERE $1 IS NULL OR t.ErrorTypeID = $1
    ORDER BY t.ErrorTypeName
$$;

CREATE TYPE dbo.EventLog_row AS (EventDate timestamp, EventLogID integer, EventName text, EventSeconds integer,
    EventStatusID integer, IsScheduled boolean, JobDisplayName text, JobID integer, Notes text,
    ScheduleDateTime timestamp, ScheduleID integer, ScheduleName text, SchedulerID integer, TrafficLightID integer,
    UserName text, EndLocalDateTime timestamp, StartLocalDateTime timestamp, CompositeEventStatusName text,
    SchedulerName text);

-- Silos/EventLog.Get
CREATE FUNCTION dbo.usp_System_GetEventLog(EventLogID integer DEFAULT NULL)
RETURNS SETOF dbo.EventLog_row LANGUAGE plpgsql STABLE AS $$
BEGIN
    -- plpgsql: DBSchedule and DBScheduler are made later (200_tables_silos.sql).
    RETURN QUERY
    SELECT e.EventDate, e.EventLogID, e.EventName,
           extract(epoch FROM coalesce(e.EndLocalDateTime, localtimestamp) - e.StartLocalDateTime)::integer,
           e.EventStatusID, e.ScheduleID IS NOT NULL, e.EventName, e.JobID, e.Notes, e.ScheduleDateTime,
           e.ScheduleID, d.ScheduleName, e.SchedulerID,
           CASE e.EventStatusID WHEN 2 THEN 1 WHEN 1 THEN 2 ELSE 3 END,
           e.UserName, e.EndLocalDateTime, e.StartLocalDateTime, s.EventStatusName, r.SchedulerName
    FROM dbo.EventLog e JOIN dbo.EventStatus s ON s.EventStatusID = e.EventStatusID
    LEFT JOIN dbo.DBSchedule d ON d.ScheduleID = e.ScheduleID
    LEFT JOIN dbo.DBScheduler r ON r.SchedulerID = e.SchedulerID
    WHERE $1 IS NULL OR e.EventLogID = $1
    ORDER BY e.EventLogID DESC;
END $$;

-- Silos/EventLog.Save: starts an event (In Progress) and hands back its EventLogID.
CREATE FUNCTION dbo.usp_System_SaveEventLog(INOUT EventLogID integer DEFAULT NULL, EventName text DEFAULT NULL,
        JobID integer DEFAULT NULL, ScheduleDateTime timestamp DEFAULT NULL, ScheduleID integer DEFAULT NULL,
        SchedulerID integer DEFAULT NULL, UserName text DEFAULT NULL, EventTypeID integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
    IF usp_System_SaveEventLog.EventLogID IS NULL THEN
        INSERT INTO dbo.EventLog AS e (EventName, JobID, ScheduleDateTime, ScheduleID, SchedulerID, UserName, EventTypeID)
        VALUES (usp_System_SaveEventLog.EventName, usp_System_SaveEventLog.JobID, usp_System_SaveEventLog.ScheduleDateTime,
                usp_System_SaveEventLog.ScheduleID, usp_System_SaveEventLog.SchedulerID,
                coalesce(usp_System_SaveEventLog.UserName, session_user), usp_System_SaveEventLog.EventTypeID)
        RETURNING e.EventLogID INTO usp_System_SaveEventLog.EventLogID;
    ELSE
        UPDATE dbo.EventLog e SET EventName = coalesce(usp_System_SaveEventLog.EventName, e.EventName),
                                  JobID = coalesce(usp_System_SaveEventLog.JobID, e.JobID),
                                  ScheduleDateTime = coalesce(usp_System_SaveEventLog.ScheduleDateTime, e.ScheduleDateTime),
                                  ScheduleID = coalesce(usp_System_SaveEventLog.ScheduleID, e.ScheduleID),
                                  SchedulerID = coalesce(usp_System_SaveEventLog.SchedulerID, e.SchedulerID),
                                  EventTypeID = coalesce(usp_System_SaveEventLog.EventTypeID, e.EventTypeID)
        WHERE e.EventLogID = usp_System_SaveEventLog.EventLogID;
    END IF;
END $$;

-- Silos/EventLog_Complete: ends an event with its status and notes.
CREATE FUNCTION dbo.usp_System_ProcessEventLog_Complete(EventLogID integer DEFAULT NULL, EventStatusID integer DEFAULT NULL,
        IsCriticalError boolean DEFAULT false, Notes text DEFAULT NULL, HasNotificationEmailFailure boolean DEFAULT false)
RETURNS void LANGUAGE sql AS $$
    UPDATE dbo.EventLog e
    SET EventStatusID = coalesce($2, CASE WHEN $3 THEN 3 ELSE 2 END),
        IsCriticalError = coalesce($3, false),
        Notes = coalesce($4, e.Notes),
        HasNotificationEmailFailure = coalesce($5, false),
        EndLocalDateTime = localtimestamp
    WHERE e.EventLogID = $1
$$;

CREATE TYPE dbo.EventStatus_row AS (AdminName text, EventStatusID integer, EventStatusName text,
    IsAllNotCompleted boolean, IsAllPending boolean, IsNotComposite boolean, SortOrder integer, IsNotAllPending boolean);

CREATE FUNCTION dbo.usp_System_GetEventStatus(EventStatusID integer DEFAULT NULL, IsNotAllPending boolean DEFAULT false)
RETURNS SETOF dbo.EventStatus_row LANGUAGE sql STABLE AS $$
    SELECT s.AdminName, s.EventStatusID, s.EventStatusName, s.EventStatusID = -1, s.EventStatusID = -2,
           s.EventStatusID > 0, s.SortOrder, s.EventStatusID <> -2
    FROM dbo.EventStatus s
    WHERE ($1 IS NULL OR s.EventStatusID = $1) AND (NOT coalesce($2, false) OR s.EventStatusID <> -2)
    ORDER BY s.SortOrder
$$;

-- ---------------------------------------------------------------------------------------------------
-- Remote servers
-- ---------------------------------------------------------------------------------------------------

CREATE TYPE dbo.RemoteServer_row AS (AdminName text, DisplayName text, EmailSignature text, IsAutoDelete boolean,
    IsSecure boolean, LoginPassword text, Port integer, RemoteServerID integer, RootFolder text, ServerName text,
    ServerTypeID integer, ServerTypeName text, UNCFolder text, UserName text, IsSystem boolean, ClientID integer,
    TenantID text);

-- Silos/RemoteServer.Get (SecurityHelper.ChangeUserPassword reads row 3, the security web service).
CREATE FUNCTION dbo.usp_System_GetRemoteServer(RemoteServerID integer DEFAULT NULL, ServerTypeID integer DEFAULT NULL)
RETURNS SETOF dbo.RemoteServer_row LANGUAGE sql STABLE AS $$
    SELECT r.AdminName, r.DisplayName, r.EmailSignature, r.IsAutoDelete, r.IsSecure, r.LoginPassword, r.Port,
           r.RemoteServerID, r.RootFolder, r.ServerName, r.ServerTypeID, t.ServerTypeName, r.UNCFolder, r.UserName,
           r.IsSystem, r.ClientID, r.TenantID
    FROM dbo.RemoteServer r JOIN dbo.RemoteServerType t ON t.ServerTypeID = r.ServerTypeID
    WHERE ($1 IS NULL OR r.RemoteServerID = $1) AND ($2 IS NULL OR r.ServerTypeID = $2)
    ORDER BY r.RemoteServerID
$$;
