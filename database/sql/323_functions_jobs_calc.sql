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

-- Silos/StockLocation_StockCageMixedAsset (job 727; Select Stock Cages lists the cages by these flags): for each
-- stock cage (StockLocationType 3), its count of assets in stock and whether they differ in model, type,
-- status, consignment client, service contract, failure category, owner or foreign flag.
CREATE FUNCTION dbo.usp_ProcessStockLocation_StockCageMixedAsset()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE n integer;
BEGIN
    UPDATE dbo.StockLocation s SET AssetCount = coalesce(m.assets, 0),
        HasMixedAssetModel = coalesce(m.models > 1, false), HasMixedAssetType = coalesce(m.types > 1, false),
        HasMixedAssetStatus = coalesce(m.statuses > 1, false), HasMixedConsignmentClient = coalesce(m.clients > 1, false),
        HasMixedServiceContract = coalesce(m.contracts > 1, false), HasMixedFailureCategory = coalesce(m.failures > 1, false),
        HasMixedOwnerClient = coalesce(m.owners > 1, false), HasMixedForeignAsset = coalesce(m.foreign > 1, false),
        HasMixedAsset = coalesce(m.models > 1 OR m.types > 1 OR m.statuses > 1 OR m.clients > 1 OR m.contracts > 1
                                 OR m.failures > 1 OR m.owners > 1 OR m.foreign > 1, false)
    FROM dbo.StockLocation c
    LEFT JOIN (SELECT a.StockCageStockLocationID AS cage, count(*) AS assets, count(DISTINCT a.AssetModelID) AS models,
                      count(DISTINCT a.AssetTypeID) AS types, count(DISTINCT a.AssetStatusID) AS statuses,
                      count(DISTINCT a.ConsignmentClientID) AS clients, count(DISTINCT a.ServiceContractID) AS contracts,
                      count(DISTINCT a.FailureCategoryID) AS failures, count(DISTINCT coalesce(a.CompositeOwnerClientID, a.OwnerClientID)) AS owners,
                      count(DISTINCT coalesce(a.IsForeignAsset, false)) AS foreign
               FROM dbo.Asset a WHERE a.IsInStock GROUP BY a.StockCageStockLocationID) m ON m.cage = c.StockLocationID
    WHERE s.StockLocationID = c.StockLocationID AND c.StockLocationTypeID = 3;
    SELECT count(*) INTO n FROM dbo.StockLocation s WHERE s.StockLocationTypeID = 3 AND s.HasMixedAsset;
    RAISE NOTICE '% stock cage(s) with mixed assets', n;
END $$;

-- Silos/CalcStockLocation_StockAnalysisRefresh (job 707) and CalcStockLocation_StockAnalysis (the Stock Analysis
-- screen): one row per handling unit, and per stock cage in none, holding assets in stock, with the share of them approved for destruction,
-- for dispatch and the rest, and whether the cage is on an open stocktake.
ALTER TABLE dbo.CalcStockLocation
    ADD COLUMN IF NOT EXISTS StockLocationID integer, ADD COLUMN IF NOT EXISTS StockLocationName text,
    ADD COLUMN IF NOT EXISTS LocationID integer, ADD COLUMN IF NOT EXISTS LocationName text,
    ADD COLUMN IF NOT EXISTS ParentStockLocationStockLocationID integer, ADD COLUMN IF NOT EXISTS ParentStockLocationStockLocationName text,
    ADD COLUMN IF NOT EXISTS ConsignmentClientID integer, ADD COLUMN IF NOT EXISTS ConsignmentClientName text,
    ADD COLUMN IF NOT EXISTS AssetTypeID integer, ADD COLUMN IF NOT EXISTS AssetTypeName text, ADD COLUMN IF NOT EXISTS AssetStatusName text,
    ADD COLUMN IF NOT EXISTS AssetCount integer, ADD COLUMN IF NOT EXISTS HasAsset boolean,
    ADD COLUMN IF NOT EXISTS DestructionApprovedPercent numeric, ADD COLUMN IF NOT EXISTS DispatchApprovedPercent numeric,
    ADD COLUMN IF NOT EXISTS OtherStatusPercent numeric, ADD COLUMN IF NOT EXISTS ProcessingCompletePercent numeric,
    ADD COLUMN IF NOT EXISTS IsAllDestructionApproved boolean, ADD COLUMN IF NOT EXISTS IsAllDispatchApproved boolean,
    ADD COLUMN IF NOT EXISTS HasMixedStatus boolean, ADD COLUMN IF NOT EXISTS IsStockCage boolean, ADD COLUMN IF NOT EXISTS IsHandlingUnit boolean,
    ADD COLUMN IF NOT EXISTS CompositeLastProcessedDate date, ADD COLUMN IF NOT EXISTS LastOpenStocktakeID integer,
    ADD COLUMN IF NOT EXISTS LastOpenStocktakeRef text, ADD COLUMN IF NOT EXISTS IsOnOpenStocktake boolean,
    ADD COLUMN IF NOT EXISTS IsNotOnOpenStocktake boolean, ADD COLUMN IF NOT EXISTS CalcStockLocationStockAnalysisID integer;

CREATE FUNCTION dbo.usp_ProcessCalcStockLocation_StockAnalysisRefresh()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE n integer;
BEGIN
    DELETE FROM dbo.CalcStockLocation;
    INSERT INTO dbo.CalcStockLocation (StockLocationID, StockLocationName, LocationID, LocationName, ParentStockLocationStockLocationID,
        ParentStockLocationStockLocationName, ConsignmentClientID, ConsignmentClientName, AssetTypeID, AssetTypeName, AssetStatusName,
        AssetCount, HasAsset, DestructionApprovedPercent, DispatchApprovedPercent, OtherStatusPercent, ProcessingCompletePercent,
        IsAllDestructionApproved, IsAllDispatchApproved, HasMixedStatus, IsStockCage, IsHandlingUnit, CompositeLastProcessedDate,
        LastOpenStocktakeID, LastOpenStocktakeRef, IsOnOpenStocktake, IsNotOnOpenStocktake)
    SELECT s.StockLocationID, dbo.stocklocation_fullname(s.StockLocationID), s.LocationID,
           (SELECT l.LocationName FROM dbo.Location l WHERE l.LocationID = s.LocationID), s.ParentStockLocationID,
           (SELECT p.StockLocationNoText FROM dbo.StockLocation p WHERE p.StockLocationID = s.ParentStockLocationID),
           a.clientid, (SELECT c.ClientName FROM dbo.Client c WHERE c.ClientID = a.clientid),
           a.typeid, (SELECT t.AssetTypeName FROM dbo.AssetType t WHERE t.AssetTypeID = a.typeid),
           (SELECT x.AssetStatusName FROM dbo.AssetStatus x WHERE x.AssetStatusID = a.statusid),
           a.assets, true, round(1.0 * a.destruction / a.assets, 3), round(1.0 * a.dispatch / a.assets, 3),
           round(1.0 * (a.assets - a.destruction - a.dispatch) / a.assets, 3), round(1.0 * a.processed / a.assets, 3),
           a.destruction = a.assets, a.dispatch = a.assets, a.statuses > 1, s.StockLocationTypeID = 3, s.StockLocationTypeID = 7,
           a.lastprocessed, o.StocktakeID, o.StocktakeRef, o.StocktakeID IS NOT NULL, o.StocktakeID IS NULL
    FROM dbo.StockLocation s
    JOIN (SELECT coalesce(c.HandlingUnitStockLocationID, c.StockLocationID) AS cage, count(*) AS assets, min(x.ConsignmentClientID) AS clientid,
                 min(x.AssetTypeID) AS typeid, min(x.AssetStatusID) AS statusid, count(DISTINCT x.AssetStatusID) AS statuses,
                 count(*) FILTER (WHERE x.IsDestructionApproved) AS destruction,
                 count(*) FILTER (WHERE NOT coalesce(x.IsDestructionApproved, false) AND x.DispatchApprovedStatusName IS NOT NULL) AS dispatch,
                 count(*) FILTER (WHERE x.LastProcessedDate IS NOT NULL) AS processed, max(x.LastProcessedDate) AS lastprocessed
          FROM dbo.Asset x JOIN dbo.StockLocation c ON c.StockLocationID = x.StockCageStockLocationID
          WHERE x.IsInStock GROUP BY 1) a ON a.cage = s.StockLocationID
    LEFT JOIN LATERAL (SELECT k.StocktakeID, k.StocktakeRef FROM dbo.StocktakeStockLocation ks JOIN dbo.Stocktake k ON k.StocktakeID = ks.StocktakeID
                       WHERE ks.StockLocationID = s.StockLocationID AND NOT coalesce(k.IsComplete, false) AND NOT coalesce(k.IsCancelled, false)
                       ORDER BY k.StocktakeID DESC LIMIT 1) o ON true;
    UPDATE dbo.CalcStockLocation SET CalcStockLocationStockAnalysisID = CalcStockLocationID;
    GET DIAGNOSTICS n = ROW_COUNT;
    RAISE NOTICE '% stock cage(s) and handling unit(s) analysed', n;
END $$;

CREATE FUNCTION dbo.usp_GetCalcStockLocation_StockAnalysis(ConsignmentClientID integer DEFAULT NULL, HasMixedStatus boolean DEFAULT NULL,
        LocationID integer DEFAULT NULL, ParentStockLocationStockLocationID integer DEFAULT NULL, StockLocationName text DEFAULT NULL,
        AssetTypeID integer DEFAULT NULL, IsAllDestructionApproved boolean DEFAULT NULL, IsAllDispatchApproved boolean DEFAULT NULL,
        HasAsset boolean DEFAULT NULL)
RETURNS SETOF dbo.CalcStockLocation LANGUAGE sql STABLE AS $$
    SELECT t.* FROM dbo.CalcStockLocation t
    WHERE ($1 IS NULL OR t.ConsignmentClientID = $1) AND (NOT coalesce($2, false) OR t.HasMixedStatus) AND ($3 IS NULL OR t.LocationID = $3)
      AND ($4 IS NULL OR t.ParentStockLocationStockLocationID = $4) AND ($5 IS NULL OR t.StockLocationName ILIKE '%' || $5 || '%')
      AND ($6 IS NULL OR t.AssetTypeID = $6) AND (NOT coalesce($7, false) OR t.IsAllDestructionApproved)
      AND (NOT coalesce($8, false) OR t.IsAllDispatchApproved) AND (NOT coalesce($9, false) OR t.HasAsset)
    ORDER BY t.StockLocationName
$$;

-- Silos/AssetEvent_Refresh (job 788): the asset events of the order lines: checked in, dispatched, destroyed, each at
-- the time it was made (the dispatch, 252, and the destruction, 251, stamp the line).
ALTER TABLE dbo.SalesOrderLine ADD COLUMN IF NOT EXISTS DispatchedDateTime timestamp, ADD COLUMN IF NOT EXISTS DestroyedDateTime timestamp;
CREATE FUNCTION dbo.usp_ProcessAssetEvent_Refresh()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE n integer;
BEGIN
    DELETE FROM dbo.AssetEvent;
    INSERT INTO dbo.AssetEvent (AssetEventTypeName, ProcessedDateTime, AssetSerialNo, AssetModelName, AssetTypeName, ConsignmentClientName,
                                CompositeOwnerClientName, LocationName, ReturnReasonName, TrackingCode, DispatchOrderFullName, DispatchLoadNoText,
                                DispatchToFullAddress, THNReportModelGroupName)
    SELECT e.typename, e.at, l.AssetSerialNo,
           (SELECT m.AssetModelName FROM dbo.AssetModel m WHERE m.AssetModelID = l.AssetModelID),
           (SELECT t.AssetTypeName FROM dbo.AssetType t WHERE t.AssetTypeID = l.AssetTypeID),
           (SELECT c.ClientName FROM dbo.Client c WHERE c.ClientID = l.ConsignmentClientID),
           (SELECT c.ClientName FROM dbo.Client c WHERE c.ClientID = coalesce(l.CompositeOwnerClientID, l.OwnerClientID)),
           (SELECT x.LocationName FROM dbo.Location x WHERE x.LocationID = l.LocationID),
           (SELECT r.ReturnReasonName FROM dbo.ReturnReason r WHERE r.ReturnReasonID = l.ReturnReasonID),
           l.TrackingCode, CASE WHEN e.typename = 'Dispatched' THEN l.DispatchOrderNoText END,
           CASE WHEN e.typename = 'Dispatched' THEN l.DispatchLoadID::text END,
           (SELECT o.DispatchToFullAddress FROM dbo.DispatchOrder o WHERE o.DispatchOrderID = l.DispatchOrderID AND e.typename = 'Dispatched'),
           (SELECT g.ModelGroupName FROM dbo.ModelGroup g WHERE g.ModelGroupID = coalesce(l.ModelGroupID,
                (SELECT a.ModelGroupID FROM dbo.Asset a WHERE a.AssetID = l.AssetID))) -- its model group, as the In Stock Asset rows
    FROM dbo.SalesOrderLine l
    CROSS JOIN LATERAL (VALUES ('Checked In', coalesce(l.CheckedInDateTime, l.CheckedInDate::timestamp)),
                               ('Dispatched', coalesce(l.DispatchedDateTime, l.DispatchedDate::timestamp)),
                               ('Destroyed', coalesce(l.DestroyedDateTime, l.DestroyedDate::timestamp))) AS e(typename, at)
    WHERE e.at IS NOT NULL
    ORDER BY e.at, l.SalesOrderLineID;
    GET DIAGNOSTICS n = ROW_COUNT;
    RAISE NOTICE '% asset event(s)', n;
END $$;

-- Silos/AssetEvent (the Asset Events report, job 789): the events after Config.AssetEventFromDateTime up to
-- AssetEventToDateTime; Config_AssetEventToDateTime closes the report's period now, and
-- Config_AssetEventFromDateTime starts the next one where it ended.
CREATE TYPE dbo."usp_getassetevent_row" AS ("asseteventtypename" text, "assetmodelname" text, "assetserialno" text, "assettypename" text, "compositeownerclientname" text, "consignmentclientname" text, "dispatchloadnotext" text, "dispatchorderfullname" text, "dispatchtofulladdress" text, "locationname" text, "processeddatetime" timestamp, "returnreasonname" text, "thnreportmodelgroupname" text, "trackingcode" text);
CREATE FUNCTION dbo.usp_GetAssetEvent()
RETURNS SETOF dbo.usp_getassetevent_row LANGUAGE sql STABLE AS $$
    SELECT t.AssetEventTypeName, t.AssetModelName, t.AssetSerialNo, t.AssetTypeName, t.CompositeOwnerClientName, t.ConsignmentClientName,
           t.DispatchLoadNoText, t.DispatchOrderFullName, t.DispatchToFullAddress, t.LocationName, t.ProcessedDateTime, t.ReturnReasonName,
           t.THNReportModelGroupName, t.TrackingCode
    FROM dbo.AssetEvent t, dbo.Config c
    WHERE (c.AssetEventFromDateTime IS NULL OR t.ProcessedDateTime > c.AssetEventFromDateTime)
      AND (c.AssetEventToDateTime IS NULL OR t.ProcessedDateTime <= c.AssetEventToDateTime)
    ORDER BY t.ProcessedDateTime, t.AssetEventID
$$;

CREATE FUNCTION dbo.usp_System_ProcessConfig_AssetEventToDateTime()
RETURNS void LANGUAGE sql AS $$
    UPDATE dbo.Config SET AssetEventToDateTime = localtimestamp
$$;

CREATE FUNCTION dbo.usp_System_ProcessConfig_AssetEventFromDateTime()
RETURNS void LANGUAGE sql AS $$
    UPDATE dbo.Config SET AssetEventFromDateTime = AssetEventToDateTime
$$;

-- Silos/AssetStatusHistory_Refresh (job 772): a dated row for each asset whose status differs from the last one
-- its history holds.
ALTER TABLE dbo.AssetStatusHistory ADD COLUMN IF NOT EXISTS AssetID integer, ADD COLUMN IF NOT EXISTS AssetStatusID integer,
    ADD COLUMN IF NOT EXISTS StatusDateTime timestamp;
CREATE FUNCTION dbo.usp_ProcessAssetStatusHistory_Refresh()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE n integer;
BEGIN
    INSERT INTO dbo.AssetStatusHistory (AssetID, AssetStatusID, StatusDateTime)
    SELECT a.AssetID, a.AssetStatusID, localtimestamp
    FROM dbo.Asset a
    WHERE a.AssetStatusID IS DISTINCT FROM (SELECT h.AssetStatusID FROM dbo.AssetStatusHistory h WHERE h.AssetID = a.AssetID
                                            ORDER BY h.AssetStatusHistoryID DESC LIMIT 1);
    GET DIAGNOSTICS n = ROW_COUNT;
    RAISE NOTICE '% asset status change(s) recorded', n;
END $$;
