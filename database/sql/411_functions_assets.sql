-- Asset Details → Change Serial No (Silos/SalesOrderLine_AssetSerialNo), written by hand: the line, its asset and its
-- processing steps take the new serial, unless another asset has it. The screen recalculates the line afterwards.
CREATE FUNCTION dbo.usp_ProcessSalesOrderLine_AssetSerialNo(AssetID integer DEFAULT NULL, NewAssetSerialNo text DEFAULT NULL,
        INOUT SalesOrderLineID integer DEFAULT NULL, IsIgnoreIsInStock boolean DEFAULT NULL)
LANGUAGE plpgsql AS $$
DECLARE v_asset integer := coalesce($1, (SELECT l.assetid FROM dbo.salesorderline l WHERE l.salesorderlineid = $3));
BEGIN
    IF EXISTS (SELECT 1 FROM dbo.asset a WHERE a.assetserialno = btrim($2) AND a.assetid IS DISTINCT FROM v_asset) THEN
        RAISE EXCEPTION '*Serial No ''%'' is already in use', btrim($2);
    END IF;
    UPDATE dbo.salesorderline l SET assetserialno = btrim($2) WHERE l.salesorderlineid = $3;
    UPDATE dbo.asset a SET assetserialno = btrim($2) WHERE a.assetid = v_asset;
    UPDATE dbo.assetserviceitem s SET assetserialno = btrim($2) WHERE s.salesorderlineid = $3; -- its processing steps
END $$;
