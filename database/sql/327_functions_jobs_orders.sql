-- The order, storage and stock cage jobs' procedures (ExecProc jobs of GALROREN/Common/Jobs). Where a job
-- recalculates what a screen's own procedure calculates for one row, it runs that procedure for every row.

-- Silos/SalesOrderLine_Overnight (job 540): every checked-in line's totals, as overnight.
CREATE FUNCTION dbo.usp_ProcessSalesOrderLine_Overnight()
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    PERFORM dbo.usp_ProcessSalesOrderLine_CalcTotals(isovernight => true);
    RAISE NOTICE '% checked-in line(s) recalculated', (SELECT count(*) FROM dbo.SalesOrderLine l WHERE l.CheckedInDate IS NOT NULL);
END $$;

-- Silos/SalesOrder_Refresh (job 542) and SalesOrder_Overnight (job 556): every order's totals.
CREATE FUNCTION dbo.usp_ProcessSalesOrder_Refresh()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE o record; n integer := 0;
BEGIN
    FOR o IN SELECT s.SalesOrderID FROM dbo.SalesOrder s ORDER BY s.SalesOrderID LOOP
        PERFORM dbo.usp_ProcessSalesOrder_CalcTotals(salesorderid => o.SalesOrderID);
        n := n + 1;
    END LOOP;
    RAISE NOTICE '% order(s) recalculated', n;
END $$;

CREATE FUNCTION dbo.usp_ProcessSalesOrder_Overnight()
RETURNS void LANGUAGE sql AS $$
    SELECT dbo.usp_ProcessSalesOrder_Refresh()
$$;

-- Silos/ClientInvoice_Refresh (job 729, Client Statements/Invoices' refresh): every invoice's totals and status.
CREATE FUNCTION dbo.usp_ProcessClientInvoice_Refresh()
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    PERFORM dbo.usp_ProcessClientInvoice_CalcTotals(NULL);
    RAISE NOTICE '% invoice(s) recalculated', (SELECT count(*) FROM dbo.ClientInvoice);
END $$;

-- Silos/SalesOrderLine_AssetReportStatusID (job 551): each line's asset report status (Enums.AssetReportStatus)
-- from where it stands: waiting check-in, destroyed or waiting destruction, dispatched or waiting dispatch,
-- processed and waiting a decision, else waiting processing.
ALTER TABLE dbo.SalesOrderLine ADD COLUMN IF NOT EXISTS AssetReportStatusID integer;
CREATE FUNCTION dbo.usp_ProcessSalesOrderLine_AssetReportStatusID()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE n integer;
BEGIN
    UPDATE dbo.SalesOrderLine l SET AssetReportStatusID = s.id,
        AssetReportStatusName = (ARRAY['WIP Waiting Processing', 'WIP Waiting Decision', 'Scrap Waiting', 'Scrap Destroyed', NULL, NULL, NULL, NULL,
                                       'Refurbished Outstanding', 'Refurbished Dispatched', 'Waiting Check In'])[s.id]
    FROM (SELECT x.SalesOrderLineID, CASE WHEN x.CheckedInDate IS NULL THEN 11
                                          WHEN coalesce(x.IsDestroyed, false) THEN 4
                                          WHEN coalesce(x.IsDestructionApproved, false) THEN 3
                                          WHEN x.DispatchedDate IS NOT NULL THEN 10
                                          WHEN coalesce(x.IsDispatchApproved, false) THEN 9
                                          WHEN coalesce(x.HasProcessingComplete, false) THEN 2
                                          ELSE 1 END AS id
          FROM dbo.SalesOrderLine x) s
    WHERE l.SalesOrderLineID = s.SalesOrderLineID AND l.AssetReportStatusID IS DISTINCT FROM s.id;
    GET DIAGNOSTICS n = ROW_COUNT;
    RAISE NOTICE '% line(s) changed asset report status', n;
END $$;

-- Silos/AssetStorage_Auto (job 552): the storage of lines no longer in stock ends today.
CREATE FUNCTION dbo.usp_ProcessAssetStorage_Auto()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE n integer;
BEGIN
    UPDATE dbo.AssetStorage s SET EndDate = current_date, AssetStorageDays = current_date - s.StartDate
    WHERE s.EndDate IS NULL AND NOT EXISTS (SELECT 1 FROM dbo.SalesOrderLine x WHERE x.SalesOrderLineID = s.SalesOrderLineID AND x.IsInStock);
    GET DIAGNOSTICS n = ROW_COUNT;
    UPDATE dbo.SalesOrderLine x SET IsInStorage = false, IsNotInStorage = true
    WHERE coalesce(x.IsInStorage, false) AND NOT EXISTS (SELECT 1 FROM dbo.AssetStorage s WHERE s.SalesOrderLineID = x.SalesOrderLineID AND s.EndDate IS NULL);
    UPDATE dbo.Asset a SET IsInStorage = false, IsNotInStorage = true
    WHERE coalesce(a.IsInStorage, false) AND NOT EXISTS (SELECT 1 FROM dbo.AssetStorage s WHERE s.AssetID = a.AssetID AND s.EndDate IS NULL);
    RAISE NOTICE '% storage(s) ended', n;
END $$;

-- Silos/AssetStorage_Overnight (job 670): the days each open storage has run so far.
CREATE FUNCTION dbo.usp_ProcessAssetStorage_Overnight()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE n integer;
BEGIN
    UPDATE dbo.AssetStorage s SET AssetStorageDays = current_date - s.StartDate, StorageDayCount = current_date - s.StartDate
    WHERE s.EndDate IS NULL AND s.StartDate IS NOT NULL;
    GET DIAGNOSTICS n = ROW_COUNT;
    RAISE NOTICE '% open storage(s) counted', n;
END $$;

-- Silos/StockLocation_Overnight (job 645): each stock cage's count of assets in stock and whether it is empty.
CREATE FUNCTION dbo.usp_ProcessStockLocation_Overnight()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE n integer;
BEGIN
    UPDATE dbo.StockLocation s SET AssetCount = c.n, IsEmpty = c.n = 0, HasAsset = c.n > 0, HasNoAsset = c.n = 0
    FROM (SELECT k.StockLocationID, (SELECT count(*) FROM dbo.Asset a WHERE a.StockCageStockLocationID = k.StockLocationID AND a.IsInStock)::int AS n
          FROM dbo.StockLocation k WHERE k.StockLocationTypeID = 3) c
    WHERE s.StockLocationID = c.StockLocationID;
    GET DIAGNOSTICS n = ROW_COUNT;
    RAISE NOTICE '% stock cage(s) counted', n;
END $$;
