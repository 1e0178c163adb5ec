-- The scheduler's side of the database (stubs/Scheduler runs the jobs): the DBScheduleJob rows of this
-- database, the queue that DBSchedule_Immediate fills and the task list the scheduler reads.

-- One DBScheduleJob row per job definition for the app instance's database (GALROREN_THN: the enum
-- DBScheduleJob's "drgthnserverDRGTHN" members), run by scheduler 1. No blackout time; ExecProc jobs
-- name the procedure their class runs.
INSERT INTO dbo.DBScheduler (SchedulerID, SchedulerName, DatabaseID, DatabaseName, DatabaseServerName, SchedulerServerName)
SELECT 1, 'Scheduler', 217, current_database(), '127.0.0.1', '127.0.0.1'
WHERE NOT EXISTS (SELECT 1 FROM dbo.DBScheduler WHERE SchedulerID = 1);

INSERT INTO dbo.DBScheduleJob (JobID, JobDefID, JobName, JobDisplayName, DisplayName, OperationTypeID, OperationTypeName,
                               OperationSubTypeID, OperationSubTypeName, ProcName, SchedulerID, SchedulerName, JobDatabaseID,
                               AppID, AppNamespace, FromDatabaseName, ToDatabaseName, HasEventLog)
SELECT v.JobID, v.JobDefID, v.JobName, v.DisplayName, v.DisplayName, v.OperationTypeID, v.OperationTypeName,
       v.OperationSubTypeID, v.OperationSubTypeName, v.ProcName, 1, 'Scheduler', 217,
       1, 'GALROREN', upper(current_database()), upper(current_database()), true
FROM (VALUES
    (2851, 12, 'CustomClientInvoiceEmailer', 'Client Invoice Emailer', 2, 'Custom', 27, 'Custom', NULL),
    (2442, 88, 'FileChecker', 'File Checker', 2, 'Custom', 43, 'FileChecker', NULL),
    (2399, 178, 'CustomClientReportGenerator', 'Client Report Generator', 2, 'Custom', 27, 'Custom', NULL),
    (2400, 195, 'CustomDestructionCertificateFileGenerate', 'Destruction Certificate File Generate', 2, 'Custom', 27, 'Custom', NULL),
    (2401, 216, 'CustomClientAssetImportValidate', 'Client Asset Import Validate', 2, 'Custom', 27, 'Custom', NULL),
    (2402, 249, 'CustomSalesOrderLineValidate', 'Sales Order Line Validate', 2, 'Custom', 27, 'Custom', NULL),
    (2403, 250, 'CustomAssetCheckInFileImport', 'Asset Check In File Import', 2, 'Custom', 27, 'Custom', NULL),
    (2421, 278, 'ExecProcLoginSessionOvernight', 'Login Session Overnight', 1, 'StoredProc', 36, 'ExecuteGenericProcedure', 'usp_System_ProcessLoginSession_Overnight'),
    (2434, 279, 'ExecProcErrorLogRetry', 'Error Log Retry', 1, 'StoredProc', 36, 'ExecuteGenericProcedure', 'usp_System_ProcessErrorLog_Retry'),
    (2420, 280, 'ExecProcEventLogOvernight', 'Event Log Overnight', 1, 'StoredProc', 36, 'ExecuteGenericProcedure', 'usp_System_ProcessEventLog_Overnight'),
    (2431, 281, 'ExecProcErrorLogOvernight', 'Error Log Overnight', 1, 'StoredProc', 36, 'ExecuteGenericProcedure', 'usp_System_ProcessErrorLog_Overnight'),
    (2433, 282, 'ExecProcRefreshIndexes', 'Refresh Indexes', 1, 'StoredProc', 36, 'ExecuteGenericProcedure', 'usp_Admin_ProcessRefreshIndexes'),
    (2425, 286, 'ExecProcAddressDeleteOrphans', 'Address Delete Orphans', 1, 'StoredProc', 36, 'ExecuteGenericProcedure', 'usp_ProcessAddress_DeleteOrphans'),
    (2435, 540, 'ExecProcSalesOrderLineOvernight', 'Sales Order Line Overnight', 1, 'StoredProc', 36, 'ExecuteGenericProcedure', 'usp_ProcessSalesOrderLine_Overnight'),
    (2437, 541, 'ExecProcAssetRefresh', 'Asset Refresh', 1, 'StoredProc', 36, 'ExecuteGenericProcedure', 'usp_ProcessAsset_Refresh'),
    (2426, 542, 'ExecProcSalesOrderRefresh', 'Sales Order Refresh', 1, 'StoredProc', 36, 'ExecuteGenericProcedure', 'usp_ProcessSalesOrder_Refresh'),
    (2427, 543, 'ExecProcSalesOrderLineCheckedInRefresh', 'Sales Order Line Checked In Refresh', 1, 'StoredProc', 36, 'ExecuteGenericProcedure', 'usp_ProcessSalesOrderLine_CheckedInRefresh'),
    (2428, 544, 'ExecProcSalesOrderLineOperativeProcessingRefresh', 'Sales Order Line Operative Processing Refresh', 1, 'StoredProc', 36, 'ExecuteGenericProcedure', 'usp_ProcessSalesOrderLine_OperativeProcessingRefresh'),
    (2429, 545, 'ExecProcSalesOrderLineProcessingRefresh', 'Sales Order Line Processing Refresh', 1, 'StoredProc', 36, 'ExecuteGenericProcedure', 'usp_ProcessSalesOrderLine_ProcessingRefresh'),
    (2436, 546, 'ExecProcDestructionCertificateGenerate', 'Destruction Certificate Generate', 1, 'StoredProc', 36, 'ExecuteGenericProcedure', 'usp_ProcessDestructionCertificate_Generate'),
    (2430, 547, 'ExecProcAssetServiceItemCodeAndFailureRefresh', 'Asset Service Item Code And Failure Refresh', 1, 'StoredProc', 36, 'ExecuteGenericProcedure', 'usp_ProcessAssetServiceItem_CodeAndFailureRefresh'),
    (2422, 550, 'ExecProcSalesOrderLineCalcTotals', 'Sales Order Line Calc Totals', 1, 'StoredProc', 36, 'ExecuteGenericProcedure', 'usp_ProcessSalesOrderLine_CalcTotals'),
    (2423, 551, 'ExecProcSalesOrderLineAssetReportStatusID', 'Sales Order Line Asset Report Status ID', 1, 'StoredProc', 36, 'ExecuteGenericProcedure', 'usp_ProcessSalesOrderLine_AssetReportStatusID'),
    (2424, 552, 'ExecProcAssetStorageAuto', 'Asset Storage Auto', 1, 'StoredProc', 36, 'ExecuteGenericProcedure', 'usp_ProcessAssetStorage_Auto'),
    (2414, 554, 'ExecProcSalesOrderLineOperativeProcessingCalc', 'Sales Order Line Operative Processing Calc', 1, 'StoredProc', 36, 'ExecuteGenericProcedure', 'usp_ProcessSalesOrderLine_OperativeProcessingCalc'),
    (2415, 555, 'ExecProcSalesOrderModeOvernight', 'Sales Order Mode Overnight', 1, 'StoredProc', 36, 'ExecuteGenericProcedure', 'usp_ProcessSalesOrderMode_Overnight'),
    (2416, 556, 'ExecProcSalesOrderOvernight', 'Sales Order Overnight', 1, 'StoredProc', 36, 'ExecuteGenericProcedure', 'usp_ProcessSalesOrder_Overnight'),
    (2810, 588, 'ExecProcClientInvoiceCalcTotals', 'Client Invoice Calc Totals', 1, 'StoredProc', 36, 'ExecuteGenericProcedure', 'usp_ProcessClientInvoice_CalcTotals'),
    (2432, 595, 'DeleteOrphanFileRefs', 'Delete Orphan File Refs', 2, 'Custom', 27, 'Custom', NULL),
    (2443, 596, 'SecurityRefresh', 'Security Refresh', 2, 'Custom', 45, 'SecurityRefresh', NULL),
    (2404, 605, 'CustomStockLocationValidate', 'Stock Location Validate', 2, 'Custom', 27, 'Custom', NULL),
    (2417, 614, 'ExecProcOvernight', 'Overnight', 1, 'StoredProc', 36, 'ExecuteGenericProcedure', 'usp_System_ProcessOvernight'),
    (2418, 625, 'ExecProcSalesOrderLineCalcSuggestedServiceContractID', 'Sales Order Line Calc Suggested Service Contract ID', 1, 'StoredProc', 36, 'ExecuteGenericProcedure', 'usp_ProcessSalesOrderLine_CalcSuggestedServiceContractID'),
    (2419, 635, 'ExecProcClientAssetImportValbeTroCommit', 'Client Asset Import Valbe Tro Commit', 1, 'StoredProc', 36, 'ExecuteGenericProcedure', 'usp_ProcessClientAssetImport_ValbeTro_Commit'),
    (2438, 638, 'CustomForeignAssetConsignmentClientEmailer', 'Foreign Asset Consignment Client Emailer', 2, 'Custom', 27, 'Custom', NULL),
    (2439, 639, 'CustomForeignAssetOriginatorClientEmailer', 'Foreign Asset Originator Client Emailer', 2, 'Custom', 27, 'Custom', NULL),
    (2408, 640, 'ExecProcClientAssetImportValbeTroDelete', 'Client Asset Import Valbe Tro Delete', 1, 'StoredProc', 36, 'ExecuteGenericProcedure', 'usp_ProcessClientAssetImport_ValbeTro_Delete'),
    (2440, 642, 'CustomRepatAssetSuggestedOwnerEmailer', 'Repat Asset Suggested Owner Emailer', 2, 'Custom', 27, 'Custom', NULL),
    (2441, 643, 'CustomRepatAssetAllOwnersEmailer', 'Repat Asset All Owners Emailer', 2, 'Custom', 27, 'Custom', NULL),
    (2409, 645, 'ExecProcStockLocationOvernight', 'Stock Location Overnight', 1, 'StoredProc', 36, 'ExecuteGenericProcedure', 'usp_ProcessStockLocation_Overnight'),
    (2410, 670, 'ExecProcAssetStorageOvernight', 'Asset Storage Overnight', 1, 'StoredProc', 36, 'ExecuteGenericProcedure', 'usp_ProcessAssetStorage_Overnight'),
    (2411, 688, 'ExecProcDBUserDeleteIsNotVerified', 'DBUser Delete Is Not Verified', 1, 'StoredProc', 36, 'ExecuteGenericProcedure', 'usp_Permissions_ProcessDBUser_DeleteIsNotVerified'),
    (2412, 695, 'ExecProcConfigSetIsFullValbeTroClientAssetImport', 'Config Set Is Full Valbe Tro Client Asset Import', 1, 'StoredProc', 36, 'ExecuteGenericProcedure', 'usp_System_ProcessConfig_SetIsFullValbeTroClientAssetImport'),
    (2413, 696, 'ExecProcConfigReSetIsFullValbeTroClientAssetImport', 'Config Re Set Is Full Valbe Tro Client Asset Import', 1, 'StoredProc', 36, 'ExecuteGenericProcedure', 'usp_System_ProcessConfig_ReSetIsFullValbeTroClientAssetImport'),
    (2405, 707, 'ExecProcCalcStockLocationStockAnalysisRefresh', 'Calc Stock Location Stock Analysis Refresh', 1, 'StoredProc', 36, 'ExecuteGenericProcedure', 'usp_ProcessCalcStockLocation_StockAnalysisRefresh'),
    (2406, 714, 'ExecProcClientInvoiceLineRefresh', 'Client Invoice Line Refresh', 1, 'StoredProc', 36, 'ExecuteGenericProcedure', 'usp_ProcessClientInvoiceLine_Refresh'),
    (2407, 715, 'ExecProcClientInvoiceLineClientPriceRefresh', 'Client Invoice Line Client Price Refresh', 1, 'StoredProc', 36, 'ExecuteGenericProcedure', 'usp_ProcessClientInvoiceLine_ClientPriceRefresh'),
    (2560, 727, 'ExecProcStockLocationStockCageMixedAsset', 'Stock Location Stock Cage Mixed Asset', 1, 'StoredProc', 36, 'ExecuteGenericProcedure', 'usp_ProcessStockLocation_StockCageMixedAsset'),
    (2574, 729, 'ExecProcClientInvoiceRefresh', 'Client Invoice Refresh', 1, 'StoredProc', 36, 'ExecuteGenericProcedure', 'usp_ProcessClientInvoice_Refresh'),
    (2607, 735, 'ExecProcSalesOrderLineAssetServiceItemCalcTotals', 'Sales Order Line Asset Service Item Calc Totals', 1, 'StoredProc', 36, 'ExecuteGenericProcedure', 'usp_ProcessSalesOrderLine_AssetServiceItemCalcTotals'),
    (2643, 752, 'ExecProcCalcInStockAssetRefresh', 'Calc In Stock Asset Refresh', 1, 'StoredProc', 36, 'ExecuteGenericProcedure', 'usp_ProcessCalcInStockAsset_Refresh'),
    (2657, 754, 'CustomInStockAssetReportGenerator', 'In Stock Asset Report Generator', 2, 'Custom', 27, 'Custom', NULL),
    (2694, 756, 'ExecProcConveyorOutputRefresh', 'Conveyor Output Refresh', 1, 'StoredProc', 36, 'ExecuteGenericProcedure', 'usp_ProcessConveyorOutput_Refresh'),
    (2818, 766, 'CustomClientInvoiceFileGenerate', 'Client Invoice File Generate', 2, 'Custom', 27, 'Custom', NULL),
    (2830, 768, 'CustomClientInvoiceStatementApprovalWarningEmailer', 'Client Invoice Statement Approval Warning Emailer', 2, 'Custom', 27, 'Custom', NULL),
    (2838, 769, 'CustomClientInvoiceStatementApprovalExceededEmailer', 'Client Invoice Statement Approval Exceeded Emailer', 2, 'Custom', 27, 'Custom', NULL),
    (2859, 772, 'ExecProcAssetStatusHistoryRefresh', 'Asset Status History Refresh', 1, 'StoredProc', 36, 'ExecuteGenericProcedure', 'usp_ProcessAssetStatusHistory_Refresh'),
    (2947, 784, 'ExecProcClientInvoiceLineCalcAssetStorageRefresh', 'Client Invoice Line Calc Asset Storage Refresh', 1, 'StoredProc', 36, 'ExecuteGenericProcedure', 'usp_ProcessClientInvoiceLine_CalcAssetStorageRefresh'),
    (2967, 788, 'ExecProcAssetEventRefresh', 'Asset Event Refresh', 1, 'StoredProc', 36, 'ExecuteGenericProcedure', 'usp_ProcessAssetEvent_Refresh'),
    (2975, 789, 'CustomAssetEventReportGenerator', 'Asset Event Report Generator', 2, 'Custom', 27, 'Custom', NULL),
    (2977, 703, 'SQLTimeoutAlert', 'SQL Timeout Alert', 2, 'Custom', 57, 'SQLTimeoutAlert', NULL)

) AS v(JobID, JobDefID, JobName, DisplayName, OperationTypeID, OperationTypeName, OperationSubTypeID, OperationSubTypeName, ProcName)
WHERE NOT EXISTS (SELECT 1 FROM dbo.DBScheduleJob j WHERE j.JobID = v.JobID);

-- The jobs waiting for the scheduler: one row per request (DBSchedule_Immediate) or due time. A task is
-- done once the event log holds the run of its job at its ScheduleDateTime (JobManager.Execute saves it).
CREATE TABLE IF NOT EXISTS dbo.DBScheduleJobQueue (
    DBScheduleJobQueueID serial PRIMARY KEY,
    JobID integer NOT NULL,
    ScheduleDateTime timestamp NOT NULL,
    ParameterText text,
    IsImmediate boolean NOT NULL DEFAULT false,
    RequestedByUID integer,
    RequestedDateTime timestamp NOT NULL DEFAULT localtimestamp
);

-- Silos/DBScheduleJob: the job rows of a definition, a job or a scheduler.
CREATE TYPE dbo."usp_system_getdbschedulejob_row" AS ("adminname" text, "appid" integer, "appnamespace" text, "backupcontainername" text, "backupfilefolder" text, "displayname" text, "fromdatabasename" text, "fromservername" text, "fromservershortname" text, "haseventlog" boolean, "isfromazure" boolean, "isimmediate" boolean, "isliveserver" boolean, "isnotifyalertemail" boolean, "isnotifyuseremail" boolean, "istoazure" boolean, "istodevdatabase" boolean, "jobdatabaseid" integer, "jobdefid" integer, "jobdisplayname" text, "jobid" integer, "jobname" text, "operationsubtypeid" integer, "operationsubtypename" text, "operationtypeid" integer, "operationtypename" text, "parametertext" text, "procname" text, "requestedbyemailaddress" text, "requestedbyuid" integer, "requesteddatetime" timestamp, "todatabasename" text, "toservername" text, "toservershortname" text, "requestedbyuserdisplayname" text, "blackouttimefrom" text, "blackouttimeto" text, "schedulerid" integer, "blockeduntildatetime" timestamp, "overridequerytimeout" text, "dailybackupretentiondays" integer, "hourlybackupretentiondays" integer, "monthlybackupretentiondays" integer);
CREATE FUNCTION dbo.usp_System_GetDBScheduleJob(HasEventLog boolean DEFAULT NULL, JobDefID integer DEFAULT NULL,
        JobID integer DEFAULT NULL, SchedulerID integer DEFAULT NULL)
RETURNS SETOF dbo.usp_system_getdbschedulejob_row LANGUAGE sql STABLE AS $$
    SELECT t.AdminName, t.AppID, t.AppNamespace, t.BackupContainerName, t.BackupFileFolder, t.DisplayName, t.FromDatabaseName,
           t.FromServerName, t.FromServerShortName, t.HasEventLog, t.IsFromAzure, t.IsImmediate, t.IsLiveServer,
           t.IsNotifyAlertEmail, t.IsNotifyUserEmail, t.IsToAzure, t.IsToDevDatabase, t.JobDatabaseID, t.JobDefID,
           t.JobDisplayName, t.JobID, t.JobName, t.OperationSubTypeID, t.OperationSubTypeName, t.OperationTypeID,
           t.OperationTypeName, t.ParameterText, t.ProcName, t.RequestedByEmailAddress, t.RequestedByUID, t.RequestedDateTime,
           t.ToDatabaseName, t.ToServerName, t.ToServerShortName, t.RequestedByUserDisplayName, t.BlackOutTimeFrom,
           t.BlackOutTimeTo, t.SchedulerID, t.BlockedUntilDateTime, t.OverrideQueryTimeout, t.DailyBackupRetentionDays,
           t.HourlyBackupRetentionDays, t.MonthlyBackupRetentionDays
    FROM dbo.DBScheduleJob t
    WHERE ($2 IS NULL OR t.JobDefID = $2) AND ($3 IS NULL OR t.JobID = $3) AND ($4 IS NULL OR t.SchedulerID = $4)
    ORDER BY t.JobID
$$;

-- Silos/DBSchedule_Immediate: queues the database's job of the definition for the scheduler, now, with
-- the parameter text given. Two requests of one job keep apart by a second.
CREATE FUNCTION dbo.usp_System_ProcessDBSchedule_Immediate(JobDefID integer DEFAULT NULL, ParameterText text DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE v_jobid integer; v_at timestamp := date_trunc('second', localtimestamp);
BEGIN
    SELECT j.JobID INTO v_jobid FROM dbo.DBScheduleJob j
    WHERE j.JobDefID = usp_System_ProcessDBSchedule_Immediate.JobDefID ORDER BY j.JobID LIMIT 1;
    IF v_jobid IS NULL THEN
        RAISE EXCEPTION 'No job of definition % is set up for this database', usp_System_ProcessDBSchedule_Immediate.JobDefID;
    END IF;
    SELECT greatest(v_at, max(q.ScheduleDateTime) + interval '1 second') INTO v_at
    FROM dbo.DBScheduleJobQueue q WHERE q.JobID = v_jobid AND q.ScheduleDateTime >= v_at;
    INSERT INTO dbo.DBScheduleJobQueue (JobID, ScheduleDateTime, ParameterText, IsImmediate, RequestedByUID)
    VALUES (v_jobid, coalesce(v_at, date_trunc('second', localtimestamp)), usp_System_ProcessDBSchedule_Immediate.ParameterText,
            true, dbo.fn_CurrentDBUserID());
    UPDATE dbo.DBScheduleJob j SET RequestedByUID = dbo.fn_CurrentDBUserID(), RequestedDateTime = localtimestamp
    WHERE j.JobID = v_jobid;
END $$;

-- A schedule (DBSchedule row of a job definition) with a ScheduleTime falls due at that time each day, or with
-- RepeatMinutes every so many minutes from that time; not before its StartDateTime (a new database does not run
-- the whole night's jobs at once).
ALTER TABLE dbo.DBSchedule ADD COLUMN IF NOT EXISTS ScheduleTime time, ADD COLUMN IF NOT EXISTS RepeatMinutes integer,
    ADD COLUMN IF NOT EXISTS StartDateTime timestamp;

-- The schedule of each job definition that no procedure or screen queues: the jobs that pick up waiting work
-- (invoice e-mails, approval warnings, conveyor photos) and the light refreshes the screens read every 5 minutes,
-- the error log retry and SQL timeout alert hourly, the heavy calcs, overnight jobs, imports, validations and
-- report generators once a night.
INSERT INTO dbo.DBSchedule (ScheduleID, ScheduleName, SchedulerID, JobDefID, ScheduleTime, RepeatMinutes, StartDateTime)
SELECT v.JobDefID, CASE v.RepeatMinutes WHEN 5 THEN 'Every 5 minutes' WHEN 60 THEN 'Hourly' ELSE 'Overnight' END, 1, v.JobDefID,
       v.ScheduleTime::time, v.RepeatMinutes, localtimestamp
FROM (VALUES (12, '00:00', 5), (250, '00:00', 5), (543, '00:00', 5), (545, '00:00', 5), (547, '00:00', 5), (551, '00:00', 5),
             (552, '00:00', 5), (554, '00:00', 5), (707, '00:00', 5), (768, '00:00', 5), (769, '00:00', 5), (772, '00:00', 5),
             (279, '00:00', 60), (703, '00:00', 60),
             (614, '00:05', NULL), (278, '00:10', NULL), (280, '00:15', NULL), (281, '00:20', NULL), (688, '00:25', NULL),
             (286, '00:30', NULL), (595, '00:35', NULL), (88, '00:40', NULL), (555, '01:00', NULL), (541, '01:05', NULL),
             (540, '01:10', NULL), (550, '01:15', NULL), (735, '01:20', NULL), (625, '01:25', NULL), (544, '01:30', NULL),
             (542, '01:35', NULL), (556, '01:40', NULL), (546, '01:45', NULL), (645, '01:50', NULL), (670, '01:55', NULL),
             (784, '02:00', NULL), (695, '02:10', NULL), (216, '02:15', NULL), (635, '02:20', NULL), (640, '02:25', NULL),
             (696, '02:30', NULL), (282, '03:00', NULL), (249, '03:10', NULL), (605, '03:15', NULL), (756, '03:20', NULL),
             (752, '03:30', NULL), (754, '03:40', NULL), (788, '03:50', NULL), (789, '04:00', NULL), (766, '04:10', NULL)
     ) AS v(JobDefID, ScheduleTime, RepeatMinutes)
WHERE NOT EXISTS (SELECT 1 FROM dbo.DBSchedule d WHERE d.JobDefID = v.JobDefID);

-- Silos/DBScheduleJob_TaskList: the tasks whose time has come and that have not run yet: the queued ones and
-- the last due run of each schedule (today's, or the last of its repeats).
CREATE TYPE dbo."usp_system_getdbschedulejob_tasklist_row" AS ("iscancelonerror" boolean, "isimmediate" boolean, "jobid" integer, "parametertext" text, "scheduledatetime" timestamp, "scheduleid" integer, "schedulename" text, "schedulerid" integer, "jobdefid" integer, "schedulername" text);
CREATE FUNCTION dbo.usp_System_GetDBScheduleJob_TaskList(SchedulerID integer DEFAULT NULL)
RETURNS SETOF dbo.usp_system_getdbschedulejob_tasklist_row LANGUAGE sql STABLE AS $$
    SELECT t.* FROM (
        SELECT false, q.IsImmediate, q.JobID, q.ParameterText, q.ScheduleDateTime, NULL::integer, NULL::text,
               j.SchedulerID, j.JobDefID, (SELECT s.SchedulerName FROM dbo.DBScheduler s WHERE s.SchedulerID = j.SchedulerID)
        FROM dbo.DBScheduleJobQueue q JOIN dbo.DBScheduleJob j ON j.JobID = q.JobID
        WHERE q.ScheduleDateTime <= localtimestamp
        UNION ALL
        SELECT d.IsCancelOnError, false, j.JobID, NULL, r.due, d.ScheduleID, d.ScheduleName,
               j.SchedulerID, j.JobDefID, (SELECT s.SchedulerName FROM dbo.DBScheduler s WHERE s.SchedulerID = j.SchedulerID)
        FROM dbo.DBSchedule d
        JOIN LATERAL (SELECT * FROM dbo.DBScheduleJob x WHERE x.JobDefID = d.JobDefID ORDER BY x.JobID LIMIT 1) j ON true
        CROSS JOIN LATERAL (SELECT CASE WHEN d.RepeatMinutes > 0
                                        THEN date_bin(make_interval(mins => d.RepeatMinutes), localtimestamp, current_date + d.ScheduleTime)
                                        ELSE current_date + d.ScheduleTime END AS due) r
        WHERE d.ScheduleTime IS NOT NULL AND r.due <= localtimestamp AND (d.StartDateTime IS NULL OR r.due >= d.StartDateTime)) t
    WHERE ($1 IS NULL OR t.schedulerid = $1)
      AND NOT EXISTS (SELECT 1 FROM dbo.EventLog e WHERE e.JobID = t.jobid AND e.ScheduleDateTime = t.scheduledatetime)
    ORDER BY t.scheduledatetime, t.jobid
$$;

-- Silos/DBScheduleJob_IsBlackOutTime: whether the local time lies in the job's blackout time (BlackOutTimeFrom
-- to BlackOutTimeTo, "HH:mm" texts; a range over midnight wraps). No times: never.
CREATE TYPE dbo."usp_system_getdbschedulejob_isblackouttime_row" AS ("isblackouttime" boolean, "jobid" integer);
CREATE FUNCTION dbo.usp_System_GetDBScheduleJob_IsBlackOutTime(JobID integer DEFAULT NULL)
RETURNS SETOF dbo.usp_system_getdbschedulejob_isblackouttime_row LANGUAGE sql STABLE AS $$
    SELECT coalesce(CASE WHEN t.BlackOutTimeFrom::time <= t.BlackOutTimeTo::time
                         THEN localtime BETWEEN t.BlackOutTimeFrom::time AND t.BlackOutTimeTo::time
                         ELSE localtime >= t.BlackOutTimeFrom::time OR localtime <= t.BlackOutTimeTo::time END, false),
           t.JobID
    FROM dbo.DBScheduleJob t WHERE t.JobID = $1
$$;

-- Silos/DBScheduleJob_ClearBlockedUntilDateTime: the job may run again at once.
CREATE FUNCTION dbo.usp_System_ProcessDBScheduleJob_ClearBlockedUntilDateTime(JobID integer DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$
    UPDATE dbo.DBScheduleJob t SET BlockedUntilDateTime = NULL WHERE t.JobID = $1
$$;

-- Silos/DBScheduleJob_Reset: drops the job's waiting tasks and its request and block.
CREATE FUNCTION dbo.usp_System_ProcessDBScheduleJob_Reset(JobID integer DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$
    DELETE FROM dbo.DBScheduleJobQueue q WHERE q.JobID = $1
      AND NOT EXISTS (SELECT 1 FROM dbo.EventLog e WHERE e.JobID = q.JobID AND e.ScheduleDateTime = q.ScheduleDateTime);
    UPDATE dbo.DBScheduleJob t SET IsImmediate = false, RequestedByUID = NULL, RequestedDateTime = NULL, BlockedUntilDateTime = NULL
    WHERE t.JobID = $1;
$$;
