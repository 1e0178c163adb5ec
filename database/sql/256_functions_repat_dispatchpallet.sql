-- Repat and foreign asset decisions, the repat asset import, transfer lines, dispatch approval by filters and
-- dispatch pallets, written by hand. A decision is stored on the consignment order line with who took it and
-- when, and moves the line on to the state it names; a repat asset action's import puts the listed assets in
-- stock in their owner's decision and gives them to the action's owner client when the owner claims them. A dispatch pallet is a stock location of type 8 named "P<id>" with its layers (type 9);
-- picking an asset onto a pallet sets its dispatch approved status On Pallet (2).
-- 210_functions_silos.sql leaves these procedures to this file.

ALTER TABLE dbo.repatassetactionimport ADD COLUMN IF NOT EXISTS "RowNo" integer,
    ADD COLUMN IF NOT EXISTS "AssetSerialNo" varchar(25), ADD COLUMN IF NOT EXISTS "IsValid" boolean,
    ADD COLUMN IF NOT EXISTS "ErrorMessage" varchar(1000), ADD COLUMN IF NOT EXISTS "RepatAssetActionID" integer;

-- The program's user of this session (the login role is the user's name with the GALROREN_ prefix).
CREATE FUNCTION dbo.CurrentDBUserID()
RETURNS integer LANGUAGE sql STABLE AS $$
    SELECT u.dbuserid FROM dbo.dbuser u WHERE lower('galroren_' || u.username) = lower(session_user) LIMIT 1
$$;

-- Before a batch of decisions the user's last-decision marks are cleared; each decision marks its line as the
-- user's last one, which the review screens list.
CREATE FUNCTION dbo.usp_ProcessSalesOrderLine_ClearLastRepatAssetDecisionByUID()
RETURNS void LANGUAGE sql AS $$
    UPDATE dbo.salesorderline l SET iscompositelastrepatassetdecision = false
    WHERE l.compositerepatassetdecisionbyuid = dbo.CurrentDBUserID() AND l.iscompositelastrepatassetdecision;
$$;

CREATE FUNCTION dbo.usp_ProcessSalesOrderLine_ClearLastForeignAssetDecisionByUID()
RETURNS void LANGUAGE sql AS $$
    UPDATE dbo.salesorderline l SET islastforeignassetdecision = false
    WHERE l.foreignassetdecisionbyuid = dbo.CurrentDBUserID() AND l.islastforeignassetdecision;
$$;

CREATE FUNCTION dbo.usp_ProcessSalesOrderLine_RepatAssetDecision(AssetModelID integer DEFAULT NULL, AssetTypeID integer DEFAULT NULL,
        OwnerClientID integer DEFAULT NULL, RepatAssetActionTextID integer DEFAULT NULL, RepatAssetDecisionID integer DEFAULT NULL,
        SalesOrderLineID integer DEFAULT NULL, ServiceContractID integer DEFAULT NULL, ClientInvoiceGroupID integer DEFAULT NULL,
        ClientInvoiceGroupTypeID integer DEFAULT NULL, ConsignmentClientID integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    UPDATE dbo.salesorderline l SET repatassetdecisionid = $5, repatassetactiontextid = $4, isrepatriation = $5 IS NOT NULL,
        assetmodelid = coalesce($1, l.assetmodelid), assettypeid = coalesce($2, l.assettypeid),
        ownerclientid = coalesce($3, l.ownerclientid), servicecontractid = coalesce($7, l.servicecontractid),
        clientinvoicegroupid = $8, clientinvoicegrouptypeid = $9,
        compositerepatassetdecisionid = $5, compositerepatassetdecisiondate = current_date,
        compositerepatassetdecisionbyuid = dbo.CurrentDBUserID(), iscompositelastrepatassetdecision = true,
        compositerepatassetdecisiontext = dbo.SavedByText(), -- Repat Decision By: who decided and when
        -- Dispatch Required (1) and Destruction Approved (2) give their repat status; a Transfer (3) leaves repatriation
        repatassetstatusid = CASE $5 WHEN 1 THEN 11 WHEN 2 THEN 9 WHEN 3 THEN NULL ELSE l.repatassetstatusid END
    WHERE l.salesorderlineid = $6 OR ($6 IS NULL AND dbo.RepatAsset_IsInDecision(l, $1, $2, $3, $4, $10)); -- Apply All: the filters' lines
    IF NOT FOUND THEN
        RAISE EXCEPTION '*The consignment order line % does not exist', $6;
    END IF;
END $$;

CREATE FUNCTION dbo.usp_ProcessSalesOrderLine_ForeignAssetDecision(AssetModelID integer DEFAULT NULL, AssetTypeID integer DEFAULT NULL,
        ConsignmentClientID integer DEFAULT NULL, ForeignAssetActionTextID integer DEFAULT NULL, ForeignAssetDecisionID integer DEFAULT NULL,
        SalesOrderLineID integer DEFAULT NULL, ServiceContractID integer DEFAULT NULL, SuggestedOwnerClientID integer DEFAULT NULL,
        CompositeBadgeLabelClientID integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    UPDATE dbo.salesorderline l SET foreignassetdecisionid = $5, foreignassetactiontextid = $4,
        foreignassetdecisiondate = current_date, foreignassetdecisiondatetime = localtimestamp,
        foreignassetdecisionbyuid = dbo.CurrentDBUserID(), islastforeignassetdecision = true,
        decisiontext = dbo.SavedByText(), -- Foreign Decision By: who decided and when
        assetmodelid = coalesce($1, l.assetmodelid), assettypeid = coalesce($2, l.assettypeid),
        servicecontractid = coalesce($7, l.servicecontractid), suggestedownerclientid = coalesce($8, l.suggestedownerclientid),
        -- Foreign Asset Confirmed (3) goes to the originator's e-mail; Owned By Consignment Client (1) and Repatriation (2)
        -- leave the foreign state (Added At Check In Ex Foreign Asset), 2 as a repat line of the suggested owner, else the industry list's
        assetmatchtypeid = CASE $5 WHEN 3 THEN 10 WHEN 1 THEN 11 WHEN 2 THEN 11 ELSE l.assetmatchtypeid END,
        foreignassetstatusid = CASE $5 WHEN 3 THEN 5 WHEN 1 THEN NULL WHEN 2 THEN NULL ELSE l.foreignassetstatusid END,
        ownerclientid = CASE WHEN $5 = 1 THEN l.consignmentclientid ELSE l.ownerclientid END,
        repatassetstatusid = CASE WHEN $5 = 2 THEN CASE WHEN coalesce($8, l.suggestedownerclientid) IS NULL THEN 4 ELSE 1 END ELSE l.repatassetstatusid END,
        compositeownerclientid = CASE WHEN $5 = 2 THEN coalesce($8, l.suggestedownerclientid) ELSE l.compositeownerclientid END
    WHERE l.salesorderlineid = $6 OR ($6 IS NULL AND dbo.ForeignAsset_IsInDecision(l, $1, $2, $3, $4, $9)); -- Apply All: the filters' lines
    IF NOT FOUND THEN
        RAISE EXCEPTION '*The consignment order line % does not exist', $6;
    END IF;
END $$;

-- Repat asset import of a repat asset action.
CREATE FUNCTION dbo.RepatAssetAction_SetCounts(RepatAssetActionID integer)
RETURNS void LANGUAGE sql AS $$
    UPDATE dbo.repatassetaction a SET repatassetactionimport_validcount = c.valid, repatassetactionimport_invalidcount = c.invalid,
        hasrepatassetactionimport_validimport = c.valid > 0, hasrepatassetactionimport_invalidimport = c.invalid > 0
    FROM (SELECT count(*) FILTER (WHERE i."IsValid")::int AS valid, count(*) FILTER (WHERE NOT i."IsValid")::int AS invalid
          FROM dbo.repatassetactionimport i WHERE i."RepatAssetActionID" = $1) c
    WHERE a.repatassetactionid = $1;
$$;

CREATE FUNCTION dbo.usp_ProcessRepatAssetActionImport_Delete(RepatAssetActionID integer DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$
    DELETE FROM dbo.repatassetactionimport i WHERE i."RepatAssetActionID" = $1;
    SELECT dbo.RepatAssetAction_SetCounts($1);
$$;

CREATE FUNCTION dbo.usp_ProcessRepatAssetActionImport_DeleteInvalid(RepatAssetActionID integer DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$
    DELETE FROM dbo.repatassetactionimport i WHERE i."RepatAssetActionID" = $1 AND NOT coalesce(i."IsValid", false);
    SELECT dbo.RepatAssetAction_SetCounts($1);
$$;

CREATE FUNCTION dbo.usp_ProcessRepatAssetActionImport_Validate(RepatAssetActionID integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    UPDATE dbo.repatassetactionimport i SET "AssetSerialNo" = nullif(btrim(i."AssetSerialNo"), '') WHERE i."RepatAssetActionID" = $1;
    UPDATE dbo.repatassetactionimport i SET "ErrorMessage" = CASE
        WHEN i."AssetSerialNo" IS NULL THEN 'The serial number is required'
        WHEN (SELECT count(*) FROM dbo.repatassetactionimport d WHERE d."RepatAssetActionID" = $1
              AND upper(d."AssetSerialNo") = upper(i."AssetSerialNo")) > 1 THEN 'The serial number is in the file more than once'
        WHEN NOT EXISTS (SELECT 1 FROM dbo.salesorderline l WHERE upper(l.assetserialno) = upper(i."AssetSerialNo")
                         AND dbo.SalesOrderLine_IsInStock(l)) THEN 'The serial number is not an asset in stock'
        WHEN EXISTS (SELECT 1 FROM dbo.salesorderline l WHERE upper(l.assetserialno) = upper(i."AssetSerialNo")
                     AND dbo.SalesOrderLine_IsInStock(l) AND l.repatassetactionid = $1) THEN 'The asset is already on this action'
        END
    WHERE i."RepatAssetActionID" = $1;
    UPDATE dbo.repatassetactionimport i SET "IsValid" = i."ErrorMessage" IS NULL WHERE i."RepatAssetActionID" = $1;
    PERFORM dbo.RepatAssetAction_SetCounts($1);
END $$;

CREATE TYPE dbo."usp_getrepatassetaction_validimport_row" AS ("assetserialno" text, "rowno" integer, "repatassetactionid" integer, "repatassetactionimportid" integer, "suggestedownerclientid" integer, "suggestedownerclientname" text);
CREATE FUNCTION dbo.usp_GetRepatAssetAction_ValidImport(RepatAssetActionID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getrepatassetaction_validimport_row" LANGUAGE sql STABLE AS $$
    SELECT i."AssetSerialNo", i."RowNo", i."RepatAssetActionID", i.repatassetactionimportid, a.ownerclientid,
           (SELECT c.clientname FROM dbo.client c WHERE c.clientid = a.ownerclientid)
    FROM dbo.repatassetactionimport i JOIN dbo.repatassetaction a ON a.repatassetactionid = i."RepatAssetActionID"
    WHERE i."RepatAssetActionID" = $1 AND i."IsValid" ORDER BY i."RowNo"
$$;

CREATE FUNCTION dbo.usp_ProcessRepatAssetAction_Commit(RepatAssetActionID integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE
    a dbo.repatassetaction;
BEGIN
    IF EXISTS (SELECT 1 FROM dbo.repatassetactionimport i WHERE i."RepatAssetActionID" = $1 AND NOT coalesce(i."IsValid", false)) THEN
        RAISE EXCEPTION '*All invalid rows must be resolved or discarded before the repat asset action can be committed';
    END IF;
    SELECT * INTO a FROM dbo.repatassetaction x WHERE x.repatassetactionid = $1;
    UPDATE dbo.salesorderline l SET repatassetactionid = $1, hasrepatassetactionid = $1, repatassetstatusid = 7,
        repatassetactiontextid = $1, repatassetactiontext = a.actiontext, repatassetactionfulltext = a.actiontext,
        shortrepatassetactiontext = left(a.actiontext, 50),
        suggestedownerclientid = coalesce(a.ownerclientid, l.suggestedownerclientid),
        ownerclientid = CASE WHEN a.claimownershipynanswer_isyes::boolean THEN a.ownerclientid ELSE l.ownerclientid END,
        compositeownerclientid = CASE WHEN a.claimownershipynanswer_isyes::boolean THEN a.ownerclientid ELSE l.compositeownerclientid END
    FROM dbo.repatassetactionimport i
    WHERE i."RepatAssetActionID" = $1 AND i."IsValid" AND upper(l.assetserialno) = upper(i."AssetSerialNo") AND dbo.SalesOrderLine_IsInStock(l);
    UPDATE dbo.repatassetaction x SET commitedtext = to_char(localtimestamp, 'DD/MM/YYYY HH24:MI'), trafficlightid = 1, importstatusid = 2
    WHERE x.repatassetactionid = $1;
    DELETE FROM dbo.repatassetactionimport i WHERE i."RepatAssetActionID" = $1;
    PERFORM dbo.RepatAssetAction_SetCounts($1);
END $$;

-- Transfer lines of a transfer order: one line, or every line in stock the filters select; as the lists' tick
-- (IsNotPendingTransfer), not a line pending a transfer.
CREATE FUNCTION dbo.SalesOrderTransferLine_AddLines(SalesOrderID integer, SalesOrderLineIDs integer[])
RETURNS void LANGUAGE sql AS $$
    INSERT INTO dbo.salesordertransferline (salesorderid, salesorderlineid, assetserialno, assettypeid, assetmodelid, manufacturerid,
            consignmentclientid, ownerclientid, currentsalesorderid, currentservicecontractid, locationid)
    SELECT $1, l.salesorderlineid, l.assetserialno, l.assettypeid, l.assetmodelid, l.manufacturerid, l.consignmentclientid,
           l.ownerclientid, l.salesorderid, l.servicecontractid, l.locationid
    FROM dbo.salesorderline l
    WHERE l.salesorderlineid = ANY ($2) AND l.pendingtransfersalesorderid IS NULL
      AND NOT EXISTS (SELECT 1 FROM dbo.salesordertransferline t WHERE t.salesorderid = $1 AND t.salesorderlineid = l.salesorderlineid);
    UPDATE dbo.salesorder o SET hassalesordertransferline = EXISTS (SELECT 1 FROM dbo.salesordertransferline t WHERE t.salesorderid = $1)
    WHERE o.salesorderid = $1;
$$;

CREATE FUNCTION dbo.usp_ProcessSalesOrderTransferLine_Add(SalesOrderID integer DEFAULT NULL, SalesOrderLineID integer DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$
    SELECT dbo.SalesOrderTransferLine_AddLines($1, ARRAY[$2]);
$$;

CREATE FUNCTION dbo.usp_ProcessSalesOrderTransferLine_Delete(SalesOrderID integer DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$
    DELETE FROM dbo.salesordertransferline t WHERE t.salesorderid = $1;
    UPDATE dbo.salesorder o SET hassalesordertransferline = false WHERE o.salesorderid = $1;
$$;

CREATE FUNCTION dbo.SalesOrderLine_InStockByFilters(AssetModelID integer, AssetSerialNo text, AssetTypeID integer,
        CurrentSalesOrderID integer, CurrentServiceContractID integer, FilterAssetStatusID integer, LocationID integer,
        ManufacturerID integer, StockCageStockLocationName text, OwnerClientID integer, ConsignmentClientID integer,
        CriticalFailureCategoryID integer)
RETURNS integer[] LANGUAGE sql STABLE AS $$
    SELECT array(SELECT l.salesorderlineid FROM dbo.salesorderline l
                 WHERE dbo.SalesOrderLine_IsInStock(l) AND ($1 IS NULL OR l.assetmodelid = $1)
                   AND ($2 IS NULL OR upper(l.assetserialno) = upper($2)) AND ($3 IS NULL OR l.assettypeid = $3)
                   AND ($4 IS NULL OR l.salesorderid = $4) AND ($5 IS NULL OR l.servicecontractid = $5)
                   AND ($6 IS NULL OR l.assetstatusid = $6) AND ($7 IS NULL OR l.locationid = $7)
                   AND ($8 IS NULL OR l.manufacturerid = $8) AND ($9 IS NULL OR upper(l.stockcagestocklocationname) = upper($9))
                   AND ($10 IS NULL OR dbo.SalesOrderLine_OwnerClientID(l) = $10) AND ($11 IS NULL OR l.consignmentclientid = $11)
                   AND ($12 IS NULL OR l.criticalfailurecategoryid = $12))
$$;

CREATE FUNCTION dbo.usp_ProcessSalesOrderTransferLine_AddAllRepatriation(AssetModelID integer DEFAULT NULL, AssetSerialNo text DEFAULT NULL,
        AssetTypeID integer DEFAULT NULL, CurrentSalesOrderID integer DEFAULT NULL, CurrentServiceContractID integer DEFAULT NULL,
        FilterAssetStatusID integer DEFAULT NULL, LocationID integer DEFAULT NULL, ManufacturerID integer DEFAULT NULL,
        SalesOrderID integer DEFAULT NULL, StockCageStockLocationName text DEFAULT NULL, OwnerClientID integer DEFAULT NULL,
        ConsignmentClientID integer DEFAULT NULL, CriticalFailureCategoryID integer DEFAULT NULL, HandlingUnitStockLocationName text DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$
    SELECT dbo.SalesOrderTransferLine_AddLines($9, array(SELECT x FROM unnest(dbo.SalesOrderLine_InStockByFilters($1, $2, $3, $4, $5, $6, $7, $8, $10, $11, $12, $13)) x
        JOIN dbo.salesorderline l ON l.salesorderlineid = x WHERE $14 IS NULL OR upper(dbo.SalesOrderLine_HandlingUnitName(l)) = upper(btrim($14))));
$$;

CREATE FUNCTION dbo.usp_ProcessSalesOrderTransferLine_AddAllServiceContract(AssetModelID integer DEFAULT NULL, AssetSerialNo text DEFAULT NULL,
        AssetTypeID integer DEFAULT NULL, ConsignmentClientID integer DEFAULT NULL, CurrentSalesOrderID integer DEFAULT NULL,
        CurrentServiceContractID integer DEFAULT NULL, FilterAssetStatusID integer DEFAULT NULL, LocationID integer DEFAULT NULL,
        ManufacturerID integer DEFAULT NULL, SalesOrderID integer DEFAULT NULL, StockCageStockLocationName text DEFAULT NULL,
        CriticalFailureCategoryID integer DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$
    SELECT dbo.SalesOrderTransferLine_AddLines($10, dbo.SalesOrderLine_InStockByFilters($1, $2, $3, $5, $6, $7, $8, $9, $11, NULL, $4, $12));
$$;

-- Dispatch approval by the screen's filters onto the dispatch order, and its undo.
CREATE FUNCTION dbo.usp_ProcessSalesOrderLine_ApproveAllForDispatch(AssetModelID integer DEFAULT NULL, AssetSerialNo text DEFAULT NULL,
        AssetTypeID integer DEFAULT NULL, ConsignmentClientID integer DEFAULT NULL, DispatchOrderID integer DEFAULT NULL,
        FailureCategoryID integer DEFAULT NULL, FilterAssetMatchTypeID integer DEFAULT NULL, FilterAssetStatusID integer DEFAULT NULL,
        IsInStorage boolean DEFAULT NULL, IsNotInStorage boolean DEFAULT NULL, LocationID integer DEFAULT NULL,
        ManufacturerID integer DEFAULT NULL, OwnerClientID integer DEFAULT NULL, SalesOrderID integer DEFAULT NULL,
        RepatAssetDecisionID integer DEFAULT NULL, HandlingUnitStockLocationName text DEFAULT NULL, IsRepatriation boolean DEFAULT NULL,
        StockLocationName text DEFAULT NULL, ReturnReasonID integer DEFAULT NULL, ModelGroupID integer DEFAULT NULL,
        WorkflowTypeID integer DEFAULT NULL, ServiceContractID integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE
    v_ids integer[];
BEGIN
    IF $5 IS NULL THEN
        RAISE EXCEPTION '*A dispatch order is required';
    END IF;
    v_ids := array(SELECT x FROM unnest(dbo.SalesOrderLine_InStockByFilters($1, $2, $3, $14, $22, $8, $11, $12, NULL, $13, $4, NULL)) x
                   JOIN dbo.salesorderline l ON l.salesorderlineid = x
                   WHERE l.dispatchorderid IS NULL AND NOT l.isdestructionapproved
                     AND ($6 IS NULL OR l.failurecategoryid = $6) AND ($7 IS NULL OR l.filterassetmatchtypeid = $7)
                     AND (NOT coalesce($9, false) OR l.isinstorage) AND (NOT coalesce($10, false) OR NOT l.isinstorage)
                     AND ($15 IS NULL OR l.repatassetdecisionid = $15)
                     AND ($16 IS NULL OR upper(dbo.SalesOrderLine_HandlingUnitName(l)) = upper(btrim($16)))
                     AND (NOT coalesce($17, false) OR l.isrepatriation) AND dbo.SalesOrderLine_AtLocation(l, $18)
                     AND ($19 IS NULL OR l.returnreasonid = $19) AND ($20 IS NULL OR l.modelgroupid = $20)
                     AND ($21 IS NULL OR l.workflowtypeid = $21));
    IF cardinality(v_ids) = 0 THEN
        RAISE EXCEPTION '*There are no assets to approve for dispatch';
    END IF;
    PERFORM dbo.SalesOrderLine_SetDispatchOrder(v_ids, $5);
    PERFORM dbo.usp_ProcessDispatchOrder_CalcTotals($5);
END $$;

CREATE FUNCTION dbo.usp_ProcessSalesOrderLine_UndoApproveAllForDispatch(AssetModelID integer DEFAULT NULL, AssetSerialNo text DEFAULT NULL,
        AssetTypeID integer DEFAULT NULL, DispatchApprovedDate date DEFAULT NULL, DispatchOrderID integer DEFAULT NULL,
        IsInStorage boolean DEFAULT NULL, IsNotInStorage boolean DEFAULT NULL, LocationID integer DEFAULT NULL,
        ManufacturerID integer DEFAULT NULL, SalesOrderID integer DEFAULT NULL, RepatAssetDecisionID integer DEFAULT NULL,
        HandlingUnitStockLocationName text DEFAULT NULL, CriticalFailureCategoryID integer DEFAULT NULL,
        ConsignmentClientID integer DEFAULT NULL, StockLocationName text DEFAULT NULL, DispatchApprovedByUID integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE
    v_ids integer[];
    v_orders integer[];
BEGIN
    v_ids := array(SELECT l.salesorderlineid FROM dbo.salesorderline l
                   WHERE l.dispatchapprovedstatusid = 1 AND ($5 IS NULL OR l.dispatchorderid = $5)
                     AND ($1 IS NULL OR l.assetmodelid = $1) AND ($2 IS NULL OR upper(l.assetserialno) = upper($2))
                     AND ($3 IS NULL OR l.assettypeid = $3) AND ($4 IS NULL OR l.dispatchapproveddate = $4)
                     AND (NOT coalesce($6, false) OR l.isinstorage) AND (NOT coalesce($7, false) OR NOT l.isinstorage)
                     AND ($8 IS NULL OR l.locationid = $8) AND ($9 IS NULL OR l.manufacturerid = $9)
                     AND ($10 IS NULL OR l.salesorderid = $10) AND ($11 IS NULL OR l.repatassetdecisionid = $11)
                     AND ($12 IS NULL OR upper(dbo.SalesOrderLine_HandlingUnitName(l)) = upper(btrim($12)))
                     AND ($13 IS NULL OR l.criticalfailurecategoryid = $13) AND ($14 IS NULL OR l.consignmentclientid = $14)
                     AND dbo.SalesOrderLine_AtLocation(l, $15) AND ($16 IS NULL OR l.dispatchapprovedbyuid = $16));
    IF cardinality(v_ids) = 0 THEN
        RAISE EXCEPTION '*There are no dispatch approved assets to undo';
    END IF;
    v_orders := array(SELECT DISTINCT l.dispatchorderid FROM dbo.salesorderline l WHERE l.salesorderlineid = ANY (v_ids));
    PERFORM dbo.SalesOrderLine_SetDispatchOrder(v_ids, NULL);
    PERFORM dbo.usp_ProcessDispatchOrder_CalcTotals(x) FROM unnest(v_orders) x;
END $$;

-- Dispatch pallets.
CREATE FUNCTION dbo.usp_ProcessStockLocation_AddDispatchPallet(DispatchOrderID integer DEFAULT NULL, LayerCount integer DEFAULT NULL,
        LocationID integer DEFAULT NULL, ParentStockLocationName text DEFAULT NULL, INOUT StockLocationID integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
DECLARE
    v_id integer;
    v_parent dbo.stocklocation;
BEGIN
    IF nullif(btrim($4), '') IS NOT NULL THEN -- in the place or handling unit named, as Move Stock Item puts it there
        SELECT * INTO v_parent FROM dbo.stocklocation s WHERE s.stocklocationid = dbo.stocklocation_parentid($4);
    END IF;
    INSERT INTO dbo.stocklocation AS s (stocklocationtypeid, dispatchorderid, layercount, locationid, parentstocklocationid, parentstocklocationname,
            isparenthandlingunit, handlingunitstocklocationid, stocklocationstocklocationid, isactive, stocklocationstatusid, addedtext, addeddatetime)
    VALUES (8, $1, coalesce($2, 1), $3, v_parent.stocklocationid, v_parent.stocklocationname, coalesce(v_parent.stocklocationtypeid = 7, false),
            CASE WHEN v_parent.stocklocationtypeid = 7 THEN v_parent.stocklocationid END,
            CASE WHEN v_parent.stocklocationtypeid = 7 THEN v_parent.parentstocklocationid ELSE v_parent.stocklocationid END,
            true, 10, to_char(localtimestamp, 'DD/MM/YYYY HH24:MI'), localtimestamp)
    RETURNING s.stocklocationid INTO v_id;
    UPDATE dbo.stocklocation s SET stockcagestocklocationname = 'P' || v_id WHERE s.stocklocationid = v_id;
    INSERT INTO dbo.stocklocation (stocklocationtypeid, parentstocklocationid, dispatchpalletstocklocationid, dispatchorderid, locationid,
            stocklocationno, isactive, isnotdispatchlayercomplete)
    SELECT 9, v_id, v_id, $1, $3, n, true, true FROM generate_series(1, coalesce($2, 1)) n;
    StockLocationID := v_id;
    PERFORM dbo.usp_ProcessDispatchOrder_CalcTotals($1);
END $$;

CREATE FUNCTION dbo.usp_ProcessStockLocation_CloseDispatchPallet(Undo boolean DEFAULT NULL, DispatchPalletStockLocationID integer DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$
    UPDATE dbo.stocklocation s SET isclosed = NOT coalesce($1, false), isnotclosed = coalesce($1, false),
        closedtext = CASE WHEN coalesce($1, false) THEN NULL ELSE to_char(localtimestamp, 'DD/MM/YYYY HH24:MI') END,
        stocklocationstatusid = CASE WHEN coalesce($1, false) THEN 10 ELSE 7 END
    WHERE s.stocklocationid = $2;
$$;

CREATE FUNCTION dbo.usp_ProcessStockLocation_CompleteDispatchLayer(Undo boolean DEFAULT NULL, DispatchLayerStockLocationID integer DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$
    UPDATE dbo.stocklocation s SET isdispatchlayercomplete = NOT coalesce($1, false), isnotdispatchlayercomplete = coalesce($1, false),
        dispatchlayercompletedtext = CASE WHEN coalesce($1, false) THEN NULL ELSE to_char(localtimestamp, 'DD/MM/YYYY HH24:MI') END
    WHERE s.stocklocationid = $2;
$$;

CREATE FUNCTION dbo.usp_ProcessStockLocation_CompleteDispatchPallet(DispatchPalletStockLocationID integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    IF NOT EXISTS (SELECT 1 FROM dbo.salesorderline l WHERE upper(l.dispatchpalletstocklocationname) =
                   (SELECT upper(coalesce(s.stockcagestocklocationname, 'P' || s.stocklocationid)) FROM dbo.stocklocation s WHERE s.stocklocationid = $1)) THEN
        RAISE EXCEPTION '*The dispatch pallet is empty';
    END IF;
    UPDATE dbo.stocklocation s SET iscomplete = true, completedtext = to_char(localtimestamp, 'DD/MM/YYYY HH24:MI'), stocklocationstatusid = 3
    WHERE s.stocklocationid = $1;
END $$;

-- A picked line's move onto its dispatch pallet's layer, for its dispatch order (Dispatch Order Picking's Processed tab,
-- the order's View Movement, the pallet's movements).
CREATE FUNCTION dbo.SalesOrderLine_PickMovement(l dbo.salesorderline) RETURNS void LANGUAGE sql AS $$
    INSERT INTO dbo.movement (assetid, salesorderlineid, salesorderid, movementtypeid, fromstocklocationfullname, tostocklocationfullname,
            tostocklocationid, toparentstocklocationid, istodispatchlayer, assetserialno, assetmodelid, assettypeid, manufacturerid,
            consignmentclientid, servicecontractid, addeddatetime, addedbyuid, addedbyuserinitals, addedtext, dispatchorderid)
    SELECT l.assetid, l.salesorderlineid, l.salesorderid, 2, dbo.stocklocation_fullname(l.stocklayerstocklocationid),
           dbo.stocklocation_fullname(y.stocklocationid), y.stocklocationid, p.stocklocationid, true, l.assetserialno, l.assetmodelid,
           l.assettypeid, l.manufacturerid, l.consignmentclientid, l.servicecontractid, localtimestamp, dbo.fn_CurrentDBUserID(),
           dbo.fn_CurrentUserInitials(), dbo.SavedByText(), l.dispatchorderid
    FROM dbo.stocklocation p
    LEFT JOIN dbo.stocklocation y ON y.parentstocklocationid = p.stocklocationid AND y.stocklocationtypeid = 9
                                 AND y.stocklocationname = l.dispatchlayerstocklocationname
    WHERE p.stocklocationtypeid = 8 AND upper(p.stocklocationname) = upper(l.dispatchpalletstocklocationname)
$$;

-- Picking onto a dispatch pallet: the order's assets of a stock cage, or one asset onto a pallet's layer.
CREATE FUNCTION dbo.usp_ProcessSalesOrderLine_DispatchPalletStockLocationID(DispatchOrderID integer DEFAULT NULL,
        DispatchPalletStockLocationName text DEFAULT NULL, LocationID integer DEFAULT NULL, StockCageStockLocationID integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE
    v_cage text;
    v_layer text;
BEGIN
    PERFORM dbo.DispatchPallet_Check($2, $3);
    v_cage := coalesce((SELECT coalesce(s.stockcagestocklocationname, 'C' || s.stocklocationid) FROM dbo.stocklocation s WHERE s.stocklocationid = $4),
                       (SELECT max(l.stockcagestocklocationname) FROM dbo.salesorderline l WHERE l.stockcagestocklocationid = $4));
    -- The cage's assets go on the pallet's first layer not yet complete (else its first).
    v_layer := (SELECT y.stocklocationname FROM dbo.stocklocation y JOIN dbo.stocklocation p ON p.stocklocationid = y.parentstocklocationid
                WHERE y.stocklocationtypeid = 9 AND p.stocklocationtypeid = 8 AND upper(p.stocklocationname) = upper(btrim($2))
                ORDER BY y.isdispatchlayercomplete IS TRUE, y.stocklocationno LIMIT 1);
    UPDATE dbo.salesorderline l SET dispatchapprovedstatusid = 2, dispatchpalletstocklocationname = upper(btrim($2)),
        dispatchlayerstocklocationname = v_layer, dispatchlayerstocklocationfullname = upper(btrim($2)) || coalesce(' - L' || v_layer, '')
    WHERE l.dispatchorderid = $1 AND l.dispatchapprovedstatusid = 1 AND dbo.SalesOrderLine_IsInStock(l)
      AND (l.stockcagestocklocationid = $4 OR upper(dbo.SalesOrderLine_StockCageName(l)) = upper(v_cage));
    IF NOT FOUND THEN
        RAISE EXCEPTION '*The stock cage holds no assets of this dispatch order to pick';
    END IF;
    PERFORM dbo.SalesOrderLine_PickMovement(l) FROM dbo.salesorderline l
    WHERE l.dispatchorderid = $1 AND l.dispatchapprovedstatusid = 2 AND upper(l.dispatchpalletstocklocationname) = upper(btrim($2))
      AND NOT EXISTS (SELECT 1 FROM dbo.movement m WHERE m.salesorderlineid = l.salesorderlineid AND m.dispatchorderid = $1);
    PERFORM dbo.usp_ProcessDispatchOrder_CalcTotals($1);
END $$;

CREATE FUNCTION dbo.usp_ProcessSalesOrderLine_DispatchLayerStockLocationID(DispatchLayerStockLocationName text DEFAULT NULL,
        DispatchPalletStockLocationName text DEFAULT NULL, LocationID integer DEFAULT NULL, SalesOrderLineID integer DEFAULT NULL,
        DispatchOrderID integer DEFAULT NULL, INOUT StockLocationStatusID integer DEFAULT NULL, WebUID integer DEFAULT NULL,
        ScreenConveyorModeID integer DEFAULT NULL, ScreenStockCageStockLocationID integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
DECLARE
    l dbo.salesorderline;
BEGIN
    SELECT * INTO l FROM dbo.salesorderline x WHERE x.salesorderlineid = $4;
    IF l.dispatchorderid IS DISTINCT FROM $5 OR l.dispatchapprovedstatusid IS DISTINCT FROM 1 THEN
        RAISE EXCEPTION '*The asset % is not waiting to be picked for this dispatch order', coalesce(l.assetserialno, $4::text);
    END IF;
    PERFORM dbo.DispatchPallet_Check($2, $3, $1);
    UPDATE dbo.salesorderline x SET dispatchapprovedstatusid = 2, dispatchpalletstocklocationname = upper(btrim($2)),
        dispatchlayerstocklocationname = $1,
        dispatchlayerstocklocationfullname = upper(btrim($2)) || coalesce(' - L' || $1, '')
    WHERE x.salesorderlineid = $4;
    PERFORM dbo.SalesOrderLine_PickMovement(x) FROM dbo.salesorderline x WHERE x.salesorderlineid = $4;
    StockLocationStatusID := 10;
    PERFORM dbo.usp_ProcessDispatchOrder_CalcTotals($5);
END $$;
