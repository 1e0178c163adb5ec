-- Uncaged assets, asset storage and warehouse stock locations (screens
-- Asset_MissingStockLocationID.List, AssetStorage_Report.Details, StockLocation_Summary.Details), written by hand, with the seed rows they need. A consignment order
-- line is in stock from its check-in until it is dispatched or destroyed; it stands in the stock cage its line
-- or asset names (by id, else by the cage name given at check-in or move); a cage stands in a handling unit
-- or a warehouse stock location (ParentStockLocationID). 210_functions_silos.sql leaves these procedures to
-- this file.

-- Users in the Sales role (Enums.DBUserRole.Sales) see their own processing on Uncaged Assets.
INSERT INTO dbo.DBUserRole (UserRoleID, UserRoleName, AdminName, SQLRoleName, UserRoleTypeID, IsSystem, IsAdmin, IsUserDefined)
VALUES (4, 'Sales', 'Sales', 'db_sales', 1, false, false, false)
ON CONFLICT (UserRoleID) DO NOTHING;

-- The stocktake of handling units (Enums.StocktakeType.HandlingUnit, StocktakeStockLocation_HandlingUnit.Editor).
INSERT INTO dbo.stocktaketype (stocktaketypeid, stocktaketypename) VALUES (6, 'Handling Unit')
ON CONFLICT (stocktaketypeid) DO NOTHING;

CREATE FUNCTION dbo.StockReport_IsInStock(l dbo.salesorderline)
RETURNS boolean LANGUAGE sql IMMUTABLE AS $$
    SELECT l.checkedindate IS NOT NULL AND l.dispatcheddate IS NULL AND l.destroyeddate IS NULL AND NOT coalesce(l.isdestroyed, false)
$$;

-- A stock location's name: the one the stock location procedures give it, else its number text.
CREATE FUNCTION dbo.StockReport_Name(s dbo.stocklocation)
RETURNS text LANGUAGE sql STABLE AS $$
    SELECT coalesce(to_jsonb(s) ->> 'stocklocationname', s.stocklocationnotext, s.stocklocationno::text)
$$;

CREATE FUNCTION dbo.StockReport_CageID(l dbo.salesorderline)
RETURNS integer LANGUAGE sql STABLE AS $$
    SELECT coalesce(l.stockcagestocklocationid, (SELECT a.stockcagestocklocationid FROM dbo.asset a WHERE a.assetid = l.assetid),
        (SELECT s.stocklocationid FROM dbo.stocklocation s WHERE s.stocklocationtypeid = 3
            AND upper(dbo.StockReport_Name(s)) = upper(nullif(btrim(l.stockcagestocklocationname), '')) ORDER BY s.stocklocationid DESC LIMIT 1))
$$;

CREATE FUNCTION dbo.StockReport_IsUncaged(l dbo.salesorderline)
RETURNS boolean LANGUAGE sql STABLE AS $$
    SELECT dbo.StockReport_CageID(l) IS NULL AND nullif(btrim(l.stockcagestocklocationname), '') IS NULL
$$;

CREATE FUNCTION dbo.StockReport_LocationID(l dbo.salesorderline)
RETURNS integer LANGUAGE sql STABLE AS $$
    SELECT coalesce(l.locationid, (SELECT a.locationid FROM dbo.asset a WHERE a.assetid = l.assetid),
        (SELECT o.locationid FROM dbo.salesorder o WHERE o.salesorderid = l.salesorderid))
$$;

-- The in-stock lines of a stock location and everything standing in it (cages, handling units, layers).
CREATE FUNCTION dbo.StockReport_LineCount(stocklocationid integer)
RETURNS integer LANGUAGE sql STABLE AS $$
    WITH RECURSIVE t(id) AS (SELECT $1 UNION SELECT s.stocklocationid FROM dbo.stocklocation s JOIN t ON s.parentstocklocationid = t.id)
    SELECT count(*)::int FROM dbo.salesorderline l WHERE dbo.StockReport_IsInStock(l) AND dbo.StockReport_CageID(l) IN (SELECT id FROM t)
$$;

CREATE TYPE dbo."usp_getasset_missingstocklocationid_row" AS ("assetid" integer, "assetmodelid" integer, "assetserialno" text, "assetstatusname" text, "assettypeid" integer, "assettypename" text, "consignmentclientid" integer, "consignmentclientname" text, "ownerclientid" integer, "ownerclientname" text, "salesorderlineid" integer, "servicecontractname" text, "trafficlightid" integer, "manufacturername" text, "assetmodelname" text, "weighbridgeticketname" text, "assetmatchtypename" text, "compositedeliverydate" date, "badgeclientname" text, "labelclientname" text, "lastprocessedbyuid" integer, "lastprocessedtext" text, "lastprocesseduserinitials" text, "lastprocesseddatetime" timestamp, "modelgroupname" text, "locationid" integer, "locationname" text, "modelgroupid" integer, "servicecontractid" integer, "filterassetstatusid" integer, "returnreasonid" integer, "returnreasonname" text, "workflowtypeid" integer, "workflowtypename" text);
CREATE FUNCTION dbo.usp_GetAsset_MissingStockLocationID(AssetModelID integer DEFAULT NULL, AssetSerialNo text DEFAULT NULL,
        AssetTypeID integer DEFAULT NULL, ConsignmentClientID integer DEFAULT NULL, OwnerClientID integer DEFAULT NULL,
        LastProcessedByUID integer DEFAULT NULL, LastProcessedDateFrom date DEFAULT NULL, LastProcessedDateTo date DEFAULT NULL,
        LocationID integer DEFAULT NULL, ModelGroupID integer DEFAULT NULL, ServiceContractID integer DEFAULT NULL,
        FilterAssetStatusID integer DEFAULT NULL, ReturnReasonID integer DEFAULT NULL, WorkflowTypeID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getasset_missingstocklocationid_row" LANGUAGE sql STABLE AS $$
    SELECT v.assetid, v.assetmodelid, v.assetserialno, (SELECT x.assetstatusname FROM dbo.assetstatus x WHERE x.assetstatusid = v.assetstatusid),
           v.assettypeid, (SELECT x.assettypename FROM dbo.assettype x WHERE x.assettypeid = v.assettypeid),
           v.consignmentclientid, (SELECT x.clientname FROM dbo.client x WHERE x.clientid = v.consignmentclientid),
           v.ownerclientid, (SELECT x.clientname FROM dbo.client x WHERE x.clientid = v.ownerclientid), v.salesorderlineid,
           (SELECT x.servicecontractname FROM dbo.servicecontract x WHERE x.servicecontractid = v.servicecontractid), v.trafficlightid,
           (SELECT x.manufacturername FROM dbo.manufacturer x WHERE x.manufacturerid = v.manufacturerid),
           (SELECT x.assetmodelname FROM dbo.assetmodel x WHERE x.assetmodelid = v.assetmodelid), v.weighbridgeticketname,
           (SELECT x.assetmatchtypename FROM dbo.assetmatchtype x WHERE x.assetmatchtypeid = v.assetmatchtypeid), v.deliverydate,
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = v.badgeclientid), (SELECT x.clientname FROM dbo.client x WHERE x.clientid = v.labelclientid),
           v.lastprocessedbyuid, v.lastprocessedtext, (SELECT u.userinitials FROM dbo.dbuser u WHERE u.dbuserid = v.lastprocessedbyuid), v.processed,
           (SELECT x.modelgroupname FROM dbo.modelgroup x WHERE x.modelgroupid = v.modelgroupid), v.locationid,
           (SELECT x.locationname FROM dbo.location x WHERE x.locationid = v.locationid), v.modelgroupid, v.servicecontractid, v.assetstatusid,
           v.returnreasonid, (SELECT x.returnreasonname FROM dbo.returnreason x WHERE x.returnreasonid = v.returnreasonid),
           v.workflowtypeid, (SELECT x.workflowtypename FROM dbo.workflowtype x WHERE x.workflowtypeid = v.workflowtypeid)
    FROM (SELECT l.assetid, coalesce(l.assetmodelid, a.assetmodelid) AS assetmodelid, l.assetserialno,
                 coalesce(l.assetstatusid, a.assetstatusid) AS assetstatusid, coalesce(l.assettypeid, a.assettypeid) AS assettypeid,
                 l.consignmentclientid, coalesce(l.ownerclientid, a.ownerclientid) AS ownerclientid, l.salesorderlineid,
                 coalesce(l.servicecontractid, a.servicecontractid) AS servicecontractid, coalesce(l.trafficlightid, a.trafficlightid) AS trafficlightid,
                 coalesce(l.manufacturerid, a.manufacturerid) AS manufacturerid, l.assetmatchtypeid,
                 dbo.SalesOrderLine_ReceiptRef(l) AS weighbridgeticketname, -- its order's receipt ref (251)
                 coalesce(l.compositedeliverydate, l.checkedindate) AS deliverydate, l.badgeclientid, l.labelclientid,
                 a.lastprocessedbyuid, a.lastprocessedtext,
                 coalesce(a.lastprocesseddatetime, l.checkedindatetime, l.checkedindate::timestamp) AS processed,
                 coalesce(l.modelgroupid, a.modelgroupid) AS modelgroupid, dbo.StockReport_LocationID(l) AS locationid,
                 coalesce(l.returnreasonid, a.returnreasonid) AS returnreasonid, coalesce(l.workflowtypeid, a.workflowtypeid) AS workflowtypeid
          FROM dbo.salesorderline l LEFT JOIN dbo.asset a ON a.assetid = l.assetid
          WHERE dbo.StockReport_IsInStock(l) AND dbo.StockReport_IsUncaged(l)) v
    WHERE ($1 IS NULL OR v.assetmodelid = $1) AND ($2 IS NULL OR upper(v.assetserialno) = upper($2))
      AND ($3 IS NULL OR v.assettypeid = $3) AND ($4 IS NULL OR v.consignmentclientid = $4) AND ($5 IS NULL OR v.ownerclientid = $5)
      AND ($6 IS NULL OR v.lastprocessedbyuid = $6) AND ($7 IS NULL OR v.processed::date >= $7) AND ($8 IS NULL OR v.processed::date <= $8)
      AND ($9 IS NULL OR v.locationid = $9) AND ($10 IS NULL OR v.modelgroupid = $10) AND ($11 IS NULL OR v.servicecontractid = $11)
      AND ($12 IS NULL OR v.assetstatusid = $12) AND ($13 IS NULL OR v.returnreasonid = $13) AND ($14 IS NULL OR v.workflowtypeid = $14)
    ORDER BY v.salesorderlineid
$$;

-- Asset storage: each line of the client in stock for some of the days from FromDate to ToDate, with the
-- number of those days (check-in day and last day included).
CREATE FUNCTION dbo.AssetStorage_Lines(fromdate date, todate date, assetmodelid integer, assettypeid integer, consignmentclientid integer)
RETURNS TABLE (l dbo.salesorderline, storagedaycount integer) LANGUAGE sql STABLE AS $$
    SELECT l, (least(coalesce($2, current_date), coalesce(coalesce(l.dispatcheddate, l.destroyeddate) - 1, $2, current_date))
               - greatest(coalesce($1, l.checkedindate), l.checkedindate) + 1)::int
    FROM dbo.salesorderline l
    WHERE l.checkedindate IS NOT NULL AND l.checkedindate <= coalesce($2, current_date)
      AND ($1 IS NULL OR coalesce(l.dispatcheddate, l.destroyeddate) IS NULL OR coalesce(l.dispatcheddate, l.destroyeddate) > $1)
      AND ($3 IS NULL OR l.assetmodelid = $3) AND ($4 IS NULL OR l.assettypeid = $4) AND ($5 IS NULL OR l.consignmentclientid = $5)
$$;

-- A line's asset status: its asset's while the asset is on the line (check-in and processing keep the asset's), else the line's.
CREATE FUNCTION dbo.AssetStorage_StatusID(l dbo.salesorderline)
RETURNS integer LANGUAGE sql STABLE AS $$
    SELECT coalesce((SELECT a.assetstatusid FROM dbo.asset a WHERE a.assetid = l.assetid AND a.salesorderlineid = l.salesorderlineid), l.assetstatusid)
$$;

CREATE TYPE dbo."usp_getassetstorage_list_row" AS ("assetid" integer, "assetmodelid" integer, "assetmodelname" text, "assetserialno" text, "assetstatusname" text, "assettypeid" integer, "assettypename" text, "checkedindatetime" timestamp, "consignmentclientid" integer, "consignmentclientname" text, "salesorderlineid" integer, "salesorderno" integer, "servicecontractname" text, "storagedaycount" integer, "stocklayerstocklocationfullname" text, "criticalfailurecategoryname" text, "handlingunitstocklocationname" text);
CREATE FUNCTION dbo.usp_GetAssetStorage_List(FromDate date DEFAULT NULL, ToDate date DEFAULT NULL, AssetModelID integer DEFAULT NULL,
        AssetTypeID integer DEFAULT NULL, ConsignmentClientID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getassetstorage_list_row" LANGUAGE sql STABLE AS $$
    SELECT (s.l).assetid, (s.l).assetmodelid, (SELECT x.assetmodelname FROM dbo.assetmodel x WHERE x.assetmodelid = (s.l).assetmodelid),
           (s.l).assetserialno, (SELECT x.assetstatusname FROM dbo.assetstatus x WHERE x.assetstatusid = dbo.AssetStorage_StatusID(s.l)),
           (s.l).assettypeid, (SELECT x.assettypename FROM dbo.assettype x WHERE x.assettypeid = (s.l).assettypeid),
           coalesce((s.l).checkedindatetime, (s.l).checkedindate::timestamp), (s.l).consignmentclientid,
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = (s.l).consignmentclientid), (s.l).salesorderlineid,
           (SELECT o.salesorderno FROM dbo.salesorder o WHERE o.salesorderid = (s.l).salesorderid),
           (SELECT x.servicecontractname FROM dbo.servicecontract x WHERE x.servicecontractid = (s.l).servicecontractid), s.storagedaycount,
           coalesce((s.l).stocklayerstocklocationfullname, nullif(concat_ws(' - L', (s.l).stockcagestocklocationname, (s.l).stocklayerstocklocationname), '')),
           (SELECT x.failurecategoryname FROM dbo.failurecategory x WHERE x.failurecategoryid = (s.l).criticalfailurecategoryid),
           (s.l).handlingunitstocklocationname
    FROM dbo.AssetStorage_Lines($1, $2, $3, $4, $5) s
    WHERE s.storagedaycount > 0
    ORDER BY (s.l).salesorderlineid
$$;

-- The same lines summed per stock cage, client, asset type, model, status and service contract.
CREATE TYPE dbo."usp_getassetstorage_summarylist_row" AS ("assetmodelid" integer, "assetmodelname" text, "assetstatusname" text, "assettypeid" integer, "assettypename" text, "consignmentclientid" integer, "consignmentclientname" text, "servicecontractname" text, "stockcagestocklocationid" integer, "stockcagestocklocationname" text, "totalassetcount" integer, "totalstoragedaycount" integer, "criticalfailurecategoryname" text, "handlingunitstocklocationname" text);
CREATE FUNCTION dbo.usp_GetAssetStorage_SummaryList(FromDate date DEFAULT NULL, ToDate date DEFAULT NULL, AssetModelID integer DEFAULT NULL,
        AssetTypeID integer DEFAULT NULL, ConsignmentClientID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getassetstorage_summarylist_row" LANGUAGE sql STABLE AS $$
    SELECT g.assetmodelid, (SELECT x.assetmodelname FROM dbo.assetmodel x WHERE x.assetmodelid = g.assetmodelid),
           (SELECT x.assetstatusname FROM dbo.assetstatus x WHERE x.assetstatusid = g.assetstatusid),
           g.assettypeid, (SELECT x.assettypename FROM dbo.assettype x WHERE x.assettypeid = g.assettypeid),
           g.consignmentclientid, (SELECT x.clientname FROM dbo.client x WHERE x.clientid = g.consignmentclientid),
           (SELECT x.servicecontractname FROM dbo.servicecontract x WHERE x.servicecontractid = g.servicecontractid),
           g.cageid, coalesce((SELECT dbo.StockReport_Name(x) FROM dbo.stocklocation x WHERE x.stocklocationid = g.cageid), g.cagename),
           g.assets, g.days, (SELECT x.failurecategoryname FROM dbo.failurecategory x WHERE x.failurecategoryid = g.failurecategoryid), g.hu
    FROM (SELECT (s.l).assetmodelid, dbo.AssetStorage_StatusID(s.l) AS assetstatusid, (s.l).assettypeid, (s.l).consignmentclientid, (s.l).servicecontractid,
                 dbo.StockReport_CageID(s.l) AS cageid, nullif(btrim((s.l).stockcagestocklocationname), '') AS cagename,
                 (s.l).criticalfailurecategoryid AS failurecategoryid, (s.l).handlingunitstocklocationname AS hu,
                 count(*)::int AS assets, sum(s.storagedaycount)::int AS days
          FROM dbo.AssetStorage_Lines($1, $2, $3, $4, $5) s
          WHERE s.storagedaycount > 0
          GROUP BY 1, 2, 3, 4, 5, 6, 7, 8, 9) g
    ORDER BY 10, 5, 2
$$;

-- The two CSV exports of the report (CSVReportHelper.ExportAssetStorage and _Summary): the same rows as its grids.
CREATE TYPE dbo."usp_getassetstorage_reportlist_row" AS ("assetmodelid" integer, "assetmodelname" text, "assetserialno" text, "assetstatusname" text, "assettypeid" integer, "assettypename" text, "checkedindatetime" timestamp, "consignmentclientid" integer, "consignmentclientname" text, "salesorderno" integer, "servicecontractname" text, "storagedaycount" integer, "stocklayerstocklocationfullname" text, "criticalfailurecategoryname" text);
CREATE FUNCTION dbo.usp_GetAssetStorage_ReportList(FromDate date DEFAULT NULL, ToDate date DEFAULT NULL, AssetModelID integer DEFAULT NULL,
        AssetTypeID integer DEFAULT NULL, ConsignmentClientID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getassetstorage_reportlist_row" LANGUAGE sql STABLE AS $$
    SELECT assetmodelid, assetmodelname, assetserialno, assetstatusname, assettypeid, assettypename, checkedindatetime, consignmentclientid,
           consignmentclientname, salesorderno, servicecontractname, storagedaycount, stocklayerstocklocationfullname, criticalfailurecategoryname
    FROM dbo.usp_GetAssetStorage_List($1, $2, $3, $4, $5)
$$;

CREATE TYPE dbo."usp_getassetstorage_summary_reportlist_row" AS ("assetmodelid" integer, "assetmodelname" text, "assetstatusname" text, "assettypeid" integer, "assettypename" text, "consignmentclientid" integer, "consignmentclientname" text, "servicecontractname" text, "totalassetcount" integer, "totalstoragedaycount" integer, "stockcagestocklocationname" text, "criticalfailurecategoryname" text);
CREATE FUNCTION dbo.usp_GetAssetStorage_Summary_ReportList(FromDate date DEFAULT NULL, ToDate date DEFAULT NULL, AssetModelID integer DEFAULT NULL,
        AssetTypeID integer DEFAULT NULL, ConsignmentClientID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getassetstorage_summary_reportlist_row" LANGUAGE sql STABLE AS $$
    SELECT assetmodelid, assetmodelname, assetstatusname, assettypeid, assettypename, consignmentclientid, consignmentclientname,
           servicecontractname, totalassetcount, totalstoragedaycount, stockcagestocklocationname, criticalfailurecategoryname
    FROM dbo.usp_GetAssetStorage_SummaryList($1, $2, $3, $4, $5)
$$;

-- The warehouse stock locations of a location, with what stands in them.
CREATE TYPE dbo."usp_getstocklocation_summary_row" AS ("assetcount" integer, "deliverypalletcount" integer, "dispatchpalletcount" integer, "handlingunitcount" integer, "locationid" integer, "stocklocationid" integer, "stocklocationname" text, "hasasset" boolean, "hasnoasset" boolean, "stockcagenohandlingunitcount" integer);
CREATE FUNCTION dbo.usp_GetStockLocation_Summary(LocationID integer DEFAULT NULL, HasAsset boolean DEFAULT NULL, HasNoAsset boolean DEFAULT NULL)
RETURNS SETOF dbo."usp_getstocklocation_summary_row" LANGUAGE sql STABLE AS $$
    SELECT v.assets, v.dp, v.pp, v.hu, v.locationid, v.stocklocationid, v.stocklocationname, v.assets > 0, v.assets = 0, v.cages
    FROM (SELECT dbo.StockReport_LineCount(s.stocklocationid) AS assets,
                 (SELECT count(*) FROM dbo.stocklocation c WHERE c.parentstocklocationid = s.stocklocationid AND c.stocklocationtypeid = 2)::int AS dp,
                 (SELECT count(*) FROM dbo.stocklocation c WHERE c.parentstocklocationid = s.stocklocationid AND c.stocklocationtypeid = 8)::int AS pp,
                 (SELECT count(*) FROM dbo.stocklocation c WHERE c.parentstocklocationid = s.stocklocationid AND c.stocklocationtypeid = 7)::int AS hu,
                 (SELECT count(*) FROM dbo.stocklocation c WHERE c.parentstocklocationid = s.stocklocationid AND c.stocklocationtypeid = 3)::int AS cages,
                 s.locationid, s.stocklocationid, dbo.StockReport_Name(s) AS stocklocationname
          FROM dbo.stocklocation s
          WHERE s.stocklocationtypeid = 1 AND coalesce(s.isactive, true) AND ($1 IS NULL OR s.locationid = $1)) v
    WHERE (NOT coalesce($2, false) OR v.assets > 0) AND (NOT coalesce($3, false) OR v.assets = 0)
    ORDER BY v.stocklocationname
$$;

-- What stands directly in a warehouse stock location (cages, handling units, pallets).
CREATE TYPE dbo."usp_getstocklocation_itemlist_row" AS ("assetcount" integer, "hasasset" boolean, "isdispatchpallet" boolean, "ishandlingunit" boolean, "isnotdeliverypallet" boolean, "isstockcage" boolean, "itemstocklocationid" integer, "itemstocklocationname" text, "stocklocationstocklocationid" integer, "stocklocationstocklocationname" text, "stocklocationtypeid" integer, "stocklocationtypename" text, "hasnoasset" boolean, "locationid" integer);
CREATE FUNCTION dbo.usp_GetStockLocation_ItemList(HasAsset boolean DEFAULT NULL, StockLocationStockLocationID integer DEFAULT NULL,
        StockLocationTypeID integer DEFAULT NULL, HasNoAsset boolean DEFAULT NULL, LocationID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getstocklocation_itemlist_row" LANGUAGE sql STABLE AS $$
    SELECT v.assets, v.assets > 0, v.typeid = 8, v.typeid = 7, v.typeid <> 2, v.typeid = 3, v.stocklocationid, v.stocklocationname,
           v.parentid, (SELECT dbo.StockReport_Name(p) FROM dbo.stocklocation p WHERE p.stocklocationid = v.parentid), v.typeid,
           (SELECT t.stocklocationtypename FROM dbo.stocklocationtype t WHERE t.stocklocationtypeid = v.typeid), v.assets = 0, v.locationid
    FROM (SELECT c.stocklocationid, dbo.StockReport_Name(c) AS stocklocationname, c.stocklocationtypeid AS typeid, c.parentstocklocationid AS parentid, p.locationid,
                 dbo.StockReport_LineCount(c.stocklocationid) AS assets
          FROM dbo.stocklocation c JOIN dbo.stocklocation p ON p.stocklocationid = c.parentstocklocationid AND p.stocklocationtypeid = 1
          WHERE c.stocklocationtypeid IN (2, 3, 7, 8) AND ($2 IS NULL OR c.parentstocklocationid = $2)
            AND ($3 IS NULL OR c.stocklocationtypeid = $3) AND ($5 IS NULL OR p.locationid = $5)) v
    WHERE (NOT coalesce($1, false) OR v.assets > 0) AND (NOT coalesce($4, false) OR v.assets = 0)
    ORDER BY v.parentid, v.stocklocationname
$$;

-- The Warehouse Stock Locations tab's export (Reports.StockLocation_Item.Excel): the rows of its grid.
CREATE TYPE dbo."usp_getstocklocation_itemreportlist_row" AS ("assetcount" integer, "hasasset" boolean, "hasnoasset" boolean, "itemstocklocationid" integer, "itemstocklocationname" text, "locationid" integer, "stocklocationstocklocationid" integer, "stocklocationstocklocationname" text, "stocklocationtypeid" integer, "stocklocationtypename" text);
CREATE FUNCTION dbo.usp_GetStockLocation_ItemReportList(HasAsset boolean DEFAULT NULL, HasNoAsset boolean DEFAULT NULL, LocationID integer DEFAULT NULL,
        StockLocationStockLocationID integer DEFAULT NULL, StockLocationTypeID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getstocklocation_itemreportlist_row" LANGUAGE sql STABLE AS $$
    SELECT assetcount, hasasset, hasnoasset, itemstocklocationid, itemstocklocationname, locationid, stocklocationstocklocationid,
           stocklocationstocklocationname, stocklocationtypeid, stocklocationtypename
    FROM dbo.usp_GetStockLocation_ItemList($1, $4, $5, $2, $3)
$$;
