-- Orders and dispatch loads: the procedures of these screens whose generated form takes none of the
-- parameters their Silos send (consignment order lines added by hand, consignment and dispatch loads, dispatch
-- pallets put on a load, the undo-dispatch-approval import, every asset type ticked where the client has it),
-- written by hand.
-- 210_functions_silos.sql leaves these procedures to this file.

ALTER TABLE dbo.undodispatchapprovalimport
    ADD COLUMN IF NOT EXISTS "RowNo" integer,
    ADD COLUMN IF NOT EXISTS "AssetSerialNo" varchar(25),
    ADD COLUMN IF NOT EXISTS "IsValid" boolean,
    ADD COLUMN IF NOT EXISTS "ErrorMessage" varchar(1000),
    ADD COLUMN IF NOT EXISTS "DispatchOrderID" integer;

-- A consignment order line added or changed by hand (SalesOrder.Details): the asset expected on the order.
CREATE FUNCTION dbo.usp_SaveSalesOrderLine(AssetSerialNo text DEFAULT NULL, SalesOrderID integer DEFAULT NULL,
        INOUT SalesOrderLineID integer DEFAULT NULL, OriginalAssetModelID integer DEFAULT NULL,
        OriginalAssetTypeID integer DEFAULT NULL, OriginalManufacturerID integer DEFAULT NULL,
        OriginalManufactureYear integer DEFAULT NULL, ClientPalletRef text DEFAULT NULL,
        OriginalServiceContractID integer DEFAULT NULL, SuggestedOwnerClientID integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
    IF nullif(btrim($1), '') IS NULL THEN
        RAISE EXCEPTION '*The serial number is required';
    END IF;
    IF EXISTS (SELECT 1 FROM dbo.salesorderline l WHERE l.salesorderid = $2 AND upper(l.assetserialno) = upper(btrim($1))
               AND l.salesorderlineid IS DISTINCT FROM $3) THEN
        RAISE EXCEPTION '*The serial number % is already on this consignment order', btrim($1);
    END IF;
    IF $3 IS NULL OR $3 = 0 THEN
        INSERT INTO dbo.salesorderline AS l (salesorderid, assetserialno, consignmentclientid, salesorderno, assetmatchtypeid,
                filterassetmatchtypeid, assetstatusid, locationid)
        SELECT $2, btrim($1), o.consignmentclientid, o.salesorderno, 1, 1, 2, o.locationid FROM dbo.salesorder o WHERE o.salesorderid = $2
        RETURNING l.salesorderlineid INTO SalesOrderLineID;
    END IF;
    UPDATE dbo.salesorderline l SET assetserialno = btrim($1), originalassetmodelid = $4, originalassettypeid = $5,
        originalmanufacturerid = $6, originalmanufactureyear = $7, clientpalletref = $8, originalservicecontractid = $9,
        suggestedownerclientid = $10,
        assetmodelid = coalesce(l.assetmodelid, $4), assettypeid = coalesce(l.assettypeid, $5),
        manufacturerid = coalesce(l.manufacturerid, $6), manufactureyear = coalesce(l.manufactureyear, $7),
        servicecontractid = coalesce(l.servicecontractid, $9),
        assettypename = coalesce(l.assettypename, (SELECT t.assettypename FROM dbo.assettype t WHERE t.assettypeid = $5)),
        assetmodelname = coalesce(l.assetmodelname, (SELECT m.assetmodelname FROM dbo.assetmodel m WHERE m.assetmodelid = $4)),
        manufacturername = coalesce(l.manufacturername, (SELECT m.manufacturername FROM dbo.manufacturer m WHERE m.manufacturerid = $6))
    WHERE l.salesorderlineid = usp_SaveSalesOrderLine.SalesOrderLineID;
    PERFORM dbo.SalesOrderLineImport_SetCounts($2);
END $$;

CREATE FUNCTION dbo.usp_DeleteSalesOrderLine(SalesOrderLineID integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE
    v_orderid integer;
BEGIN
    IF EXISTS (SELECT 1 FROM dbo.salesorderline l WHERE l.salesorderlineid = $1 AND l.checkedindate IS NOT NULL) THEN
        RAISE EXCEPTION '*The asset is checked in: its consignment order line cannot be deleted';
    END IF;
    DELETE FROM dbo.salesorderline l WHERE l.salesorderlineid = $1 RETURNING l.salesorderid INTO v_orderid;
    PERFORM dbo.SalesOrderLineImport_SetCounts(v_orderid);
END $$;

CREATE FUNCTION dbo.usp_SaveSalesOrderLoad(DriverName text DEFAULT NULL, HaulierBookingRef text DEFAULT NULL,
        HaulierID integer DEFAULT NULL, LoadTypeID integer DEFAULT NULL, Notes text DEFAULT NULL,
        INOUT SalesOrderLoadID integer DEFAULT NULL, VehicleReg text DEFAULT NULL, ScheduledCollectionDate date DEFAULT NULL,
        ScheduledDeliveryDate date DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
    IF $6 IS NULL OR $6 = 0 THEN
        INSERT INTO dbo.salesorderload AS t (drivername, haulierbookingref, haulierid, loadtypeid, notes, vehiclereg,
                scheduledcollectiondate, scheduleddeliverydate, addedtext, salesorderloadstatusname)
        VALUES ($1, $2, $3, $4, $5, $7, $8, $9, to_char(localtimestamp, 'DD/MM/YYYY HH24:MI'),
                (SELECT s.salesorderloadstatusname FROM dbo.salesorderloadstatus s WHERE s.salesorderloadstatusid = 1))
        RETURNING t.salesorderloadid INTO SalesOrderLoadID;
        UPDATE dbo.salesorderload t SET loadnotext = 'CL' || lpad(t.salesorderloadid::text, 6, '0'),
            loadfullname = 'CL' || lpad(t.salesorderloadid::text, 6, '0'), loadno = t.salesorderloadid
        WHERE t.salesorderloadid = usp_SaveSalesOrderLoad.SalesOrderLoadID;
    ELSE
        UPDATE dbo.salesorderload t SET drivername = $1, haulierbookingref = $2, haulierid = $3, loadtypeid = $4, notes = $5,
            vehiclereg = $7, scheduledcollectiondate = $8, scheduleddeliverydate = $9
        WHERE t.salesorderloadid = $6;
    END IF;
    -- who saved it last and when (the Consignment Loads list's Last Updated)
    UPDATE dbo.salesorderload t SET lastupdatedtext = dbo.SavedByText()
    WHERE t.salesorderloadid = usp_SaveSalesOrderLoad.SalesOrderLoadID;
END $$;

CREATE FUNCTION dbo.usp_ProcessSalesOrder_TriageOriginatorReportSent(SalesOrderID integer DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$
    UPDATE dbo.salesorder o SET triageoriginatorreportsenttext = to_char(localtimestamp, 'DD/MM/YYYY HH24:MI')
    WHERE o.salesorderid = $1;
$$;

CREATE FUNCTION dbo.usp_SaveDispatchLoad(DispatchDate date DEFAULT NULL, INOUT DispatchLoadID integer DEFAULT NULL,
        DriverName text DEFAULT NULL, HaulierID integer DEFAULT NULL, LoadTypeID integer DEFAULT NULL, Notes text DEFAULT NULL,
        VehicleReg text DEFAULT NULL, HaulierBookingRef text DEFAULT NULL, IsChargeable boolean DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
    IF $2 IS NULL OR $2 = 0 THEN
        INSERT INTO dbo.dispatchload AS t (dispatchdate, drivername, haulierid, loadtypeid, notes, vehiclereg, haulierbookingref,
                ischargeable, filterdispatchloadstatusid, trafficlightid, isallopen, dispatchpalletcount,
                dispatchloadstatusname, addedtext)
        VALUES ($1, $3, $4, $5, $6, $7, $8, coalesce($9, false), 1, 2, true, 0,
                (SELECT s.dispatchloadstatusname FROM dbo.dispatchloadstatus s WHERE s.dispatchloadstatusid = 1), dbo.SavedByText())
        RETURNING t.dispatchloadid INTO DispatchLoadID;
        UPDATE dbo.dispatchload t SET dispatchloadno = t.dispatchloadid, dispatchloadnotext = 'DL' || lpad(t.dispatchloadid::text, 6, '0')
        WHERE t.dispatchloadid = usp_SaveDispatchLoad.DispatchLoadID;
    ELSE
        UPDATE dbo.dispatchload t SET dispatchdate = $1, drivername = $3, haulierid = $4, loadtypeid = $5, notes = $6,
            vehiclereg = $7, haulierbookingref = $8, ischargeable = coalesce($9, false)
        WHERE t.dispatchloadid = $2;
    END IF;
END $$;

-- Putting picked assets on a dispatch load (On Load, 3) or taking them off it (back to On Pallet, 2): the assets
-- of one dispatch pallet, or every picked asset of the filters' orders and pallets; their pallets go on the load too.
-- A load the assets leave drops their orders with no asset left on it (a row saved on its Transport Costs tab stays),
-- and is Open again with no asset left on it.
CREATE FUNCTION dbo.SalesOrderLine_SetDispatchLoad(SalesOrderLineIDs integer[], DispatchLoadID integer)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    DELETE FROM dbo.dispatchloadorder lo USING dbo.salesorderline l
    WHERE l.salesorderlineid = ANY ($1) AND lo.dispatchloadid = l.dispatchloadid AND lo.dispatchorderid = l.dispatchorderid
      AND lo.dispatchloadid IS DISTINCT FROM $2 AND lo.lastupdatedtext IS NULL AND NOT EXISTS (SELECT 1 FROM dbo.salesorderline x
          WHERE x.dispatchloadid = lo.dispatchloadid AND x.dispatchorderid = lo.dispatchorderid AND x.salesorderlineid <> ALL ($1));
    UPDATE dbo.dispatchload dl SET filterdispatchloadstatusid = 1,
        dispatchloadstatusname = (SELECT s.dispatchloadstatusname FROM dbo.dispatchloadstatus s WHERE s.dispatchloadstatusid = 1)
    WHERE dl.dispatchloadid IN (SELECT l.dispatchloadid FROM dbo.salesorderline l WHERE l.salesorderlineid = ANY ($1))
      AND dl.dispatchloadid IS DISTINCT FROM $2 AND dl.filterdispatchloadstatusid = 2
      AND NOT EXISTS (SELECT 1 FROM dbo.salesorderline x WHERE x.dispatchloadid = dl.dispatchloadid AND x.salesorderlineid <> ALL ($1));
    UPDATE dbo.salesorderline l SET dispatchloadid = $2, dispatchapprovedstatusid = CASE WHEN $2 IS NULL THEN 2 ELSE 3 END
    WHERE l.salesorderlineid = ANY ($1);
    INSERT INTO dbo.dispatchloadorder (dispatchloadid, dispatchorderid)
    SELECT DISTINCT $2, l.dispatchorderid FROM dbo.salesorderline l
    WHERE $2 IS NOT NULL AND l.salesorderlineid = ANY ($1)
      AND NOT EXISTS (SELECT 1 FROM dbo.dispatchloadorder lo WHERE lo.dispatchloadid = $2 AND lo.dispatchorderid = l.dispatchorderid);
    UPDATE dbo.dispatchload dl SET filterdispatchloadstatusid = 2,
        dispatchloadstatusname = (SELECT s.dispatchloadstatusname FROM dbo.dispatchloadstatus s WHERE s.dispatchloadstatusid = 2)
    WHERE dl.dispatchloadid = $2 AND dl.filterdispatchloadstatusid IS DISTINCT FROM 3;
END $$;

CREATE FUNCTION dbo.usp_ProcessStockLocation_AssignDispatchPalletDispatchLoadID(DispatchLoadID integer DEFAULT NULL,
        StockLocationID integer DEFAULT NULL, Undo boolean DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE
    v_ids integer[];
BEGIN
    v_ids := array(SELECT l.salesorderlineid FROM dbo.salesorderline l
                   WHERE (upper(l.dispatchpalletstocklocationname) IN
                          (SELECT upper(coalesce(s.stockcagestocklocationname, 'P' || s.stocklocationid)) FROM dbo.stocklocation s
                           WHERE s.stocklocationid = $2))
                     AND l.dispatchapprovedstatusid = CASE WHEN coalesce($3, false) THEN 3 ELSE 2 END);
    IF cardinality(v_ids) = 0 THEN
        RAISE EXCEPTION '*The dispatch pallet has no picked assets to %', CASE WHEN coalesce($3, false) THEN 'take off the load' ELSE 'load' END;
    END IF;
    PERFORM dbo.SalesOrderLine_SetDispatchLoad(v_ids, CASE WHEN coalesce($3, false) THEN NULL ELSE $1 END);
    UPDATE dbo.stocklocation s SET dispatchloadid = CASE WHEN coalesce($3, false) THEN NULL ELSE $1 END WHERE s.stocklocationid = $2;
END $$;

CREATE FUNCTION dbo.usp_ProcessStockLocation_AssignAllDispatchPalletDispatchLoadID(DispatchLoadID integer DEFAULT NULL,
        DispatchOrderID integer DEFAULT NULL, DispatchPalletStockLocationName text DEFAULT NULL, LocationID integer DEFAULT NULL,
        StockLocationStockLocationID integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE
    v_ids integer[];
BEGIN
    v_ids := array(SELECT l.salesorderlineid FROM dbo.salesorderline l
                   WHERE l.dispatchapprovedstatusid = 2 AND ($2 IS NULL OR l.dispatchorderid = $2)
                     AND ($3 IS NULL OR upper(l.dispatchpalletstocklocationname) = upper($3))
                     AND ($4 IS NULL OR l.locationid = $4));
    IF cardinality(v_ids) = 0 THEN
        RAISE EXCEPTION '*There are no picked assets to put on the dispatch load';
    END IF;
    PERFORM dbo.SalesOrderLine_SetDispatchLoad(v_ids, $1);
    UPDATE dbo.stocklocation p SET dispatchloadid = $1
    WHERE p.stocklocationtypeid = 8 AND upper(dbo.DispatchPallet_Name(p)) IN
          (SELECT upper(l.dispatchpalletstocklocationname) FROM dbo.salesorderline l WHERE l.salesorderlineid = ANY (v_ids));
END $$;

-- The undo-dispatch-approval import: serial numbers of the dispatch order's assets still to pick, which the
-- commit takes off the order.
CREATE FUNCTION dbo.usp_ProcessUndoDispatchApprovalImport_Delete(DispatchOrderID integer DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$
    DELETE FROM dbo.undodispatchapprovalimport i WHERE i."DispatchOrderID" = $1;
    SELECT dbo.usp_ProcessDispatchOrder_CalcTotals($1);
$$;

CREATE FUNCTION dbo.usp_ProcessUndoDispatchApprovalImport_DeleteInvalid(DispatchOrderID integer DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$
    DELETE FROM dbo.undodispatchapprovalimport i WHERE i."DispatchOrderID" = $1 AND NOT coalesce(i."IsValid", false);
    SELECT dbo.usp_ProcessDispatchOrder_CalcTotals($1);
$$;

CREATE FUNCTION dbo.usp_ProcessUndoDispatchApprovalImport_Validate(DispatchOrderID integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    UPDATE dbo.undodispatchapprovalimport i SET "AssetSerialNo" = nullif(btrim(i."AssetSerialNo"), '') WHERE i."DispatchOrderID" = $1;
    UPDATE dbo.undodispatchapprovalimport i SET "ErrorMessage" = CASE
        WHEN i."AssetSerialNo" IS NULL THEN 'The serial number is required'
        WHEN (SELECT count(*) FROM dbo.undodispatchapprovalimport d WHERE d."DispatchOrderID" = $1
              AND upper(d."AssetSerialNo") = upper(i."AssetSerialNo")) > 1 THEN 'The serial number is in the file more than once'
        WHEN NOT EXISTS (SELECT 1 FROM dbo.salesorderline l WHERE l.dispatchorderid = $1 AND upper(l.assetserialno) = upper(i."AssetSerialNo"))
            THEN 'The asset is not on this dispatch order'
        WHEN NOT EXISTS (SELECT 1 FROM dbo.salesorderline l WHERE l.dispatchorderid = $1 AND upper(l.assetserialno) = upper(i."AssetSerialNo")
                         AND l.dispatchapprovedstatusid = 1)
            THEN 'The asset is already picked or dispatched'
        END
    WHERE i."DispatchOrderID" = $1;
    UPDATE dbo.undodispatchapprovalimport i SET "IsValid" = i."ErrorMessage" IS NULL WHERE i."DispatchOrderID" = $1;
    PERFORM dbo.usp_ProcessDispatchOrder_CalcTotals($1);
END $$;

CREATE TYPE dbo."usp_getundodispatchapproval_invalidimport_row" AS ("assetserialno" text, "dispatchorderid" integer, "errormessage" text, "rowno" integer, "shorterrormessage" text, "undodispatchapprovalimportid" integer);
CREATE FUNCTION dbo.usp_GetUndoDispatchApproval_InvalidImport(DispatchOrderID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getundodispatchapproval_invalidimport_row" LANGUAGE sql STABLE AS $$
    SELECT i."AssetSerialNo", i."DispatchOrderID", i."ErrorMessage", i."RowNo", i."ErrorMessage", i.undodispatchapprovalimportid
    FROM dbo.undodispatchapprovalimport i WHERE i."DispatchOrderID" = $1 AND NOT i."IsValid" ORDER BY i."RowNo"
$$;

CREATE TYPE dbo."usp_getundodispatchapproval_validimport_row" AS ("assetserialno" text, "dispatchorderid" integer, "rowno" integer, "undodispatchapprovalimportid" integer);
CREATE FUNCTION dbo.usp_GetUndoDispatchApproval_ValidImport(DispatchOrderID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getundodispatchapproval_validimport_row" LANGUAGE sql STABLE AS $$
    SELECT i."AssetSerialNo", i."DispatchOrderID", i."RowNo", i.undodispatchapprovalimportid
    FROM dbo.undodispatchapprovalimport i WHERE i."DispatchOrderID" = $1 AND i."IsValid" ORDER BY i."RowNo"
$$;

CREATE FUNCTION dbo.usp_ProcessUndoDispatchApproval_Commit(DispatchOrderID integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    IF EXISTS (SELECT 1 FROM dbo.undodispatchapprovalimport i WHERE i."DispatchOrderID" = $1 AND NOT coalesce(i."IsValid", false)) THEN
        RAISE EXCEPTION '*All invalid rows must be resolved or discarded before the dispatch approval of the assets is undone';
    END IF;
    PERFORM dbo.SalesOrderLine_SetDispatchOrder(array(
        SELECT l.salesorderlineid FROM dbo.salesorderline l JOIN dbo.undodispatchapprovalimport i
            ON upper(l.assetserialno) = upper(i."AssetSerialNo") AND i."DispatchOrderID" = $1 AND i."IsValid"
        WHERE l.dispatchorderid = $1 AND l.dispatchapprovedstatusid = 1), NULL);
    PERFORM dbo.usp_ProcessDispatchOrder_CalcTotals($1);
END $$;

CREATE TYPE dbo."usp_getclientassettype_list_row" AS ("assettypeid" integer, "assettypename" text, "clientassettypeid" integer, "clientid" integer, "lastupdatedtext" text, "isselected" boolean);
CREATE FUNCTION dbo.usp_GetClientAssetType_List(ClientID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getclientassettype_list_row" LANGUAGE sql STABLE AS $$
    SELECT x.assettypeid, x.assettypename, t.clientassettypeid, $1, t.lastupdatedtext, t.clientassettypeid IS NOT NULL
    FROM dbo.assettype x
    LEFT JOIN dbo.clientassettype t ON t.assettypeid = x.assettypeid AND t.clientid = $1
    ORDER BY x.assettypename
$$;
