-- Movements of assets (dbo.movement) and of stock items (dbo.stocklocationmovement), the stock location and
-- movement type lookups, a transfer list's items and a transfer order's lines, written by
-- hand: each list keeps to its parameters, and the names, refs and ids it shows are read from the rows that
-- hold them (the asset, its order line, the stocktake that counted it). 210_functions_silos.sql leaves these
-- procedures to this file.

-- The stocktake asset a movement was made for: the asset scanned on a stocktake at or before the move,
-- while the stocktake's cage or place was not yet complete (a re-sort moves it as it is scanned).
CREATE FUNCTION dbo.movement_stocktakeasset(assetid integer, at timestamp) RETURNS dbo.stocktakeasset LANGUAGE sql STABLE AS $$
    SELECT s.* FROM dbo.stocktakeasset s JOIN dbo.stocktakestocklocation l ON l.stocktakestocklocationid = s.stocktakestocklocationid
    WHERE s.assetid = $1 AND s.addeddatetime <= $2 AND (l.completeddatetime IS NULL OR l.completeddatetime >= $2)
    ORDER BY s.addeddatetime DESC, s.stocktakeassetid DESC LIMIT 1
$$;

-- The same for a stock item (cage, handling unit, pallet) scanned in a warehouse place of a stocktake.
CREATE FUNCTION dbo.stocklocationmovement_stocktakeitem(itemstocklocationid integer, at timestamp) RETURNS dbo.stocktakeitem
LANGUAGE sql STABLE AS $$
    SELECT i.* FROM dbo.stocktakeitem i JOIN dbo.stocktakestocklocation l ON l.stocktakestocklocationid = i.stocktakestocklocationid
    JOIN dbo.stocklocation s ON upper(s.stocklocationname) = upper(i.stocklocationname) AND s.stocklocationid = $1
    WHERE i.addeddatetime <= $2 AND (l.completeddatetime IS NULL OR l.completeddatetime >= $2)
    ORDER BY i.addeddatetime DESC, i.stocktakeitemid DESC LIMIT 1
$$;

-- Silos/MovementType_SimpleList: IsAllAsset keeps the types an asset's movement takes, IsAllStockLocation those of a stock
-- item's (it is Created, Moved, Dispatched, De/Re Activated); either unticked keeps every type.
CREATE TYPE dbo."usp_getmovementtype_simplelist_row" AS ("movementtypeid" integer, "movementtypename" text, "isallasset" boolean, "isallstocklocation" boolean);
CREATE FUNCTION dbo."usp_getmovementtype_simplelist"("isallasset" boolean DEFAULT NULL, "isallstocklocation" boolean DEFAULT NULL)
RETURNS SETOF dbo."usp_getmovementtype_simplelist_row" LANGUAGE sql STABLE AS $$
    SELECT * FROM (
    SELECT t."movementtypeid", t."movementtypename", t."isallasset" OR t."movementtypeid" NOT IN (9, 10, 11) AS isallasset,
           t."isallstocklocation" OR t."movementtypeid" IN (2, 3, 9, 10, 11) AS isallstocklocation
    FROM dbo."movementtype" t) m
    WHERE (NOT coalesce($1, false) OR m.isallasset) AND (NOT coalesce($2, false) OR m.isallstocklocation)
    ORDER BY m."movementtypeid"
$$;

-- Silos/StockLocationStatus: the statuses each kind of stock item takes (240, 252, 255, 256): a delivery pallet is Check In
-- Pending, Partial or Complete; a stock cage Empty, In Use, Complete or Closed; a dispatch pallet Complete, Closed,
-- Dispatched, On Load or on a dispatch order.
CREATE TYPE dbo."usp_getstocklocationstatus_row" AS ("stocklocationstatusid" integer, "stocklocationstatusname" text, "isalldeliverypallet" boolean, "isallstockcage" boolean, "isalldispatchpallet" boolean);
CREATE FUNCTION dbo."usp_getstocklocationstatus"("isalldeliverypallet" boolean DEFAULT NULL, "isallstockcage" boolean DEFAULT NULL, "isalldispatchpallet" boolean DEFAULT NULL)
RETURNS SETOF dbo."usp_getstocklocationstatus_row" LANGUAGE sql STABLE AS $$
    SELECT * FROM (
    SELECT t."stocklocationstatusid", t."stocklocationstatusname",
           t."isalldeliverypallet" OR t."stocklocationstatusid" IN (1, 2, 3) AS isalldeliverypallet,
           t."isallstockcage" OR t."stocklocationstatusid" IN (3, 4, 5, 7) AS isallstockcage,
           t."isalldispatchpallet" OR t."stocklocationstatusid" IN (3, 7, 8, 9, 10, 11) AS isalldispatchpallet
    FROM dbo."stocklocationstatus" t) s
    WHERE (NOT coalesce($1, false) OR s.isalldeliverypallet) AND (NOT coalesce($2, false) OR s.isallstockcage)
      AND (NOT coalesce($3, false) OR s.isalldispatchpallet)
    ORDER BY s."stocklocationstatusid"
$$;

-- Silos/PickListItem_List: a transfer list's items, of the status chosen; Outbound, Aborted and Missing by their status (the
-- grid's Missing, Abort and their Undo buttons go by them).
CREATE TYPE dbo."usp_getpicklistitem_list_row" AS ("fromstocklocationname" text, "itemstocklocationid" integer, "itemstocklocationname" text, "lastupdatedtext" text, "picklistid" integer, "picklistitemid" integer, "picklistitemstatusname" text, "trafficlightid" integer, "ishandlingunit" boolean, "isstockcage" boolean, "isoutbound" boolean, "isaborted" boolean, "ismissing" boolean, "picklistitemstatusid" integer, "isdispatchpallet" boolean, "isdeliverypallet" boolean, "salesorderid" integer);
CREATE FUNCTION dbo."usp_getpicklistitem_list"("picklistid" integer DEFAULT NULL, "picklistitemstatusid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getpicklistitem_list_row" LANGUAGE sql STABLE AS $$
    SELECT t."fromstocklocationname", t."itemstocklocationid", t."itemstocklocationname", t."lastupdatedtext", t."picklistid", t."picklistitemid",
           (SELECT x."picklistitemstatusname" FROM dbo."picklistitemstatus" x WHERE x."picklistitemstatusid" = t."picklistitemstatusid"),
           t."trafficlightid", t."ishandlingunit", t."isstockcage", coalesce(t."picklistitemstatusid" = 1, false),
           coalesce(t."picklistitemstatusid" = 5, false), coalesce(t."picklistitemstatusid" = 4, false), t."picklistitemstatusid",
           t."isdispatchpallet", t."isdeliverypallet", t."salesorderid"
    FROM dbo."picklistitem" t
    WHERE ($1 IS NULL OR t."picklistid" = $1) AND ($2 IS NULL OR t."picklistitemstatusid" = $2)
    ORDER BY t."picklistitemid"
$$;

-- Silos/StockLocation_StockCageCount: how many open cages (active, neither complete nor closed) of the location have exactly
-- the settings of the cage about to be added (Add Stock Cage warns of them).
CREATE TYPE dbo."usp_getstocklocation_stockcagecount_row" AS ("locationid" integer, "stockcagecount" integer, "stockcageservicecontractid" integer, "isstockcageforeignasset" boolean, "consignmentclientid" integer, "isinternal" boolean, "stockcageassetmodelid" integer, "stockcageassetstatusid" integer, "stockcagefailurecategoryid" integer, "stockcagemodelgroupid" integer, "assettypeid" integer, "isstockcagerepatriation" boolean, "stockcageownerclientid" integer, "stockcagereturnreasonid" integer);
CREATE FUNCTION dbo."usp_getstocklocation_stockcagecount"("locationid" integer DEFAULT NULL, "stockcageservicecontractid" integer DEFAULT NULL, "isstockcageforeignasset" boolean DEFAULT NULL, "consignmentclientid" integer DEFAULT NULL, "isinternal" boolean DEFAULT NULL, "stockcageassetmodelid" integer DEFAULT NULL, "stockcageassetstatusid" integer DEFAULT NULL, "stockcagefailurecategoryid" integer DEFAULT NULL, "stockcagemodelgroupid" integer DEFAULT NULL, "assettypeid" integer DEFAULT NULL, "isstockcagerepatriation" boolean DEFAULT NULL, "stockcageownerclientid" integer DEFAULT NULL, "stockcagereturnreasonid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getstocklocation_stockcagecount_row" LANGUAGE sql STABLE AS $$
    SELECT $1, (SELECT count(*)::int FROM dbo."stocklocation" t
                WHERE t."stocklocationtypeid" = 3 AND t."isactive" AND NOT coalesce(t."iscomplete", false) AND NOT coalesce(t."isclosed", false)
                  AND t."locationid" = $1 AND t."stockcageservicecontractid" IS NOT DISTINCT FROM $2
                  AND t."isstockcageforeignasset" = coalesce($3, false) AND t."consignmentclientid" IS NOT DISTINCT FROM $4
                  AND t."isinternal" = coalesce($5, false) AND t."stockcageassetmodelid" IS NOT DISTINCT FROM $6
                  AND t."stockcageassetstatusid" IS NOT DISTINCT FROM $7 AND t."stockcagefailurecategoryid" IS NOT DISTINCT FROM $8
                  AND t."stockcagemodelgroupid" IS NOT DISTINCT FROM $9 AND t."assettypeid" IS NOT DISTINCT FROM $10
                  AND t."isstockcagerepatriation" = coalesce($11, false) AND t."stockcageownerclientid" IS NOT DISTINCT FROM $12
                  AND t."stockcagereturnreasonid" IS NOT DISTINCT FROM $13),
           $2, coalesce($3, false), $4, coalesce($5, false), $6, $7, $8, $9, $10, coalesce($11, false), $12, $13
$$;

-- Silos/StockLocation_SuggestedStockCageByAssetID: the newest open cage (not internal, of no order) in the asset's warehouse
-- for its type, consignment client and contract, with or without a check-in photo as asked, whose model (or the model given),
-- owner and return reason are the asset's or not set, other than the cage it is in; and the place the cage stands in
-- (GenerateStockCage, 240, makes one with the asset's settings when there is none).
CREATE TYPE dbo."usp_getstocklocation_suggestedstockcagebyassetid_row" AS ("assetid" integer, "hascheckinphoto" boolean, "layercount" integer, "parentstocklocationfullname" text, "stockcagestocklocationid" integer, "stockcagestocklocationname" text, "assetmodelid" integer);
CREATE FUNCTION dbo."usp_getstocklocation_suggestedstockcagebyassetid"("assetid" integer DEFAULT NULL, "hascheckinphoto" boolean DEFAULT NULL, "assetmodelid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getstocklocation_suggestedstockcagebyassetid_row" LANGUAGE sql STABLE AS $$
    SELECT a."assetid", t."hascheckinphoto", t."layercount", dbo.stocklocation_fullname(t."parentstocklocationid"), t."stocklocationid",
           t."stocklocationname", t."assetmodelid"
    FROM dbo."asset" a
    JOIN dbo."stocklocation" t ON t."stocklocationtypeid" = 3 AND t."isactive" AND NOT coalesce(t."iscomplete", false)
        AND NOT coalesce(t."isclosed", false) AND NOT coalesce(t."isinternal", false)
        AND t."locationid" = coalesce(a."locationid", (SELECT coalesce(l."locationid", o."locationid") FROM dbo."salesorderline" l
            LEFT JOIN dbo."salesorder" o ON o."salesorderid" = l."salesorderid" WHERE l."salesorderlineid" = a."salesorderlineid")) -- uncaged: its order's
        AND t."hascheckinphoto" = coalesce($2, false) AND t."assettypeid" IS NOT DISTINCT FROM a."assettypeid"
        AND t."consignmentclientid" IS NOT DISTINCT FROM a."consignmentclientid" AND t."stockcageservicecontractid" IS NOT DISTINCT FROM a."servicecontractid"
        AND (t."stockcageassetmodelid" IS NULL OR t."stockcageassetmodelid" = coalesce($3, a."assetmodelid"))
        AND (t."stockcageownerclientid" IS NULL OR t."stockcageownerclientid" = a."compositeownerclientid")
        AND (t."stockcagereturnreasonid" IS NULL OR t."stockcagereturnreasonid" = a."returnreasonid") AND t."salesorderid" IS NULL
        AND t."stocklocationid" IS DISTINCT FROM a."stockcagestocklocationid"
    WHERE a."assetid" = $1
    ORDER BY t."stocklocationid" DESC LIMIT 1
$$;

-- Silos/Movement_List: Asset Movements' grid, for every filter of the list (its CSV, Movement_ReportList, is these rows). What
-- the movement row does not hold is read from its asset and order line: the owner, return reason, model group, workflow, the
-- asset's dispatch order (Asset Dispatch Order No), the warehouse of its cage; the dispatch order of the pallet a move onto a
-- dispatch layer picked it on; the stocktake it was made for (dbo.movement_stocktakeasset). A From or To Stock Location name
-- finds a cage's layers too ("C5" finds "C5 - L1").
CREATE TYPE dbo."usp_getmovement_list_row" AS ("assetid" integer, "assetmodelid" integer, "assetmodelname" text, "assetserialno" text, "assettypeid" integer, "assettypename" text, "consignmentclientid" integer, "consignmentclientname" text, "fromstocklocationfullname" text, "manufacturerid" integer, "modelgroupname" text, "movementid" integer, "movementtypeid" integer, "movementtypename" text, "salesorderno" integer, "servicecontractname" text, "tostocklocationfullname" text, "fromlocationid" integer, "chargeabledispatchorderid" integer, "chargeabledispatchorderno" text, "dispatchorderid" integer, "dispatchorderno" integer, "addeddatetime" timestamp, "addedbyuid" integer, "filterfromstocklocationname" text, "filtertostocklocationname" text, "addedbyuserinitals" text, "hasstocktakeid" integer, "stocktakeid" integer, "stocktakeref" text, "compositeownerclientid" integer, "compositeownerclientname" text, "returnreasonid" integer, "returnreasonname" text, "modelgroupid" integer, "workflowtypeid" integer, "workflowtypename" text, "servicecontractid" integer);
CREATE FUNCTION dbo."usp_getmovement_list"("addedfromdate" date DEFAULT NULL, "addedtodate" date DEFAULT NULL, "assetmodelid" integer DEFAULT NULL, "assetserialno" text DEFAULT NULL, "assettypeid" integer DEFAULT NULL, "consignmentclientid" integer DEFAULT NULL, "manufacturerid" integer DEFAULT NULL, "movementtypeid" integer DEFAULT NULL, "fromlocationid" integer DEFAULT NULL, "chargeabledispatchorderid" integer DEFAULT NULL, "dispatchorderid" integer DEFAULT NULL, "addedbyuid" integer DEFAULT NULL, "filterfromstocklocationname" text DEFAULT NULL, "filtertostocklocationname" text DEFAULT NULL, "compositeownerclientid" integer DEFAULT NULL, "returnreasonid" integer DEFAULT NULL, "modelgroupid" integer DEFAULT NULL, "workflowtypeid" integer DEFAULT NULL, "servicecontractid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getmovement_list_row" LANGUAGE sql STABLE AS $$
    SELECT m.assetid, m.assetmodelid, (SELECT x."assetmodelname" FROM dbo."assetmodel" x WHERE x."assetmodelid" = m.assetmodelid),
           m.assetserialno, m.assettypeid, (SELECT x."assettypename" FROM dbo."assettype" x WHERE x."assettypeid" = m.assettypeid),
           m.consignmentclientid, (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = m.consignmentclientid),
           m.fromstocklocationfullname, m.manufacturerid,
           (SELECT x."modelgroupname" FROM dbo."modelgroup" x WHERE x."modelgroupid" = m.modelgroupid),
           m.movementid, m.movementtypeid, (SELECT x."movementtypename" FROM dbo."movementtype" x WHERE x."movementtypeid" = m.movementtypeid),
           m.salesorderno, (SELECT x."servicecontractname" FROM dbo."servicecontract" x WHERE x."servicecontractid" = m.servicecontractid),
           m.tostocklocationfullname, m.fromlocationid, m.chargeabledispatchorderid,
           coalesce(m.chargeabledispatchorderno, (SELECT x."dispatchorderno"::text FROM dbo."dispatchorder" x WHERE x."dispatchorderid" = m.chargeabledispatchorderid)),
           m.dispatchorderid, (SELECT x."dispatchorderno" FROM dbo."dispatchorder" x WHERE x."dispatchorderid" = m.dispatchorderid),
           m.addeddatetime, m.addedbyuid, $13, $14, m.addedbyuserinitals, CASE WHEN m.stocktakeid IS NOT NULL THEN 1 ELSE 0 END, m.stocktakeid,
           coalesce(m.stocktakeref, (SELECT k."stocktakeref" FROM dbo."stocktake" k WHERE k."stocktakeid" = m.stocktakeid)),
           m.ownerclientid, (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = m.ownerclientid),
           m.returnreasonid, (SELECT x."returnreasonname" FROM dbo."returnreason" x WHERE x."returnreasonid" = m.returnreasonid),
           m.modelgroupid, m.workflowtypeid, (SELECT x."workflowtypename" FROM dbo."workflowtype" x WHERE x."workflowtypeid" = m.workflowtypeid),
           m.servicecontractid
    FROM (SELECT t."movementid", t."assetid", t."addedbyuid", t."addedbyuserinitals", t."addeddatetime", t."assetmodelid", t."assetserialno",
                 t."assettypeid", t."chargeabledispatchorderno", t."consignmentclientid",
                 t."fromstocklocationfullname", t."manufacturerid", t."movementtypeid", t."salesorderno", t."servicecontractid",
                 t."tostocklocationfullname", t."stocktakeref",
                 coalesce(t."ownerclientid", t."compositeownerclientid", a."compositeownerclientid", a."ownerclientid") AS ownerclientid,
                 coalesce(t."returnreasonid", a."returnreasonid") AS returnreasonid, coalesce(t."modelgroupid", a."modelgroupid") AS modelgroupid,
                 coalesce(t."workflowtypeid", a."workflowtypeid") AS workflowtypeid,
                 coalesce(t."chargeabledispatchorderid", l."dispatchorderid") AS chargeabledispatchorderid,
                 coalesce(t."dispatchorderid", (SELECT p."dispatchorderid" FROM dbo."stocklocation" y JOIN dbo."stocklocation" p
                     ON p."stocklocationid" = y."parentstocklocationid" WHERE y."stocklocationid" = t."tostocklocationid" AND y."stocklocationtypeid" = 9)) AS dispatchorderid,
                 coalesce(t."fromlocationid", c."locationid", a."locationid") AS fromlocationid,
                 coalesce(t."stocktakeid", (dbo.movement_stocktakeasset(t."assetid", t."addeddatetime")).stocktakeid) AS stocktakeid
          FROM dbo."movement" t
          LEFT JOIN dbo."asset" a ON a."assetid" = t."assetid"
          LEFT JOIN dbo."salesorderline" l ON l."salesorderlineid" = t."salesorderlineid"
          LEFT JOIN dbo."stocklocation" c ON c."stocklocationid" = t."stockcagestocklocationid") m
    WHERE ($1 IS NULL OR m.addeddatetime::date >= $1) AND ($2 IS NULL OR m.addeddatetime::date <= $2)
      AND ($12 IS NULL OR m.addedbyuid = $12) AND ($3 IS NULL OR m.assetmodelid = $3)
      AND (nullif(btrim($4), '') IS NULL OR upper(m.assetserialno) = upper(btrim($4))) AND ($5 IS NULL OR m.assettypeid = $5)
      AND ($10 IS NULL OR m.chargeabledispatchorderid = $10) AND ($6 IS NULL OR m.consignmentclientid = $6)
      AND ($11 IS NULL OR m.dispatchorderid = $11)
      AND (nullif(btrim($13), '') IS NULL OR upper(m.fromstocklocationfullname) = upper(btrim($13))
           OR upper(m.fromstocklocationfullname) LIKE upper(btrim($13)) || ' - L%')
      AND (nullif(btrim($14), '') IS NULL OR upper(m.tostocklocationfullname) = upper(btrim($14))
           OR upper(m.tostocklocationfullname) LIKE upper(btrim($14)) || ' - L%')
      AND ($9 IS NULL OR m.fromlocationid = $9) AND ($7 IS NULL OR m.manufacturerid = $7) AND ($8 IS NULL OR m.movementtypeid = $8)
      AND ($15 IS NULL OR m.ownerclientid = $15) AND ($16 IS NULL OR m.returnreasonid = $16) AND ($17 IS NULL OR m.modelgroupid = $17)
      AND ($18 IS NULL OR m.workflowtypeid = $18) AND ($19 IS NULL OR m.servicecontractid = $19)
    ORDER BY m.movementid
$$;

-- Silos/Movement_ReportList: Asset Movements' CSV: the grid's rows (usp_getmovement_list) for the same filters.
CREATE TYPE dbo."usp_getmovement_reportlist_row" AS ("addedbyuid" integer, "addedbyuserinitals" text, "addeddatetime" timestamp, "assetmodelid" integer, "assetmodelname" text, "assetserialno" text, "assettypeid" integer, "assettypename" text, "chargeabledispatchorderid" integer, "chargeabledispatchorderno" text, "consignmentclientid" integer, "consignmentclientname" text, "dispatchorderid" integer, "dispatchorderno" integer, "filterfromstocklocationname" text, "filtertostocklocationname" text, "fromlocationid" integer, "fromstocklocationfullname" text, "manufacturerid" integer, "modelgroupname" text, "movementtypeid" integer, "movementtypename" text, "ownerclientid" integer, "ownerclientname" text, "salesorderno" integer, "servicecontractname" text, "tostocklocationfullname" text, "stocktakeref" text, "returnreasonid" integer, "returnreasonname" text, "modelgroupid" integer, "workflowtypeid" integer, "workflowtypename" text, "servicecontractid" integer);
CREATE FUNCTION dbo."usp_getmovement_reportlist"("addedfromdate" date DEFAULT NULL, "addedtodate" date DEFAULT NULL, "addedbyuid" integer DEFAULT NULL, "assetmodelid" integer DEFAULT NULL, "assetserialno" text DEFAULT NULL, "assettypeid" integer DEFAULT NULL, "chargeabledispatchorderid" integer DEFAULT NULL, "consignmentclientid" integer DEFAULT NULL, "dispatchorderid" integer DEFAULT NULL, "filterfromstocklocationname" text DEFAULT NULL, "filtertostocklocationname" text DEFAULT NULL, "fromlocationid" integer DEFAULT NULL, "manufacturerid" integer DEFAULT NULL, "movementtypeid" integer DEFAULT NULL, "ownerclientid" integer DEFAULT NULL, "returnreasonid" integer DEFAULT NULL, "modelgroupid" integer DEFAULT NULL, "workflowtypeid" integer DEFAULT NULL, "servicecontractid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getmovement_reportlist_row" LANGUAGE sql STABLE AS $$
    SELECT m.addedbyuid, m.addedbyuserinitals, m.addeddatetime, m.assetmodelid, m.assetmodelname, m.assetserialno, m.assettypeid, m.assettypename,
           m.chargeabledispatchorderid, m.chargeabledispatchorderno, m.consignmentclientid, m.consignmentclientname, m.dispatchorderid,
           m.dispatchorderno, m.filterfromstocklocationname, m.filtertostocklocationname, m.fromlocationid, m.fromstocklocationfullname,
           m.manufacturerid, m.modelgroupname, m.movementtypeid, m.movementtypename, m.compositeownerclientid, m.compositeownerclientname,
           m.salesorderno, m.servicecontractname, m.tostocklocationfullname, m.stocktakeref, m.returnreasonid, m.returnreasonname,
           m.modelgroupid, m.workflowtypeid, m.workflowtypename, m.servicecontractid
    FROM dbo.usp_getmovement_list(addedfromdate => $1, addedtodate => $2, addedbyuid => $3, assetmodelid => $4, assetserialno => $5,
         assettypeid => $6, chargeabledispatchorderid => $7, consignmentclientid => $8, dispatchorderid => $9,
         filterfromstocklocationname => $10, filtertostocklocationname => $11, fromlocationid => $12, manufacturerid => $13,
         movementtypeid => $14, compositeownerclientid => $15, returnreasonid => $16, modelgroupid => $17, workflowtypeid => $18,
         servicecontractid => $19) m
$$;

-- Silos/Movement_StockCageAssetList: Stock Cage Details' asset movements, into the cage or out of it (the cage its previous
-- movement took the asset to), with the stocktake each was made for.
CREATE TYPE dbo."usp_getmovement_stockcageassetlist_row" AS ("addedtext" text, "assetmodelname" text, "assetserialno" text, "assettypename" text, "consignmentclientname" text, "filterstockcagestocklocationid" integer, "fromstocklocationfullname" text, "manufacturername" text, "movementid" integer, "movementtypename" text, "salesorderno" integer, "servicecontractname" text, "tostocklocationfullname" text, "hasstocktakeid" integer, "stocktakeid" integer, "stocktakeref" text, "compositeownerclientname" text);
CREATE FUNCTION dbo."usp_getmovement_stockcageassetlist"("filterstockcagestocklocationid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getmovement_stockcageassetlist_row" LANGUAGE sql STABLE AS $$
    SELECT t."addedtext",
           (SELECT x."assetmodelname" FROM dbo."assetmodel" x WHERE x."assetmodelid" = t."assetmodelid"),
           t."assetserialno",
           (SELECT x."assettypename" FROM dbo."assettype" x WHERE x."assettypeid" = t."assettypeid"),
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."consignmentclientid"),
           $1, t."fromstocklocationfullname",
           (SELECT x."manufacturername" FROM dbo."manufacturer" x WHERE x."manufacturerid" = t."manufacturerid"),
           t."movementid",
           (SELECT x."movementtypename" FROM dbo."movementtype" x WHERE x."movementtypeid" = t."movementtypeid"),
           t."salesorderno",
           (SELECT x."servicecontractname" FROM dbo."servicecontract" x WHERE x."servicecontractid" = t."servicecontractid"),
           t."tostocklocationfullname",
           CASE WHEN s.stocktakeid IS NOT NULL THEN 1 ELSE 0 END, s.stocktakeid,
           (SELECT k."stocktakeref" FROM dbo."stocktake" k WHERE k."stocktakeid" = s.stocktakeid),
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = coalesce(t."compositeownerclientid", a."compositeownerclientid"))
    FROM (SELECT m.*, lag(m."stockcagestocklocationid") OVER (PARTITION BY m."assetid" ORDER BY m."movementid") AS fromcageid
          FROM dbo."movement" m) t
    LEFT JOIN dbo."asset" a ON a."assetid" = t."assetid"
    LEFT JOIN LATERAL dbo.movement_stocktakeasset(t."assetid", t."addeddatetime") s ON true
    WHERE $1 IS NULL OR t."stockcagestocklocationid" = $1 OR t.fromcageid = $1
    ORDER BY t."movementid"
$$;

-- Silos/Movement_StocktakeList: Stocktake Details' asset movements: those made for the stocktake's assets (of one of its
-- cages or places when one is chosen), with the asset's stocktake status.
CREATE TYPE dbo."usp_getmovement_stocktakelist_row" AS ("addedbyuserinitals" text, "addeddatetime" timestamp, "assetmodelname" text, "assetserialno" text, "assettypename" text, "consignmentclientname" text, "fromstocklocationfullname" text, "modelgroupname" text, "movementid" integer, "movementtypename" text, "servicecontractname" text, "stocktakeid" integer, "tostocklocationfullname" text, "trafficlightid" integer, "stocktakestocklocationid" integer, "stocktakeitemstatusname" text, "compositeownerclientname" text, "dispatchorderno" integer);
CREATE FUNCTION dbo."usp_getmovement_stocktakelist"("stocktakeid" integer DEFAULT NULL, "stocktakestocklocationid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getmovement_stocktakelist_row" LANGUAGE sql STABLE AS $$
    SELECT t."addedbyuserinitals",
           t."addeddatetime",
           (SELECT x."assetmodelname" FROM dbo."assetmodel" x WHERE x."assetmodelid" = t."assetmodelid"),
           t."assetserialno",
           (SELECT x."assettypename" FROM dbo."assettype" x WHERE x."assettypeid" = t."assettypeid"),
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."consignmentclientid"),
           t."fromstocklocationfullname",
           (SELECT x."modelgroupname" FROM dbo."modelgroup" x WHERE x."modelgroupid" = coalesce(t."modelgroupid", a."modelgroupid")),
           t."movementid",
           (SELECT x."movementtypename" FROM dbo."movementtype" x WHERE x."movementtypeid" = t."movementtypeid"),
           (SELECT x."servicecontractname" FROM dbo."servicecontract" x WHERE x."servicecontractid" = t."servicecontractid"),
           s.stocktakeid,
           t."tostocklocationfullname",
           t."trafficlightid",
           s.stocktakestocklocationid,
           (SELECT x."stocktakeitemstatusname" FROM dbo."stocktakeitemstatus" x WHERE x."stocktakeitemstatusid" = s.stocktakeitemstatusid),
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = coalesce(t."compositeownerclientid", a."compositeownerclientid")),
           (SELECT o."dispatchorderno" FROM dbo."dispatchorder" o WHERE o."dispatchorderid" = coalesce(t."dispatchorderid", l."dispatchorderid"))
    FROM dbo."movement" t
    JOIN LATERAL dbo.movement_stocktakeasset(t."assetid", t."addeddatetime") s ON s.stocktakeid = $1
    LEFT JOIN dbo."asset" a ON a."assetid" = t."assetid"
    LEFT JOIN dbo."salesorderline" l ON l."salesorderlineid" = t."salesorderlineid"
    WHERE t."assetid" IN (SELECT k."assetid" FROM dbo."stocktakeasset" k WHERE k."stocktakeid" = $1)
      AND ($2 IS NULL OR s.stocktakestocklocationid = $2)
    ORDER BY t."movementid"
$$;

-- Silos/Movement_DispatchPalletList: Dispatch Pallet Details' asset movements: the assets picked onto the pallet (the order
-- lines that hold it, as its movement count does, 382), from their cage's layer to the pallet's layer, by whom the pick's
-- movement names (256); Dispatched once gone.
CREATE TYPE dbo."usp_getmovement_dispatchpalletlist_row" AS ("addedtext" text, "assetmodelname" text, "assetserialno" text, "assettypename" text, "consignmentclientname" text, "filterdispatchpalletstocklocationid" integer, "fromstocklocationfullname" text, "manufacturername" text, "movementid" integer, "movementtypename" text, "ownerclientname" text, "salesorderno" integer, "servicecontractname" text, "tostocklocationfullname" text);
CREATE FUNCTION dbo."usp_getmovement_dispatchpalletlist"("filterdispatchpalletstocklocationid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getmovement_dispatchpalletlist_row" LANGUAGE sql STABLE AS $$
    SELECT coalesce((SELECT m."addedtext" FROM dbo."movement" m WHERE m."salesorderlineid" = l."salesorderlineid"
                     AND m."dispatchorderid" = l."dispatchorderid" AND m."istodispatchlayer" ORDER BY m."movementid" DESC LIMIT 1),
                    l."dispatchedtext"),
           (SELECT x."assetmodelname" FROM dbo."assetmodel" x WHERE x."assetmodelid" = l."assetmodelid"),
           l."assetserialno",
           (SELECT x."assettypename" FROM dbo."assettype" x WHERE x."assettypeid" = l."assettypeid"),
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = l."consignmentclientid"),
           p."stocklocationid",
           coalesce(dbo.stocklocation_fullname(l."stocklayerstocklocationid"), l."stocklayerstocklocationfullname"),
           (SELECT x."manufacturername" FROM dbo."manufacturer" x WHERE x."manufacturerid" = l."manufacturerid"),
           l."salesorderlineid",
           (SELECT x."movementtypename" FROM dbo."movementtype" x WHERE x."movementtypeid" = CASE WHEN l."dispatchapprovedstatusid" = 4 THEN 3 ELSE 2 END),
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = coalesce(l."ownerclientid", l."compositeownerclientid")),
           (SELECT o."salesorderno" FROM dbo."salesorder" o WHERE o."salesorderid" = l."salesorderid"),
           (SELECT x."servicecontractname" FROM dbo."servicecontract" x WHERE x."servicecontractid" = l."servicecontractid"),
           l."dispatchlayerstocklocationfullname"
    FROM dbo."stocklocation" p
    JOIN dbo."salesorderline" l ON upper(l."dispatchpalletstocklocationname") = upper(dbo.DispatchPallet_Name(p))
        AND l."dispatchapprovedstatusid" IN (2, 3, 4)
    WHERE p."stocklocationtypeid" = 8 AND ($1 IS NULL OR p."stocklocationid" = $1)
    ORDER BY l."salesorderlineid"
$$;

-- A stock item's movement with the names of its item, places and handling units (as 244's StockLocationMovement_List names
-- them: a move from or into a handling unit shows the unit and the place it stands in) and the stocktake it was made for.
CREATE FUNCTION dbo.stocklocationmovement_named()
RETURNS TABLE (stocklocationmovementid integer, movementid integer, addedtext text, addeddatetime timestamp, itemstocklocationid integer,
    itemstocklocationname text, movementtypename text, fromstocklocationstocklocationid integer, tostocklocationstocklocationid integer,
    fromhandlingunitstocklocationname text, fromlocationname text, fromstocklocationstocklocationname text,
    tohandlingunitstocklocationname text, tolocationname text, tostocklocationstocklocationname text, haspicklistid integer,
    picklistid integer, picklistref text, stocktakeid integer, stocktakeref text, stocktakestocklocationid integer,
    stocktakeitemstatusid integer) LANGUAGE sql STABLE AS $$
    SELECT t.stocklocationmovementid, coalesce(t.movementid, t.stocklocationmovementid),
           coalesce(t.addedtext, concat_ws(' ', coalesce(t.addedbyuserinitials, (SELECT u.userinitials FROM dbo.dbuser u WHERE u.dbuserid = t.addedbyuid)),
               to_char(t.addeddatetime, 'DD/MM/YYYY HH24:MI'))),
           t.addeddatetime, t.itemstocklocationid, dbo.stocklocation_fullname(t.itemstocklocationid),
           (SELECT x.movementtypename FROM dbo.movementtype x WHERE x.movementtypeid = t.movementtypeid),
           t.fromstocklocationstocklocationid, t.tostocklocationstocklocationid,
           coalesce(t.fromhandlingunitstocklocationname, fh.stocklocationname),
           (SELECT x.locationname FROM dbo.location x WHERE x.locationid = t.fromlocationid),
           dbo.stocklocation_fullname(coalesce(fh.parentstocklocationid, t.fromstocklocationstocklocationid)),
           coalesce(t.tohandlingunitstocklocationname, th.stocklocationname),
           (SELECT x.locationname FROM dbo.location x WHERE x.locationid = t.tolocationid),
           dbo.stocklocation_fullname(coalesce(th.parentstocklocationid, t.tostocklocationstocklocationid)),
           t.haspicklistid, t.picklistid, t.picklistref, coalesce(t.stocktakeid, i.stocktakeid),
           coalesce(t.stocktakeref, (SELECT k.stocktakeref FROM dbo.stocktake k WHERE k.stocktakeid = i.stocktakeid)),
           i.stocktakestocklocationid, i.stocktakeitemstatusid
    FROM dbo.stocklocationmovement t
    LEFT JOIN dbo.stocklocation fh ON fh.stocklocationid = t.fromstocklocationstocklocationid AND fh.stocklocationtypeid = 7
    LEFT JOIN dbo.stocklocation th ON th.stocklocationid = t.tostocklocationstocklocationid AND th.stocklocationtypeid = 7
    LEFT JOIN LATERAL dbo.stocklocationmovement_stocktakeitem(t.itemstocklocationid, t.addeddatetime) i ON true
$$;

-- Silos/StockLocationMovement_HandlingUnitStockCageList: Handling Unit Details' cage movements: the cages moved into or out
-- of the handling unit (one cage when chosen).
CREATE TYPE dbo."usp_getstocklocationmovement_handlingunitstockcagelist_row" AS ("addedtext" text, "fromhandlingunitstocklocationname" text, "fromlocationname" text, "fromstocklocationstocklocationname" text, "handlingunitstocklocationid" integer, "itemstocklocationid" integer, "itemstocklocationname" text, "movementid" integer, "movementtypename" text, "tohandlingunitstocklocationname" text, "tolocationname" text, "tostocklocationstocklocationname" text);
CREATE FUNCTION dbo."usp_getstocklocationmovement_handlingunitstockcagelist"("handlingunitstocklocationid" integer DEFAULT NULL, "itemstocklocationid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getstocklocationmovement_handlingunitstockcagelist_row" LANGUAGE sql STABLE AS $$
    SELECT m.addedtext, m.fromhandlingunitstocklocationname, m.fromlocationname, m.fromstocklocationstocklocationname,
           coalesce($1, h.stocklocationid), m.itemstocklocationid, m.itemstocklocationname, m.movementid, m.movementtypename,
           m.tohandlingunitstocklocationname, m.tolocationname, m.tostocklocationstocklocationname
    FROM dbo.stocklocationmovement_named() m
    JOIN dbo.stocklocation c ON c.stocklocationid = m.itemstocklocationid AND c.stocklocationtypeid = 3
    JOIN dbo.stocklocation h ON h.stocklocationid IN (m.fromstocklocationstocklocationid, m.tostocklocationstocklocationid) AND h.stocklocationtypeid = 7
    WHERE ($1 IS NULL OR h.stocklocationid = $1) AND ($2 IS NULL OR m.itemstocklocationid = $2)
    ORDER BY m.stocklocationmovementid
$$;

-- Silos/StockLocationMovement_ItemStockLocationList: a stock item's own movements (Stock Cage and Dispatch Pallet Details).
CREATE TYPE dbo."usp_getstocklocationmovement_itemstocklocationlist_row" AS ("addedtext" text, "fromhandlingunitstocklocationname" text, "fromlocationname" text, "fromstocklocationstocklocationname" text, "haspicklistid" integer, "hasstocktakeid" integer, "itemstocklocationid" integer, "movementid" integer, "movementtypename" text, "picklistid" integer, "picklistref" text, "stocktakeid" integer, "stocktakeref" text, "tohandlingunitstocklocationname" text, "tolocationname" text, "tostocklocationstocklocationname" text);
CREATE FUNCTION dbo."usp_getstocklocationmovement_itemstocklocationlist"("itemstocklocationid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getstocklocationmovement_itemstocklocationlist_row" LANGUAGE sql STABLE AS $$
    SELECT m.addedtext, m.fromhandlingunitstocklocationname, m.fromlocationname, m.fromstocklocationstocklocationname, m.haspicklistid,
           CASE WHEN m.stocktakeid IS NOT NULL THEN 1 ELSE 0 END, m.itemstocklocationid, m.movementid, m.movementtypename, m.picklistid,
           m.picklistref, m.stocktakeid, m.stocktakeref, m.tohandlingunitstocklocationname, m.tolocationname, m.tostocklocationstocklocationname
    FROM dbo.stocklocationmovement_named() m
    WHERE $1 IS NULL OR m.itemstocklocationid = $1
    ORDER BY m.stocklocationmovementid
$$;

-- Silos/StockLocationMovement_StocktakeList: Stocktake Details' stock item movements: those made for the items scanned on the
-- stocktake (in one of its places when one is chosen), with the item's stocktake status.
CREATE TYPE dbo."usp_getstocklocationmovement_stocktakelist_row" AS ("addedtext" text, "fromhandlingunitstocklocationname" text, "fromlocationname" text, "fromstocklocationstocklocationname" text, "itemstocklocationname" text, "movementid" integer, "movementtypename" text, "stocktakeid" integer, "tohandlingunitstocklocationname" text, "tolocationname" text, "tostocklocationstocklocationname" text, "trafficlightid" integer, "stocktakestocklocationid" integer, "stocktakeitemstatusname" text);
CREATE FUNCTION dbo."usp_getstocklocationmovement_stocktakelist"("stocktakeid" integer DEFAULT NULL, "stocktakestocklocationid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getstocklocationmovement_stocktakelist_row" LANGUAGE sql STABLE AS $$
    SELECT m.addedtext, m.fromhandlingunitstocklocationname, m.fromlocationname, m.fromstocklocationstocklocationname, m.itemstocklocationname,
           m.movementid, m.movementtypename, m.stocktakeid, m.tohandlingunitstocklocationname, m.tolocationname,
           m.tostocklocationstocklocationname, NULL::integer, m.stocktakestocklocationid,
           (SELECT x.stocktakeitemstatusname FROM dbo.stocktakeitemstatus x WHERE x.stocktakeitemstatusid = m.stocktakeitemstatusid)
    FROM dbo.stocklocationmovement_named() m
    WHERE m.stocktakeid = $1 AND ($2 IS NULL OR m.stocktakestocklocationid = $2)
    ORDER BY m.stocklocationmovementid
$$;

-- Silos/SalesOrderTransferLine_List: a transfer order's lines with their asset's current status, order no and stock layer
-- (from the order line transferred) and the contract they are transferred to; its asset type by name.
CREATE TYPE dbo."usp_getsalesordertransferline_list_row" AS ("assettype" text, "breakdescription" text, "id" integer, "importid" integer, "linecreatedby" text, "linecreateddate" date, "linemodifiedby" text, "linemodifieddate" date, "newassetlifeenddate" date, "newassetowner" text, "newassetstocklocation" text, "newassetstocklocationcategory" text, "newservicecontract" text, "serialno" text, "systemstatus" text, "canblankbreakdescription" boolean, "canblanknewassetlifeenddate" boolean, "canblanknewassetowner" boolean, "canblanknewassetstocklocation" boolean, "canblanknewassetstocklocationcategory" boolean, "canblanknewservicecontract" boolean, "assetmodelname" text, "assetserialno" text, "assetstatusname" text, "assettypename" text, "manufacturername" text, "ownerclientname" text, "salesorderid" integer, "salesorderno" integer, "salesordertransferlineid" integer, "servicecontractid" integer, "transferfromsalesorderlineid" integer, "assettypeid" integer, "assetid" integer, "currentsalesorderid" integer, "currentservicecontractid" integer, "currentservicecontractname" text, "hastransfertoservicecontract" boolean, "assetmodelid" integer, "suggestedownerclientid" integer, "stocklayerstocklocationfullname" text, "suggestedownerclientname" text, "transfertoservicecontractname" text);
CREATE FUNCTION dbo."usp_getsalesordertransferline_list"("salesorderid" integer DEFAULT NULL, "assettypeid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesordertransferline_list_row" LANGUAGE sql STABLE AS $$
    SELECT coalesce(t."assettype", (SELECT x."assettypename" FROM dbo."assettype" x WHERE x."assettypeid" = t."assettypeid")),
           t."breakdescription", t."id", t."importid", t."linecreatedby", t."linecreateddate", t."linemodifiedby",
           t."linemodifieddate", t."newassetlifeenddate", t."newassetowner", t."newassetstocklocation", t."newassetstocklocationcategory",
           t."newservicecontract", t."serialno", t."systemstatus", t."canblankbreakdescription", t."canblanknewassetlifeenddate",
           t."canblanknewassetowner", t."canblanknewassetstocklocation", t."canblanknewassetstocklocationcategory", t."canblanknewservicecontract",
           (SELECT x."assetmodelname" FROM dbo."assetmodel" x WHERE x."assetmodelid" = t."assetmodelid"),
           t."assetserialno",
           coalesce(t."assetstatusname", (SELECT x."assetstatusname" FROM dbo."assetstatus" x WHERE x."assetstatusid" = coalesce(a."assetstatusid", l."assetstatusid"))),
           (SELECT x."assettypename" FROM dbo."assettype" x WHERE x."assettypeid" = t."assettypeid"),
           (SELECT x."manufacturername" FROM dbo."manufacturer" x WHERE x."manufacturerid" = t."manufacturerid"),
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."ownerclientid"),
           t."salesorderid",
           coalesce(t."salesorderno", (SELECT o."salesorderno" FROM dbo."salesorder" o WHERE o."salesorderid" = coalesce(t."currentsalesorderid", l."salesorderid"))),
           t."salesordertransferlineid", t."servicecontractid", t."transferfromsalesorderlineid", t."assettypeid", coalesce(t."assetid", l."assetid"),
           t."currentsalesorderid", t."currentservicecontractid",
           (SELECT x."servicecontractname" FROM dbo."servicecontract" x WHERE x."servicecontractid" = t."currentservicecontractid"),
           t."servicecontractid" IS NOT NULL, t."assetmodelid", t."suggestedownerclientid",
           coalesce(t."stocklayerstocklocationfullname", dbo.stocklocation_fullname(l."stocklayerstocklocationid"), l."stocklayerstocklocationfullname"),
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."suggestedownerclientid"),
           coalesce(t."transfertoservicecontractname", (SELECT x."servicecontractname" FROM dbo."servicecontract" x WHERE x."servicecontractid" = t."servicecontractid"))
    FROM dbo."salesordertransferline" t
    LEFT JOIN dbo."salesorderline" l ON l."salesorderlineid" = coalesce(t."salesorderlineid", t."transferfromsalesorderlineid")
    LEFT JOIN dbo."asset" a ON a."assetid" = coalesce(t."assetid", l."assetid")
    WHERE ($1 IS NULL OR t."salesorderid" = $1)
      AND ($2 IS NULL OR t."assettypeid" = $2)
    ORDER BY t."salesordertransferlineid"
$$;
