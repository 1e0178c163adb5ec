-- Data Admin's Stock Locations list (Silos/StockLocation_StockLocation, screen StockLocation_StockLocation.List):
-- a warehouse place (stock location type 1) of a location, named by its own text (StockLocationNoText),
-- added when StockLocationID is NULL (the new ID returned through the InputOutput parameter) as a known
-- place (IsNotUnknown, which a stocktake's places are chosen by), else updated. 210_functions_silos.sql
-- leaves this procedure to this file.

CREATE FUNCTION dbo.usp_SaveStockLocation_StockLocation(IsActive boolean DEFAULT NULL, LocationID integer DEFAULT NULL,
        INOUT StockLocationID integer DEFAULT NULL, StockLocationName text DEFAULT NULL,
        IsExcludeFromStorageInvoicing boolean DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $4 IS NULL OR btrim($4) = '' THEN
        RAISE EXCEPTION '*A stock location name is required';
    END IF;
    IF $3 IS NULL THEN
        INSERT INTO dbo.StockLocation AS s (StockLocationTypeID, IsActive, LocationID, StockLocationNoText,
                IsExcludeFromStorageInvoicing, IsNotUnknown)
        VALUES (1, coalesce($1, false), $2, btrim($4), coalesce($5, false), true)
        RETURNING s.StockLocationID INTO usp_SaveStockLocation_StockLocation.StockLocationID;
    ELSE
        UPDATE dbo.StockLocation AS s SET IsActive = coalesce($1, false), LocationID = $2, StockLocationNoText = btrim($4),
               IsExcludeFromStorageInvoicing = coalesce($5, false)
        WHERE s.StockLocationID = $3;
    END IF;
END $$;
