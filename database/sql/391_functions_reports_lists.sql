-- Reporting lists: Asset Codes & Failures, Check In Differences, Client Portal Reports (the report files),
-- and the operatives' drop-down of the report filters, written from their Silos' parameters and Fields.
-- 210_functions_silos.sql leaves these procedures to this file.

-- Silos/AssetServiceItem_CodeAndFailureList and _CodeAndFailureExport (Asset Codes & Failures and its CSV):
-- the processing steps processed in the period with their result, failure category (by its id, else the
-- failure code the step recorded) and repair answer. IsInStock keeps the steps of lines still in stock,
-- IsLast those of each asset's last consignment line; the status filter is the step result's
-- AssetServiceItemStatus.
CREATE FUNCTION dbo.report_codeandfailure(processedfromdate date, processedtodate date, assetmodelid integer, assetserialno text,
        assettypeid integer, consignmentclientid integer, failurecategoryid integer, filterassetserviceitemstatusid integer,
        isinstock boolean, islast boolean, repairsuccessynanswerid integer, servicecontractid integer, serviceitemtypeid integer)
RETURNS TABLE (assetserviceitemid integer, assetmodelid integer, assetmodelname text, assetserialno text, assetserviceitemstatusname text,
        assetstatusname text, assettypeid integer, assettypename text, consignmentclientid integer, consignmentclientname text,
        failurecategoryid integer, failurecategoryname text, filterassetserviceitemstatusid integer, isinstock boolean, islast boolean,
        posttestresulttext text, pretestresulttext text, processeddatetime timestamp, repairsuccessynanswerid integer,
        repairsuccessynanswername text, salesorderno integer, servicecontractid integer, servicecontractname text,
        serviceitemfullname text, serviceitemnotes text, serviceitemshortnotes text, serviceitemtypeid integer, softwarecode text)
LANGUAGE sql STABLE AS $$
    SELECT * FROM (
        SELECT s.assetserviceitemid, l.assetmodelid, m.assetmodelname, l.assetserialno, s.assetserviceitemstatusname, st.assetstatusname,
               l.assettypeid, t.assettypename, l.consignmentclientid, c.clientname, f.failurecategoryid, f.failurecategoryname,
               (SELECT x.assetserviceitemstatusid FROM dbo.assetserviceitemstatus x WHERE x.assetserviceitemstatusname = s.assetserviceitemstatusname) AS filterassetserviceitemstatusid,
               coalesce(l.isinstock, false) AS isinstock,
               NOT EXISTS (SELECT 1 FROM dbo.salesorderline n WHERE n.assetid = l.assetid AND n.checkedindate IS NOT NULL
                           AND (n.checkedindate, n.salesorderlineid) > (l.checkedindate, l.salesorderlineid)) AS islast,
               s.posttestresulttext, s.pretestresulttext, s.processeddatetime, s.repairsuccessynanswerid,
               (SELECT y.ynanswername FROM dbo.ynanswer y WHERE y.ynanswerid = s.repairsuccessynanswerid), o.salesorderno,
               l.servicecontractid, sc.servicecontractname, coalesce(s.serviceitemfullname, i.serviceitemname), s.serviceitemnotes,
               s.serviceitemshortnotes, coalesce(s.serviceitemtypeid, i.serviceitemtypeid) AS serviceitemtypeid, s.softwarecode
        FROM dbo.assetserviceitem s JOIN dbo.salesorderline l ON l.salesorderlineid = s.salesorderlineid
            LEFT JOIN dbo.serviceitem i ON i.serviceitemid = s.serviceitemid
            LEFT JOIN dbo.salesorder o ON o.salesorderid = l.salesorderid
            LEFT JOIN dbo.asset a ON a.assetid = l.assetid
            LEFT JOIN dbo.assetstatus st ON st.assetstatusid = coalesce(a.assetstatusid, l.assetstatusid)
            LEFT JOIN dbo.assettype t ON t.assettypeid = l.assettypeid
            LEFT JOIN dbo.assetmodel m ON m.assetmodelid = l.assetmodelid
            LEFT JOIN dbo.client c ON c.clientid = l.consignmentclientid
            LEFT JOIN dbo.servicecontract sc ON sc.servicecontractid = l.servicecontractid
            LEFT JOIN LATERAL (SELECT f.failurecategoryid, f.failurecategoryname FROM dbo.failurecategory f
                               WHERE f.failurecategoryid = s.failurecategoryid
                                  OR (s.failurecategoryid IS NULL AND nullif(s.compositefailurecode, '') IN (f.compositefailurecode, f.failurecode))
                               ORDER BY f.failurecategoryid = s.failurecategoryid DESC LIMIT 1) f ON true
        WHERE s.processeddatetime IS NOT NULL) r
    WHERE ($1 IS NULL OR r.processeddatetime >= $1) AND ($2 IS NULL OR r.processeddatetime < $2 + 1)
      AND ($3 IS NULL OR r.assetmodelid = $3) AND ($4 IS NULL OR r.assetserialno ILIKE '%' || btrim($4) || '%')
      AND ($5 IS NULL OR r.assettypeid = $5) AND ($6 IS NULL OR r.consignmentclientid = $6) AND ($7 IS NULL OR r.failurecategoryid = $7)
      AND ($8 IS NULL OR r.filterassetserviceitemstatusid = $8) AND (NOT coalesce($9, false) OR r.isinstock)
      AND (NOT coalesce($10, false) OR r.islast) AND ($11 IS NULL OR r.repairsuccessynanswerid = $11)
      AND ($12 IS NULL OR r.servicecontractid = $12) AND ($13 IS NULL OR r.serviceitemtypeid = $13)
    ORDER BY r.processeddatetime DESC, r.assetserviceitemid DESC
$$;

CREATE TYPE dbo.usp_getassetserviceitem_codeandfailurelist_row AS (assetmodelid integer, assetmodelname text, assetserialno text, assetserviceitemid integer, assetserviceitemstatusname text, assetstatusname text, assettypeid integer, consignmentclientid integer, failurecategoryid integer, failurecategoryname text, filterassetserviceitemstatusid integer, isinstock boolean, islast boolean, posttestresulttext text, pretestresulttext text, processeddatetime timestamp, repairsuccessynanswerid integer, repairsuccessynanswername text, salesorderno integer, servicecontractid integer, servicecontractname text, serviceitemfullname text, serviceitemshortnotes text, serviceitemtypeid integer, softwarecode text);
CREATE FUNCTION dbo.usp_GetAssetServiceItem_CodeAndFailureList(processedfromdate date DEFAULT NULL, processedtodate date DEFAULT NULL,
        assetmodelid integer DEFAULT NULL, assetserialno text DEFAULT NULL, assettypeid integer DEFAULT NULL, consignmentclientid integer DEFAULT NULL,
        failurecategoryid integer DEFAULT NULL, filterassetserviceitemstatusid integer DEFAULT NULL, isinstock boolean DEFAULT NULL,
        islast boolean DEFAULT NULL, repairsuccessynanswerid integer DEFAULT NULL, servicecontractid integer DEFAULT NULL,
        serviceitemtypeid integer DEFAULT NULL)
RETURNS SETOF dbo.usp_getassetserviceitem_codeandfailurelist_row LANGUAGE sql STABLE AS $$
    SELECT r.assetmodelid, r.assetmodelname, r.assetserialno, r.assetserviceitemid, r.assetserviceitemstatusname, r.assetstatusname,
           r.assettypeid, r.consignmentclientid, r.failurecategoryid, r.failurecategoryname, r.filterassetserviceitemstatusid, r.isinstock,
           r.islast, r.posttestresulttext, r.pretestresulttext, r.processeddatetime, r.repairsuccessynanswerid, r.repairsuccessynanswername,
           r.salesorderno, r.servicecontractid, r.servicecontractname, r.serviceitemfullname, r.serviceitemshortnotes, r.serviceitemtypeid,
           r.softwarecode
    FROM dbo.report_codeandfailure($1, $2, $3, $4, $5, $6, $7, $8, $9, $10, $11, $12, $13) r
$$;

CREATE TYPE dbo.usp_getassetserviceitem_codeandfailureexport_row AS (assetmodelid integer, assetmodelname text, assetserialno text, assetserviceitemstatusname text, assetstatusname text, assettypeid integer, failurecategoryid integer, failurecategoryname text, filterassetserviceitemstatusid integer, isinstock boolean, islast boolean, posttestresulttext text, pretestresulttext text, processeddatetime timestamp, repairsuccessynanswerid integer, repairsuccessynanswername text, salesorderno integer, servicecontractid integer, servicecontractname text, serviceitemfullname text, serviceitemnotes text, serviceitemtypeid integer, softwarecode text, assettypename text, consignmentclientname text, consignmentclientid integer);
CREATE FUNCTION dbo.usp_GetAssetServiceItem_CodeAndFailureExport(processedfromdate date DEFAULT NULL, processedtodate date DEFAULT NULL,
        assetmodelid integer DEFAULT NULL, assetserialno text DEFAULT NULL, assettypeid integer DEFAULT NULL, failurecategoryid integer DEFAULT NULL,
        filterassetserviceitemstatusid integer DEFAULT NULL, isinstock boolean DEFAULT NULL, islast boolean DEFAULT NULL,
        repairsuccessynanswerid integer DEFAULT NULL, servicecontractid integer DEFAULT NULL, serviceitemtypeid integer DEFAULT NULL,
        consignmentclientid integer DEFAULT NULL)
RETURNS SETOF dbo.usp_getassetserviceitem_codeandfailureexport_row LANGUAGE sql STABLE AS $$
    SELECT r.assetmodelid, r.assetmodelname, r.assetserialno, r.assetserviceitemstatusname, r.assetstatusname, r.assettypeid,
           r.failurecategoryid, r.failurecategoryname, r.filterassetserviceitemstatusid, r.isinstock, r.islast, r.posttestresulttext,
           r.pretestresulttext, r.processeddatetime, r.repairsuccessynanswerid, r.repairsuccessynanswername, r.salesorderno,
           r.servicecontractid, r.servicecontractname, r.serviceitemfullname, r.serviceitemnotes, r.serviceitemtypeid, r.softwarecode,
           r.assettypename, r.consignmentclientname, r.consignmentclientid
    FROM dbo.report_codeandfailure($1, $2, $3, $4, $5, $13, $6, $7, $8, $9, $10, $11, $12) r
$$;

-- Silos/SalesOrderLine_CheckInChangeList (Check In Differences and its Excel report): the checked-in lines
-- whose asset type, model, manufacturer, year of manufacture or service contract differ from what the
-- consignment order expected (its original values, where it had them); IsServiceContractDiff keeps those
-- whose service contract differs.
CREATE TYPE dbo.usp_getsalesorderline_checkinchangelist_row AS (assetmodelname text, assetserialno text, assettypename text, manufacturername text, manufactureyear integer, originalassetmodelname text, originalassettypename text, originalmanufacturername text, originalmanufactureyear integer, salesorderlineid integer, servicecontractname text, salesorderid integer, assetstatusname text, consignmentclientid integer, consignmentclientname text, salesorderno integer, assetid integer, originalservicecontractname text, checkedindate date, isservicecontractdiff boolean);
CREATE FUNCTION dbo.usp_GetSalesOrderLine_CheckInChangeList(salesorderid integer DEFAULT NULL, consignmentclientid integer DEFAULT NULL,
        checkedindatefrom date DEFAULT NULL, checkedindateto date DEFAULT NULL, isservicecontractdiff boolean DEFAULT NULL)
RETURNS SETOF dbo.usp_getsalesorderline_checkinchangelist_row LANGUAGE sql STABLE AS $$
    SELECT * FROM (
        SELECT m.assetmodelname, l.assetserialno, t.assettypename, f.manufacturername, l.manufactureyear, om.assetmodelname,
               ot.assettypename, ofr.manufacturername, l.originalmanufactureyear, l.salesorderlineid, sc.servicecontractname, l.salesorderid,
               st.assetstatusname, l.consignmentclientid, c.clientname, o.salesorderno, l.assetid, osc.servicecontractname,
               l.checkedindate, l.originalservicecontractid IS NOT NULL AND l.servicecontractid IS DISTINCT FROM l.originalservicecontractid AS diff
        FROM dbo.salesorderline l
            LEFT JOIN dbo.salesorder o ON o.salesorderid = l.salesorderid
            LEFT JOIN dbo.asset a ON a.assetid = l.assetid
            LEFT JOIN dbo.assetstatus st ON st.assetstatusid = coalesce(a.assetstatusid, l.assetstatusid)
            LEFT JOIN dbo.client c ON c.clientid = l.consignmentclientid
            LEFT JOIN dbo.assetmodel m ON m.assetmodelid = l.assetmodelid
            LEFT JOIN dbo.assetmodel om ON om.assetmodelid = l.originalassetmodelid
            LEFT JOIN dbo.assettype t ON t.assettypeid = l.assettypeid
            LEFT JOIN dbo.assettype ot ON ot.assettypeid = l.originalassettypeid
            LEFT JOIN dbo.manufacturer f ON f.manufacturerid = l.manufacturerid
            LEFT JOIN dbo.manufacturer ofr ON ofr.manufacturerid = l.originalmanufacturerid
            LEFT JOIN dbo.servicecontract sc ON sc.servicecontractid = l.servicecontractid
            LEFT JOIN dbo.servicecontract osc ON osc.servicecontractid = l.originalservicecontractid
        WHERE l.checkedindate IS NOT NULL
          AND ((l.originalassettypeid IS NOT NULL AND l.assettypeid IS DISTINCT FROM l.originalassettypeid)
            OR (l.originalassetmodelid IS NOT NULL AND l.assetmodelid IS DISTINCT FROM l.originalassetmodelid)
            OR (l.originalmanufacturerid IS NOT NULL AND l.manufacturerid IS DISTINCT FROM l.originalmanufacturerid)
            OR (l.originalmanufactureyear IS NOT NULL AND l.manufactureyear IS DISTINCT FROM l.originalmanufactureyear)
            OR (l.originalservicecontractid IS NOT NULL AND l.servicecontractid IS DISTINCT FROM l.originalservicecontractid))
          AND ($1 IS NULL OR l.salesorderid = $1) AND ($2 IS NULL OR l.consignmentclientid = $2)
          AND ($3 IS NULL OR l.checkedindate >= $3) AND ($4 IS NULL OR l.checkedindate <= $4)) r
    WHERE NOT coalesce($5, false) OR r.diff
    ORDER BY r.checkedindate DESC, r.salesorderno, r.assetserialno
$$;

-- Silos/DBUser_SimpleList (the Processed By / operative drop-downs): the users with their initials; an
-- internal user is one of this company (no client of their own, not a web user's role), IsNotClientInternal
-- one that no client stands behind.
CREATE TYPE dbo.usp_getdbuser_simplelist_row AS (dbuserid integer, isactive boolean, userinitials text, userroleid integer, isinternal boolean, userdisplayname text, isnotclientinternal boolean);
CREATE FUNCTION dbo.usp_GetDBUser_SimpleList(isactive boolean DEFAULT NULL, userroleid integer DEFAULT NULL, isinternal boolean DEFAULT NULL,
        isnotclientinternal boolean DEFAULT NULL)
RETURNS SETOF dbo.usp_getdbuser_simplelist_row LANGUAGE sql STABLE AS $$
    SELECT * FROM (
        SELECT u.dbuserid, coalesce(u.isactive, false), u.userinitials, u.userroleid,
               u.clientid IS NULL AND NOT coalesce(r.iswebuser, false) AS internal, coalesce(u.displayname, u.username),
               u.clientid IS NULL AS notclient
        FROM dbo.dbuser u LEFT JOIN dbo.dbuserrole r ON r.userroleid = u.userroleid
        WHERE (NOT coalesce($1, false) OR u.isactive) AND ($2 IS NULL OR u.userroleid = $2)) r
    WHERE (NOT coalesce($3, false) OR r.internal) AND (NOT coalesce($4, false) OR r.notclient)
    ORDER BY r.userinitials, r.dbuserid
$$;

-- Silos/ReportFile (Client Portal Reports): the client report files (job 178 makes them), filtered by client,
-- report type, month/week, active and the period they cover; a file is Created once it has its file, No
-- Data once the job found nothing to report (inactive), else Pending.
CREATE TYPE dbo.usp_getreportfile_row AS (clientid integer, filerefid integer, reportfileid integer, reporttypeid integer, reporttypename text, ismonth boolean, isweek boolean, isactive boolean, reportstatusname text, trafficlightid integer, clientname text, hasfileref boolean, lastupdateddatetime timestamp, isnotactive boolean, daterangetext text, filereffullname text);
CREATE FUNCTION dbo.usp_GetReportFile(clientid integer DEFAULT NULL, reporttypeid integer DEFAULT NULL, ismonth boolean DEFAULT NULL,
        isweek boolean DEFAULT NULL, isactive boolean DEFAULT NULL, datefrom date DEFAULT NULL, dateto date DEFAULT NULL)
RETURNS SETOF dbo.usp_getreportfile_row LANGUAGE sql STABLE AS $$
    SELECT r.clientid, r.filerefid, r.reportfileid, r.reporttypeid, t.reporttypename, coalesce(r.ismonth, false), coalesce(r.isweek, false),
           coalesce(r.isactive, false),
           CASE WHEN r.filerefid IS NOT NULL THEN 'Created' WHEN NOT coalesce(r.isactive, false) THEN 'No Data' ELSE 'Pending' END,
           CASE WHEN r.filerefid IS NOT NULL THEN 1 WHEN NOT coalesce(r.isactive, false) THEN 3 ELSE 2 END,
           c.clientname, r.filerefid IS NOT NULL, r.lastupdateddatetime, NOT coalesce(r.isactive, false), r.daterangetext,
           f.filename || coalesce(f.fileextension, '')
    FROM dbo.reportfile r LEFT JOIN dbo.reporttype t ON t.reporttypeid = r.reporttypeid
        LEFT JOIN dbo.client c ON c.clientid = r.clientid LEFT JOIN dbo.fileref f ON f.filerefid = r.filerefid
    WHERE ($1 IS NULL OR r.clientid = $1) AND ($2 IS NULL OR r.reporttypeid = $2)
      AND (NOT coalesce($3, false) OR r.ismonth) AND (NOT coalesce($4, false) OR r.isweek) AND (NOT coalesce($5, false) OR r.isactive)
      AND ($6 IS NULL OR r.todate >= $6) AND ($7 IS NULL OR r.fromdate <= $7)
    ORDER BY r.fromdate DESC, c.clientname, r.reporttypeid
$$;

-- Silos/ReportFile_FileRefID and ReportFile_IsActive: a report file gets (or loses) its file, or is made
-- active again for the job to make it anew.
CREATE FUNCTION dbo.usp_SaveReportFile_FileRefID(filerefid integer DEFAULT NULL, INOUT reportfileid integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
    UPDATE dbo.reportfile r SET filerefid = $1, hasfileref = $1 IS NOT NULL, lastupdateddatetime = localtimestamp
    WHERE r.reportfileid = $2;
    IF NOT FOUND THEN
        RAISE EXCEPTION '*The report file % does not exist', $2;
    END IF;
END $$;

CREATE FUNCTION dbo.usp_SaveReportFile_IsActive(isactive boolean DEFAULT NULL, INOUT reportfileid integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
    UPDATE dbo.reportfile r SET isactive = coalesce($1, false), isnotactive = NOT coalesce($1, false), lastupdateddatetime = localtimestamp
    WHERE r.reportfileid = $2;
    IF NOT FOUND THEN
        RAISE EXCEPTION '*The report file % does not exist', $2;
    END IF;
END $$;

-- Silos/ServiceContract_SimpleList (the Service Contract filters of the report screens, among others): the
-- service contracts with their client as the consignment client; a quarantine or repatriation contract is one
-- of that service type (or so marked), the flags are never empty (the Silo's filter reads them as booleans).
CREATE TYPE dbo.usp_getservicecontract_simplelist_row AS (servicecontractid integer, clientid integer, assettypeid integer, servicecontractfullname text, servicetypeid integer, consignmentclientid integer, servicecontractname text, servicecontractnamewithdefault text, isactive boolean, isnotquarantine boolean, isnotrepatriation boolean, isconfirmed boolean);
CREATE FUNCTION dbo.usp_GetServiceContract_SimpleList(clientid integer DEFAULT NULL, assettypeid integer DEFAULT NULL,
        servicetypeid integer DEFAULT NULL, consignmentclientid integer DEFAULT NULL, isactive boolean DEFAULT NULL,
        isnotquarantine boolean DEFAULT NULL, isnotrepatriation boolean DEFAULT NULL, isconfirmed boolean DEFAULT NULL)
RETURNS SETOF dbo.usp_getservicecontract_simplelist_row LANGUAGE sql STABLE AS $$
    SELECT * FROM (
        SELECT t.servicecontractid, t.clientid, t.assettypeid, coalesce(t.servicecontractfullname, t.servicecontractname), t.servicetypeid,
               coalesce(t.consignmentclientid, t.clientid) AS consignmentclientid, t.servicecontractname,
               t.servicecontractname || CASE WHEN t.isdefault THEN ' (Default)' ELSE '' END, coalesce(t.isactive, false) AS isactive,
               NOT coalesce(t.isquarantine, t.servicetypeid = 4, false) AS isnotquarantine,
               NOT coalesce(t.isrepatriation, t.servicetypeid = 2, false) AS isnotrepatriation, coalesce(t.isconfirmed, false) AS isconfirmed
        FROM dbo.servicecontract t
        WHERE ($1 IS NULL OR t.clientid = $1) AND ($2 IS NULL OR t.assettypeid = $2) AND ($3 IS NULL OR t.servicetypeid = $3)) r
    WHERE ($4 IS NULL OR r.consignmentclientid = $4) AND (NOT coalesce($5, false) OR r.isactive)
      AND (NOT coalesce($6, false) OR r.isnotquarantine) AND (NOT coalesce($7, false) OR r.isnotrepatriation)
      AND (NOT coalesce($8, false) OR r.isconfirmed)
    ORDER BY r.servicecontractname, r.servicecontractid
$$;
