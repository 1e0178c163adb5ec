-- Dispatch and destruction lists, written by hand: each applies every parameter its screens
-- send and works out from the rows that hold them the counts, flags, names and who/when texts its screens read. An
-- order's assets are its salesorderline rows (dispatch approved status 1 approved, 2 on a pallet, 3 on a load, 4
-- dispatched); an order is on a load through dispatchloadorder; an order is open while neither complete nor
-- cancelled, a load while neither dispatched (3) nor cancelled (4). 210_functions_silos.sql leaves these procedures
-- to this file.

-- The order status filter's two composite values (Enums.DispatchOrderStatus), which Dispatch Orders preselects at -1,
-- and the Single order type (Enums.DispatchOrderType [Single] = 1, which 205 leaves out).
INSERT INTO dbo.dispatchorderstatus (dispatchorderstatusid, dispatchorderstatusname) VALUES (-1, 'All Open'), (-2, 'All Not Cancelled')
ON CONFLICT (dispatchorderstatusid) DO NOTHING;
INSERT INTO dbo.dispatchordertype (dispatchordertypeid, dispatchordertypename) VALUES (1, 'Single') ON CONFLICT (dispatchordertypeid) DO NOTHING;

CREATE FUNCTION dbo.DispatchOrder_IsOpen(o dbo.dispatchorder)
RETURNS boolean LANGUAGE sql IMMUTABLE AS $$
    SELECT NOT coalesce(o.iscomplete, false) AND NOT coalesce(o.iscancelled, false)
$$;

-- A dispatch order's asset lines (Silos/DispatchOrderAssetType_List): each line counts the order's assets of its asset
-- type (and model, when it names one) by where they are, and what is left of its Max Assets; Dispatch Approval refuses
-- more assets than Remaining.
CREATE TYPE dbo."usp_getdispatchorderassettype_list_row" AS ("assetmodelid" integer, "assetmodelname" text, "assettypeid" integer, "assettypename" text, "dispatchapprovedassetcount" integer, "dispatchedassetcount" integer, "dispatchorderassettypeid" integer, "dispatchorderid" integer, "hassalesorderline" boolean, "lastupdatedtext" text, "maxassetcount" integer, "remainingassetcount" integer, "totalassetcount" integer, "trafficlightid" integer, "onloadassetcount" integer, "onpalletassetcount" integer, "hasremainingasset" boolean);
CREATE FUNCTION dbo."usp_getdispatchorderassettype_list"("dispatchorderid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getdispatchorderassettype_list_row" LANGUAGE sql STABLE AS $$
    SELECT t.assetmodelid, (SELECT x.assetmodelname FROM dbo.assetmodel x WHERE x.assetmodelid = t.assetmodelid),
           t.assettypeid, (SELECT x.assettypename FROM dbo.assettype x WHERE x.assettypeid = t.assettypeid),
           c.approved, c.dispatched, t.dispatchorderassettypeid, t.dispatchorderid, c.total > 0, t.lastupdatedtext,
           t.maxassetcount, t.maxassetcount - c.total, c.total, t.trafficlightid, c.onload, c.onpallet, t.maxassetcount - c.total > 0
    FROM dbo.dispatchorderassettype t,
         LATERAL (SELECT count(*)::int AS total,
                         count(*) FILTER (WHERE l.dispatchapprovedstatusid = 1)::int AS approved,
                         count(*) FILTER (WHERE l.dispatchapprovedstatusid = 2)::int AS onpallet,
                         count(*) FILTER (WHERE l.dispatchapprovedstatusid = 3)::int AS onload,
                         count(*) FILTER (WHERE l.dispatchapprovedstatusid = 4)::int AS dispatched
                  FROM dbo.salesorderline l
                  WHERE l.dispatchorderid = t.dispatchorderid AND l.assettypeid = t.assettypeid
                    AND (t.assetmodelid IS NULL OR l.assetmodelid = t.assetmodelid)) c
    WHERE ($1 IS NULL OR t.dispatchorderid = $1)
    ORDER BY t.dispatchorderassettypeid
$$;

-- The asset line's editor: a line of a complete order can no longer change.
CREATE TYPE dbo."usp_getdispatchorderassettype_row" AS ("assettypeid" integer, "dispatchorderassettypeid" integer, "dispatchorderid" integer, "maxassetcount" integer, "assetmodelid" integer, "iscomplete" boolean);
CREATE FUNCTION dbo."usp_getdispatchorderassettype"("dispatchorderassettypeid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getdispatchorderassettype_row" LANGUAGE sql STABLE AS $$
    SELECT t.assettypeid, t.dispatchorderassettypeid, t.dispatchorderid, t.maxassetcount, t.assetmodelid,
           coalesce((SELECT o.iscomplete FROM dbo.dispatchorder o WHERE o.dispatchorderid = t.dispatchorderid), false)
    FROM dbo.dispatchorderassettype t
    WHERE ($1 IS NULL OR t.dispatchorderassettypeid = $1)
    ORDER BY t.dispatchorderassettypeid
$$;

-- Dispatch Load Details' Dispatch: the orders of the assets on the load (not one added by hand with none on it); a
-- Single order (type 1) is completed with the load.
CREATE TYPE dbo."usp_getdispatchorder_bydispatchloadid_row" AS ("dispatchorderid" integer, "isallassetsdispatched" boolean, "issingle" boolean, "dispatchloadid" integer, "dispatchorderfullname" text);
CREATE FUNCTION dbo."usp_getdispatchorder_bydispatchloadid"("dispatchloadid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getdispatchorder_bydispatchloadid_row" LANGUAGE sql STABLE AS $$
    SELECT t.dispatchorderid, coalesce(t.isallassetsdispatched, false), t.dispatchordertypeid = 1, lo.dispatchloadid, t.dispatchorderfullname
    FROM dbo.dispatchorder t JOIN dbo.dispatchloadorder lo ON lo.dispatchorderid = t.dispatchorderid
    WHERE lo.dispatchloadid = $1
      AND EXISTS (SELECT 1 FROM dbo.salesorderline l WHERE l.dispatchorderid = t.dispatchorderid AND l.dispatchloadid = $1)
    ORDER BY t.dispatchorderid
$$;

-- Dispatch Order Details: besides its stored totals (usp_ProcessDispatchOrder_CalcTotals), the order's type, the sum
-- of its asset lines' Max Assets, its movements (Chargeable Movement: who made the last and when), pallets still in use
-- and the client's mixed repat stock cages.
CREATE TYPE dbo."usp_getdispatchorder_row" AS ("clientporef" text, "dispatchorderid" integer, "dispatchtoclientid" integer, "orderdatetime" timestamp, "dispatchordertypeid" integer, "notes" text, "consignmentclientid" integer, "dispatchorderno" integer, "dispatchorderstatusname" text, "trafficlightid" integer, "iscancelled" boolean, "dispatchordernotext" text, "dispatchtoaddressid" integer, "dispatchtofulladdress" text, "consignmentclientname" text, "dispatchtoclientname" text, "dispatchorderfilecount" integer, "issingle" boolean, "subtitletext" text, "lastdispatcheddatetime" timestamp, "totalassetcount" integer, "dispatchapprovedassetcount" integer, "dispatchedassetcount" integer, "dispatchorderimport_invalidcount" integer, "dispatchorderimport_validcount" integer, "hasdispatchorderimport" boolean, "hasinvalidimport" boolean, "hasnodispatchorderimport" boolean, "hasvalidimport" boolean, "isspecifiedserialno" boolean, "stocklocation_dispatchpalletcount" integer, "stocklocation_stockcagecount" integer, "isavailabletoprocess" boolean, "isnotavailabletoprocess" boolean, "dispatchorderpriorityid" integer, "pickedpercent" numeric, "chargeablemovementtext" text, "hasmovement" boolean, "hasactivedispatchpallet" boolean, "availabletoprocesstext" text, "maxassetcount" integer, "dispatchorderfullname" text, "dispatchloadordercount" integer, "isrepatriation" boolean, "ownerclientid" integer, "ismixedrepatstockcage" boolean, "pickingcompletedate" date, "hasnoundodispatchapprovalimport" boolean, "hasundodispatchapprovalimport" boolean, "hasundodispatchapprovalimport_invalidimport" boolean, "hasundodispatchapprovalimport_validimport" boolean, "undodispatchapprovalimport_invalidcount" integer, "undodispatchapprovalimport_validcount" integer, "iscomplete" boolean, "isnotcomplete" boolean, "completedtext" text);
CREATE FUNCTION dbo."usp_getdispatchorder"("dispatchorderid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getdispatchorder_row" LANGUAGE sql STABLE AS $$
    SELECT t.clientporef, t.dispatchorderid, t.dispatchtoclientid, t.orderdatetime, t.dispatchordertypeid, t.notes, t.consignmentclientid,
           t.dispatchorderno, t.dispatchorderstatusname, t.trafficlightid, t.iscancelled, t.dispatchordernotext, t.dispatchtoaddressid,
           t.dispatchtofulladdress, (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.consignmentclientid),
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.dispatchtoclientid),
           (SELECT count(*)::int FROM dbo.dispatchorderfile x WHERE x.dispatchorderid = t.dispatchorderid),
           t.dispatchordertypeid = 1, t.subtitletext, t.lastdispatcheddatetime, t.totalassetcount, t.dispatchapprovedassetcount,
           t.dispatchedassetcount, t.dispatchorderimport_invalidcount, t.dispatchorderimport_validcount, t.hasdispatchorderimport,
           t.hasinvalidimport, t.hasnodispatchorderimport, t.hasvalidimport, t.isspecifiedserialno, t.stocklocation_dispatchpalletcount,
           t.stocklocation_stockcagecount, t.isavailabletoprocess, t.isnotavailabletoprocess, t.dispatchorderpriorityid, t.pickedpercent,
           (SELECT m.addedtext FROM dbo.movement m WHERE t.dispatchorderid IN (m.dispatchorderid, m.chargeabledispatchorderid)
            ORDER BY m.movementid DESC LIMIT 1),
           EXISTS (SELECT 1 FROM dbo.movement m WHERE t.dispatchorderid IN (m.dispatchorderid, m.chargeabledispatchorderid)),
           EXISTS (SELECT 1 FROM dbo.stocklocation s WHERE s.stocklocationtypeid = 8 AND s.dispatchorderid = t.dispatchorderid
                   AND coalesce(s.isactive, true)),
           t.availabletoprocesstext,
           (SELECT coalesce(sum(a.maxassetcount), 0)::int FROM dbo.dispatchorderassettype a WHERE a.dispatchorderid = t.dispatchorderid),
           t.dispatchorderfullname, (SELECT count(*)::int FROM dbo.dispatchloadorder x WHERE x.dispatchorderid = t.dispatchorderid),
           t.isrepatriation, t.ownerclientid,
           coalesce((SELECT c.ismixedrepatstockcage FROM dbo.client c WHERE c.clientid = t.consignmentclientid), false),
           t.pickingcompletedate, t.hasnoundodispatchapprovalimport, t.hasundodispatchapprovalimport,
           t.hasundodispatchapprovalimport_invalidimport, t.hasundodispatchapprovalimport_validimport,
           t.undodispatchapprovalimport_invalidcount, t.undodispatchapprovalimport_validcount, t.iscomplete, t.isnotcomplete, t.completedtext
    FROM dbo.dispatchorder t
    WHERE ($1 IS NULL OR t.dispatchorderid = $1)
    ORDER BY t.dispatchorderid
$$;

-- Dispatch Orders (and its Excel export): Dispatch Order No, the order date range, the status (or -1 all open, -2 all
-- not cancelled), not specified serial no and orders on a load with a transport cost narrow the list, as the other
-- filters do.
CREATE TYPE dbo."usp_getdispatchorder_list_row" AS ("clientporef" text, "consignmentclientname" text, "dispatchorderid" integer, "dispatchorderno" integer, "dispatchordertypename" text, "dispatchtoclientid" integer, "dispatchtoclientname" text, "orderdatetime" timestamp, "trafficlightid" integer, "dispatchorderstatusname" text, "dispatchordertypeid" integer, "consignmentclientid" integer, "maxassetcount" integer, "filterdispatchorderstatusid" integer, "dispatchordernotext" text, "dispatchtofulladdress" text, "lastdispatcheddatetime" timestamp, "dispatchedassetcount" integer, "totalassetcount" integer, "isspecifiedserialno" boolean, "stocklocation_dispatchpalletcount" integer, "isnotspecifiedserialno" boolean, "dispatchorderpriorityid" integer, "priorityname" text, "availabletoprocessdatetime" timestamp, "isrepatriation" boolean, "ownerclientid" integer, "ownerclientname" text, "pickingcompletedate" date, "hasnonzerotransportcostdispatchloadorder" boolean);
CREATE FUNCTION dbo."usp_getdispatchorder_list"("clientporef" text DEFAULT NULL, "dispatchorderno" integer DEFAULT NULL, "dispatchtoclientid" integer DEFAULT NULL, "dispatchordertypeid" integer DEFAULT NULL, "orderdatefrom" date DEFAULT NULL, "orderdateto" date DEFAULT NULL, "consignmentclientid" integer DEFAULT NULL, "filterdispatchorderstatusid" integer DEFAULT NULL, "isspecifiedserialno" boolean DEFAULT NULL, "isnotspecifiedserialno" boolean DEFAULT NULL, "dispatchorderpriorityid" integer DEFAULT NULL, "isrepatriation" boolean DEFAULT NULL, "ownerclientid" integer DEFAULT NULL, "hasnonzerotransportcostdispatchloadorder" boolean DEFAULT NULL)
RETURNS SETOF dbo."usp_getdispatchorder_list_row" LANGUAGE sql STABLE AS $$
    SELECT t.clientporef, (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.consignmentclientid), t.dispatchorderid,
           t.dispatchorderno, (SELECT x.dispatchordertypename FROM dbo.dispatchordertype x WHERE x.dispatchordertypeid = t.dispatchordertypeid),
           t.dispatchtoclientid, (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.dispatchtoclientid), t.orderdatetime,
           t.trafficlightid, t.dispatchorderstatusname, t.dispatchordertypeid, t.consignmentclientid,
           (SELECT coalesce(sum(a.maxassetcount), 0)::int FROM dbo.dispatchorderassettype a WHERE a.dispatchorderid = t.dispatchorderid),
           t.filterdispatchorderstatusid, t.dispatchordernotext, t.dispatchtofulladdress, t.lastdispatcheddatetime, t.dispatchedassetcount,
           t.totalassetcount, t.isspecifiedserialno, t.stocklocation_dispatchpalletcount, t.isnotspecifiedserialno, t.dispatchorderpriorityid,
           t.priorityname, t.availabletoprocessdatetime, t.isrepatriation, t.ownerclientid,
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.ownerclientid), t.pickingcompletedate,
           dbo.DispatchOrder_HasTransportCost(t.dispatchorderid)
    FROM dbo.dispatchorder t
    WHERE ($1 IS NULL OR upper(t.clientporef) = upper(btrim($1)))
      AND ($2 IS NULL OR t.dispatchorderno = $2)
      AND ($3 IS NULL OR t.dispatchtoclientid = $3)
      AND ($4 IS NULL OR t.dispatchordertypeid = $4)
      AND ($5 IS NULL OR t.orderdatetime >= $5)
      AND ($6 IS NULL OR t.orderdatetime < $6 + 1)
      AND ($7 IS NULL OR t.consignmentclientid = $7)
      AND ($8 IS NULL OR CASE $8 WHEN -1 THEN dbo.DispatchOrder_IsOpen(t) WHEN -2 THEN NOT coalesce(t.iscancelled, false)
                                 ELSE coalesce(t.filterdispatchorderstatusid, 1) = $8 END)
      AND (NOT coalesce($9, false) OR t.isspecifiedserialno)
      AND (NOT coalesce($10, false) OR NOT coalesce(t.isspecifiedserialno, false))
      AND ($11 IS NULL OR t.dispatchorderpriorityid = $11)
      AND (NOT coalesce($12, false) OR t.isrepatriation)
      AND ($13 IS NULL OR t.ownerclientid = $13)
      AND (NOT coalesce($14, false) OR dbo.DispatchOrder_HasTransportCost(t.dispatchorderid))
    ORDER BY t.dispatchorderid
$$;

-- Dispatch order drop-downs: IsAllOpen keeps the open orders; with a load, the open orders and those on that load.
CREATE TYPE dbo."usp_getdispatchorder_simplelist_row" AS ("dispatchorderid" integer, "consignmentclientid" integer, "dispatchorderfullname" text, "isallopen" boolean, "dispatchloadid" integer);
CREATE FUNCTION dbo."usp_getdispatchorder_simplelist"("consignmentclientid" integer DEFAULT NULL, "isallopen" boolean DEFAULT NULL, "dispatchloadid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getdispatchorder_simplelist_row" LANGUAGE sql STABLE AS $$
    SELECT t.dispatchorderid, t.consignmentclientid, t.dispatchorderfullname, dbo.DispatchOrder_IsOpen(t), $3
    FROM dbo.dispatchorder t
    WHERE ($1 IS NULL OR t.consignmentclientid = $1)
      AND (NOT coalesce($2, false) OR dbo.DispatchOrder_IsOpen(t))
      AND ($3 IS NULL OR dbo.DispatchOrder_IsOpen(t)
           OR EXISTS (SELECT 1 FROM dbo.dispatchloadorder lo WHERE lo.dispatchorderid = t.dispatchorderid AND lo.dispatchloadid = $3))
    ORDER BY t.dispatchorderid
$$;

-- Dispatch load drop-downs: IsAllOpen keeps the loads neither dispatched nor cancelled.
CREATE TYPE dbo."usp_getdispatchload_simplelist_row" AS ("dispatchloadid" integer, "dispatchloadnotext" text, "isallopen" boolean);
CREATE FUNCTION dbo."usp_getdispatchload_simplelist"("isallopen" boolean DEFAULT NULL)
RETURNS SETOF dbo."usp_getdispatchload_simplelist_row" LANGUAGE sql STABLE AS $$
    SELECT t.dispatchloadid, t.dispatchloadnotext, coalesce(t.filterdispatchloadstatusid, 1) NOT IN (3, 4)
    FROM dbo.dispatchload t
    WHERE NOT coalesce($1, false) OR coalesce(t.filterdispatchloadstatusid, 1) NOT IN (3, 4)
    ORDER BY t.dispatchloadid
$$;

-- Dispatch Load Details' Dispatch Orders grid: each order on the load with its transport cost, the load's number and
-- who last changed the row (usp_SaveDispatchLoadOrder).
CREATE TYPE dbo."usp_getdispatchloadorder_row" AS ("dispatchloadid" integer, "dispatchloadorderid" integer, "dispatchorderid" integer, "lastupdatedtext" text, "transportcost" numeric, "dispatchloadnotext" text);
CREATE FUNCTION dbo."usp_getdispatchloadorder"("dispatchloadid" integer DEFAULT NULL, "dispatchorderid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getdispatchloadorder_row" LANGUAGE sql STABLE AS $$
    SELECT t.dispatchloadid, t.dispatchloadorderid, t.dispatchorderid, t.lastupdatedtext, t.transportcost,
           (SELECT d.dispatchloadnotext FROM dbo.dispatchload d WHERE d.dispatchloadid = t.dispatchloadid)
    FROM dbo.dispatchloadorder t
    WHERE ($1 IS NULL OR t.dispatchloadid = $1)
      AND ($2 IS NULL OR t.dispatchorderid = $2)
    ORDER BY t.dispatchloadorderid
$$;

CREATE FUNCTION dbo."usp_savedispatchloadorder"("dispatchloadid" integer DEFAULT NULL, INOUT "dispatchloadorderid" integer DEFAULT NULL, "dispatchorderid" integer DEFAULT NULL, "transportcost" numeric DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $2 IS NULL OR $2 = 0 THEN
        INSERT INTO dbo."dispatchloadorder" AS t ("dispatchloadid", "dispatchorderid", "transportcost") VALUES ($1, $3, $4) RETURNING t."dispatchloadorderid" INTO "usp_savedispatchloadorder"."dispatchloadorderid";
    ELSE
        UPDATE dbo."dispatchloadorder" AS t SET "dispatchloadid" = $1, "dispatchorderid" = $3, "transportcost" = $4 WHERE t."dispatchloadorderid" = $2;
    END IF;
    UPDATE dbo."dispatchloadorder" AS t SET "lastupdatedtext" = dbo.SavedByText()
    WHERE t."dispatchloadorderid" = "usp_savedispatchloadorder"."dispatchloadorderid";
END $$;

-- The dispatch-to clients of the load's orders (the load's filters).
CREATE TYPE dbo."usp_getclient_dispatchtoclientbydispatchloadid_row" AS ("dispatchloadid" integer, "dispatchtoclientid" integer, "dispatchtoclientname" text);
CREATE FUNCTION dbo."usp_getclient_dispatchtoclientbydispatchloadid"("dispatchloadid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getclient_dispatchtoclientbydispatchloadid_row" LANGUAGE sql STABLE AS $$
    SELECT DISTINCT lo.dispatchloadid, c.clientid, c.clientname
    FROM dbo.dispatchloadorder lo JOIN dbo.dispatchorder o ON o.dispatchorderid = lo.dispatchorderid
    JOIN dbo.client c ON c.clientid = o.dispatchtoclientid
    WHERE lo.dispatchloadid = $1
    ORDER BY c.clientname
$$;

-- Dispatch Order Details' Files tab: each file with its name and who added it (usp_SaveDispatchOrderFile).
CREATE TYPE dbo."usp_getdispatchorderfile_row" AS ("dispatchorderfileid" integer, "dispatchorderid" integer, "filerefid" integer, "lastupdatedtext" text, "filereffullname" text);
CREATE FUNCTION dbo."usp_getdispatchorderfile"("dispatchorderid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getdispatchorderfile_row" LANGUAGE sql STABLE AS $$
    SELECT t.dispatchorderfileid, t.dispatchorderid, t.filerefid, t.lastupdatedtext, dbo.ClientInvoiceFile_Name(t.filerefid)
    FROM dbo.dispatchorderfile t
    WHERE ($1 IS NULL OR t.dispatchorderid = $1)
    ORDER BY t.dispatchorderfileid
$$;

CREATE FUNCTION dbo."usp_savedispatchorderfile"(INOUT "dispatchorderfileid" integer DEFAULT NULL, "dispatchorderid" integer DEFAULT NULL, "filerefid" integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $1 IS NULL OR $1 = 0 THEN
        INSERT INTO dbo."dispatchorderfile" AS t ("dispatchorderid", "filerefid") VALUES ($2, $3) RETURNING t."dispatchorderfileid" INTO "usp_savedispatchorderfile"."dispatchorderfileid";
    ELSE
        UPDATE dbo."dispatchorderfile" AS t SET "dispatchorderid" = $2, "filerefid" = $3 WHERE t."dispatchorderfileid" = $1;
    END IF;
    UPDATE dbo."dispatchorderfile" AS t SET "lastupdatedtext" = dbo.SavedByText()
    WHERE t."dispatchorderfileid" = "usp_savedispatchorderfile"."dispatchorderfileid";
END $$;

-- Silos/DispatchOrderAssetType: a saved asset line records who saved it and when (the order's asset grid).
CREATE FUNCTION dbo."usp_savedispatchorderassettype"("assetmodelid" integer DEFAULT NULL, "assettypeid" integer DEFAULT NULL, INOUT "dispatchorderassettypeid" integer DEFAULT NULL, "dispatchorderid" integer DEFAULT NULL, "maxassetcount" integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $3 IS NULL OR $3 = 0 THEN
        INSERT INTO dbo."dispatchorderassettype" AS t ("assetmodelid", "assettypeid", "dispatchorderid", "maxassetcount") VALUES ($1, $2, $4, $5) RETURNING t."dispatchorderassettypeid" INTO "usp_savedispatchorderassettype"."dispatchorderassettypeid";
    ELSE
        UPDATE dbo."dispatchorderassettype" AS t SET "assetmodelid" = $1, "assettypeid" = $2, "dispatchorderid" = $4, "maxassetcount" = $5 WHERE t."dispatchorderassettypeid" = $3;
    END IF;
    UPDATE dbo."dispatchorderassettype" AS t SET "lastupdatedtext" = dbo.SavedByText()
    WHERE t."dispatchorderassettypeid" = "usp_savedispatchorderassettype"."dispatchorderassettypeid";
END $$;

-- Dispatch Order Details' Assets tab and the dispatch order reports: the order's assets, of the status asked, with
-- who approved each, its handling unit and warehouse place.
CREATE TYPE dbo."usp_getsalesorderline_bydispatchorderid_row" AS ("assettypeid" integer, "assettypename" text, "salesorderlineid" integer, "dispatchorderid" integer, "assetid" integer, "salesorderid" integer, "assetserialno" text, "trafficlightid" integer, "assetmodelname" text, "ownerclientname" text, "dispatchedtext" text, "dispatchapprovedstatusname" text, "consignmentclientname" text, "modelgroupname" text, "servicecontractname" text, "locationname" text, "assetmodelid" integer, "dispatchapprovedstatusid" integer, "criticalfailurecategoryname" text, "dispatchlayerstocklocationfullname" text, "stocklayerstocklocationfullname" text, "dispatchapproveddate" date, "dispatchapproveduserinitials" text, "handlingunitstocklocationname" text, "stocklocationstocklocationname" text, "returnreasonname" text);
CREATE FUNCTION dbo."usp_getsalesorderline_bydispatchorderid"("assettypeid" integer DEFAULT NULL, "dispatchorderid" integer DEFAULT NULL, "assetmodelid" integer DEFAULT NULL, "dispatchapprovedstatusid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_bydispatchorderid_row" LANGUAGE sql STABLE AS $$
    SELECT t.assettypeid, coalesce(t.assettypename, (SELECT x.assettypename FROM dbo.assettype x WHERE x.assettypeid = t.assettypeid)),
           t.salesorderlineid, t.dispatchorderid, t.assetid, t.salesorderid, t.assetserialno, t.trafficlightid,
           coalesce(t.assetmodelname, (SELECT x.assetmodelname FROM dbo.assetmodel x WHERE x.assetmodelid = t.assetmodelid)),
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = dbo.SalesOrderLine_OwnerClientID(t)), t.dispatchedtext,
           (SELECT x.dispatchapprovedstatusname FROM dbo.dispatchapprovedstatus x WHERE x.dispatchapprovedstatusid = t.dispatchapprovedstatusid),
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.consignmentclientid),
           (SELECT x.modelgroupname FROM dbo.modelgroup x WHERE x.modelgroupid = t.modelgroupid),
           (SELECT x.servicecontractname FROM dbo.servicecontract x WHERE x.servicecontractid = t.servicecontractid),
           (SELECT x.locationname FROM dbo.location x WHERE x.locationid = dbo.SalesOrderLine_LocationID(t)),
           t.assetmodelid, t.dispatchapprovedstatusid,
           (SELECT x.failurecategoryname FROM dbo.failurecategory x WHERE x.failurecategoryid = t.criticalfailurecategoryid),
           t.dispatchlayerstocklocationfullname, t.stocklayerstocklocationfullname, t.dispatchapproveddate,
           coalesce(t.dispatchapproveduserinitials, (SELECT u.userinitials FROM dbo.dbuser u WHERE u.dbuserid = t.dispatchapprovedbyuid)),
           dbo.SalesOrderLine_HandlingUnitName(t), dbo.SalesOrderLine_PlaceName(t),
           (SELECT x.returnreasonname FROM dbo.returnreason x WHERE x.returnreasonid = t.returnreasonid)
    FROM dbo.salesorderline t
    WHERE ($1 IS NULL OR t.assettypeid = $1)
      AND ($2 IS NULL OR t.dispatchorderid = $2)
      AND ($3 IS NULL OR t.assetmodelid = $3)
      AND ($4 IS NULL OR t.dispatchapprovedstatusid = $4)
    ORDER BY t.salesorderlineid
$$;

-- Dispatch Load Details' Assets tab and its Excel export: the assets on the load, of the dispatch-to client, type and
-- model asked, with their order's number and the warehouse place their pallet stands in.
CREATE TYPE dbo."usp_getsalesorderline_bydispatchloadid_row" AS ("assetid" integer, "assetmodelid" integer, "assetmodelname" text, "assetserialno" text, "assettypeid" integer, "assettypename" text, "consignmentclientname" text, "dispatchorderid" integer, "locationname" text, "modelgroupname" text, "ownerclientname" text, "salesorderlineid" integer, "trafficlightid" integer, "dispatchloadid" integer, "dispatchtoclientname" text, "dispatchtoclientid" integer, "stocklocationstocklocationname" text, "criticalfailurecategoryname" text, "dispatchlayerstocklocationfullname" text, "assetstatusname" text, "dispatchapprovedstatusname" text, "dispatchorderno" integer, "returnreasonname" text);
CREATE FUNCTION dbo."usp_getsalesorderline_bydispatchloadid"("assetmodelid" integer DEFAULT NULL, "assettypeid" integer DEFAULT NULL, "dispatchloadid" integer DEFAULT NULL, "dispatchtoclientid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_bydispatchloadid_row" LANGUAGE sql STABLE AS $$
    SELECT t.assetid, t.assetmodelid, coalesce(t.assetmodelname, (SELECT x.assetmodelname FROM dbo.assetmodel x WHERE x.assetmodelid = t.assetmodelid)),
           t.assetserialno, t.assettypeid, coalesce(t.assettypename, (SELECT x.assettypename FROM dbo.assettype x WHERE x.assettypeid = t.assettypeid)),
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.consignmentclientid), t.dispatchorderid,
           (SELECT x.locationname FROM dbo.location x WHERE x.locationid = dbo.SalesOrderLine_LocationID(t)),
           (SELECT x.modelgroupname FROM dbo.modelgroup x WHERE x.modelgroupid = t.modelgroupid),
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = dbo.SalesOrderLine_OwnerClientID(t)), t.salesorderlineid, t.trafficlightid, t.dispatchloadid,
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = o.dispatchtoclientid), o.dispatchtoclientid,
           coalesce((SELECT max(s.parentstocklocationname) FROM dbo.stocklocation s WHERE s.stocklocationtypeid = 8
                     AND upper(dbo.DispatchPallet_Name(s)) = upper(t.dispatchpalletstocklocationname)), dbo.SalesOrderLine_PlaceName(t)),
           (SELECT x.failurecategoryname FROM dbo.failurecategory x WHERE x.failurecategoryid = t.criticalfailurecategoryid),
           t.dispatchlayerstocklocationfullname, (SELECT x.assetstatusname FROM dbo.assetstatus x WHERE x.assetstatusid = t.assetstatusid),
           (SELECT x.dispatchapprovedstatusname FROM dbo.dispatchapprovedstatus x WHERE x.dispatchapprovedstatusid = t.dispatchapprovedstatusid),
           o.dispatchorderno, (SELECT x.returnreasonname FROM dbo.returnreason x WHERE x.returnreasonid = t.returnreasonid)
    FROM dbo.salesorderline t LEFT JOIN dbo.dispatchorder o ON o.dispatchorderid = t.dispatchorderid
    WHERE t.dispatchloadid = $3
      AND ($1 IS NULL OR t.assetmodelid = $1)
      AND ($2 IS NULL OR t.assettypeid = $2)
      AND ($4 IS NULL OR o.dispatchtoclientid = $4)
    ORDER BY t.salesorderlineid
$$;

-- Dispatch Pallet Details' Assets tab and its Excel export: the assets picked onto the pallet (on it, loaded or
-- dispatched), of the layer asked, each with its layer and order.
CREATE TYPE dbo."usp_getasset_dispatchpalletlist_row" AS ("assetid" integer, "assetmodelname" text, "assetserialno" text, "assettypename" text, "consignmentclientname" text, "dispatchlayerstocklocationid" integer, "dispatchpalletstocklocationid" integer, "modelgroupname" text, "ownerclientname" text, "salesorderno" integer, "servicecontractname" text, "dispatchapprovedstatusname" text, "criticalfailurecategoryname" text, "dispatchlayerstocklocationno" text, "dispatchorderno" integer, "trafficlightid" integer, "assetstatusname" text, "returnreasonname" text);
CREATE FUNCTION dbo."usp_getasset_dispatchpalletlist"("dispatchlayerstocklocationid" integer DEFAULT NULL, "dispatchpalletstocklocationid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getasset_dispatchpalletlist_row" LANGUAGE sql STABLE AS $$
    SELECT a.assetid, (SELECT x.assetmodelname FROM dbo.assetmodel x WHERE x.assetmodelid = coalesce(l.assetmodelid, a.assetmodelid)),
           a.assetserialno, (SELECT x.assettypename FROM dbo.assettype x WHERE x.assettypeid = coalesce(l.assettypeid, a.assettypeid)),
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = coalesce(l.consignmentclientid, a.consignmentclientid)),
           y.stocklocationid, p.stocklocationid,
           (SELECT x.modelgroupname FROM dbo.modelgroup x WHERE x.modelgroupid = a.modelgroupid),
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = coalesce(l.ownerclientid, a.ownerclientid)),
           (SELECT coalesce(o.salesorderno, o.salesorderid) FROM dbo.salesorder o WHERE o.salesorderid = l.salesorderid),
           (SELECT x.servicecontractname FROM dbo.servicecontract x WHERE x.servicecontractid = coalesce(l.servicecontractid, a.servicecontractid)),
           (SELECT x.dispatchapprovedstatusname FROM dbo.dispatchapprovedstatus x WHERE x.dispatchapprovedstatusid = l.dispatchapprovedstatusid),
           (SELECT x.failurecategoryname FROM dbo.failurecategory x WHERE x.failurecategoryid = a.criticalfailurecategoryid),
           l.dispatchlayerstocklocationname, (SELECT d.dispatchorderno FROM dbo.dispatchorder d WHERE d.dispatchorderid = l.dispatchorderid),
           a.trafficlightid, (SELECT x.assetstatusname FROM dbo.assetstatus x WHERE x.assetstatusid = coalesce(l.assetstatusid, a.assetstatusid)),
           (SELECT x.returnreasonname FROM dbo.returnreason x WHERE x.returnreasonid = coalesce(l.returnreasonid, a.returnreasonid))
    FROM dbo.stocklocation p
    JOIN dbo.salesorderline l ON upper(l.dispatchpalletstocklocationname) = upper(dbo.DispatchPallet_Name(p)) AND l.dispatchapprovedstatusid IN (2, 3, 4)
    JOIN dbo.asset a ON a.assetid = l.assetid
    LEFT JOIN dbo.stocklocation y ON y.stocklocationtypeid = 9 AND y.parentstocklocationid = p.stocklocationid
        AND y.stocklocationno::text = l.dispatchlayerstocklocationname
    WHERE p.stocklocationtypeid = 8 AND p.stocklocationid = $2
      AND ($1 IS NULL OR y.stocklocationid = $1)
    ORDER BY l.dispatchlayerstocklocationname, a.assetserialno
$$;

-- Stock Cages for Picking's child rows: per stock cage, each order made available to pick with assets in it still to
-- pick, under the same filters as its cages (usp_GetDispatchOrderStockLocation_StockCageFullList); StockLocationID is
-- the cage, which joins the rows to their cage.
CREATE TYPE dbo."usp_getdispatchorderstocklocation_list_row" AS ("availabletoprocessdate" date, "consignmentclientname" text, "dispatchorderassetcount" integer, "dispatchorderid" integer, "dispatchordernotext" text, "dispatchorderpriorityid" integer, "handlingunitstocklocationname" text, "locationid" integer, "priorityname" text, "stockcagestocklocationname" text, "stocklocationid" integer, "stocklocationstocklocationid" integer, "trafficlightid" integer);
CREATE FUNCTION dbo."usp_getdispatchorderstocklocation_list"("dispatchorderpriorityid" integer DEFAULT NULL, "locationid" integer DEFAULT NULL, "stockcagestocklocationname" text DEFAULT NULL, "handlingunitstocklocationname" text DEFAULT NULL, "stocklocationstocklocationid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getdispatchorderstocklocation_list_row" LANGUAGE sql STABLE AS $$
    SELECT o.availabletoprocessdatetime::date, (SELECT x.clientname FROM dbo.client x WHERE x.clientid = o.consignmentclientid),
           count(*)::int, o.dispatchorderid, o.dispatchordernotext, o.dispatchorderpriorityid, max(dbo.SalesOrderLine_HandlingUnitName(l)),
           max(dbo.SalesOrderLine_LocationID(l)), (SELECT x.priorityname FROM dbo.dispatchorderpriority x WHERE x.dispatchorderpriorityid = o.dispatchorderpriorityid),
           dbo.SalesOrderLine_StockCageName(l), dbo.StockCage_ID(dbo.SalesOrderLine_StockCageName(l)),
           (SELECT min(s.stocklocationid) FROM dbo.stocklocation s WHERE s.stocklocationname = max(dbo.SalesOrderLine_PlaceName(l))), 1
    FROM dbo.salesorderline l JOIN dbo.dispatchorder o ON o.dispatchorderid = l.dispatchorderid
    WHERE l.dispatchapprovedstatusid = 1 AND o.isavailabletoprocess AND dbo.SalesOrderLine_IsInStock(l)
      AND ($1 IS NULL OR o.dispatchorderpriorityid = $1)
      AND ($2 IS NULL OR dbo.SalesOrderLine_LocationID(l) = $2)
      AND ($3 IS NULL OR upper(dbo.SalesOrderLine_StockCageName(l)) = upper(btrim($3)))
      AND ($4 IS NULL OR upper(dbo.SalesOrderLine_HandlingUnitName(l)) = upper(btrim($4)))
      AND ($5 IS NULL OR dbo.SalesOrderLine_PlaceName(l) = (SELECT s.stocklocationname FROM dbo.stocklocation s WHERE s.stocklocationid = $5))
    GROUP BY dbo.SalesOrderLine_StockCageName(l), o.dispatchorderid
    ORDER BY 10, o.dispatchorderpriorityid, 1
$$;

-- Dispatch Load Details' haulier drop-down: the (active, for a new load) hauliers of the load type, a haulier with no
-- load type serving either.
CREATE TYPE dbo."usp_gethaulier_bydispatchloadtypeid_row" AS ("haulierid" integer, "hauliername" text, "isactive" boolean, "loadtypeid" integer);
CREATE FUNCTION dbo."usp_gethaulier_bydispatchloadtypeid"("isactive" boolean DEFAULT NULL, "loadtypeid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_gethaulier_bydispatchloadtypeid_row" LANGUAGE sql STABLE AS $$
    SELECT t.haulierid, t.hauliername, t.isactive, t.loadtypeid
    FROM dbo.haulier t
    WHERE (NOT coalesce($1, false) OR t.isactive)
      AND ($2 IS NULL OR t.loadtypeid IS NULL OR t.loadtypeid = $2)
    ORDER BY t.hauliername
$$;

-- Load types: Collection is load type 2 (Enums.LoadType).
CREATE TYPE dbo."usp_getloadtype_row" AS ("loadtypeid" integer, "loadtypename" text, "iscollection" boolean);
CREATE FUNCTION dbo."usp_getloadtype"()
RETURNS SETOF dbo."usp_getloadtype_row" LANGUAGE sql STABLE AS $$
    SELECT t.loadtypeid, t.loadtypename, t.loadtypeid = 2
    FROM dbo.loadtype t
    ORDER BY t.loadtypeid
$$;

-- Dispatch Order Picking's Processed tab: the order's movements, in the stock cage asked, made by this user and today
-- when those boxes are ticked.
CREATE TYPE dbo."usp_getmovement_dispatchorderprocessedlist_row" AS ("assetmodelname" text, "assetserialno" text, "assettypename" text, "iscurrentuser" boolean, "isrecent" boolean, "modelgroupname" text, "ownerclientname" text, "servicecontractname" text, "movementid" integer, "tostocklocationfullname" text, "addedtext" text, "toparentstocklocationid" integer, "tostocklocationid" integer, "istodispatchlayer" boolean, "assetstatusname" text, "dispatchapprovedstatusname" text, "trafficlightid" integer, "consignmentclientname" text, "stockcagestocklocationname" text, "failurecategoryname" text, "dispatchorderid" integer, "istostocklayer" boolean);
CREATE FUNCTION dbo."usp_getmovement_dispatchorderprocessedlist"("iscurrentuser" boolean DEFAULT NULL, "isrecent" boolean DEFAULT NULL, "stockcagestocklocationname" text DEFAULT NULL, "dispatchorderid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getmovement_dispatchorderprocessedlist_row" LANGUAGE sql STABLE AS $$
    SELECT (SELECT x.assetmodelname FROM dbo.assetmodel x WHERE x.assetmodelid = t.assetmodelid), t.assetserialno,
           (SELECT x.assettypename FROM dbo.assettype x WHERE x.assettypeid = t.assettypeid),
           t.addedbyuid = dbo.fn_CurrentDBUserID(), t.addeddatetime >= current_date,
           (SELECT x.modelgroupname FROM dbo.modelgroup x WHERE x.modelgroupid = t.modelgroupid),
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = coalesce(t.ownerclientid, l.ownerclientid, l.compositeownerclientid)),
           (SELECT x.servicecontractname FROM dbo.servicecontract x WHERE x.servicecontractid = t.servicecontractid),
           t.movementid, t.tostocklocationfullname, t.addedtext, t.toparentstocklocationid, t.tostocklocationid,
           coalesce((SELECT s.stocklocationtypeid = 9 FROM dbo.stocklocation s WHERE s.stocklocationid = t.tostocklocationid), false),
           (SELECT x.assetstatusname FROM dbo.assetstatus x WHERE x.assetstatusid = l.assetstatusid),
           (SELECT x.dispatchapprovedstatusname FROM dbo.dispatchapprovedstatus x WHERE x.dispatchapprovedstatusid = l.dispatchapprovedstatusid),
           t.trafficlightid, (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.consignmentclientid),
           dbo.SalesOrderLine_StockCageName(l),
           (SELECT x.failurecategoryname FROM dbo.failurecategory x WHERE x.failurecategoryid = l.criticalfailurecategoryid),
           t.dispatchorderid, coalesce(t.istostocklayer, false)
    FROM dbo.movement t LEFT JOIN dbo.salesorderline l ON l.salesorderlineid = t.salesorderlineid
    WHERE t.dispatchorderid = $4
      AND (NOT coalesce($1, false) OR t.addedbyuid = dbo.fn_CurrentDBUserID())
      AND (NOT coalesce($2, false) OR t.addeddatetime >= current_date)
      AND ($3 IS NULL OR upper(dbo.SalesOrderLine_StockCageName(l)) = upper(btrim($3)))
    ORDER BY t.movementid DESC
$$;

-- Asset Destruction's list of a stock cage: each asset with its badge and label clients and its order's receipt
-- reference.
CREATE TYPE dbo."usp_getsalesorderline_operativedestructionlist_row" AS ("assetid" integer, "assetmodelname" text, "assetserialno" text, "assetstatusname" text, "assettypename" text, "badgeclientname" text, "consignmentclientid" integer, "destroyedtext" text, "isdestroyed" boolean, "labelclientname" text, "manufacturername" text, "ownerclientname" text, "salesorderid" integer, "salesorderlineid" integer, "servicecontractname" text, "trafficlightid" integer, "weighbridgeticketname" text, "stockcagestocklocationname" text, "stocklayerstocklocationfullname" text);
CREATE FUNCTION dbo."usp_getsalesorderline_operativedestructionlist"("stockcagestocklocationname" text DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_operativedestructionlist_row" LANGUAGE sql STABLE AS $$
    SELECT t.assetid, t.assetmodelname, t.assetserialno, (SELECT x.assetstatusname FROM dbo.assetstatus x WHERE x.assetstatusid = t.assetstatusid),
           t.assettypename, (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.badgeclientid), t.consignmentclientid, t.destroyedtext,
           t.isdestroyed, (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.labelclientid), t.manufacturername,
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = dbo.SalesOrderLine_OwnerClientID(t)), t.salesorderid, t.salesorderlineid,
           (SELECT x.servicecontractname FROM dbo.servicecontract x WHERE x.servicecontractid = t.servicecontractid), t.trafficlightid,
           dbo.SalesOrderLine_ReceiptRef(t), t.stockcagestocklocationname, t.stocklayerstocklocationfullname
    FROM dbo.salesorderline t
    WHERE ($1 IS NULL OR upper(t.stockcagestocklocationname) = upper($1))
    ORDER BY t.salesorderlineid
$$;

-- Certificate of Destruction and its reports: the certificate with the set-up's document control text, the consignment
-- client's WEEE contact and the destruction permit in force on the destroyed date (a WEEE permit makes a WEEE
-- certificate).
CREATE TYPE dbo."usp_getdestructioncertificate_row" AS ("assetqty" integer, "assettypename" text, "certificateno" integer, "certificatenotext" text, "consignmentclientmainphoneno" text, "consignmentclientname" text, "destroyeddate" date, "destructioncertificateid" integer, "documentcontroltext" text, "ewccode" text, "signatureimage" bytea, "weeecontactname" text, "weeecontactposition" text, "weight" numeric, "consignmentclientfulladdress" text, "signedtext" text, "signedbyuserdisplayname" text, "weighttext" text, "issigned" boolean, "assetfilerefid" integer, "certificatefilerefid" integer, "certificatefilenameprefix" text, "isunsigned" boolean, "destructioncertificatestatusname" text, "trafficlightid" integer, "isweee" boolean, "permitno" text);
CREATE FUNCTION dbo."usp_getdestructioncertificate"("destructioncertificateid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getdestructioncertificate_row" LANGUAGE sql STABLE AS $$
    SELECT t.assetqty, (SELECT x.assettypename FROM dbo.assettype x WHERE x.assettypeid = t.assettypeid), t.certificateno, t.certificatenotext,
           t.consignmentclientmainphoneno, (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.consignmentclientid), t.destroyeddate,
           t.destructioncertificateid,
           coalesce(t.documentcontroltext, (SELECT c.destructioncertificatedocumentcontroltext FROM dbo.config c ORDER BY c.configid LIMIT 1)),
           t.ewccode, t.signatureimage, coalesce(t.weeecontactname, nullif(concat_ws(' ', w.firstname, w.lastname), '')),
           coalesce(t.weeecontactposition, w.position), t.weight, t.consignmentclientfulladdress, t.signedtext, t.signedbyuserdisplayname,
           t.weighttext, t.issigned, t.assetfilerefid, t.certificatefilerefid, t.certificatefilenameprefix, t.isunsigned,
           (SELECT x.destructioncertificatestatusname FROM dbo.destructioncertificatestatus x WHERE x.destructioncertificatestatusid = t.destructioncertificatestatusid),
           t.trafficlightid, coalesce(p.isweee, t.isweee), coalesce(p.permitno, t.permitno)
    FROM dbo.destructioncertificate t
    LEFT JOIN LATERAL (SELECT x.* FROM dbo.contact x WHERE x.clientid = t.consignmentclientid AND x.isweee
                       ORDER BY x.isactive DESC, x.contactid LIMIT 1) w ON true
    LEFT JOIN LATERAL (SELECT x.* FROM dbo.destructionpermit x WHERE coalesce(t.destroyeddate, current_date) BETWEEN coalesce(x.fromdate, '-infinity')
                       AND coalesce(x.todate, 'infinity') ORDER BY x.fromdate DESC NULLS LAST LIMIT 1) p ON true
    WHERE ($1 IS NULL OR t.destructioncertificateid = $1)
    ORDER BY t.destructioncertificateid
$$;
