-- Dispatch (Dispatch Orders and their import, Stock Cages for Picking, Dispatch Loads), written by hand. The
-- assets of a dispatch order are its consignment client's lines in stock that the order's import (or the
-- dispatch approval) puts on it: status Dispatch Approved (8), dispatch approved status 1. Picking a stock
-- cage puts the order's assets in it on a dispatch pallet (dispatch approved status 2 On Pallet); adding the
-- order to a dispatch load and dispatching the load dispatches the picked assets (status Dispatched 7,
-- dispatch approved status 4) and completes the orders. DispatchOrder_CalcTotals counts an order's totals from
-- its lines and the rows of its two imports. 210_functions_silos.sql leaves these procedures to this file.

-- The pick priorities the code names (Enums.DispatchOrderPriority); 205 passes their table by (its name column
-- is PriorityName).
INSERT INTO dbo.dispatchorderpriority (dispatchorderpriorityid, priorityname) VALUES (1, 'High'), (2, 'Medium'), (3, 'Low')
ON CONFLICT (dispatchorderpriorityid) DO NOTHING;

ALTER TABLE dbo.dispatchorderimport
    ADD COLUMN IF NOT EXISTS "RowNo" integer,
    ADD COLUMN IF NOT EXISTS "AssetSerialNo" varchar(25),
    ADD COLUMN IF NOT EXISTS "IsValid" boolean,
    ADD COLUMN IF NOT EXISTS "ErrorMessage" varchar(1000),
    ADD COLUMN IF NOT EXISTS "DispatchOrderID" integer;

CREATE FUNCTION dbo.usp_ProcessDispatchOrder_CalcTotals(DispatchOrderID integer DEFAULT NULL, IsUpdated boolean DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    UPDATE dbo.dispatchorder o SET
        dispatchorderno = coalesce(o.dispatchorderno, o.dispatchorderid),
        dispatchordernotext = 'DO' || lpad(coalesce(o.dispatchorderno, o.dispatchorderid)::text, 6, '0'),
        dispatchorderfullname = 'DO' || lpad(coalesce(o.dispatchorderno, o.dispatchorderid)::text, 6, '0')
            || coalesce(' ' || (SELECT c.clientname FROM dbo.client c WHERE c.clientid = o.dispatchtoclientid), ''),
        orderdatetime = coalesce(o.orderdatetime, localtimestamp),
        dispatchtofulladdress = (SELECT dbo.Address_ShortText(a) FROM dbo.address a WHERE a.addressid = o.dispatchtoaddressid),
        priorityname = (SELECT p.priorityname FROM dbo.dispatchorderpriority p WHERE p.dispatchorderpriorityid = o.dispatchorderpriorityid),
        isnotspecifiedserialno = NOT o.isspecifiedserialno,
        totalassetcount = l.total, dispatchapprovedassetcount = l.approved, dispatchedassetcount = l.dispatched,
        pickedpercent = CASE WHEN l.total = 0 THEN 0 ELSE round(100.0 * l.picked / l.total, 2) END,
        pickedmovementcount = l.picked,
        isallassetsdispatched = l.total > 0 AND l.dispatched = l.total,
        pickingcompletedate = CASE WHEN l.total > 0 AND l.picked = l.total THEN coalesce(o.pickingcompletedate, current_date) END,
        stocklocation_stockcagecount = l.cages, stocklocation_dispatchpalletcount = l.pallets,
        hasdispatchorderstocklocation = l.cages > 0,
        dispatchorderimport_validcount = i.valid, dispatchorderimport_invalidcount = i.invalid,
        hasvalidimport = i.valid > 0, hasinvalidimport = i.invalid > 0, hasdispatchorderimport = i.valid + i.invalid > 0,
        hasnodispatchorderimport = i.valid + i.invalid = 0,
        undodispatchapprovalimport_validcount = u.valid, undodispatchapprovalimport_invalidcount = u.invalid,
        hasundodispatchapprovalimport_validimport = u.valid > 0, hasundodispatchapprovalimport_invalidimport = u.invalid > 0,
        hasundodispatchapprovalimport = u.valid + u.invalid > 0, hasnoundodispatchapprovalimport = u.valid + u.invalid = 0,
        subtitletext = 'DO' || lpad(coalesce(o.dispatchorderno, o.dispatchorderid)::text, 6, '0')
            || coalesce(' ' || (SELECT c.clientname FROM dbo.client c WHERE c.clientid = o.dispatchtoclientid), ''),
        isnotavailabletoprocess = NOT o.isavailabletoprocess, isnotcomplete = NOT o.iscomplete,
        dispatchorderstatusname = (SELECT s.dispatchorderstatusname FROM dbo.dispatchorderstatus s WHERE s.dispatchorderstatusid =
            CASE WHEN o.iscancelled THEN 3 WHEN o.iscomplete THEN 2 WHEN l.total > 0 AND l.picked = l.total THEN 5
                 WHEN o.isavailabletoprocess THEN 4 ELSE 1 END),
        filterdispatchorderstatusid = CASE WHEN o.iscancelled THEN 3 WHEN o.iscomplete THEN 2
                 WHEN l.total > 0 AND l.picked = l.total THEN 5 WHEN o.isavailabletoprocess THEN 4 ELSE 1 END,
        trafficlightid = CASE WHEN o.iscancelled OR o.iscomplete THEN 1 WHEN l.total > 0 AND l.picked = l.total THEN 1 ELSE 2 END
    FROM (SELECT count(*)::int AS total,
                 count(*) FILTER (WHERE x.dispatchapprovedstatusid = 1)::int AS approved,
                 count(*) FILTER (WHERE x.dispatchapprovedstatusid IN (2, 3, 4))::int AS picked,
                 count(*) FILTER (WHERE x.dispatchapprovedstatusid = 4)::int AS dispatched,
                 count(DISTINCT x.stockcagestocklocationname) FILTER (WHERE x.dispatchapprovedstatusid = 1)::int AS cages,
                 count(DISTINCT x.dispatchpalletstocklocationname)::int AS pallets
          FROM dbo.salesorderline x WHERE x.dispatchorderid = $1) l,
         (SELECT count(*) FILTER (WHERE d."IsValid")::int AS valid, count(*) FILTER (WHERE NOT d."IsValid")::int AS invalid
          FROM dbo.dispatchorderimport d WHERE d."DispatchOrderID" = $1) i,
         (SELECT count(*) FILTER (WHERE d."IsValid")::int AS valid, count(*) FILTER (WHERE NOT d."IsValid")::int AS invalid
          FROM dbo.undodispatchapprovalimport d WHERE d."DispatchOrderID" = $1) u
    WHERE o.dispatchorderid = $1;
    UPDATE dbo.dispatchload dl SET dispatchpalletcount = (SELECT count(DISTINCT x.dispatchpalletstocklocationname)::int
            FROM dbo.salesorderline x JOIN dbo.dispatchloadorder lo ON lo.dispatchorderid = x.dispatchorderid
            WHERE lo.dispatchloadid = dl.dispatchloadid),
        dispatchloadnotext = coalesce(dl.dispatchloadnotext, 'DL' || lpad(dl.dispatchloadid::text, 6, '0'))
    WHERE dl.dispatchloadid IN (SELECT lo.dispatchloadid FROM dbo.dispatchloadorder lo WHERE lo.dispatchorderid = $1);
END $$;

-- The StocktakeAsset editor's save (Silos/DispatchOrder_IsUpdated): an asset of the order was moved or changed, so the
-- order's totals are counted again.
CREATE FUNCTION dbo.usp_ProcessDispatchOrder_IsUpdated(DispatchOrderID integer DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$
    SELECT dbo.usp_ProcessDispatchOrder_CalcTotals($1, true);
$$;

-- Puts the lines on the dispatch order (or takes them off it).
CREATE FUNCTION dbo.SalesOrderLine_SetDispatchOrder(SalesOrderLineIDs integer[], DispatchOrderID integer)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    UPDATE dbo.salesorderline l SET dispatchorderid = $2, isdispatchapproved = $2 IS NOT NULL,
        dispatchapprovedstatusid = CASE WHEN $2 IS NULL THEN NULL ELSE 1 END,
        dispatchapproveddate = CASE WHEN $2 IS NULL THEN NULL ELSE current_date END,
        dispatchapproveddatetime = CASE WHEN $2 IS NULL THEN NULL ELSE localtimestamp END,
        dispatchapprovedbyuid = CASE WHEN $2 IS NULL THEN NULL ELSE dbo.fn_CurrentDBUserID() END,
        dispatchapproveduserinitials = CASE WHEN $2 IS NULL THEN NULL ELSE dbo.fn_CurrentUserInitials() END,
        istransferredordispatchordestructionapproved = $2 IS NOT NULL, assetstatusid = CASE WHEN $2 IS NULL THEN 9 ELSE 8 END,
        dispatchorderno = (SELECT o.dispatchorderno FROM dbo.dispatchorder o WHERE o.dispatchorderid = $2),
        dispatchordernotext = (SELECT o.dispatchordernotext FROM dbo.dispatchorder o WHERE o.dispatchorderid = $2),
        dispatchtoclientid = (SELECT o.dispatchtoclientid FROM dbo.dispatchorder o WHERE o.dispatchorderid = $2)
    WHERE l.salesorderlineid = ANY ($1);
    UPDATE dbo.asset a SET assetstatusid = CASE WHEN $2 IS NULL THEN 9 ELSE 8 END, dispatchorderid = $2
    WHERE a.assetid IN (SELECT l.assetid FROM dbo.salesorderline l WHERE l.salesorderlineid = ANY ($1));
END $$;

CREATE FUNCTION dbo.usp_ProcessDispatchOrderImport_Delete(DispatchOrderID integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    DELETE FROM dbo.dispatchorderimport i WHERE i."DispatchOrderID" = $1;
    PERFORM dbo.usp_ProcessDispatchOrder_CalcTotals($1);
END $$;

CREATE FUNCTION dbo.usp_ProcessDispatchOrderImport_DeleteInvalid(DispatchOrderID integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    DELETE FROM dbo.dispatchorderimport i WHERE i."DispatchOrderID" = $1 AND NOT coalesce(i."IsValid", false);
    PERFORM dbo.usp_ProcessDispatchOrder_CalcTotals($1);
END $$;

-- A row is valid when its serial number is given once and names an asset in stock of the order's consignment
-- client that is approved neither for destruction nor for another dispatch.
CREATE FUNCTION dbo.usp_ProcessDispatchOrderImport_Validate(DispatchOrderID integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE
    v_clientid integer;
BEGIN
    SELECT o.consignmentclientid INTO v_clientid FROM dbo.dispatchorder o WHERE o.dispatchorderid = $1;
    UPDATE dbo.dispatchorderimport i SET "AssetSerialNo" = nullif(btrim(i."AssetSerialNo"), '') WHERE i."DispatchOrderID" = $1;
    UPDATE dbo.dispatchorderimport i SET "ErrorMessage" = CASE
        WHEN i."AssetSerialNo" IS NULL THEN 'The serial number is required'
        WHEN (SELECT count(*) FROM dbo.dispatchorderimport d WHERE d."DispatchOrderID" = $1
              AND upper(d."AssetSerialNo") = upper(i."AssetSerialNo")) > 1 THEN 'The serial number is in the file more than once'
        WHEN NOT EXISTS (SELECT 1 FROM dbo.salesorderline l WHERE upper(l.assetserialno) = upper(i."AssetSerialNo")
                         AND dbo.SalesOrderLine_IsInStock(l) AND (v_clientid IS NULL OR l.consignmentclientid = v_clientid))
            THEN 'The serial number is not an asset of the consignment client in stock'
        WHEN EXISTS (SELECT 1 FROM dbo.salesorderline l WHERE upper(l.assetserialno) = upper(i."AssetSerialNo")
                     AND dbo.SalesOrderLine_IsInStock(l) AND l.dispatchorderid = $1)
            THEN 'The asset is already on this dispatch order'
        WHEN EXISTS (SELECT 1 FROM dbo.salesorderline l WHERE upper(l.assetserialno) = upper(i."AssetSerialNo")
                     AND dbo.SalesOrderLine_IsInStock(l) AND l.dispatchorderid IS NOT NULL)
            THEN 'The asset is on another dispatch order'
        WHEN EXISTS (SELECT 1 FROM dbo.salesorderline l WHERE upper(l.assetserialno) = upper(i."AssetSerialNo")
                     AND dbo.SalesOrderLine_IsInStock(l) AND l.isdestructionapproved)
            THEN 'The asset is approved for destruction'
        END
    WHERE i."DispatchOrderID" = $1;
    UPDATE dbo.dispatchorderimport i SET "IsValid" = i."ErrorMessage" IS NULL WHERE i."DispatchOrderID" = $1;
    PERFORM dbo.usp_ProcessDispatchOrder_CalcTotals($1);
END $$;

CREATE TYPE dbo."usp_getdispatchorder_validimport_row" AS ("assetserialno" text, "dispatchorderid" integer, "dispatchorderimportid" integer, "rowno" integer);
CREATE FUNCTION dbo.usp_GetDispatchOrder_ValidImport(DispatchOrderID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getdispatchorder_validimport_row" LANGUAGE sql STABLE AS $$
    SELECT i."AssetSerialNo", i."DispatchOrderID", i.dispatchorderimportid, i."RowNo"
    FROM dbo.dispatchorderimport i WHERE i."DispatchOrderID" = $1 AND i."IsValid" ORDER BY i."RowNo"
$$;

CREATE TYPE dbo."usp_getdispatchorder_invalidimport_row" AS ("assetserialno" text, "dispatchorderid" integer, "dispatchorderimportid" integer, "errormessage" text, "rowno" integer, "shorterrormessage" text);
CREATE FUNCTION dbo.usp_GetDispatchOrder_InvalidImport(DispatchOrderID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getdispatchorder_invalidimport_row" LANGUAGE sql STABLE AS $$
    SELECT i."AssetSerialNo", i."DispatchOrderID", i.dispatchorderimportid, i."ErrorMessage", i."RowNo", i."ErrorMessage"
    FROM dbo.dispatchorderimport i WHERE i."DispatchOrderID" = $1 AND NOT i."IsValid" ORDER BY i."RowNo"
$$;

CREATE FUNCTION dbo.usp_ProcessDispatchOrderImport_Commit(DispatchOrderID integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    IF EXISTS (SELECT 1 FROM dbo.dispatchorderimport i WHERE i."DispatchOrderID" = $1 AND NOT coalesce(i."IsValid", false)) THEN
        RAISE EXCEPTION '*All invalid rows must be resolved or discarded before the assets can be added to the dispatch order';
    END IF;
    PERFORM dbo.usp_ProcessDispatchOrder_CalcTotals($1);
    PERFORM dbo.SalesOrderLine_SetDispatchOrder(array(
        SELECT l.salesorderlineid FROM dbo.salesorderline l JOIN dbo.dispatchorderimport i
            ON upper(l.assetserialno) = upper(i."AssetSerialNo") AND i."DispatchOrderID" = $1 AND i."IsValid"
        WHERE dbo.SalesOrderLine_IsInStock(l) AND l.dispatchorderid IS NULL), $1);
    PERFORM dbo.usp_ProcessDispatchOrder_CalcTotals($1);
END $$;

-- Dispatch approval of one line onto the order, or its undo while it is not picked.
CREATE FUNCTION dbo.usp_ProcessSalesOrderLine_ApproveDispatch(SalesOrderLineID integer DEFAULT NULL, DispatchOrderID integer DEFAULT NULL,
        Undo boolean DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE
    l dbo.salesorderline;
BEGIN
    SELECT * INTO l FROM dbo.salesorderline x WHERE x.salesorderlineid = $1;
    IF coalesce($3, false) THEN
        IF l.dispatchapprovedstatusid IS DISTINCT FROM 1 THEN
            RAISE EXCEPTION '*The asset % is not awaiting picking', l.assetserialno;
        END IF;
        PERFORM dbo.SalesOrderLine_SetDispatchOrder(ARRAY[$1], NULL);
        PERFORM dbo.usp_ProcessDispatchOrder_CalcTotals(l.dispatchorderid);
        RETURN;
    END IF;
    IF NOT dbo.SalesOrderLine_IsInStock(l) OR l.dispatchorderid IS NOT NULL OR l.isdestructionapproved THEN
        RAISE EXCEPTION '*The asset % cannot be approved for dispatch', l.assetserialno;
    END IF;
    PERFORM dbo.SalesOrderLine_SetDispatchOrder(ARRAY[$1], $2);
    PERFORM dbo.usp_ProcessDispatchOrder_CalcTotals($2);
END $$;

CREATE FUNCTION dbo.usp_ProcessDispatchOrder_AvailableToProcess(DispatchOrderID integer DEFAULT NULL, Undo boolean DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    IF NOT coalesce($2, false) AND NOT EXISTS (SELECT 1 FROM dbo.salesorderline l WHERE l.dispatchorderid = $1) THEN
        RAISE EXCEPTION '*The dispatch order has no assets to pick';
    END IF;
    UPDATE dbo.dispatchorder o SET isavailabletoprocess = NOT coalesce($2, false),
        availabletoprocessdatetime = CASE WHEN coalesce($2, false) THEN NULL ELSE localtimestamp END,
        availabletoprocesstext = CASE WHEN coalesce($2, false) THEN NULL ELSE to_char(localtimestamp, 'DD/MM/YYYY HH24:MI') END
    WHERE o.dispatchorderid = $1;
    PERFORM dbo.usp_ProcessDispatchOrder_CalcTotals($1);
END $$;

CREATE FUNCTION dbo.usp_ProcessDispatchOrder_Complete(DispatchOrderID integer DEFAULT NULL, Undo boolean DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    UPDATE dbo.dispatchorder o SET iscomplete = NOT coalesce($2, false),
        completedtext = CASE WHEN coalesce($2, false) THEN NULL ELSE to_char(localtimestamp, 'DD/MM/YYYY HH24:MI') END
    WHERE o.dispatchorderid = $1;
    PERFORM dbo.usp_ProcessDispatchOrder_CalcTotals($1);
END $$;

-- Cancelling takes the order's assets not yet dispatched off it.
CREATE FUNCTION dbo.usp_ProcessDispatchOrder_Cancel(DispatchOrderID integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    IF EXISTS (SELECT 1 FROM dbo.salesorderline l WHERE l.dispatchorderid = $1 AND l.dispatchapprovedstatusid = 4) THEN
        RAISE EXCEPTION '*The dispatch order has dispatched assets and cannot be cancelled';
    END IF;
    PERFORM dbo.SalesOrderLine_SetDispatchOrder(array(SELECT l.salesorderlineid FROM dbo.salesorderline l WHERE l.dispatchorderid = $1), NULL);
    UPDATE dbo.dispatchorder o SET iscancelled = true, isavailabletoprocess = false WHERE o.dispatchorderid = $1;
    PERFORM dbo.usp_ProcessDispatchOrder_CalcTotals($1);
END $$;

-- Stock Cages for Picking: the cages that hold assets of the order still to pick (a line's cage: 251).
CREATE FUNCTION dbo.StockCage_ID(StockCageStockLocationName text)
RETURNS integer LANGUAGE sql STABLE AS $$
    SELECT coalesce((SELECT s.stocklocationid FROM dbo.stocklocation s WHERE s.stocklocationtypeid = 3
                     AND upper(btrim($1)) IN (upper(s.stockcagestocklocationname), 'C' || s.stocklocationid)
                     ORDER BY s.stocklocationid LIMIT 1),
                    (SELECT max(l.stockcagestocklocationid) FROM dbo.salesorderline l WHERE upper(dbo.SalesOrderLine_StockCageName(l)) = upper($1)))
$$;

-- A line's location and warehouse place: its own, else its stock cage's (the cage's location and parent place, the
-- place its handling unit stands in when the parent is a handling unit; the unit is the line's HandlingUnitName, 251).
CREATE FUNCTION dbo.SalesOrderLine_LocationID(l dbo.salesorderline)
RETURNS integer LANGUAGE sql STABLE AS $$
    SELECT coalesce(l.locationid, (SELECT s.locationid FROM dbo.stocklocation s WHERE s.stocklocationid = l.stockcagestocklocationid))
$$;

CREATE FUNCTION dbo.SalesOrderLine_PlaceName(l dbo.salesorderline)
RETURNS text LANGUAGE sql STABLE AS $$
    SELECT coalesce(l.stocklocationstocklocationname, (SELECT CASE WHEN p.stocklocationtypeid = 7 THEN g.stocklocationname ELSE p.stocklocationname END
                    FROM dbo.stocklocation c JOIN dbo.stocklocation p ON p.stocklocationid = c.parentstocklocationid
                    LEFT JOIN dbo.stocklocation g ON g.stocklocationid = p.parentstocklocationid WHERE c.stocklocationid = l.stockcagestocklocationid))
$$;

CREATE TYPE dbo."usp_getdispatchorder_stockcagevalidate_row" AS ("isactive" boolean, "iswholestockcage" boolean, "dispatchorderid" integer, "hasdispatchorderstocklocation" boolean, "stockcagestocklocationid" integer, "stockcagestocklocationname" text, "locationid" integer, "locationname" text, "pickedmovementcount" integer, "totalassetcount" integer, "isempty" boolean);
CREATE FUNCTION dbo.usp_GetDispatchOrder_StockCageValidate(DispatchOrderID integer DEFAULT NULL, StockCageStockLocationName text DEFAULT NULL)
RETURNS SETOF dbo."usp_getdispatchorder_stockcagevalidate_row" LANGUAGE sql STABLE AS $$
    SELECT true, c.total > 0 AND c.mine = c.total, $1, c.mine + c.picked > 0, dbo.StockCage_ID($2), $2, c.locationid,
           (SELECT x.locationname FROM dbo.location x WHERE x.locationid = c.locationid), c.picked, c.total, c.total = 0
    FROM (SELECT count(*) FILTER (WHERE dbo.SalesOrderLine_IsInStock(l) AND coalesce(l.dispatchapprovedstatusid, 0) < 2)::int AS total,
                 count(*) FILTER (WHERE l.dispatchorderid = $1 AND l.dispatchapprovedstatusid = 1 AND dbo.SalesOrderLine_IsInStock(l))::int AS mine,
                 count(*) FILTER (WHERE l.dispatchorderid = $1 AND l.dispatchapprovedstatusid IN (2, 3, 4))::int AS picked,
                 max(dbo.SalesOrderLine_LocationID(l)) AS locationid
          FROM dbo.salesorderline l WHERE upper(dbo.SalesOrderLine_StockCageName(l)) = upper($2)) c
    WHERE dbo.StockCage_ID($2) IS NOT NULL
$$;

CREATE TYPE dbo."usp_getdispatchorderstocklocation_stockcagelist_row" AS ("anotherdispatchorderassetcount" integer, "currentdispatchorderassetcount" integer, "dispatchorderid" integer, "handlingunitstocklocationname" text, "hascurrentdispatchorderasset" boolean, "isavailabletoprocess" boolean, "iswholestockcage" boolean, "locationid" integer, "locationname" text, "nodispatchorderassetcount" integer, "pickedmovementcount" integer, "stockcagelayercount" integer, "stockcagestocklocationid" integer, "stockcagestocklocationname" text, "stocklocationstocklocationname" text, "totalassetcount" integer, "trafficlightid" integer);
CREATE FUNCTION dbo.usp_GetDispatchOrderStockLocation_StockCageList(DispatchOrderID integer DEFAULT NULL,
        HasCurrentDispatchOrderAsset boolean DEFAULT NULL, LocationID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getdispatchorderstocklocation_stockcagelist_row" LANGUAGE sql STABLE AS $$
    SELECT c.another, c.mine, $1, c.hu, c.mine > 0, (SELECT o.isavailabletoprocess FROM dbo.dispatchorder o WHERE o.dispatchorderid = $1),
           c.mine = c.total, c.locationid, (SELECT x.locationname FROM dbo.location x WHERE x.locationid = c.locationid),
           c.total - c.mine - c.another, c.picked, c.layers, dbo.StockCage_ID(c.cage), c.cage, c.sl, c.total,
           CASE WHEN c.mine = 0 THEN 1 ELSE 2 END
    FROM (SELECT dbo.SalesOrderLine_StockCageName(l) AS cage, max(dbo.SalesOrderLine_LocationID(l)) AS locationid, max(dbo.SalesOrderLine_HandlingUnitName(l)) AS hu,
                 max(dbo.SalesOrderLine_PlaceName(l)) AS sl, count(DISTINCT l.stocklayerstocklocationname)::int AS layers,
                 count(*) FILTER (WHERE coalesce(l.dispatchapprovedstatusid, 0) < 2)::int AS total,
                 count(*) FILTER (WHERE l.dispatchorderid = $1 AND l.dispatchapprovedstatusid = 1)::int AS mine,
                 count(*) FILTER (WHERE l.dispatchorderid <> $1 AND l.dispatchapprovedstatusid = 1)::int AS another,
                 count(*) FILTER (WHERE l.dispatchorderid = $1 AND l.dispatchapprovedstatusid IN (2, 3, 4))::int AS picked
          FROM dbo.salesorderline l
          WHERE dbo.SalesOrderLine_StockCageName(l) IS NOT NULL AND dbo.SalesOrderLine_IsInStock(l)
            AND ($3 IS NULL OR dbo.SalesOrderLine_LocationID(l) = $3)
          GROUP BY dbo.SalesOrderLine_StockCageName(l)) c
    WHERE (c.mine > 0 OR c.picked > 0) AND ($2 IS NULL OR (c.mine > 0) = $2)
    ORDER BY c.cage
$$;

-- Stock Cages for Picking (menu): each cage holding assets still to pick (dispatch approved status 1) of the
-- orders made available to pick, with how many orders and assets, the highest priority and the earliest date.
CREATE TYPE dbo."usp_getdispatchorderstocklocation_stockcagefulllist_row" AS ("availabletoprocessdate" date, "handlingunitstocklocationname" text, "locationid" integer, "locationname" text, "priorityname" text, "stockcagestocklocationid" integer, "stockcagestocklocationname" text, "stocklocationstocklocationname" text, "totalassetcount" integer, "dispatchorderpriorityid" integer, "dispatchordercount" integer, "trafficlightid" integer, "alldispatchorderassetcount" integer, "stocklocationstocklocationid" integer);
CREATE FUNCTION dbo.usp_GetDispatchOrderStockLocation_StockCageFullList(HandlingUnitStockLocationName text DEFAULT NULL,
        LocationID integer DEFAULT NULL, StockCageStockLocationName text DEFAULT NULL,
        DispatchOrderPriorityID integer DEFAULT NULL, StockLocationStockLocationID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getdispatchorderstocklocation_stockcagefulllist_row" LANGUAGE sql STABLE AS $$
    SELECT min(o.availabletoprocessdatetime)::date, max(dbo.SalesOrderLine_HandlingUnitName(l)), max(dbo.SalesOrderLine_LocationID(l)),
           (SELECT x.locationname FROM dbo.location x WHERE x.locationid = max(dbo.SalesOrderLine_LocationID(l))),
           (SELECT x.priorityname FROM dbo.dispatchorderpriority x WHERE x.dispatchorderpriorityid = min(o.dispatchorderpriorityid)),
           dbo.StockCage_ID(dbo.SalesOrderLine_StockCageName(l)), dbo.SalesOrderLine_StockCageName(l),
           max(dbo.SalesOrderLine_PlaceName(l)), count(*)::int, min(o.dispatchorderpriorityid),
           count(DISTINCT o.dispatchorderid)::int, 1, count(*)::int,
           (SELECT min(s.stocklocationid) FROM dbo.stocklocation s WHERE s.stocklocationname = max(dbo.SalesOrderLine_PlaceName(l)))
    FROM dbo.salesorderline l JOIN dbo.dispatchorder o ON o.dispatchorderid = l.dispatchorderid
    WHERE l.dispatchapprovedstatusid = 1 AND o.isavailabletoprocess AND dbo.SalesOrderLine_IsInStock(l)
      AND ($1 IS NULL OR upper(dbo.SalesOrderLine_HandlingUnitName(l)) = upper($1))
      AND ($2 IS NULL OR dbo.SalesOrderLine_LocationID(l) = $2)
      AND ($3 IS NULL OR upper(dbo.SalesOrderLine_StockCageName(l)) = upper($3))
      AND ($4 IS NULL OR o.dispatchorderpriorityid = $4)
      AND ($5 IS NULL OR dbo.SalesOrderLine_PlaceName(l) = (SELECT s.stocklocationname FROM dbo.stocklocation s WHERE s.stocklocationid = $5))
    GROUP BY dbo.SalesOrderLine_StockCageName(l)
    ORDER BY 10, 1, 7
$$;

-- The stock layers of a cage with the order's assets in them.
CREATE TYPE dbo."usp_getdispatchorderstocklocation_layerlist_row" AS ("dispatchorderid" integer, "isnotempty" boolean, "stockcagestocklocationid" integer, "stockcagestocklocationname" text, "stocklayerstocklocationid" integer, "trafficlightid" integer, "stocklocationno" text, "currentdispatchorderassetcount" integer, "anotherdispatchorderassetcount" integer, "nodispatchorderassetcount" integer, "totalassetcount" integer, "stocklocationstatusname" text);
CREATE FUNCTION dbo.usp_GetDispatchOrderStockLocation_LayerList(DispatchOrderID integer DEFAULT NULL, StockCageStockLocationName text DEFAULT NULL)
RETURNS SETOF dbo."usp_getdispatchorderstocklocation_layerlist_row" LANGUAGE sql STABLE AS $$
    SELECT $1, c.total > 0, dbo.StockCage_ID($2), $2, c.layerid,
           CASE WHEN c.mine = 0 THEN 1 ELSE 2 END, c.layer, c.mine, c.another, c.total - c.mine - c.another, c.total,
           CASE WHEN c.mine = 0 THEN 'Picked' ELSE 'To Pick' END
    FROM (SELECT l.stocklayerstocklocationname AS layer, max(l.stocklayerstocklocationid) AS layerid,
                 count(*) FILTER (WHERE coalesce(l.dispatchapprovedstatusid, 0) < 2)::int AS total,
                 count(*) FILTER (WHERE l.dispatchorderid = $1 AND l.dispatchapprovedstatusid = 1)::int AS mine,
                 count(*) FILTER (WHERE l.dispatchorderid <> $1 AND l.dispatchapprovedstatusid = 1)::int AS another
          FROM dbo.salesorderline l
          WHERE upper(dbo.SalesOrderLine_StockCageName(l)) = upper($2) AND dbo.SalesOrderLine_IsInStock(l)
          GROUP BY l.stocklayerstocklocationname) c
    ORDER BY c.layer
$$;

-- Picking a whole stock cage: the order's assets in it go on a dispatch pallet named as the cage.
CREATE FUNCTION dbo.usp_ProcessStockLocation_EmptyStockCage(StockCageStockLocationID integer DEFAULT NULL, DispatchOrderID integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE
    v_cage text;
BEGIN
    v_cage := coalesce((SELECT coalesce(s.stockcagestocklocationname, 'C' || s.stocklocationid) FROM dbo.stocklocation s
                        WHERE s.stocklocationid = $1),
                       (SELECT max(l.stockcagestocklocationname) FROM dbo.salesorderline l WHERE l.stockcagestocklocationid = $1));
    UPDATE dbo.salesorderline l SET dispatchapprovedstatusid = 2, dispatchpalletstocklocationname = v_cage,
        dispatchlayerstocklocationname = l.stocklayerstocklocationname
    WHERE l.dispatchorderid = $2 AND l.dispatchapprovedstatusid = 1 AND dbo.SalesOrderLine_IsInStock(l)
      AND (l.stockcagestocklocationid = $1 OR upper(dbo.SalesOrderLine_StockCageName(l)) = upper(v_cage));
    IF NOT FOUND THEN
        RAISE EXCEPTION '*The stock cage holds no assets of this dispatch order to pick';
    END IF;
    PERFORM dbo.usp_ProcessDispatchOrder_CalcTotals($2);
END $$;

-- Dispatching a load: the assets on its pallets (On Load, put there by the pallets' Assign, 253) are dispatched, the
-- Single orders (type 1) of those assets are completed (a Repeat order is left to Dispatch Load Details' question)
-- and the load takes its dispatch date (today when none is set).
CREATE FUNCTION dbo.usp_ProcessDispatchLoad_Dispatch(DispatchLoadID integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE
    v_date date;
    v_ids integer[];
    v_orderid integer;
BEGIN
    SELECT coalesce(dl.dispatchdate, current_date) INTO v_date FROM dbo.dispatchload dl WHERE dl.dispatchloadid = $1;
    v_ids := array(SELECT l.salesorderlineid FROM dbo.salesorderline l
                   WHERE l.dispatchapprovedstatusid = 3 AND l.dispatchloadid = $1);
    IF cardinality(v_ids) = 0 THEN
        RAISE EXCEPTION '*The dispatch load has no picked assets to dispatch';
    END IF;
    UPDATE dbo.salesorderline l SET dispatchapprovedstatusid = 4, dispatcheddate = v_date, dispatcheddatetime = localtimestamp, dispatchloadid = $1,
        dispatchedtext = to_char(v_date, 'DD/MM/YYYY'), assetstatusid = 7, isinstock = false
    WHERE l.salesorderlineid = ANY (v_ids);
    UPDATE dbo.asset a SET assetstatusid = 7, isinstock = false
    WHERE a.assetid IN (SELECT l.assetid FROM dbo.salesorderline l WHERE l.salesorderlineid = ANY (v_ids));
    UPDATE dbo.stocklocation s SET stocklocationstatusid = 8
    WHERE s.stocklocationtypeid = 8 AND upper(coalesce(s.stockcagestocklocationname, 'P' || s.stocklocationid)) IN
          (SELECT upper(l.dispatchpalletstocklocationname) FROM dbo.salesorderline l WHERE l.salesorderlineid = ANY (v_ids));
    UPDATE dbo.dispatchload dl SET dispatchdate = v_date, filterdispatchloadstatusid = 3, trafficlightid = 1,
        dispatchloadstatusname = (SELECT s.dispatchloadstatusname FROM dbo.dispatchloadstatus s WHERE s.dispatchloadstatusid = 3)
    WHERE dl.dispatchloadid = $1;
    FOR v_orderid IN SELECT DISTINCT l.dispatchorderid FROM dbo.salesorderline l WHERE l.salesorderlineid = ANY (v_ids) LOOP
        UPDATE dbo.dispatchorder o SET lastdispatcheddatetime = localtimestamp, dispatcheddate = v_date, dispatchloadid = $1,
            iscomplete = CASE WHEN o.dispatchordertypeid = 1 THEN c.done ELSE o.iscomplete END,
            completedtext = CASE WHEN o.dispatchordertypeid IS DISTINCT FROM 1 THEN o.completedtext
                                 WHEN c.done THEN to_char(localtimestamp, 'DD/MM/YYYY HH24:MI') END
        FROM (SELECT NOT EXISTS (SELECT 1 FROM dbo.salesorderline l WHERE l.dispatchorderid = v_orderid
                                 AND l.dispatchapprovedstatusid <> 4) AS done) c
        WHERE o.dispatchorderid = v_orderid;
        PERFORM dbo.usp_ProcessDispatchOrder_CalcTotals(v_orderid);
    END LOOP;
END $$;

CREATE FUNCTION dbo.usp_ProcessDispatchLoad_Cancel(DispatchLoadID integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    IF EXISTS (SELECT 1 FROM dbo.salesorderline l WHERE l.dispatchloadid = $1 AND l.dispatchapprovedstatusid = 4) THEN
        RAISE EXCEPTION '*The dispatch load is dispatched and cannot be cancelled';
    END IF;
    DELETE FROM dbo.dispatchloadorder lo WHERE lo.dispatchloadid = $1;
    UPDATE dbo.dispatchload dl SET filterdispatchloadstatusid = 4, dispatchpalletcount = 0,
        dispatchloadstatusname = (SELECT s.dispatchloadstatusname FROM dbo.dispatchloadstatus s WHERE s.dispatchloadstatusid = 4)
    WHERE dl.dispatchloadid = $1;
END $$;
