-- Asset check-in (Silos/SalesOrderLine_CheckIn, screen SalesOrderLine_CheckIn.Details): the one procedure
-- that brings an asset into the warehouse, written by hand because it touches two tables. The asset is
-- the one given (AssetID), else the asset of that serial number, else a new one; the consignment order's
-- line for it is created (SalesOrderLineID NULL/0, returned through the InputOutput parameter) or updated.
-- The line records who checked in (ProcessedByUID), what and where (delivery pallet, stock cage and layer names), the
-- asset takes the order's consignment client and, from an order's pending statuses, Checked In; an expected line keeps the
-- type, model, manufacturer and contract a call leaves out (the conveyor's). 210_functions_silos.sql leaves this procedure to this file.

CREATE FUNCTION dbo.usp_ProcessSalesOrderLine_CheckIn(AssetID integer DEFAULT NULL, SalesOrderID integer DEFAULT NULL,
        AssetModelID integer DEFAULT NULL, AssetSerialNo text DEFAULT NULL, AssetTypeID integer DEFAULT NULL,
        ModuleSerialNo text DEFAULT NULL, INOUT SalesOrderLineID integer DEFAULT NULL, ManufacturerID integer DEFAULT NULL,
        ManufactureYear integer DEFAULT NULL, BadgeClientID integer DEFAULT NULL, LabelClientID integer DEFAULT NULL,
        NoOfCaps integer DEFAULT NULL, ManufacturerSerialNo text DEFAULT NULL,
        DeliveryPalletStockLocationID integer DEFAULT NULL, StockCageStockLocationName text DEFAULT NULL,
        StockLayerStockLocationName text DEFAULT NULL, FileRefID integer DEFAULT NULL,
        IsCheckInPhotoReq boolean DEFAULT NULL, ServiceContractID integer DEFAULT NULL, AssetCheckInID integer DEFAULT NULL,
        WebUID integer DEFAULT NULL, DuplicateText text DEFAULT NULL, CleanAtCheckInYNAnswerID integer DEFAULT NULL,
        RepairAtCheckInYNAnswerID integer DEFAULT NULL, ReverseRepairParentAssetInstanceID integer DEFAULT NULL,
        ReverseRepairYNAnswerID integer DEFAULT NULL, SIMIMEINo text DEFAULT NULL, SIMRecoveredYNAnswerID integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
DECLARE
    v_assetid integer := $1;
    v_clientid integer;
    v_isnew boolean := coalesce($7, 0) = 0;
    v_match record;
    v_line record;
BEGIN
    IF $4 IS NULL OR btrim($4) = '' THEN
        RAISE EXCEPTION '*An asset serial number is required to check in';
    END IF;
    IF btrim($15) <> '' AND dbo.stocklocation_stockcageid($15) IS NULL THEN
        RAISE EXCEPTION '*Stock Cage ''%'' does not exist', btrim($15);
    END IF;
    SELECT o.ConsignmentClientID INTO v_clientid FROM dbo.SalesOrder o WHERE o.SalesOrderID = $2;
    SELECT * INTO v_match FROM dbo.usp_GetSalesOrderLine_AssetMatchTypeID($4, $5, $10, $11, $2);
    SELECT l.AssetModelID, l.AssetTypeID, l.ManufacturerID, l.ServiceContractID INTO v_line
    FROM dbo.SalesOrderLine l WHERE l.SalesOrderLineID = $7; -- the expected line's, for what the call leaves out
    usp_ProcessSalesOrderLine_CheckIn.AssetModelID := coalesce($3, v_line.AssetModelID);
    usp_ProcessSalesOrderLine_CheckIn.AssetTypeID := coalesce($5, v_line.AssetTypeID);
    usp_ProcessSalesOrderLine_CheckIn.ManufacturerID := coalesce($8, v_line.ManufacturerID);
    usp_ProcessSalesOrderLine_CheckIn.ServiceContractID := coalesce($19, v_line.ServiceContractID);
    IF v_assetid IS NULL THEN
        SELECT a.AssetID INTO v_assetid FROM dbo.Asset a WHERE upper(a.AssetSerialNo) = upper(btrim($4))
        ORDER BY a.AssetID DESC LIMIT 1;
    END IF;
    IF v_assetid IS NULL THEN
        INSERT INTO dbo.Asset AS a (AssetSerialNo, AssetModelID, AssetTypeID, ModuleSerialNo, ManufacturerID,
                ManufactureYear, BadgeClientID, LabelClientID, ManufacturerSerialNo, ConsignmentClientID, SalesOrderID,
                ServiceContractID, SIMIMEINo, SIMRecoveredYNAnswerID)
        VALUES (btrim($4), $3, $5, $6, $8, $9, $10, $11, $13, v_clientid, $2, $19, $27, $28)
        RETURNING a.AssetID INTO v_assetid;
    ELSE
        UPDATE dbo.Asset AS a SET AssetModelID = coalesce($3, a.AssetModelID), AssetTypeID = coalesce($5, a.AssetTypeID),
            ModuleSerialNo = coalesce($6, a.ModuleSerialNo), ManufacturerID = coalesce($8, a.ManufacturerID),
            ManufactureYear = coalesce($9, a.ManufactureYear), BadgeClientID = coalesce($10, a.BadgeClientID),
            LabelClientID = coalesce($11, a.LabelClientID), ManufacturerSerialNo = coalesce($13, a.ManufacturerSerialNo),
            ConsignmentClientID = coalesce(v_clientid, a.ConsignmentClientID), SalesOrderID = coalesce($2, a.SalesOrderID),
            ServiceContractID = coalesce($19, a.ServiceContractID), SIMIMEINo = coalesce($27, a.SIMIMEINo),
            SIMRecoveredYNAnswerID = coalesce($28, a.SIMRecoveredYNAnswerID)
        WHERE a.AssetID = v_assetid;
    END IF;

    IF $7 IS NULL OR $7 = 0 THEN
        INSERT INTO dbo.SalesOrderLine AS l (SalesOrderID, AssetID, AssetSerialNo, ConsignmentClientID)
        VALUES ($2, v_assetid, btrim($4), v_clientid)
        RETURNING l.SalesOrderLineID INTO usp_ProcessSalesOrderLine_CheckIn.SalesOrderLineID;
    END IF;
    UPDATE dbo.SalesOrderLine AS l SET SalesOrderID = coalesce($2, l.SalesOrderID), AssetID = v_assetid,
        AssetSerialNo = btrim($4), AssetModelID = coalesce($3, l.AssetModelID), AssetTypeID = coalesce($5, l.AssetTypeID),
        ManufacturerID = coalesce($8, l.ManufacturerID), ManufactureYear = $9,
        BadgeClientID = $10, LabelClientID = $11, NoOfCaps = $12, DeliveryPalletStockLocationID = $14,
        StockCageStockLocationName = $15, StockLayerStockLocationName = $16, FileRefID = $17,
        IsCheckInPhotoReq = coalesce($18, false), ServiceContractID = coalesce($19, l.ServiceContractID), AssetCheckInID = $20, DuplicateText = $22,
        CheckedInDate = coalesce(l.CheckedInDate, current_date), ProcessedByUID = coalesce(l.ProcessedByUID, dbo.fn_CurrentDBUserID()),
        ConsignmentClientID = coalesce(v_clientid, l.ConsignmentClientID), CheckedInDateTime = coalesce(l.CheckedInDateTime, localtimestamp),
        AssetMatchTypeID = coalesce(l.AssetMatchTypeID, CASE WHEN NOT v_isnew THEN 1 WHEN v_match.AssetMatchTypeID = 4 THEN 4 ELSE 2 END) -- a line made here: Additional or Foreign Asset
    WHERE l.SalesOrderLineID = usp_ProcessSalesOrderLine_CheckIn.SalesOrderLineID;
    IF NOT FOUND THEN
        RAISE EXCEPTION '*The consignment order line % does not exist', usp_ProcessSalesOrderLine_CheckIn.SalesOrderLineID;
    END IF;
    -- a foreign asset awaits its consignment client's e-mail (ForeignAssetStatus 1), its owner the originator;
    -- a line on a Repatriation contract awaits its suggested owner's e-mail (RepatAssetStatus 1), else the industry list's (4)
    UPDATE dbo.SalesOrderLine AS l SET ForeignAssetStatusID = coalesce(l.ForeignAssetStatusID, 1), IsForeignAsset = true,
        OriginatorClientID = coalesce(l.OriginatorClientID, v_match.SuggestedOwnerClientID)
    WHERE l.SalesOrderLineID = usp_ProcessSalesOrderLine_CheckIn.SalesOrderLineID AND l.AssetMatchTypeID = 4;
    UPDATE dbo.SalesOrderLine AS l SET RepatAssetStatusID = CASE WHEN coalesce(l.SuggestedOwnerClientID, l.OwnerClientID) IS NULL THEN 4 ELSE 1 END,
        CompositeOwnerClientID = coalesce(l.SuggestedOwnerClientID, l.OwnerClientID)
    WHERE l.SalesOrderLineID = usp_ProcessSalesOrderLine_CheckIn.SalesOrderLineID AND l.RepatAssetStatusID IS NULL AND l.AssetMatchTypeID <> 4
      AND EXISTS (SELECT 1 FROM dbo.ServiceContract s WHERE s.ServiceContractID = l.ServiceContractID AND s.IsRepatriation);
    UPDATE dbo.Asset AS a SET SalesOrderLineID = usp_ProcessSalesOrderLine_CheckIn.SalesOrderLineID,
        AssetStatusID = CASE WHEN a.AssetStatusID IS NULL OR a.AssetStatusID IN (1, 2, 3, 4, 5, 28)
            THEN CASE WHEN $19 IS NULL THEN 26 WHEN coalesce($18, false) AND $17 IS NULL THEN 24 ELSE 9 END
            ELSE a.AssetStatusID END -- 26: Checked In Service Contract Req, 24: Checked In Photo Req (the photo still to take)
    WHERE a.AssetID = v_assetid;
    PERFORM dbo.assetprecheckinitem_checkin(usp_ProcessSalesOrderLine_CheckIn.SalesOrderLineID); -- its pre-check-in item (400)
END $$;
