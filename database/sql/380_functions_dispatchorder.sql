-- Dispatch Order screen's address drop-down (Silos/Address_ByDispatchOrderID), written by hand: the dispatch-to
-- client's addresses (its main address and the addresses kept for it) and the order's own address, each shown by
-- its short text (first line, town, postcode). 210_functions_silos.sql leaves this procedure to this file.

CREATE FUNCTION dbo.Address_ShortText(a dbo.address)
RETURNS text LANGUAGE sql IMMUTABLE AS $$
    SELECT concat_ws(', ', nullif(btrim(a.address1), ''), nullif(btrim(a.town), ''), nullif(btrim(a.postcode), ''))
$$;

CREATE TYPE dbo."usp_getaddress_bydispatchorderid_row" AS ("addressid" integer, "clientid" integer, "dispatchorderid" integer, "shortaddresstext" text);
CREATE FUNCTION dbo.usp_GetAddress_ByDispatchOrderID(ClientID integer DEFAULT NULL, DispatchOrderID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getaddress_bydispatchorderid_row" LANGUAGE sql STABLE AS $$
    SELECT a.addressid, $1, $2, dbo.Address_ShortText(a)
    FROM dbo.address a
    WHERE a.clientid = $1
       OR a.addressid = (SELECT c.mainaddressid FROM dbo.client c WHERE c.clientid = $1)
       OR a.addressid = (SELECT o.dispatchtoaddressid FROM dbo.dispatchorder o WHERE o.dispatchorderid = $2)
    ORDER BY a.addressid
$$;

-- Dispatch Order Pick (SalesOrderLine_DispatchOrderProcessing.Editor): the scanned asset with its line in stock; the
-- asset is to be picked onto a dispatch pallet when its line is on a dispatch order made available to pick and is
-- still to pick (dispatch approved status 1).
CREATE TYPE dbo."usp_getasset_dispatchorderprocessing_row" AS ("assetid" integer, "assetmodelname" text, "assetstatusname" text, "assettypename" text, "consignmentclientname" text, "criticalfailurecategoryname" text, "dispatchorderid" integer, "dispatchordernotext" text, "hascheckinphoto" boolean, "isassetdispatchorderavailabletoprocess" boolean, "modelgroupname" text, "ownerclientname" text, "salesorderlineid" integer, "servicecontractfullname" text, "stockcagestocklocationid" integer, "trafficlightid" integer, "workflowtypename" text, "parentstocklocationfullname" text, "workflowtypetrafficlightid" integer, "isdispatchlayer" boolean, "stocklocationfullname" text, "isgasregulator" boolean);
CREATE FUNCTION dbo.usp_GetAsset_DispatchOrderProcessing(AssetID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getasset_dispatchorderprocessing_row" LANGUAGE sql STABLE AS $$
    SELECT t.assetid, (SELECT x.assetmodelname FROM dbo.assetmodel x WHERE x.assetmodelid = coalesce(l.assetmodelid, t.assetmodelid)),
           (SELECT x.assetstatusname FROM dbo.assetstatus x WHERE x.assetstatusid = coalesce(l.assetstatusid, t.assetstatusid)),
           (SELECT x.assettypename FROM dbo.assettype x WHERE x.assettypeid = coalesce(l.assettypeid, t.assettypeid)),
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = coalesce(l.consignmentclientid, t.consignmentclientid)),
           (SELECT x.failurecategoryname FROM dbo.failurecategory x WHERE x.failurecategoryid = t.criticalfailurecategoryid),
           o.dispatchorderid, o.dispatchordernotext, coalesce(t.hascheckinphoto, false),
           coalesce(o.isavailabletoprocess AND l.dispatchapprovedstatusid = 1, false),
           (SELECT x.modelgroupname FROM dbo.modelgroup x WHERE x.modelgroupid = t.modelgroupid),
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = coalesce(l.ownerclientid, t.ownerclientid)),
           coalesce(l.salesorderlineid, t.salesorderlineid), t.servicecontractfullname,
           coalesce(l.stockcagestocklocationid, t.stockcagestocklocationid), t.trafficlightid,
           (SELECT x.workflowtypename FROM dbo.workflowtype x WHERE x.workflowtypeid = t.workflowtypeid),
           t.parentstocklocationfullname, t.workflowtypetrafficlightid, coalesce(l.dispatchapprovedstatusid IN (2, 3), false),
           t.stocklocationfullname, coalesce(t.isgasregulator, false)
    FROM dbo.asset t
    LEFT JOIN LATERAL (SELECT x.* FROM dbo.salesorderline x WHERE x.assetid = t.assetid AND dbo.SalesOrderLine_IsInStock(x)
                       ORDER BY x.salesorderlineid DESC LIMIT 1) l ON true
    LEFT JOIN dbo.dispatchorder o ON o.dispatchorderid = coalesce(l.dispatchorderid, t.dispatchorderid)
    WHERE t.assetid = $1
$$;

-- The dispatch pallet suggested for the asset: the order's latest pallet still open (not closed nor complete).
CREATE TYPE dbo."usp_getstocklocation_suggesteddispatchpallet_row" AS ("assetid" integer, "dispatchorderid" integer, "dispatchpalletstocklocationid" integer, "dispatchpalletstocklocationname" text, "layercount" integer, "parentstocklocationfullname" text, "stockcagestocklocationid" integer);
CREATE FUNCTION dbo.usp_GetStockLocation_SuggestedDispatchPallet(AssetID integer DEFAULT NULL, DispatchOrderID integer DEFAULT NULL,
        StockCageStockLocationID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getstocklocation_suggesteddispatchpallet_row" LANGUAGE sql STABLE AS $$
    SELECT $1, $2, s.stocklocationid, coalesce(s.stockcagestocklocationname, 'P' || s.stocklocationid), s.layercount,
           s.parentstocklocationname, $3
    FROM dbo.stocklocation s
    WHERE s.stocklocationtypeid = 8 AND s.dispatchorderid = $2 AND NOT coalesce(s.isclosed, false) AND NOT coalesce(s.iscomplete, false)
    ORDER BY s.stocklocationid DESC LIMIT 1
$$;

-- An order is on a load with a transport cost (Transport Costs tab, usp_SaveDispatchLoadOrder).
CREATE FUNCTION dbo.DispatchOrder_HasTransportCost(DispatchOrderID integer)
RETURNS boolean LANGUAGE sql STABLE AS $$
    SELECT EXISTS (SELECT 1 FROM dbo.dispatchloadorder lo WHERE lo.dispatchorderid = $1 AND coalesce(lo.transportcost, 0) <> 0)
$$;

-- Dispatch Dates (Silos/DispatchOrder_DispatchList): the orders with assets dispatched in the date range, one row per
-- order and dispatch date, with the assets and the pallets and stock cages they left from.
CREATE TYPE dbo."usp_getdispatchorder_dispatchlist_row" AS ("consignmentclientid" integer, "consignmentclientname" text, "dispatcheddate" date, "dispatchedfromstockcagestocklocationcount" integer, "dispatchorderid" integer, "dispatchordertypename" text, "salesorderlinecount" integer, "trafficlightid" integer, "dispatchtoclientname" text, "dispatchordernotext" text, "hasnonzerotransportcostdispatchloadorder" boolean, "assetserialno" text, "dispatchorderimportid" integer, "errormessage" text, "rowno" integer, "shorterrormessage" text);
CREATE FUNCTION dbo.usp_GetDispatchOrder_DispatchList(DispatchedDateFrom date DEFAULT NULL, DispatchedDateTo date DEFAULT NULL,
        ConsignmentClientID integer DEFAULT NULL, HasNonZeroTransportCostDispatchLoadOrder boolean DEFAULT NULL, DispatchOrderID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getdispatchorder_dispatchlist_row" LANGUAGE sql STABLE AS $$
    SELECT o.consignmentclientid, (SELECT c.clientname FROM dbo.client c WHERE c.clientid = o.consignmentclientid), l.dispatcheddate,
           count(DISTINCT l.dispatchpalletstocklocationname)::int, o.dispatchorderid,
           (SELECT t.dispatchordertypename FROM dbo.dispatchordertype t WHERE t.dispatchordertypeid = o.dispatchordertypeid),
           count(*)::int, 1, (SELECT c.clientname FROM dbo.client c WHERE c.clientid = o.dispatchtoclientid), o.dispatchordernotext,
           dbo.DispatchOrder_HasTransportCost(o.dispatchorderid), NULL::text, NULL::int, NULL::text, NULL::int, NULL::text
    FROM dbo.salesorderline l JOIN dbo.dispatchorder o ON o.dispatchorderid = l.dispatchorderid
    WHERE l.dispatchapprovedstatusid = 4 AND ($1 IS NULL OR l.dispatcheddate >= $1) AND ($2 IS NULL OR l.dispatcheddate <= $2)
      AND ($3 IS NULL OR o.consignmentclientid = $3) AND (NOT coalesce($4, false) OR dbo.DispatchOrder_HasTransportCost(o.dispatchorderid))
      AND ($5 IS NULL OR o.dispatchorderid = $5)
    GROUP BY o.dispatchorderid, l.dispatcheddate
    ORDER BY l.dispatcheddate, o.dispatchorderid
$$;
