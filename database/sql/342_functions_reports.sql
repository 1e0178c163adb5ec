-- Procedures the reports and the SQL timeout alert read (GALROREN/Common/Reports, Jobs.SQLTimeoutAlert),
-- written from their Silos' parameters and Fields. 210_functions_silos.sql leaves these procedures to this
-- file.

-- Silos/DBUser_List (report DBUser.Excel, the users screen): the users with their role, client and
-- default location. DBSearchText matches the user name, display name, initials or e-mail address;
-- IsNotSystem leaves out the System roles' users; IsCompositeActive the inactive ones;
-- IsUseCase4Authorised keeps the authorised ones only.
CREATE TYPE dbo.usp_permissions_getdbuser_list_row AS (dbuserid integer, defaultlocationname text, displayname text,
        emailaddress text, isautocollapsefilterpanel boolean, isautocollapseleftmenu boolean, isnotsystem boolean,
        officephone text, userinitials text, username text, userroleid integer, userrolename text, iswebuser boolean,
        trafficlightid integer, clientname text, hastwofactor boolean, addedtext text, istestsystemuser boolean,
        hasdropdown boolean, canhaveadminpasswordreset boolean, isalllocked boolean, iscompositeactive boolean,
        isnotverified boolean, userstatusname text, canhavetwofactorauthenticatoremail boolean,
        lastlogindatetime timestamp, isusecase4authorised boolean);
CREATE FUNCTION dbo.usp_Permissions_GetDBUser_List(dbsearchtext text DEFAULT NULL, isnotsystem boolean DEFAULT NULL,
        userroleid integer DEFAULT NULL, iscompositeactive boolean DEFAULT NULL, isusecase4authorised boolean DEFAULT NULL)
RETURNS SETOF dbo.usp_permissions_getdbuser_list_row LANGUAGE sql STABLE AS $$
    SELECT u.DBUserID, l.locationname, u.DisplayName, u.EmailAddress, u.IsAutoCollapseFilterPanel, u.IsAutoCollapseLeftMenu,
           NOT r.IsSystem, u.OfficePhone, u.UserInitials, u.UserName, u.UserRoleID, r.UserRoleName, r.IsWebUser,
           CASE WHEN NOT u.IsActive OR u.IsUnauthorised THEN 3 WHEN u.IsNotVerified THEN 2 ELSE 1 END,
           c.clientname, u.HasTwoFactor, to_char(u.AddedDateTime, 'DD/MM/YYYY HH24:MI'), u.istestsystemuser,
           (u.IsActive AND u.EmailAddress IS NOT NULL) OR u.IsNotVerified, u.IsActive AND u.EmailAddress IS NOT NULL, u.IsUnauthorised, u.IsActive AND NOT u.IsUnauthorised,
           u.IsNotVerified,
           CASE WHEN NOT u.IsActive THEN 'Inactive' WHEN u.IsUnauthorised THEN 'Locked' WHEN u.IsNotVerified THEN 'Not Verified'
                ELSE 'Active' END,
           u.HasTwoFactor AND u.DefaultTwoFactorTypeID = 2 AND u.EmailAddress IS NOT NULL, u.LastLoginDateTime,
           u.IsUseCase4Authorised
    FROM dbo.DBUser u JOIN dbo.DBUserRole r ON r.UserRoleID = u.UserRoleID
        LEFT JOIN dbo.location l ON l.locationid = u.DefaultLocationID LEFT JOIN dbo.client c ON c.clientid = u.ClientID
    WHERE ($1 IS NULL OR concat_ws(' ', u.UserName, u.DisplayName, u.UserInitials, u.EmailAddress) ILIKE '%' || $1 || '%')
      AND (NOT coalesce($2, false) OR NOT r.IsSystem)
      AND ($3 IS NULL OR u.UserRoleID = $3)
      AND (NOT coalesce($4, false) OR (u.IsActive AND NOT u.IsUnauthorised))
      AND (NOT coalesce($5, false) OR u.IsUseCase4Authorised)
    ORDER BY u.DisplayName
$$;

-- Silos/AssetStatus_CurrentList (report AssetStatus_Current, Work In Progress): per asset type and asset
-- status, the number of assets standing in it, of the clients, service type, model and manufacturer asked
-- for. The Silo's cache serves one type from the rows of all types, and on-site only (IsNotPendingDelivery:
-- not the orders still to be delivered: cancelled, open, confirmed, scheduled) from the rows of all
-- statuses, so each row carries its type and whether it is on site.
CREATE TYPE dbo.usp_getassetstatus_currentlist_row AS (assetmodelid integer, assetstatusid integer, assetstatusname text,
        assettypeid integer, assettypename text, consignmentclientid integer, hastotalcount boolean,
        isnotpendingdelivery boolean, manufacturerid integer, ownerclientid integer, servicetypeid integer, totalcount integer);
CREATE FUNCTION dbo.usp_GetAssetStatus_CurrentList(assetstatusid integer DEFAULT NULL, assettypeid integer DEFAULT NULL,
        consignmentclientid integer DEFAULT NULL, ownerclientid integer DEFAULT NULL, isnotpendingdelivery boolean DEFAULT NULL,
        servicetypeid integer DEFAULT NULL, consignmentarrivalfromdate date DEFAULT NULL, consignmentarrivaltodate date DEFAULT NULL,
        processingcompletefromdate date DEFAULT NULL, processingcompletetodate date DEFAULT NULL,
        assetmodelid integer DEFAULT NULL, manufacturerid integer DEFAULT NULL)
RETURNS SETOF dbo.usp_getassetstatus_currentlist_row LANGUAGE sql STABLE AS $$
    SELECT $11, s.assetstatusid, s.assetstatusname, t.assettypeid, t.assettypename, $3, n.total > 0,
           s.assetstatusid NOT IN (1, 2, 3, 28), $12, $4, $6, n.total
    FROM dbo.assetstatus s CROSS JOIN dbo.assettype t
    CROSS JOIN LATERAL (SELECT count(*)::int AS total FROM dbo.asset a
        WHERE a.assetstatusid = s.assetstatusid AND a.assettypeid = t.assettypeid
          AND ($3 IS NULL OR a.consignmentclientid = $3) AND ($4 IS NULL OR a.ownerclientid = $4)
          AND ($11 IS NULL OR a.assetmodelid = $11) AND ($12 IS NULL OR a.manufacturerid = $12)
          AND ($6 IS NULL OR (SELECT c.servicetypeid FROM dbo.servicecontract c WHERE c.servicecontractid = a.servicecontractid) = $6)
          AND ($7 IS NULL OR a.compositedeliverydate >= $7) AND ($8 IS NULL OR a.compositedeliverydate <= $8)
          AND ($9 IS NULL OR a.lastprocesseddate >= $9) AND ($10 IS NULL OR a.lastprocesseddate <= $10)) n
    WHERE ($1 IS NULL OR s.assetstatusid = $1) AND ($2 IS NULL OR t.assettypeid = $2)
      AND (NOT coalesce($5, false) OR s.assetstatusid NOT IN (1, 2, 3, 28))
    ORDER BY t.assettypeid, s.assetstatusid
$$;

-- Silos/CalcStockLocation_StockAnalysis (report StockLocation_StockAnalysis): per stock cage and handling
-- unit, the assets in stock in it and how far they are: destruction approved, dispatch approved,
-- processing complete, other; the open stocktake it is on.

-- Silos/ErrorLog_SQLTimeoutAlertText (job SQLTimeoutAlert): one summary row of the SQL timeouts logged in
-- the last hour (error type 15, or SqlClient's error number -2); an alert from Config.SQLTimeoutAlertCount
-- of them (one when unset), raised further from Config.SQLTimeoutElevateCount.
CREATE TYPE dbo.usp_system_geterrorlog_sqltimeoutalerttext_row AS (alertemailaddress text, fromdatetime timestamp,
        isalert boolean, timeoutalerttext text, todatetime timestamp, iselevate boolean);
CREATE FUNCTION dbo.usp_System_GetErrorLog_SQLTimeoutAlertText()
RETURNS SETOF dbo.usp_system_geterrorlog_sqltimeoutalerttext_row LANGUAGE sql STABLE AS $$
    WITH span AS (SELECT localtimestamp - interval '1 hour' AS fromdt, localtimestamp AS todt),
    n AS (SELECT count(*)::int AS timeouts, count(DISTINCT e.EventName)::int AS events FROM dbo.ErrorLog e, span
          WHERE (e.ErrorTypeID = 15 OR e.ErrorNo = -2) AND e.ErrorDateTime > span.fromdt AND e.ErrorDateTime <= span.todt),
    cfg AS (SELECT c.AlertEmailAddress, c.SQLTimeoutAlertCount, c.SQLTimeoutElevateCount FROM dbo.Config c ORDER BY c.ConfigID LIMIT 1)
    SELECT cfg.AlertEmailAddress, span.fromdt,
           n.timeouts > 0 AND n.timeouts >= coalesce(cfg.SQLTimeoutAlertCount, 1),
           format('%s SQL timeout(s) in %s procedure(s) between %s and %s', n.timeouts, n.events,
                  to_char(span.fromdt, 'DD/MM/YYYY HH24:MI'), to_char(span.todt, 'DD/MM/YYYY HH24:MI')),
           span.todt, cfg.SQLTimeoutElevateCount IS NOT NULL AND n.timeouts >= cfg.SQLTimeoutElevateCount
    FROM span, n LEFT JOIN cfg ON true
$$;


-- The period of the last asset event report, which ExportAssetEvent reads before any report ran.
UPDATE dbo.Config SET AssetEventToDateTime = coalesce(AssetEventToDateTime, date_trunc('day', localtimestamp));

-- Silos/SalesOrderLine_OperativeSummaryTotalList and SubTotalList (Operative Activity): per day and operative
-- (the user who checked the line in), and in the sub-totals per client, asset type, model and service
-- contract too, the consignment lines checked in and what was done to them: caps, check-in photos, tests and
-- steps complete, passes and fails, picks, destruction.
CREATE FUNCTION dbo.OperativeSummary_Lines(datefrom date, dateto date, assetmodelid integer, assettypeid integer,
        consignmentclientid integer, processedbyuid integer, servicecontractid integer, userroleid integer)
RETURNS TABLE (l dbo.salesorderline, userinitials text, userroleid integer, userrolename text) LANGUAGE sql STABLE AS $$
    SELECT l, u.userinitials, u.userroleid, (SELECT r.userrolename FROM dbo.dbuserrole r WHERE r.userroleid = u.userroleid)
    FROM dbo.salesorderline l LEFT JOIN dbo.dbuser u ON u.dbuserid = l.processedbyuid
    WHERE l.checkedindate IS NOT NULL AND ($1 IS NULL OR l.checkedindate >= $1) AND ($2 IS NULL OR l.checkedindate <= $2)
      AND ($3 IS NULL OR l.assetmodelid = $3) AND ($4 IS NULL OR l.assettypeid = $4)
      AND ($5 IS NULL OR l.consignmentclientid = $5) AND ($6 IS NULL OR l.processedbyuid = $6)
      AND ($7 IS NULL OR l.servicecontractid = $7) AND ($8 IS NULL OR u.userroleid = $8)
$$;

CREATE TYPE dbo."usp_getsalesorderline_operativesummarytotallist_row" AS ("assetcheckedincount" integer, "assetmodelid" integer, "assettypeid" integer, "consignmentclientid" integer, "destroyedcount" integer, "functionaltestcount" integer, "loadtestcount" integer, "packingcount" integer, "paintcheckcount" integer, "processedbyuid" integer, "processeddate" date, "processeduserinitials" text, "servicecontractid" integer, "visualtestcount" integer, "userroleid" integer, "userrolename" text, "checkinphotocount" integer, "dispatchorderpick" text, "stocktakeassetcount" integer, "capsappliedcount" integer);
CREATE FUNCTION dbo.usp_GetSalesOrderLine_OperativeSummaryTotalList(datefrom date DEFAULT NULL, dateto date DEFAULT NULL,
        assetmodelid integer DEFAULT NULL, assettypeid integer DEFAULT NULL, consignmentclientid integer DEFAULT NULL,
        processedbyuid integer DEFAULT NULL, servicecontractid integer DEFAULT NULL, userroleid integer DEFAULT NULL)
RETURNS SETOF dbo.usp_getsalesorderline_operativesummarytotallist_row LANGUAGE sql STABLE AS $$
    SELECT count(*)::int, $3, $4, $5, count(*) FILTER (WHERE x.isdestroyed)::int,
           count(*) FILTER (WHERE x.hasfunctionaltestcomplete)::int, count(*) FILTER (WHERE x.hasloadtestcomplete)::int,
           count(*) FILTER (WHERE x.haspackingcomplete)::int, count(*) FILTER (WHERE x.hascleaningcheckcomplete)::int,
           x.processedbyuid, x.checkedindate, x.userinitials, $7, count(*) FILTER (WHERE x.hasvisualtestcomplete)::int,
           x.opuserroleid, x.opuserrolename, count(*) FILTER (WHERE x.filerefid IS NOT NULL)::int,
           (count(*) FILTER (WHERE x.dispatchorderid IS NOT NULL))::text, 0, coalesce(sum(x.noofcaps), 0)::int
    FROM (SELECT (o.l).*, o.userinitials, o.userroleid AS opuserroleid, o.userrolename AS opuserrolename
          FROM dbo.OperativeSummary_Lines($1, $2, $3, $4, $5, $6, $7, $8) o) x
    GROUP BY x.checkedindate, x.processedbyuid, x.userinitials, x.opuserroleid, x.opuserrolename
    ORDER BY x.checkedindate DESC, x.userinitials
$$;

CREATE TYPE dbo."usp_getsalesorderline_operativesummarysubtotallist_row" AS ("assetcheckedincount" integer, "assetmodelid" integer, "assetmodelname" text, "assettypeid" integer, "assettypename" text, "consignmentclientid" integer, "consignmentclientname" text, "destroyedcount" integer, "expectedoradditionalassetcheckedincount" integer, "foreignassetcheckedincount" integer, "functionaltestcount" integer, "functionaltestcriticalfailcount" integer, "functionaltestnoncriticalfailcount" integer, "functionaltestpassedwithoutrepaircount" integer, "functionaltestpassedwithrepaircount" integer, "loadtestcount" integer, "loadtestcriticalfailcount" integer, "loadtestnoncriticalfailcount" integer, "loadtestpassedwithoutrepaircount" integer, "loadtestpassedwithrepaircount" integer, "noofcapscount" integer, "packingcount" integer, "packingcriticalfailcount" integer, "packingnoncriticalfailcount" integer, "packingpassedwithoutrepaircount" integer, "packingpassedwithrepaircount" integer, "paintcheckcount" integer, "paintcheckcriticalfailcount" integer, "paintchecknoncriticalfailcount" integer, "paintcheckpassedwithoutrepaircount" integer, "paintcheckpassedwithrepaircount" integer, "processedbyuid" integer, "processeddate" date, "processeduserinitials" text, "servicecontractid" integer, "servicecontractname" text, "visualtestcount" integer, "visualtestcriticalfailcount" integer, "visualtestnoncriticalfailcount" integer, "visualtestpassedwithoutrepaircount" integer, "visualtestpassedwithrepaircount" integer, "userroleid" integer, "userrolename" text, "servicetypename" text, "checkinphotocount" integer, "dispatchorderpickcount" integer, "stocktakeassetcount" integer);
CREATE FUNCTION dbo.usp_GetSalesOrderLine_OperativeSummarySubTotalList(datefrom date DEFAULT NULL, dateto date DEFAULT NULL,
        assetmodelid integer DEFAULT NULL, assettypeid integer DEFAULT NULL, consignmentclientid integer DEFAULT NULL,
        processedbyuid integer DEFAULT NULL, servicecontractid integer DEFAULT NULL, userroleid integer DEFAULT NULL)
RETURNS SETOF dbo.usp_getsalesorderline_operativesummarysubtotallist_row LANGUAGE sql STABLE AS $$
    SELECT count(*)::int, x.assetmodelid, (SELECT m.assetmodelname FROM dbo.assetmodel m WHERE m.assetmodelid = x.assetmodelid),
           x.assettypeid, (SELECT t.assettypename FROM dbo.assettype t WHERE t.assettypeid = x.assettypeid),
           x.consignmentclientid, (SELECT c.clientname FROM dbo.client c WHERE c.clientid = x.consignmentclientid),
           count(*) FILTER (WHERE x.isdestroyed)::int, count(*) FILTER (WHERE coalesce(x.assetmatchtypeid, 1) NOT IN (3, 4, 10))::int,
           count(*) FILTER (WHERE x.assetmatchtypeid IN (3, 4, 10))::int,
           count(*) FILTER (WHERE x.hasfunctionaltestcomplete)::int, count(*) FILTER (WHERE x.isfunctionaltestcriticalfail)::int,
           count(*) FILTER (WHERE x.isfunctionaltestfail)::int, count(*) FILTER (WHERE x.isfunctionaltestpass)::int,
           count(*) FILTER (WHERE x.isfunctionaltestpassafterrepair)::int,
           count(*) FILTER (WHERE x.hasloadtestcomplete)::int, count(*) FILTER (WHERE x.isloadtestcriticalfail)::int,
           count(*) FILTER (WHERE x.isloadtestfail)::int, count(*) FILTER (WHERE x.isloadtestpass)::int,
           count(*) FILTER (WHERE x.isloadtestpassafterrepair)::int, coalesce(sum(x.noofcaps), 0)::int,
           count(*) FILTER (WHERE x.haspackingcomplete)::int, 0, 0, count(*) FILTER (WHERE x.haspackingcomplete)::int, 0,
           count(*) FILTER (WHERE x.hascleaningcheckcomplete)::int, 0, 0, count(*) FILTER (WHERE x.hascleaningcheckcomplete)::int, 0,
           x.processedbyuid, x.checkedindate, x.userinitials, x.servicecontractid,
           (SELECT s.servicecontractname FROM dbo.servicecontract s WHERE s.servicecontractid = x.servicecontractid),
           count(*) FILTER (WHERE x.hasvisualtestcomplete)::int, count(*) FILTER (WHERE x.isvisualtestcriticalfail)::int,
           count(*) FILTER (WHERE x.isvisualtestfail)::int, count(*) FILTER (WHERE x.isvisualtestpass)::int,
           count(*) FILTER (WHERE x.isvisualtestpassafterrepair)::int, x.opuserroleid, x.opuserrolename,
           (SELECT t.servicetypename FROM dbo.servicecontract s JOIN dbo.servicetype t ON t.servicetypeid = s.servicetypeid
            WHERE s.servicecontractid = x.servicecontractid),
           count(*) FILTER (WHERE x.filerefid IS NOT NULL)::int, count(*) FILTER (WHERE x.dispatchorderid IS NOT NULL)::int, 0
    FROM (SELECT (o.l).*, o.userinitials, o.userroleid AS opuserroleid, o.userrolename AS opuserrolename
          FROM dbo.OperativeSummary_Lines($1, $2, $3, $4, $5, $6, $7, $8) o) x
    GROUP BY x.checkedindate, x.processedbyuid, x.userinitials, x.opuserroleid, x.opuserrolename, x.consignmentclientid,
             x.assettypeid, x.assetmodelid, x.servicecontractid
    ORDER BY x.checkedindate DESC, x.userinitials
$$;
