-- Handling unit stocktakes (screen StocktakeStockLocation_HandlingUnit.Editor, "Add Stock Cages to Stocktake"),
-- written by hand: the stock cages standing in a handling unit go on an open stocktake, each once, with the
-- handling unit they stand in, and their assets in stock with them as Pending (243's stocktake_addassets).
-- 210_functions_silos.sql leaves this procedure to this file.

CREATE FUNCTION dbo.usp_ProcessStocktakeStockLocation_HandlingUnit(HandlingUnitStockLocationID integer DEFAULT NULL,
        StocktakeID integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE n record;
BEGIN
    IF NOT EXISTS (SELECT 1 FROM dbo.stocktake t WHERE t.stocktakeid = $2 AND coalesce(t.stocktakestatusid, 1) = 1
                   AND NOT coalesce(t.iscancelled, false) AND NOT coalesce(t.iscomplete, false)) THEN
        RAISE EXCEPTION '*Stocktake % is not open', $2;
    END IF;
    IF NOT EXISTS (SELECT 1 FROM dbo.stocklocation c WHERE c.parentstocklocationid = $1 AND c.stocklocationtypeid = 3) THEN
        RAISE EXCEPTION '*The Handling Unit has no Stock Cages';
    END IF;
    FOR n IN INSERT INTO dbo.stocktakestocklocation (stocktakeid, stocklocationid, stockcagestocklocationid, handlingunitstocklocationid,
            stocklocationname, locationid, layercount, isinternal, stocktaketypeid, iscomplete, isnotcomplete, isnotcompleteorcancelled)
    SELECT $2, c.stocklocationid, c.stocklocationid, $1, coalesce(to_jsonb(c) ->> 'stocklocationname', c.stocklocationnotext, c.stocklocationno::text),
           c.locationid, c.layercount, c.isinternal, (SELECT t.stocktaketypeid FROM dbo.stocktake t WHERE t.stocktakeid = $2), false, true, true
    FROM dbo.stocklocation c
    WHERE c.parentstocklocationid = $1 AND c.stocklocationtypeid = 3
      AND NOT EXISTS (SELECT 1 FROM dbo.stocktakestocklocation s WHERE s.stocktakeid = $2 AND s.stocklocationid = c.stocklocationid)
    RETURNING stocktakestocklocationid, stocklocationid, stocklocationname LOOP
        PERFORM dbo.stocktake_addassets($2, n.stocktakestocklocationid, n.stocklocationid, n.stocklocationname, 3);
    END LOOP;
END $$;
