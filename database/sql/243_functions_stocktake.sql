-- Stocktakes (Silos/StockTake, Stocktake_*, StocktakeStockLocation_*, StocktakeAsset, StocktakeItem):
-- a stocktake is opened for a warehouse; stock cages are put on it (their assets in stock are Pending); each
-- asset scanned in a cage is Expected (it stood there) or Unexpected; completing a cage makes the assets
-- still pending Missing; the stocktake completes when all its cages are complete. Stocktake status 1 Open,
-- 2 Complete, 3 Cancelled; item status 1 Expected, 2 Unexpected, 3 Missing, 6 Pending (a place's items also 7 Expected
-- In Different HU, 8 Pending In Unexpected HU, 9 Expected In Unexpected HU, 10 Missing From Unexpected HU, 11 Missing In
-- Missing HU, 12 Pending In Pending HU). Messages starting with '*' are shown to the user.
-- 210_functions_silos.sql leaves these procedures to this file.

-- "n of m" and its percentage of a stocktake's counts (its texts and percentages).
CREATE FUNCTION dbo.stocktake_oftext(n bigint, m bigint) RETURNS text LANGUAGE sql IMMUTABLE AS $$
    SELECT coalesce($1, 0) || ' of ' || coalesce($2, 0)
$$;
CREATE FUNCTION dbo.stocktake_percent(n bigint, m bigint) RETURNS numeric LANGUAGE sql IMMUTABLE AS $$
    SELECT round(100.0 * coalesce($1, 0) / nullif($2, 0), 1)
$$;

-- What each stocktake type is (the details screen shows its tabs by these).
UPDATE dbo.stocktaketype t SET isstocklocation = t.stocktaketypeid = 1, isassetaudit = t.stocktaketypeid = 4,
    isnotassetaudit = t.stocktaketypeid <> 4;

CREATE FUNCTION dbo.usp_SaveStockTake(locationid integer DEFAULT NULL, INOUT stocktakeid integer DEFAULT NULL,
        stocktaketypeid integer DEFAULT NULL, consignmentclientid integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
    IF coalesce($2, 0) = 0 THEN
        INSERT INTO dbo.stocktake AS t (stocktakestatusid, stocktakedate, isnotcancelled, hasnostocktakeassetaudit, hasnostocktakeassetauditimport)
        VALUES (1, current_date, true, true, true)
        RETURNING t.stocktakeid INTO usp_SaveStockTake.stocktakeid;
    END IF;
    UPDATE dbo.stocktake t SET locationid = $1, stocktaketypeid = $3, consignmentclientid = $4, stocktakeref = 'ST' || t.stocktakeid,
        isassetaudit = coalesce($3 = 4, false), isnotassetaudit = NOT coalesce($3 = 4, false),
        isstockcageassetwithoutresort = coalesce($3 = 3, false), isdispatchpalletassetwithresort = coalesce($3 = 5, false),
        stocktakefullref = 'ST' || t.stocktakeid, stocktakefullname = 'ST' || t.stocktakeid || ' ' || to_char(t.stocktakedate, 'DD/MM/YYYY')
    WHERE t.stocktakeid = usp_SaveStockTake.stocktakeid;
END $$;

-- The open stocktake of a stock location row, else the message.
CREATE FUNCTION dbo.stocktake_open(stocktakeid integer) RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    IF NOT EXISTS (SELECT 1 FROM dbo.stocktake t WHERE t.stocktakeid = $1 AND t.stocktakestatusid = 1) THEN
        RAISE EXCEPTION '*Stocktake % is not open', $1;
    END IF;
END $$;

-- The assets in stock in a stock cage (type 3) or dispatch pallet of a stocktake row are expected there (Pending).
CREATE FUNCTION dbo.stocktake_addassets(stocktakeid integer, stocktakestocklocationid integer, stocklocationid integer,
        stocklocationname text, typeid integer) RETURNS void LANGUAGE sql AS $$
    INSERT INTO dbo.stocktakeasset (stocktakeid, stocktakestocklocationid, assetid, assetserialno, assetmodelid, assettypeid,
            expectedstocklocationid, expectedstocklayerstocklocationfullname, stocktakeitemstatusid, consignmentclientid)
    SELECT $1, $2, a.assetid, a.assetserialno, a.assetmodelid, a.assettypeid, coalesce(a.stocklayerstocklocationid, a.dispatchpalletstocklocationid),
           coalesce(a.instockstocklocationname, $4), 6, a.consignmentclientid
    FROM dbo.asset a
    WHERE CASE WHEN $5 = 3 THEN a.stockcagestocklocationid ELSE a.dispatchpalletstocklocationid END = $3 AND a.isinstock;
$$;

-- Puts a stock cage (or dispatch pallet) on a stocktake; the assets standing in it are expected there (Pending).
CREATE FUNCTION dbo.stocktake_addstockitem(stocktakeid integer, stocklocationname text, typeid integer) RETURNS integer
LANGUAGE plpgsql AS $$
DECLARE v_item dbo.stocklocation; v_id integer;
BEGIN
    PERFORM dbo.stocktake_open($1);
    SELECT * INTO v_item FROM dbo.stocklocation c WHERE c.stocklocationtypeid = $3 AND upper(c.stocklocationname) = upper(btrim($2));
    IF v_item.stocklocationid IS NULL THEN
        RAISE EXCEPTION '*% ''%'' does not exist', CASE $3 WHEN 3 THEN 'Stock Cage' ELSE 'Dispatch Pallet' END, $2;
    END IF;
    IF EXISTS (SELECT 1 FROM dbo.stocktakestocklocation s WHERE s.stocktakeid = $1 AND s.stocklocationid = v_item.stocklocationid) THEN
        RAISE EXCEPTION '*''%'' is already on this Stocktake', v_item.stocklocationname;
    END IF;
    INSERT INTO dbo.stocktakestocklocation AS s (stocktakeid, stocklocationid, stockcagestocklocationid, stocklocationname, locationid,
            layercount, isinternal, stocktaketypeid, isnotcomplete, isnotcompleteorcancelled, parentstocklocationfullname)
    VALUES ($1, v_item.stocklocationid, CASE WHEN $3 = 3 THEN v_item.stocklocationid END, v_item.stocklocationname, v_item.locationid,
            v_item.layercount, v_item.isinternal, (SELECT t.stocktaketypeid FROM dbo.stocktake t WHERE t.stocktakeid = $1), true, true,
            v_item.parentstocklocationname)
    RETURNING s.stocktakestocklocationid INTO v_id;
    PERFORM dbo.stocktake_addassets($1, v_id, v_item.stocklocationid, v_item.stocklocationname, $3);
    PERFORM dbo.usp_ProcessStocktake_CalcTotals($1);
    RETURN v_id;
END $$;

CREATE FUNCTION dbo.usp_SaveStocktakeStockLocation_StockCage(stocktakeid integer DEFAULT NULL, INOUT stocktakestocklocationid integer DEFAULT NULL,
        stocklocationname text DEFAULT NULL)
LANGUAGE sql AS $$ SELECT dbo.stocktake_addstockitem($1, $3, 3) $$;
CREATE FUNCTION dbo.usp_SaveStocktakeStockLocation_DispatchPallet(stocklocationname text DEFAULT NULL, stocktakeid integer DEFAULT NULL,
        INOUT stocktakestocklocationid integer DEFAULT NULL)
LANGUAGE sql AS $$ SELECT dbo.stocktake_addstockitem($2, $1, 8) $$;

-- Puts a warehouse place on a stocktake; the stock items standing in it are expected there (Pending), the cages and
-- dispatch pallets of its handling units Pending In Pending HU (12), with their unit as parent.
CREATE FUNCTION dbo.usp_SaveStocktakeStockLocation_StockLocation(stocklocationid integer DEFAULT NULL, stocktakeid integer DEFAULT NULL,
        INOUT stocktakestocklocationid integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
    PERFORM dbo.stocktake_open($2);
    IF EXISTS (SELECT 1 FROM dbo.stocktakestocklocation s WHERE s.stocktakeid = $2 AND s.stocklocationid = $1) THEN
        RAISE EXCEPTION '*This Stock Location is already on the Stocktake';
    END IF;
    INSERT INTO dbo.stocktakestocklocation AS s (stocktakeid, stocklocationid, stocklocationname, locationid, stocktaketypeid,
            isnotcomplete, isnotcompleteorcancelled)
    SELECT $2, p.stocklocationid, p.stocklocationname, p.locationid, (SELECT t.stocktaketypeid FROM dbo.stocktake t WHERE t.stocktakeid = $2), true, true
    FROM dbo.stocklocation p WHERE p.stocklocationid = $1
    RETURNING s.stocktakestocklocationid INTO usp_SaveStocktakeStockLocation_StockLocation.stocktakestocklocationid;
    IF usp_SaveStocktakeStockLocation_StockLocation.stocktakestocklocationid IS NULL THEN
        RAISE EXCEPTION '*Stock Location % does not exist', $1;
    END IF;
    INSERT INTO dbo.stocktakeitem (stocktakestocklocationid, stocktakeid, stocklocationname, stocktakeitemstatusid, isstockcage,
            ishandlingunit, isdispatchpallet, isnotdeliverypallet, expectedstocklocationstocklocationfullname, parenthandlingunitstocklocationname,
            stockcagestocklocationid, handlingunitstocklocationid, dispatchpalletstocklocationid)
    SELECT usp_SaveStocktakeStockLocation_StockLocation.stocktakestocklocationid, $2, i.stocklocationname, CASE WHEN h.stocklocationid = $1 THEN 6 ELSE 12 END,
           i.stocklocationtypeid = 3, i.stocklocationtypeid = 7, i.stocklocationtypeid = 8, i.stocklocationtypeid <> 2, dbo.stocklocation_fullname(h.stocklocationid),
           CASE WHEN h.stocklocationid <> $1 THEN h.stocklocationname END, CASE WHEN i.stocklocationtypeid = 3 THEN i.stocklocationid END,
           CASE WHEN i.stocklocationtypeid = 7 THEN i.stocklocationid END, CASE WHEN i.stocklocationtypeid = 8 THEN i.stocklocationid END
    FROM dbo.stocklocation i JOIN dbo.stocklocation h ON h.stocklocationid = i.parentstocklocationid
    WHERE i.stocklocationtypeid IN (2, 3, 7, 8)
      AND (h.stocklocationid = $1 OR (i.stocklocationtypeid IN (3, 8) AND h.stocklocationtypeid = 7 AND h.parentstocklocationid = $1));
    PERFORM dbo.usp_ProcessStocktake_CalcTotals($2);
END $$;

-- An asset scanned in a cage of the stocktake: Expected if it was pending there, else Unexpected (and, with
-- a re-sort cage and layer, it is put there).
CREATE FUNCTION dbo.usp_SaveStocktakeAsset(assetid integer DEFAULT NULL, assetmodelid integer DEFAULT NULL, assetserialno text DEFAULT NULL,
        badgeclientid integer DEFAULT NULL, labelclientid integer DEFAULT NULL, manufacturerid integer DEFAULT NULL,
        manufacturerserialno text DEFAULT NULL, manufactureyear integer DEFAULT NULL, moduleserialno text DEFAULT NULL,
        INOUT stocktakeassetid integer DEFAULT NULL, stocktakestocklocationid integer DEFAULT NULL, filerefid integer DEFAULT NULL,
        resortparentstocklocationname text DEFAULT NULL, resortstocklayerstocklocationname text DEFAULT NULL, webuid integer DEFAULT NULL,
        screenconveyormodeid integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
DECLARE l dbo.stocktakestocklocation; v_asset integer := $1; v_id integer;
BEGIN
    SELECT * INTO l FROM dbo.stocktakestocklocation s WHERE s.stocktakestocklocationid = $11;
    PERFORM dbo.stocktake_open(l.stocktakeid);
    IF l.iscomplete THEN
        RAISE EXCEPTION '*Stock Cage ''%'' of this Stocktake is complete', l.stocklocationname;
    END IF;
    IF v_asset IS NULL THEN
        SELECT a.assetid INTO v_asset FROM dbo.asset a WHERE upper(a.assetserialno) = upper(btrim($3)) ORDER BY a.assetid DESC LIMIT 1;
    END IF;
    IF v_asset IS NULL THEN
        RAISE EXCEPTION '*Asset ''%'' does not exist', $3;
    END IF;
    SELECT s.stocktakeassetid INTO v_id FROM dbo.stocktakeasset s WHERE s.stocktakestocklocationid = $11 AND s.assetid = v_asset;
    IF v_id IS NOT NULL AND coalesce($10, 0) = 0
       AND (SELECT s.stocktakeitemstatusid FROM dbo.stocktakeasset s WHERE s.stocktakeassetid = v_id) <> 6 THEN
        RAISE EXCEPTION '*Asset ''%'' has been scanned already', $3;
    END IF;
    IF v_id IS NULL THEN
        INSERT INTO dbo.stocktakeasset AS s (stocktakeid, stocktakestocklocationid, assetid, stocktakeitemstatusid)
        VALUES (l.stocktakeid, $11, v_asset, 2) RETURNING s.stocktakeassetid INTO v_id;
    ELSE
        UPDATE dbo.stocktakeasset s SET stocktakeitemstatusid = 1 WHERE s.stocktakeassetid = v_id AND s.stocktakeitemstatusid = 6;
    END IF;
    UPDATE dbo.stocktakeasset s SET assetserialno = a.assetserialno, assetmodelid = coalesce($2, a.assetmodelid), assettypeid = a.assettypeid,
        badgeclientid = $4, labelclientid = $5, manufacturerid = $6, manufacturerserialno = $7, manufactureyear = $8, moduleserialno = $9,
        filerefid = $12, stocklocationid = l.stocklocationid, addeddatetime = localtimestamp,
        addedbyuserinitials = dbo.fn_CurrentUserInitials(),
        consignmentclientid = a.consignmentclientid, assetstatusid = a.assetstatusid, webuid = $15,
        resortstocklayerstocklocationfullname = CASE WHEN nullif($13, '') IS NOT NULL THEN $13 || ' - L' || $14 END,
        hasresort = nullif($13, '') IS NOT NULL, hasnoresort = nullif($13, '') IS NULL
    FROM dbo.asset a WHERE a.assetid = v_asset AND s.stocktakeassetid = v_id;
    IF nullif($13, '') IS NOT NULL THEN
        UPDATE dbo.salesorderline x SET stockcagestocklocationname = $13, stocklayerstocklocationname = coalesce(nullif($14, ''),
            CASE WHEN upper(x.stockcagestocklocationname) = upper(btrim($13)) THEN x.stocklayerstocklocationname END) -- its own cage: its layer
        WHERE x.salesorderlineid = (SELECT a.salesorderlineid FROM dbo.asset a WHERE a.assetid = v_asset);
        PERFORM dbo.usp_ProcessSalesOrderLine_CalcTotals(assetid => v_asset);
    END IF;
    stocktakeassetid := v_id;
    PERFORM dbo.usp_ProcessStocktake_CalcTotals(l.stocktakeid);
END $$;

-- A stock item (cage, handling unit, pallet) scanned in a warehouse place of the stocktake, in the handling unit given:
-- Expected if it stands there (a cage in its own unit standing there), else Expected In Different HU, Expected In
-- Unexpected HU or Unexpected, as dbo.stocktakeitem_statusid (240) gives it. A unit's cages and dispatch pallets are then
-- Pending where it stands there, else they come on as Pending In Unexpected HU.
CREATE FUNCTION dbo.usp_SaveStocktakeItem(stocklocationname text DEFAULT NULL, INOUT stocktakeitemid integer DEFAULT NULL,
        stocktakestocklocationid integer DEFAULT NULL, parenthandlingunitstocklocationname text DEFAULT NULL)
LANGUAGE plpgsql AS $$
DECLARE l dbo.stocktakestocklocation; s dbo.stocklocation;
BEGIN
    SELECT * INTO l FROM dbo.stocktakestocklocation x WHERE x.stocktakestocklocationid = $3;
    PERFORM dbo.stocktake_open(l.stocktakeid);
    SELECT * INTO s FROM dbo.stocklocation x WHERE upper(x.stocklocationname) = upper(btrim($1)) AND x.stocklocationtypeid IN (2, 3, 7, 8);
    IF s.stocklocationid IS NULL THEN
        RAISE EXCEPTION '*Stock item ''%'' does not exist', $1;
    END IF;
    IF coalesce($2, 0) = 0 THEN
        SELECT i.stocktakeitemid INTO usp_SaveStocktakeItem.stocktakeitemid FROM dbo.stocktakeitem i
        WHERE i.stocktakestocklocationid = $3 AND upper(i.stocklocationname) = upper(s.stocklocationname);
        IF usp_SaveStocktakeItem.stocktakeitemid IS NOT NULL
           AND (SELECT i.stocktakeitemstatusid FROM dbo.stocktakeitem i WHERE i.stocktakeitemid = usp_SaveStocktakeItem.stocktakeitemid) NOT IN (6, 8, 12) THEN
            RAISE EXCEPTION '*''%'' has been scanned already', s.stocklocationname;
        END IF;
    END IF;
    IF usp_SaveStocktakeItem.stocktakeitemid IS NULL THEN
        INSERT INTO dbo.stocktakeitem AS i (stocktakestocklocationid, stocktakeid) VALUES ($3, l.stocktakeid)
        RETURNING i.stocktakeitemid INTO usp_SaveStocktakeItem.stocktakeitemid;
    END IF;
    UPDATE dbo.stocktakeitem i SET stocklocationname = s.stocklocationname, parenthandlingunitstocklocationname = $4,
        stocktakeitemstatusid = dbo.stocktakeitem_statusid(s.stocklocationid, $3, $4),
        stocklocationtypename = (SELECT t.stocklocationtypename FROM dbo.stocklocationtype t WHERE t.stocklocationtypeid = s.stocklocationtypeid),
        isstockcage = s.stocklocationtypeid = 3, ishandlingunit = s.stocklocationtypeid = 7, isdispatchpallet = s.stocklocationtypeid = 8,
        isnotdeliverypallet = s.stocklocationtypeid <> 2, stockcagestocklocationid = CASE WHEN s.stocklocationtypeid = 3 THEN s.stocklocationid END,
        handlingunitstocklocationid = CASE WHEN s.stocklocationtypeid = 7 THEN s.stocklocationid END,
        dispatchpalletstocklocationid = CASE WHEN s.stocklocationtypeid = 8 THEN s.stocklocationid END,
        addeddatetime = localtimestamp, canbedeleted = true,
        addedbyuserinitials = dbo.fn_CurrentUserInitials(),
        expectedstocklocationstocklocationfullname = coalesce(i.expectedstocklocationstocklocationfullname, dbo.stocklocation_fullname(s.parentstocklocationid))
    WHERE i.stocktakeitemid = usp_SaveStocktakeItem.stocktakeitemid;
    IF s.stocklocationtypeid = 7 THEN
        UPDATE dbo.stocktakeitem i SET stocktakeitemstatusid = 6
        WHERE i.stocktakestocklocationid = $3 AND i.stocktakeitemstatusid = 12 AND upper(i.parenthandlingunitstocklocationname) = upper(s.stocklocationname);
        INSERT INTO dbo.stocktakeitem (stocktakestocklocationid, stocktakeid, stocklocationname, stocktakeitemstatusid, isstockcage,
                ishandlingunit, isdispatchpallet, isnotdeliverypallet, expectedstocklocationstocklocationfullname, parenthandlingunitstocklocationname,
                stockcagestocklocationid, dispatchpalletstocklocationid)
        SELECT $3, l.stocktakeid, c.stocklocationname, 8, c.stocklocationtypeid = 3, false, c.stocklocationtypeid = 8, true,
               dbo.stocklocation_fullname(s.stocklocationid), s.stocklocationname,
               CASE WHEN c.stocklocationtypeid = 3 THEN c.stocklocationid END, CASE WHEN c.stocklocationtypeid = 8 THEN c.stocklocationid END
        FROM dbo.stocklocation c
        WHERE c.parentstocklocationid = s.stocklocationid AND c.stocklocationtypeid IN (3, 8) AND s.parentstocklocationid IS DISTINCT FROM l.stocklocationid
          AND NOT EXISTS (SELECT 1 FROM dbo.stocktakeitem x WHERE x.stocktakestocklocationid = $3 AND upper(x.stocklocationname) = upper(c.stocklocationname));
    END IF;
    PERFORM dbo.usp_ProcessStocktake_CalcTotals(l.stocktakeid);
END $$;

-- X on a scanned stock item of a place takes its scan back. A row the place put on (expected in the place, or in a unit
-- the place put on) is pending again: Pending, or Pending In Pending HU while its unit is pending; a unit's cages its scan
-- made Pending are Pending In Pending HU again. A cage or pallet expected in an unexpected unit scanned there is Pending In
-- Unexpected HU again. Any other row was added by the scan and goes, a unit's with the items it brought, scanned or not.
CREATE FUNCTION dbo.usp_deletestocktakeitem(stocktakeitemid integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE i dbo.stocktakeitem; l dbo.stocktakestocklocation; u dbo.stocktakeitem; v_status integer;
BEGIN
    SELECT * INTO i FROM dbo.stocktakeitem x WHERE x.stocktakeitemid = $1;
    SELECT * INTO l FROM dbo.stocktakestocklocation x WHERE x.stocktakestocklocationid = i.stocktakestocklocationid;
    SELECT * INTO u FROM dbo.stocktakeitem x -- the row of the unit it was expected in
    WHERE x.stocktakestocklocationid = i.stocktakestocklocationid AND x.ishandlingunit AND x.stocklocationname = i.expectedstocklocationstocklocationfullname;
    v_status := CASE WHEN i.expectedstocklocationstocklocationfullname = l.stocklocationname THEN 6
                     WHEN u.expectedstocklocationstocklocationfullname = l.stocklocationname THEN CASE WHEN u.stocktakeitemstatusid = 6 THEN 12 ELSE 6 END
                     WHEN u.stocktakeitemid IS NOT NULL THEN 8 END;
    IF v_status IS NULL THEN
        DELETE FROM dbo.stocktakeitem x WHERE x.stocktakeitemid = $1 OR (i.ishandlingunit AND x.stocktakestocklocationid = i.stocktakestocklocationid
            AND x.stocktakeitemstatusid IN (8, 9) AND upper(x.parenthandlingunitstocklocationname) = upper(i.stocklocationname));
    ELSE
        UPDATE dbo.stocktakeitem x SET stocktakeitemstatusid = v_status, parenthandlingunitstocklocationname = u.stocklocationname,
            stocklocationtypename = NULL, addeddatetime = NULL, addedbyuserinitials = NULL, canbedeleted = false
        WHERE x.stocktakeitemid = $1;
        UPDATE dbo.stocktakeitem x SET stocktakeitemstatusid = 12
        WHERE i.ishandlingunit AND x.stocktakestocklocationid = i.stocktakestocklocationid AND x.stocktakeitemstatusid = 6
          AND upper(x.parenthandlingunitstocklocationname) = upper(i.stocklocationname);
    END IF;
    PERFORM dbo.usp_ProcessStocktake_CalcTotals(l.stocktakeid);
END $$;

-- Completes a cage (or place) of the stocktake: what is still pending is Missing when the answer is Yes (a place's
-- cages pending in a pending unit Missing In Missing HU, in an unexpected unit Missing From Unexpected HU).
CREATE FUNCTION dbo.usp_ProcessStocktakeStockLocation_Complete(stocktakestocklocationid integer DEFAULT NULL, ynanswerid integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE l dbo.stocktakestocklocation;
BEGIN
    SELECT * INTO l FROM dbo.stocktakestocklocation x WHERE x.stocktakestocklocationid = $1;
    PERFORM dbo.stocktake_open(l.stocktakeid);
    IF l.iscomplete THEN
        RAISE EXCEPTION '*''%'' is complete already', l.stocklocationname;
    END IF;
    IF (SELECT a.isyes FROM dbo.ynanswer a WHERE a.ynanswerid = $2) THEN
        UPDATE dbo.stocktakeasset s SET stocktakeitemstatusid = 3 WHERE s.stocktakestocklocationid = $1 AND s.stocktakeitemstatusid = 6;
        UPDATE dbo.stocktakeitem s SET stocktakeitemstatusid = CASE s.stocktakeitemstatusid WHEN 6 THEN 3 WHEN 12 THEN 11 ELSE 10 END
        WHERE s.stocktakestocklocationid = $1 AND s.stocktakeitemstatusid IN (6, 8, 12);
    END IF;
    UPDATE dbo.stocktakestocklocation x SET iscomplete = true, isnotcomplete = false, isnotcompleteorcancelled = false, ynanswerid = $2,
        completeddatetime = localtimestamp, completedbyuserinitials = dbo.fn_CurrentUserInitials()
    WHERE x.stocktakestocklocationid = $1;
    PERFORM dbo.usp_ProcessStocktake_CalcTotals(l.stocktakeid);
END $$;

-- A stocktake's counts, from its assets and items.
CREATE FUNCTION dbo.usp_ProcessStocktake_CalcTotals(stocktakeid integer DEFAULT NULL, issystem boolean DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    UPDATE dbo.stocktakestocklocation x SET
        expectedcount = c.expected, unexpectedcount = c.unexpected, missingcount = c.missing, pendingcount = c.pending,
        originalcount = c.expected + c.missing + c.pending + c.different + c.inhu, haspending = c.pending > 0,
        stocktakestatusname = CASE WHEN x.iscomplete THEN 'Complete' ELSE 'Open' END
    FROM (SELECT l.stocktakestocklocationid AS id,
                 count(*) FILTER (WHERE s.stocktakeitemstatusid = 1)::int AS expected,
                 count(*) FILTER (WHERE s.stocktakeitemstatusid = 2)::int AS unexpected,
                 count(*) FILTER (WHERE s.stocktakeitemstatusid = 3)::int AS missing,
                 count(*) FILTER (WHERE s.stocktakeitemstatusid = 6)::int AS pending,
                 count(*) FILTER (WHERE s.stocktakeitemstatusid = 7)::int AS different, -- expected there, in another unit
                 count(*) FILTER (WHERE s.stocktakeitemstatusid IN (11, 12))::int AS inhu -- in a unit there, not found
          FROM dbo.stocktakestocklocation l
          LEFT JOIN (SELECT a.stocktakestocklocationid, a.stocktakeitemstatusid FROM dbo.stocktakeasset a
                     UNION ALL SELECT i.stocktakestocklocationid, i.stocktakeitemstatusid FROM dbo.stocktakeitem i) s
                 ON s.stocktakestocklocationid = l.stocktakestocklocationid
          WHERE l.stocktakeid = $1 GROUP BY l.stocktakestocklocationid) c
    WHERE x.stocktakestocklocationid = c.id;
    UPDATE dbo.stocktake t SET
        totalstocktakeassetcount = (SELECT count(*)::int FROM dbo.stocktakeasset a WHERE a.stocktakeid = t.stocktakeid),
        totalstocktakeitemcount = (SELECT count(*)::int FROM dbo.stocktakeitem i WHERE i.stocktakeid = t.stocktakeid),
        allunexpectedcount = (SELECT coalesce(sum(l.unexpectedcount), 0)::int FROM dbo.stocktakestocklocation l WHERE l.stocktakeid = t.stocktakeid),
        missingtext = (SELECT dbo.stocktake_oftext(sum(l.missingcount), sum(l.originalcount)) FROM dbo.stocktakestocklocation l WHERE l.stocktakeid = t.stocktakeid),
        pendingtext = (SELECT dbo.stocktake_oftext(sum(l.pendingcount), sum(l.originalcount)) FROM dbo.stocktakestocklocation l WHERE l.stocktakeid = t.stocktakeid),
        allexpectedtext = (SELECT dbo.stocktake_oftext(sum(l.expectedcount), sum(l.originalcount)) FROM dbo.stocktakestocklocation l WHERE l.stocktakeid = t.stocktakeid),
        missingpercent = (SELECT dbo.stocktake_percent(sum(l.missingcount), sum(l.originalcount)) FROM dbo.stocktakestocklocation l WHERE l.stocktakeid = t.stocktakeid),
        pendingpercent = (SELECT dbo.stocktake_percent(sum(l.pendingcount), sum(l.originalcount)) FROM dbo.stocktakestocklocation l WHERE l.stocktakeid = t.stocktakeid),
        allexpectedpercent = (SELECT dbo.stocktake_percent(sum(l.expectedcount), sum(l.originalcount)) FROM dbo.stocktakestocklocation l WHERE l.stocktakeid = t.stocktakeid)
    WHERE t.stocktakeid = $1;
END $$;

CREATE FUNCTION dbo.usp_ProcessStocktake_Complete(stocktakeid integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    PERFORM dbo.stocktake_open($1);
    IF NOT EXISTS (SELECT 1 FROM dbo.stocktakestocklocation l WHERE l.stocktakeid = $1) THEN
        RAISE EXCEPTION '*The Stocktake has no stock locations to complete';
    END IF;
    IF EXISTS (SELECT 1 FROM dbo.stocktakestocklocation l WHERE l.stocktakeid = $1 AND NOT l.iscomplete) THEN
        RAISE EXCEPTION '*Every stock location of the Stocktake must be complete first';
    END IF;
    UPDATE dbo.stocktake t SET stocktakestatusid = 2, iscomplete = true WHERE t.stocktakeid = $1;
    -- the last stocktake of each cage
    UPDATE dbo.stocklocation s SET laststocktakedate = current_date, lastnonassetauditstocktakedate = current_date
    WHERE s.stocklocationid IN (SELECT l.stocklocationid FROM dbo.stocktakestocklocation l WHERE l.stocktakeid = $1);
    PERFORM dbo.usp_ProcessStocktake_CalcTotals($1);
END $$;

CREATE FUNCTION dbo.usp_ProcessStocktake_Cancel(stocktakeid integer DEFAULT NULL, undo boolean DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    IF coalesce($2, false) THEN
        IF NOT EXISTS (SELECT 1 FROM dbo.stocktake t WHERE t.stocktakeid = $1 AND t.stocktakestatusid = 3) THEN
            RAISE EXCEPTION '*Stocktake % is not cancelled', $1;
        END IF;
    ELSE
        PERFORM dbo.stocktake_open($1);
    END IF;
    UPDATE dbo.stocktake t SET stocktakestatusid = CASE WHEN coalesce($2, false) THEN 1 ELSE 3 END,
        iscancelled = NOT coalesce($2, false), isnotcancelled = coalesce($2, false)
    WHERE t.stocktakeid = $1;
END $$;

-- Completing a cage or place asks about what is still pending: the counts, from its scanned rows.
CREATE TYPE dbo.usp_getstocktakestocklocation_stocktakeassetcount_row AS (pendingcount integer, stocktakestocklocationid integer,
    unexpectedcount integer, expectedcount integer, pendinginassetauditcount integer, foundinassetauditcount integer,
    expectedinvalidassetcount integer, pendinginvalidassetcount integer);
CREATE FUNCTION dbo.usp_GetStocktakeStockLocation_StocktakeAssetCount(stocktakestocklocationid integer DEFAULT NULL)
RETURNS SETOF dbo.usp_getstocktakestocklocation_stocktakeassetcount_row LANGUAGE sql STABLE AS $$
    SELECT count(*) FILTER (WHERE a.stocktakeitemstatusid = 6)::int, l.stocktakestocklocationid,
           count(*) FILTER (WHERE a.stocktakeitemstatusid = 2)::int, count(*) FILTER (WHERE a.stocktakeitemstatusid = 1)::int,
           count(*) FILTER (WHERE a.stocktakeitemstatusid = 13)::int, count(*) FILTER (WHERE a.isallfoundinassetaudit)::int,
           count(*) FILTER (WHERE a.stocktakeitemstatusid = 17)::int, count(*) FILTER (WHERE a.stocktakeitemstatusid = 19)::int
    FROM dbo.stocktakestocklocation l LEFT JOIN dbo.stocktakeasset a ON a.stocktakestocklocationid = l.stocktakestocklocationid
    WHERE l.stocktakestocklocationid = $1
    GROUP BY l.stocktakestocklocationid
$$;

CREATE TYPE dbo.usp_getstocktakestocklocation_stocktakeitemcount_row AS (pendingdeliverypalletcount integer, pendingdispatchpalletcount integer,
    pendinghandlingunitcount integer, pendingstockcagecount integer, stocktakestocklocationid integer, unexpecteddeliverypalletcount integer,
    unexpecteddispatchpalletcount integer, unexpectedhandlingunitcount integer, unexpectedstockcagecount integer,
    expectedindifferenthucount integer, expectedinunexpectedhucount integer, pendinginunexpectedhucount integer,
    pendinginpendinghucount integer, expecteddeliverypalletcount integer, expecteddispatchpalletcount integer,
    expectedhandlingunitcount integer, expectedstockcagecount integer);
CREATE FUNCTION dbo.usp_GetStocktakeStockLocation_StocktakeItemCount(stocktakestocklocationid integer DEFAULT NULL)
RETURNS SETOF dbo.usp_getstocktakestocklocation_stocktakeitemcount_row LANGUAGE sql STABLE AS $$
    SELECT count(*) FILTER (WHERE i.stocktakeitemstatusid = 6 AND NOT i.isnotdeliverypallet)::int,
           count(*) FILTER (WHERE i.stocktakeitemstatusid = 6 AND i.isdispatchpallet)::int,
           count(*) FILTER (WHERE i.stocktakeitemstatusid = 6 AND i.ishandlingunit)::int,
           count(*) FILTER (WHERE i.stocktakeitemstatusid = 6 AND i.isstockcage)::int, l.stocktakestocklocationid,
           count(*) FILTER (WHERE i.stocktakeitemstatusid = 2 AND NOT i.isnotdeliverypallet)::int,
           count(*) FILTER (WHERE i.stocktakeitemstatusid = 2 AND i.isdispatchpallet)::int,
           count(*) FILTER (WHERE i.stocktakeitemstatusid = 2 AND i.ishandlingunit)::int,
           count(*) FILTER (WHERE i.stocktakeitemstatusid = 2 AND i.isstockcage)::int,
           count(*) FILTER (WHERE i.stocktakeitemstatusid = 7)::int, count(*) FILTER (WHERE i.stocktakeitemstatusid = 9)::int,
           count(*) FILTER (WHERE i.stocktakeitemstatusid = 8)::int, count(*) FILTER (WHERE i.stocktakeitemstatusid = 12)::int,
           count(*) FILTER (WHERE i.stocktakeitemstatusid = 1 AND NOT i.isnotdeliverypallet)::int,
           count(*) FILTER (WHERE i.stocktakeitemstatusid = 1 AND i.isdispatchpallet)::int,
           count(*) FILTER (WHERE i.stocktakeitemstatusid = 1 AND i.ishandlingunit)::int,
           count(*) FILTER (WHERE i.stocktakeitemstatusid = 1 AND i.isstockcage)::int
    FROM dbo.stocktakestocklocation l LEFT JOIN dbo.stocktakeitem i ON i.stocktakestocklocationid = l.stocktakestocklocationid
    WHERE l.stocktakestocklocationid = $1
    GROUP BY l.stocktakestocklocationid
$$;
