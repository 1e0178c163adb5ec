-- The refresh jobs' procedures (ExecProc jobs of GALROREN/Common/Jobs): each rebuilds the table of
-- calculated rows its name gives from the rows it is calculated from, and says how many it wrote.

-- Silos/CalcInStockAsset_Refresh (job 752; the In Stock Asset report, job 754, lists the table): one row per
-- asset in stock, with the names the report shows.
CREATE FUNCTION dbo.usp_ProcessCalcInStockAsset_Refresh()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE n integer;
BEGIN
    DELETE FROM dbo.CalcInStockAsset;
    INSERT INTO dbo.CalcInStockAsset (AssetSerialNo, ManufacturerSerialNo, AssetModelName, AssetTypeName, ConsignmentClientName,
                                      CompositeOwnerClientName, BadgeClientName, LocationName, StockLocationName,
                                      HandlingUnitStockLocationName, StockLocationStockLocationName, AssetStatusName, AssetMatchTypeName,
                                      ReturnReasonName, THNReportModelGroupName)
    SELECT a.AssetSerialNo, a.ManufacturerSerialNo,
           (SELECT m.AssetModelName FROM dbo.AssetModel m WHERE m.AssetModelID = a.AssetModelID),
           (SELECT t.AssetTypeName FROM dbo.AssetType t WHERE t.AssetTypeID = a.AssetTypeID),
           (SELECT c.ClientName FROM dbo.Client c WHERE c.ClientID = a.ConsignmentClientID),
           (SELECT c.ClientName FROM dbo.Client c WHERE c.ClientID = coalesce(a.CompositeOwnerClientID, a.OwnerClientID)),
           (SELECT c.ClientName FROM dbo.Client c WHERE c.ClientID = a.BadgeClientID),
           (SELECT l.LocationName FROM dbo.Location l WHERE l.LocationID = a.LocationID),
           coalesce(a.InStockStockLocationName, a.StockLocationFullName), a.InStockHandlingUnitStockLocationName,
           a.StockLocationStockLocationName,
           (SELECT s.AssetStatusName FROM dbo.AssetStatus s WHERE s.AssetStatusID = a.AssetStatusID),
           coalesce(a.AssetMatchTypeName, (SELECT t.AssetMatchTypeName FROM dbo.AssetMatchType t WHERE t.AssetMatchTypeID = a.FilterAssetMatchTypeID)),
           (SELECT r.ReturnReasonName FROM dbo.ReturnReason r WHERE r.ReturnReasonID = a.ReturnReasonID),
           (SELECT g.ModelGroupName FROM dbo.ModelGroup g WHERE g.ModelGroupID = a.ModelGroupID)
    FROM dbo.Asset a
    WHERE a.IsInStock
    ORDER BY a.AssetSerialNo;
    GET DIAGNOSTICS n = ROW_COUNT;
    RAISE NOTICE '% asset(s) in stock', n;
END $$;
