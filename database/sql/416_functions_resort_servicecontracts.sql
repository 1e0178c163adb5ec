-- Conveyor Settings' stock cage drop-downs and Update Service Contracts' lines, written by hand;
-- 210_functions_silos.sql leaves these procedures to this file.

-- The stock cages of a conveyor mode's output rows (Refresh Lane Parameters), each with its place on an open
-- stocktake of the mode's re-sort type (Stocktake Re-Sort: Stock Cage Asset With Resort, type 2; Dispatch
-- Pallet Re-Sort: type 5), which the Stocktake Re-Sort drop-down takes as its value.
CREATE TYPE dbo."usp_getconveyoroutput_stockcagestocklocationname_row" AS ("stockcagestocklocationid" integer, "fullstockcagestocklocationname" text, "conveyormodeid" integer, "stockcagestocklocationname" text, "stocktakestocklocationid" integer);
CREATE FUNCTION dbo.usp_GetConveyorOutput_StockCageStockLocationName(ConveyorModeID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getconveyoroutput_stockcagestocklocationname_row" LANGUAGE sql STABLE AS $$
    SELECT t.StockCageStockLocationID, t.FullStockCageStockLocationName, t.ConveyorModeID,
           (SELECT c.StockLocationName FROM dbo.StockLocation c WHERE c.StockLocationID = t.StockCageStockLocationID),
           (SELECT s.StocktakeStockLocationID FROM dbo.StocktakeStockLocation s JOIN dbo.Stocktake k ON k.StocktakeID = s.StocktakeID
            WHERE s.StockLocationID = t.StockCageStockLocationID AND k.StocktakeStatusID = 1
              AND k.StocktakeTypeID = CASE t.ConveyorModeID WHEN 3 THEN 2 WHEN 5 THEN 5 END
            ORDER BY s.StocktakeStockLocationID DESC LIMIT 1)
    FROM dbo.ConveyorOutput t
    WHERE $1 IS NULL OR t.ConveyorModeID = $1
    ORDER BY t.ConveyorOutputID
$$;

-- Update Service Contracts: the order's lines neither destroyed nor dispatched, by their original asset type,
-- model, manufacturer and year (else those checked in), with their current service contract.
CREATE TYPE dbo."usp_getsalesorderline_originalservicecontractlist_row" AS ("assetserialno" text, "consignmentclientid" integer, "isselected" boolean, "originalassetmodelid" integer, "originalassetmodelname" text, "originalassettypeid" integer, "originalassettypename" text, "originalmanufacturerid" integer, "originalmanufacturername" text, "originalmanufactureyear" integer, "originalservicecontractfullname" text, "salesorderid" integer, "salesorderlineid" integer);
CREATE FUNCTION dbo.usp_GetSalesOrderLine_OriginalServiceContractList(ConsignmentClientID integer DEFAULT NULL,
        OriginalAssetModelID integer DEFAULT NULL, OriginalAssetTypeID integer DEFAULT NULL, OriginalManufacturerID integer DEFAULT NULL,
        OriginalManufactureYear integer DEFAULT NULL, SalesOrderID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_originalservicecontractlist_row" LANGUAGE sql STABLE AS $$
    SELECT t.AssetSerialNo, t.ConsignmentClientID, t.IsSelected,
           o.modelid, (SELECT x.AssetModelName FROM dbo.AssetModel x WHERE x.AssetModelID = o.modelid),
           o.typeid, (SELECT x.AssetTypeName FROM dbo.AssetType x WHERE x.AssetTypeID = o.typeid),
           o.manufacturerid, (SELECT x.ManufacturerName FROM dbo.Manufacturer x WHERE x.ManufacturerID = o.manufacturerid),
           o.manufactureyear,
           (SELECT x.ServiceContractName FROM dbo.ServiceContract x WHERE x.ServiceContractID = t.ServiceContractID),
           t.SalesOrderID, t.SalesOrderLineID
    FROM dbo.SalesOrderLine t
    CROSS JOIN LATERAL (SELECT coalesce(t.OriginalAssetModelID, t.AssetModelID) AS modelid, coalesce(t.OriginalAssetTypeID, t.AssetTypeID) AS typeid,
                               coalesce(t.OriginalManufacturerID, t.ManufacturerID) AS manufacturerid,
                               coalesce(t.OriginalManufactureYear, t.ManufactureYear) AS manufactureyear) o
    WHERE NOT t.IsDestroyed AND t.DispatchedDate IS NULL
      AND ($1 IS NULL OR t.ConsignmentClientID = $1) AND ($2 IS NULL OR o.modelid = $2) AND ($3 IS NULL OR o.typeid = $3)
      AND ($4 IS NULL OR o.manufacturerid = $4) AND ($5 IS NULL OR o.manufactureyear = $5) AND ($6 IS NULL OR t.SalesOrderID = $6)
    ORDER BY t.SalesOrderLineID
$$;
