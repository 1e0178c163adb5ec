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

-- Silos/ClientInvoice_Refresh (job 729, Client Statements/Invoices' Generate General Statement(s)): the General
-- Invoicing statements (260), then every invoice's totals and status.
CREATE FUNCTION dbo.usp_ProcessClientInvoice_Refresh()
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    RAISE NOTICE '% General Invoicing statement(s) made', dbo.ClientInvoice_AddGeneral();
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

-- Silos/DestructionCertificate_Generate (job 546): the destroyed lines no certificate names yet get one unsigned
-- certificate of destruction per consignment client, asset type, order and destruction date.
CREATE FUNCTION dbo.usp_ProcessDestructionCertificate_Generate()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE g record; v_certid integer; n integer := 0;
BEGIN
    FOR g IN SELECT l.ConsignmentClientID, l.AssetTypeID, l.SalesOrderID, l.DestroyedDate, array_agg(l.SalesOrderLineID) AS ids
             FROM dbo.SalesOrderLine l WHERE coalesce(l.IsDestroyed, false) AND l.DestructionCertificateID IS NULL
             GROUP BY l.ConsignmentClientID, l.AssetTypeID, l.SalesOrderID, l.DestroyedDate LOOP
        INSERT INTO dbo.DestructionCertificate AS c (AssetQty, DestroyedQty, DestroyedDate, ConsignmentClientID, ClientID, AssetTypeID,
                SalesOrderNo, DestructionCertificateStatusID, IsUnsigned, IsSigned, TrafficLightID, EWCCode, ConsignmentClientFullAddress)
        VALUES (cardinality(g.ids), cardinality(g.ids), g.DestroyedDate, g.ConsignmentClientID, g.ConsignmentClientID, g.AssetTypeID,
                (SELECT o.SalesOrderNo FROM dbo.SalesOrder o WHERE o.SalesOrderID = g.SalesOrderID), 1, true, false, 2,
                (SELECT t.EWCCode FROM dbo.AssetType t WHERE t.AssetTypeID = g.AssetTypeID), dbo.Client_FullAddress(g.ConsignmentClientID))
        RETURNING c.DestructionCertificateID INTO v_certid;
        UPDATE dbo.DestructionCertificate c SET CertificateNo = v_certid, CertificateNoText = 'DC' || lpad(v_certid::text, 6, '0'),
            CertificateFileNamePrefix = 'DC' || lpad(v_certid::text, 6, '0')
        WHERE c.DestructionCertificateID = v_certid;
        UPDATE dbo.SalesOrderLine l SET DestructionCertificateID = v_certid, HasDestructionCertificateID = v_certid,
               DestructionCertificateNoText = 'DC' || lpad(v_certid::text, 6, '0')
        WHERE l.SalesOrderLineID = ANY (g.ids);
        n := n + 1;
    END LOOP;
    RAISE NOTICE '% certificate(s) of destruction generated', n;
END $$;

-- Silos/SalesOrderLine_CheckedInRefresh (job 543): each order's counts of lines checked in and not. Whether the
-- order is checked in is left to its Complete Check In (usp_ProcessSalesOrder_CheckIn).
CREATE FUNCTION dbo.usp_ProcessSalesOrderLine_CheckedInRefresh()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE n integer;
BEGIN
    UPDATE dbo.SalesOrder o SET SalesOrderLineCheckedInCount = c.checkedin, SalesOrderLineNotCheckedInCount = c.lines - c.checkedin
    FROM (SELECT s.SalesOrderID, count(l.SalesOrderLineID)::int AS lines, count(l.CheckedInDate)::int AS checkedin
          FROM dbo.SalesOrder s LEFT JOIN dbo.SalesOrderLine l ON l.SalesOrderID = s.SalesOrderID GROUP BY s.SalesOrderID) c
    WHERE o.SalesOrderID = c.SalesOrderID;
    GET DIAGNOSTICS n = ROW_COUNT;
    RAISE NOTICE '% order(s) counted', n;
END $$;

-- Silos/SalesOrderLine_ProcessingRefresh (job 545): a checked-in line whose service steps are all processed has
-- its processing complete, on the date of its last step.
CREATE FUNCTION dbo.usp_ProcessSalesOrderLine_ProcessingRefresh()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE n integer;
BEGIN
    UPDATE dbo.SalesOrderLine l SET HasProcessingComplete = p.done, CompositeProcessingCompleteDate = CASE WHEN p.done THEN p.last END
    FROM (SELECT i.SalesOrderLineID, bool_and(i.ProcessedDateTime IS NOT NULL) AS done, max(i.ProcessedDateTime)::date AS last
          FROM dbo.AssetServiceItem i GROUP BY i.SalesOrderLineID) p
    WHERE l.SalesOrderLineID = p.SalesOrderLineID AND l.CheckedInDate IS NOT NULL
      AND (l.HasProcessingComplete IS DISTINCT FROM p.done);
    GET DIAGNOSTICS n = ROW_COUNT;
    RAISE NOTICE '% line(s) changed processing', n;
END $$;

-- Silos/Overnight (job 614): the system's current date and time (Config.CurrentDateTime) moves on.
CREATE FUNCTION dbo.usp_System_ProcessOvernight()
RETURNS void LANGUAGE sql AS $$
    UPDATE dbo.Config SET CurrentDateTime = localtimestamp
$$;

-- Silos/Asset_Refresh (job 541): each asset takes its latest order line's order, place and state (in stock, stock
-- cage, consignment client, location, status).
CREATE FUNCTION dbo.usp_ProcessAsset_Refresh()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE n integer;
BEGIN
    UPDATE dbo.Asset a SET SalesOrderLineID = l.SalesOrderLineID, SalesOrderID = l.SalesOrderID, IsInStock = coalesce(l.IsInStock, false),
           StockCageStockLocationID = l.StockCageStockLocationID, ConsignmentClientID = coalesce(l.ConsignmentClientID, a.ConsignmentClientID),
           LocationID = coalesce(l.LocationID, a.LocationID), AssetStatusID = coalesce(l.AssetStatusID, a.AssetStatusID)
    FROM (SELECT DISTINCT ON (x.AssetID) x.* FROM dbo.SalesOrderLine x WHERE x.AssetID IS NOT NULL
          ORDER BY x.AssetID, x.CheckedInDate DESC NULLS LAST, x.SalesOrderLineID DESC) l
    WHERE a.AssetID = l.AssetID
      AND (a.SalesOrderLineID, a.SalesOrderID, a.IsInStock, a.StockCageStockLocationID, a.ConsignmentClientID, a.LocationID, a.AssetStatusID)
          IS DISTINCT FROM (l.SalesOrderLineID, l.SalesOrderID, coalesce(l.IsInStock, false), l.StockCageStockLocationID,
                            coalesce(l.ConsignmentClientID, a.ConsignmentClientID), coalesce(l.LocationID, a.LocationID), coalesce(l.AssetStatusID, a.AssetStatusID));
    GET DIAGNOSTICS n = ROW_COUNT;
    RAISE NOTICE '% asset(s) refreshed', n;
END $$;

-- Silos/ClientInvoiceLine_Refresh (job 714, Pending Invoice Lines' recalculation): every invoice line not on an
-- approved statement, recalculated by the client price refresh (which adds the activity lines still missing).
CREATE FUNCTION dbo.usp_ProcessClientInvoiceLine_Refresh()
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    PERFORM dbo.usp_ProcessClientInvoiceLine_ClientPriceRefresh(NULL);
    RAISE NOTICE '% invoice line(s)', (SELECT count(*) FROM dbo.ClientInvoiceLine);
END $$;

-- Silos/AssetServiceItem_CodeAndFailureRefresh (job 547; the Codes and Failures list reads the rows): each service
-- step takes its line's serial number, order, model, type, client and stock state, its failure category's code,
-- and whether it is the line's last processed step.
CREATE FUNCTION dbo.usp_ProcessAssetServiceItem_CodeAndFailureRefresh()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE n integer;
BEGIN
    UPDATE dbo.AssetServiceItem i SET AssetSerialNo = l.AssetSerialNo, SalesOrderNo = l.SalesOrderNo, AssetModelID = l.AssetModelID,
           AssetTypeID = l.AssetTypeID, ConsignmentClientID = l.ConsignmentClientID, IsInStock = coalesce(l.IsInStock, false),
           CompositeFailureCode = (SELECT f.FailureCode FROM dbo.FailureCategory f WHERE f.FailureCategoryID = i.FailureCategoryID),
           IsLast = i.AssetServiceItemID IS NOT DISTINCT FROM (SELECT x.AssetServiceItemID FROM dbo.AssetServiceItem x WHERE x.SalesOrderLineID = i.SalesOrderLineID
                                            AND x.ProcessedDateTime IS NOT NULL ORDER BY x.ProcessedDateTime DESC, x.AssetServiceItemID DESC LIMIT 1)
    FROM dbo.SalesOrderLine l
    WHERE l.SalesOrderLineID = i.SalesOrderLineID;
    GET DIAGNOSTICS n = ROW_COUNT;
    RAISE NOTICE '% service step(s) refreshed', n;
END $$;

-- Silos/ClientInvoiceLine_CalcAssetStorageRefresh (job 784): one Storage Per Asset Per Week line (invoice line
-- type 46) per asset storage, for the weeks begun from its start to its end (or today), made again while it is
-- on no invoice; the client price refresh prices it.
CREATE FUNCTION dbo.usp_ProcessClientInvoiceLine_CalcAssetStorageRefresh()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE n integer;
BEGIN
    DELETE FROM dbo.ClientInvoiceLine x WHERE x.InvoiceLineTypeID = 46 AND x.ClientInvoiceID IS NULL;
    INSERT INTO dbo.ClientInvoiceLine (ClientID, SalesOrderID, SalesOrderNo, AssetID, AssetSerialNo, AssetTypeID, AssetModelID, InvoiceLineTypeID,
                                       ItemQty, ProcessedDate, ProcessedDateTime, FromDate, ToDate, IsAssetActivity, ConsignmentClientName)
    SELECT l.ConsignmentClientID, l.SalesOrderID, l.SalesOrderNo, coalesce(s.AssetID, l.AssetID), l.AssetSerialNo, l.AssetTypeID, l.AssetModelID, 46,
           ((coalesce(s.EndDate, current_date) - s.StartDate) / 7 + 1)::int, coalesce(s.EndDate, current_date), coalesce(s.EndDate, current_date),
           s.StartDate, coalesce(s.EndDate, current_date), false, (SELECT c.ClientName FROM dbo.Client c WHERE c.ClientID = l.ConsignmentClientID)
    FROM dbo.AssetStorage s JOIN dbo.SalesOrderLine l ON l.SalesOrderLineID = s.SalesOrderLineID
    WHERE s.StartDate IS NOT NULL
      AND NOT EXISTS (SELECT 1 FROM dbo.ClientInvoiceLine x WHERE x.InvoiceLineTypeID = 46 AND x.ClientInvoiceID IS NOT NULL
                      AND x.AssetSerialNo = l.AssetSerialNo AND x.FromDate = s.StartDate);
    GET DIAGNOSTICS n = ROW_COUNT;
    RAISE NOTICE '% asset storage line(s)', n;
END $$;
