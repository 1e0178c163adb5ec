-- Stock locations: stock cages and their layers, handling units, delivery pallets and where they
-- stand, written by hand (Silos/StockLocation_*). A stock location is named by its type and number: a
-- cage "C12", its layers "1".."n" (shown "C12 - L3"), a handling unit "H5", a delivery pallet "D7", a
-- dispatch pallet "P9", a warehouse place by its own text (StockLocationNoText). Assets stand in a cage's
-- layer (Asset/SalesOrderLine StockCageStockLocationID, StockLayerStockLocationID); a cage stands in a
-- handling unit or a warehouse place (ParentStockLocationID). Messages starting with '*' are shown to the
-- user as they are. 210_functions_silos.sql leaves these procedures to this file.

ALTER TABLE dbo.stocklocation ADD COLUMN IF NOT EXISTS stocklocationname text GENERATED ALWAYS AS (
    CASE stocklocationtypeid WHEN 2 THEN 'D' || stocklocationid WHEN 3 THEN 'C' || stocklocationid
        WHEN 4 THEN stocklocationno::text WHEN 7 THEN 'H' || stocklocationid WHEN 8 THEN 'P' || stocklocationid
        WHEN 9 THEN stocklocationno::text ELSE coalesce(stocklocationnotext, 'L' || stocklocationid) END) STORED;

-- A stock location's full name: a layer as "C12 - L3", any other by its name.
CREATE FUNCTION dbo.stocklocation_fullname(id integer) RETURNS text LANGUAGE sql STABLE AS $$
    SELECT CASE WHEN s.stocklocationtypeid IN (4, 9) THEN c.stocklocationname || ' - L' || s.stocklocationname
                ELSE s.stocklocationname END
    FROM dbo.stocklocation s LEFT JOIN dbo.stocklocation c ON c.stocklocationid = s.parentstocklocationid
    WHERE s.stocklocationid = $1
$$;

-- The cage of that name (any location when LocationID is NULL).
CREATE FUNCTION dbo.stocklocation_stockcageid(name text, locationid integer DEFAULT NULL) RETURNS integer
LANGUAGE sql STABLE AS $$
    SELECT s.stocklocationid FROM dbo.stocklocation s
    WHERE s.stocklocationtypeid = 3 AND upper(s.stocklocationname) = upper(btrim($1)) AND ($2 IS NULL OR s.locationid = $2)
$$;

-- Recounts a cage and its layers from the assets standing in them; an empty cage is Empty, else In Use
-- (Complete and Closed stay).
CREATE FUNCTION dbo.stocklocation_calctotals(stockcageid integer) RETURNS void LANGUAGE sql AS $$
    UPDATE dbo.stocklocation s SET assetcount = (SELECT count(*)::int FROM dbo.asset a
            WHERE a.stocklayerstocklocationid = s.stocklocationid AND a.isinstock),
        hasasset = EXISTS (SELECT 1 FROM dbo.asset a WHERE a.stocklayerstocklocationid = s.stocklocationid AND a.isinstock),
        stocklocationstatusid = CASE WHEN s.isstocklayercomplete THEN 3
            WHEN EXISTS (SELECT 1 FROM dbo.asset a WHERE a.stocklayerstocklocationid = s.stocklocationid AND a.isinstock) THEN 5 ELSE 4 END
    WHERE s.parentstocklocationid = $1 AND s.stocklocationtypeid = 4;
    UPDATE dbo.stocklocation s SET assetcount = (SELECT count(*)::int FROM dbo.asset a
            WHERE a.stockcagestocklocationid = s.stocklocationid AND a.isinstock),
        stocklocationstatusid = CASE WHEN coalesce(s.isclosed, false) THEN 7 WHEN coalesce(s.iscomplete, false) THEN 3
            WHEN EXISTS (SELECT 1 FROM dbo.asset a WHERE a.stockcagestocklocationid = s.stocklocationid AND a.isinstock) THEN 5
            ELSE 4 END
    WHERE s.stocklocationid = $1;
    UPDATE dbo.stocklocation s SET hasasset = s.assetcount > 0, hasnoasset = s.assetcount = 0, isempty = s.assetcount = 0
    WHERE s.stocklocationid = $1;
$$;

-- A new cage with its layers, in the warehouse place or handling unit named.
CREATE FUNCTION dbo.stocklocation_addstockcage(locationid integer, layercount integer, parentname text) RETURNS integer
LANGUAGE plpgsql AS $$
DECLARE v_id integer; v_parent integer;
BEGIN
    IF coalesce($2, 0) < 1 THEN
        RAISE EXCEPTION '*A Stock Cage needs at least one layer';
    END IF;
    IF nullif(btrim($3), '') IS NOT NULL THEN
        v_parent := dbo.stocklocation_parentid($3);
    END IF;
    INSERT INTO dbo.stocklocation AS s (stocklocationtypeid, isstockcage, locationid, layercount, stockcagedefaultlayercount,
            parentstocklocationid, isactive, isnotactive, isclosed, isnotclosed, iscomplete, assetcount, isempty, hasnoasset,
            hasasset, stocklocationstatusid, addeddatetime, ismoveable)
    VALUES (3, true, $1, $2, $2, v_parent, true, false, false, true, false, 0, true, true, false, 4, localtimestamp, true)
    RETURNING s.stocklocationid INTO v_id;
    UPDATE dbo.stocklocation s SET stocklocationno = v_id, stockcagestocklocationid = v_id, addedtext = dbo.SavedByText(),
        parentstocklocationname = p.stocklocationname, isparenthandlingunit = coalesce(p.stocklocationtypeid = 7, false),
        handlingunitstocklocationid = CASE WHEN p.stocklocationtypeid = 7 THEN p.stocklocationid END,
        stocklocationstocklocationid = CASE WHEN p.stocklocationtypeid = 7 THEN p.parentstocklocationid ELSE p.stocklocationid END
    FROM (SELECT NULL) z LEFT JOIN dbo.stocklocation p ON p.stocklocationid = v_parent
    WHERE s.stocklocationid = v_id;
    INSERT INTO dbo.stocklocation (stocklocationtypeid, stocklocationno, parentstocklocationid, stockcagestocklocationid,
            locationid, isactive, assetcount, hasasset, isstocklayercomplete, isnotstocklayercomplete, stocklocationstatusid)
    SELECT 4, n, v_id, v_id, $1, true, 0, false, false, true, 4 FROM generate_series(1, $2) n;
    INSERT INTO dbo.stocklocationmovement (itemstocklocationid, movementtypeid, tostocklocationstocklocationid, tolocationid,
            isstockcage, addeddatetime, addeddate, addedbyuid)
    VALUES (v_id, 9, v_parent, $1, true, localtimestamp, current_date, dbo.fn_CurrentDBUserID());
    RETURN v_id;
END $$;

CREATE FUNCTION dbo.usp_ProcessStockLocation_AddStockCage(consignmentclientid integer DEFAULT NULL, layercount integer DEFAULT NULL,
        locationid integer DEFAULT NULL, isinternal boolean DEFAULT NULL, isstockcageforeignasset boolean DEFAULT NULL,
        stockcageassetmodelid integer DEFAULT NULL, stockcageassetstatusid integer DEFAULT NULL,
        stockcagefailurecategoryid integer DEFAULT NULL, stockcagemodelgroupid integer DEFAULT NULL,
        stockcageservicecontractid integer DEFAULT NULL, INOUT stockcagestocklocationid integer DEFAULT NULL,
        parentstocklocationname text DEFAULT NULL, assettypeid integer DEFAULT NULL, isstockcagerepatriation boolean DEFAULT NULL,
        stockcageownerclientid integer DEFAULT NULL, stockcagereturnreasonid integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
DECLARE v_id integer := dbo.stocklocation_addstockcage($3, $2, $12);
BEGIN
    UPDATE dbo.stocklocation s SET consignmentclientid = $1, isinternal = coalesce($4, false), isnotinternal = NOT coalesce($4, false),
        isstockcageforeignasset = coalesce($5, false), stockcageassetmodelid = $6, stockcageassetstatusid = $7,
        stockcagefailurecategoryid = $8, stockcagemodelgroupid = $9, stockcageservicecontractid = $10, assettypeid = $13,
        isstockcagerepatriation = coalesce($14, false), stockcageownerclientid = $15, stockcagereturnreasonid = $16
    WHERE s.stocklocationid = v_id;
    usp_ProcessStockLocation_AddStockCage.stockcagestocklocationid := v_id;
END $$;

-- A cage's active flag and number of layers: layers are added, or empty ones removed, to match.
CREATE FUNCTION dbo.usp_SaveStockLocation_StockCage(isactive boolean DEFAULT NULL, layercount integer DEFAULT NULL, INOUT stocklocationid integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
    IF coalesce($2, 0) < 1 THEN
        RAISE EXCEPTION '*A Stock Cage needs at least one layer';
    END IF;
    IF EXISTS (SELECT 1 FROM dbo.asset a JOIN dbo.stocklocation l ON l.stocklocationid = a.stocklayerstocklocationid
               WHERE l.parentstocklocationid = $3 AND l.stocklocationtypeid = 4 AND l.stocklocationno > $2 AND a.isinstock) THEN
        RAISE EXCEPTION '*The Stock Cage holds assets above layer %', $2;
    END IF;
    DELETE FROM dbo.stocklocation l WHERE l.parentstocklocationid = $3 AND l.stocklocationtypeid = 4 AND l.stocklocationno > $2;
    INSERT INTO dbo.stocklocation (stocklocationtypeid, stocklocationno, parentstocklocationid, stockcagestocklocationid, locationid,
            isactive, assetcount, stocklocationstatusid)
    SELECT 4, n, c.stocklocationid, c.stocklocationid, c.locationid, true, 0, 4 FROM dbo.stocklocation c, generate_series(1, $2) n
    WHERE c.stocklocationid = $3 AND NOT EXISTS (SELECT 1 FROM dbo.stocklocation l WHERE l.parentstocklocationid = c.stocklocationid
        AND l.stocklocationtypeid = 4 AND l.stocklocationno = n);
    UPDATE dbo.stocklocation c SET isactive = coalesce($1, false), isnotactive = NOT coalesce($1, false), layercount = $2
    WHERE c.stocklocationid = $3 AND c.stocklocationtypeid = 3;
    IF NOT FOUND THEN
        RAISE EXCEPTION '*Stock Cage % does not exist', $3;
    END IF;
END $$;

-- Handling Unit Details' Save: the unit's active flag; its ID comes back.
CREATE FUNCTION dbo.usp_SaveStockLocation_HandlingUnit(isactive boolean DEFAULT NULL, INOUT stocklocationid integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
    UPDATE dbo.stocklocation s SET isactive = coalesce($1, false), isnotactive = NOT coalesce($1, false)
    WHERE s.stocklocationid = $2 AND s.stocklocationtypeid = 7;
    IF NOT FOUND THEN
        RAISE EXCEPTION '*Handling Unit % does not exist', $2;
    END IF;
END $$;

-- Check-in's new cage for an asset that no suggested cage fits: the cage takes the asset's attributes and status.
CREATE FUNCTION dbo.usp_ProcessStockLocation_GenerateStockCage(assetid integer DEFAULT NULL, assetmatchtypeid integer DEFAULT NULL,
        assetmodelid integer DEFAULT NULL, assettypeid integer DEFAULT NULL, consignmentclientid integer DEFAULT NULL,
        hascheckinphoto boolean DEFAULT NULL, layercount integer DEFAULT NULL, locationid integer DEFAULT NULL,
        parentstocklocationname text DEFAULT NULL, salesorderid integer DEFAULT NULL, servicecontractid integer DEFAULT NULL,
        ownerclientid integer DEFAULT NULL, returnreasonid integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
DECLARE v_id integer := dbo.stocklocation_addstockcage($8, $7, $9); a dbo.asset;
BEGIN
    SELECT * INTO a FROM dbo.asset x WHERE x.assetid = $1; -- a cage made for an asset takes the settings not given from it
    UPDATE dbo.stocklocation s SET assetmatchtypeid = $2, stockcageassetmodelid = coalesce($3, a.assetmodelid), assetmodelid = coalesce($3, a.assetmodelid),
        assettypeid = coalesce($4, a.assettypeid), consignmentclientid = coalesce($5, a.consignmentclientid), hascheckinphoto = coalesce($6, false),
        salesorderid = $10, stockcageservicecontractid = coalesce($11, a.servicecontractid), servicecontractid = coalesce($11, a.servicecontractid),
        stockcageownerclientid = coalesce($12, a.compositeownerclientid), ownerclientid = coalesce($12, a.compositeownerclientid),
        stockcagereturnreasonid = coalesce($13, a.returnreasonid), returnreasonid = coalesce($13, a.returnreasonid), isinternal = false, isnotinternal = true,
        stockcageassetstatusid = CASE WHEN coalesce($11, a.servicecontractid) IS NULL THEN 26 WHEN NOT coalesce($6, false) AND EXISTS (SELECT 1 FROM dbo.servicecontract c
            WHERE c.servicecontractid = coalesce($11, a.servicecontractid) AND c.ischeckinphotoreq) THEN 24 ELSE 9 END -- the status check-in gives its asset (220)
    WHERE s.stocklocationid = v_id;
END $$;

-- Marks a layer of a cage complete (Undo: not complete). An unknown cage or layer, a layer complete
-- already (or not, for Undo) and an empty layer are refused.
CREATE FUNCTION dbo.usp_ProcessStockLocation_CompleteStockLayer(undo boolean DEFAULT NULL, stockcagestocklocationname text DEFAULT NULL,
        stocklayerstocklocationname text DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE v_cage integer := dbo.stocklocation_stockcageid($2); v_layer dbo.stocklocation;
BEGIN
    IF v_cage IS NULL THEN
        RAISE EXCEPTION '*Stock Cage ''%'' does not exist', $2;
    END IF;
    SELECT * INTO v_layer FROM dbo.stocklocation s
    WHERE s.parentstocklocationid = v_cage AND s.stocklocationtypeid = 4 AND s.stocklocationname = btrim($3);
    IF v_layer.stocklocationid IS NULL THEN
        RAISE EXCEPTION '*Stock Cage ''%'' has no layer ''%''', $2, $3;
    END IF;
    IF coalesce($1, false) THEN
        IF NOT coalesce(v_layer.isstocklayercomplete, false) THEN
            RAISE EXCEPTION '*''% - L%'' is not complete', $2, $3;
        END IF;
    ELSE
        IF coalesce(v_layer.isstocklayercomplete, false) THEN
            RAISE EXCEPTION '*''% - L%'' is already complete', $2, $3;
        END IF;
        IF NOT EXISTS (SELECT 1 FROM dbo.asset a WHERE a.stocklayerstocklocationid = v_layer.stocklocationid AND a.isinstock) THEN
            RAISE EXCEPTION '*''% - L%'' is empty and cannot be marked as complete', $2, $3;
        END IF;
    END IF;
    UPDATE dbo.stocklocation s SET isstocklayercomplete = NOT coalesce($1, false), isnotstocklayercomplete = coalesce($1, false),
        stocklayercompletedtext = CASE WHEN coalesce($1, false) THEN NULL ELSE to_char(localtimestamp, 'DD/MM/YYYY HH24:MI') END,
        stocklocationstatusid = CASE WHEN coalesce($1, false) THEN 5 ELSE 3 END
    WHERE s.stocklocationid = v_layer.stocklocationid;
END $$;

-- Completes a cage: every layer holding assets is complete, and no asset can be added.
CREATE FUNCTION dbo.usp_ProcessStockLocation_CompleteStockCage(locationid integer DEFAULT NULL, stockcagestocklocationname text DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE v_cage integer := dbo.stocklocation_stockcageid($2, $1);
BEGIN
    IF v_cage IS NULL THEN
        RAISE EXCEPTION '*Stock Cage ''%'' does not exist', $2;
    END IF;
    IF NOT EXISTS (SELECT 1 FROM dbo.asset a WHERE a.stockcagestocklocationid = v_cage AND a.isinstock) THEN
        RAISE EXCEPTION '*Stock Cage ''%'' is empty and cannot be completed', $2;
    END IF;
    UPDATE dbo.stocklocation s SET isstocklayercomplete = true, isnotstocklayercomplete = false, stocklocationstatusid = 3
    WHERE s.parentstocklocationid = v_cage AND s.stocklocationtypeid = 4 AND s.assetcount > 0;
    UPDATE dbo.stocklocation s SET iscomplete = true, completedtext = to_char(localtimestamp, 'DD/MM/YYYY HH24:MI')
    WHERE s.stocklocationid = v_cage;
    PERFORM dbo.stocklocation_calctotals(v_cage);
END $$;

-- Closes a cage (Undo: reopens it); a closed cage takes no more assets.
CREATE FUNCTION dbo.usp_ProcessStockLocation_CloseStockCage(locationid integer DEFAULT NULL, stockcagestocklocationname text DEFAULT NULL,
        undo boolean DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE v_cage integer := dbo.stocklocation_stockcageid($2, $1);
BEGIN
    IF v_cage IS NULL THEN
        RAISE EXCEPTION '*Stock Cage ''%'' does not exist', $2;
    END IF;
    UPDATE dbo.stocklocation s SET isclosed = NOT coalesce($3, false), isnotclosed = coalesce($3, false),
        closedtext = CASE WHEN coalesce($3, false) THEN NULL ELSE to_char(localtimestamp, 'DD/MM/YYYY HH24:MI') END,
        iscomplete = CASE WHEN coalesce($3, false) THEN false ELSE s.iscomplete END
    WHERE s.stocklocationid = v_cage;
    PERFORM dbo.stocklocation_calctotals(v_cage);
END $$;

-- Adds HandlingUnitCount handling units, from now the last added (islastadded); the first one's ID comes back.
CREATE FUNCTION dbo.usp_ProcessStockLocation_BatchAddHandlingUnit(consignmentclientid integer DEFAULT NULL,
        handlingunitcount integer DEFAULT NULL, isinternal boolean DEFAULT NULL, locationid integer DEFAULT NULL,
        parentstocklocationid integer DEFAULT NULL, INOUT handlingunitstocklocationid integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
DECLARE v_id integer;
BEGIN
    handlingunitstocklocationid := NULL;
    IF coalesce($2, 0) < 1 THEN
        RAISE EXCEPTION '*Please enter the number of Handling Units to add';
    END IF;
    UPDATE dbo.stocklocation s SET islastadded = false WHERE s.islastadded;
    FOR i IN 1 .. $2 LOOP
        INSERT INTO dbo.stocklocation AS s (stocklocationtypeid, ishandlingunit, consignmentclientid, isinternal, isnotinternal,
                locationid, parentstocklocationid, isactive, isnotactive, stocklocationstatusid, addeddatetime, ismoveable, islastadded)
        VALUES (7, true, $1, coalesce($3, false), NOT coalesce($3, false), $4, $5, true, false, 4, localtimestamp, true, true)
        RETURNING s.stocklocationid INTO v_id;
        UPDATE dbo.stocklocation s SET stocklocationno = s.stocklocationid, handlingunitstocklocationid = s.stocklocationid,
            addedtext = dbo.SavedByText()
        WHERE s.stocklocationid = v_id;
        usp_ProcessStockLocation_BatchAddHandlingUnit.handlingunitstocklocationid := coalesce(usp_ProcessStockLocation_BatchAddHandlingUnit.handlingunitstocklocationid, v_id);
    END LOOP;
END $$;

-- Moves a stock item (cage, handling unit, delivery or dispatch pallet) into the place or handling unit
-- given (by ID, else only to LocationID), records the movement (with its transfer list and the stocktake it was counted on), and takes what
-- stands in it along.
CREATE FUNCTION dbo.stocklocation_move(parentid integer, id integer, typeid integer, tolocationid integer DEFAULT NULL,
        picklistid integer DEFAULT NULL) RETURNS void LANGUAGE plpgsql AS $$
DECLARE v_item dbo.stocklocation; v_parent dbo.stocklocation; v_location integer; v_stocktake integer;
BEGIN
    SELECT * INTO v_item FROM dbo.stocklocation s WHERE s.stocklocationid = $2;
    IF v_item.stocklocationid IS NULL OR v_item.stocklocationtypeid <> coalesce($3, v_item.stocklocationtypeid) THEN
        RAISE EXCEPTION '*The stock item to move does not exist';
    END IF;
    SELECT * INTO v_parent FROM dbo.stocklocation s WHERE s.stocklocationid = $1;
    IF v_parent.stocklocationid = v_item.stocklocationid OR (v_item.stocklocationtypeid = 7 AND v_parent.stocklocationtypeid = 7) THEN
        RAISE EXCEPTION '*''%'' cannot be moved into ''%''', v_item.stocklocationname, v_parent.stocklocationname;
    END IF;
    v_location := coalesce(v_parent.locationid, $4, v_item.locationid);
    v_stocktake := (dbo.stocklocationmovement_stocktakeitem(v_item.stocklocationid, localtimestamp)).stocktakeid; -- scanned on an open stocktake (423)
    INSERT INTO dbo.stocklocationmovement (itemstocklocationid, movementtypeid, fromstocklocationstocklocationid, fromlocationid,
            tostocklocationstocklocationid, tolocationid, isstockcage, ishandlingunit, isdeliverypallet, isdispatchpallet,
            itemstocklocationtypeid, picklistid, haspicklistid, picklistref, addeddatetime, addeddate, addedbyuid,
            stocktakeid, hasstocktakeid, stocktakeref)
    VALUES (v_item.stocklocationid, 2, v_item.parentstocklocationid, v_item.locationid, v_parent.stocklocationid, v_location,
            v_item.stocklocationtypeid = 3, v_item.stocklocationtypeid = 7, v_item.stocklocationtypeid = 2,
            v_item.stocklocationtypeid = 8, v_item.stocklocationtypeid, $5, CASE WHEN $5 IS NOT NULL THEN 1 ELSE 0 END,
            (SELECT p.picklistref FROM dbo.picklist p WHERE p.picklistid = $5), localtimestamp, current_date, dbo.fn_CurrentDBUserID(),
            v_stocktake, CASE WHEN v_stocktake IS NOT NULL THEN 1 ELSE 0 END, (SELECT k.stocktakeref FROM dbo.stocktake k WHERE k.stocktakeid = v_stocktake));
    UPDATE dbo.stocklocation s SET parentstocklocationid = v_parent.stocklocationid, parentstocklocationname = v_parent.stocklocationname,
        locationid = v_location, handlingunitstocklocationid = CASE WHEN v_item.stocklocationtypeid = 7 THEN v_item.stocklocationid -- a unit is its own
            WHEN v_parent.stocklocationtypeid = 7 THEN v_parent.stocklocationid END,
        isparenthandlingunit = coalesce(v_parent.stocklocationtypeid = 7, false),
        stocklocationstocklocationid = CASE WHEN v_parent.stocklocationtypeid = 7 THEN v_parent.parentstocklocationid ELSE v_parent.stocklocationid END
    WHERE s.stocklocationid = v_item.stocklocationid;
    -- cages in a handling unit stand in the handling unit's place
    UPDATE dbo.stocklocation s SET stocklocationstocklocationid = v_parent.stocklocationid
    WHERE v_item.stocklocationtypeid = 7 AND s.parentstocklocationid = v_item.stocklocationid;
    -- what stands in the item (layers, cages of a handling unit, their assets) moves with it
    UPDATE dbo.stocklocation s SET locationid = v_location
    WHERE s.parentstocklocationid = v_item.stocklocationid OR s.parentstocklocationid IN
        (SELECT c.stocklocationid FROM dbo.stocklocation c WHERE c.parentstocklocationid = v_item.stocklocationid);
    UPDATE dbo.asset a SET locationid = v_location, parentstocklocationfullname = coalesce(v_parent.stocklocationname, a.parentstocklocationfullname),
        handlingunitstocklocationid = CASE WHEN v_item.stocklocationtypeid = 7 THEN v_item.stocklocationid
            WHEN v_parent.stocklocationtypeid = 7 THEN v_parent.stocklocationid END,
        isinhandlingunit = v_item.stocklocationtypeid = 7 OR coalesce(v_parent.stocklocationtypeid = 7, false)
    WHERE a.isinstock AND (a.stockcagestocklocationid = v_item.stocklocationid OR a.stockcagestocklocationid IN
        (SELECT c.stocklocationid FROM dbo.stocklocation c WHERE c.parentstocklocationid = v_item.stocklocationid));
    UPDATE dbo.salesorderline x SET locationid = a.locationid FROM dbo.asset a
    WHERE a.salesorderlineid = x.salesorderlineid AND a.locationid IS DISTINCT FROM x.locationid;
END $$;

-- The warehouse place or handling unit of that name, for Move Stock Item.
CREATE FUNCTION dbo.stocklocation_parentid(name text) RETURNS integer LANGUAGE plpgsql STABLE AS $$
DECLARE v_id integer;
BEGIN
    SELECT s.stocklocationid INTO v_id FROM dbo.stocklocation s
    WHERE upper(s.stocklocationname) = upper(btrim($1)) AND s.stocklocationtypeid IN (1, 5, 7);
    IF v_id IS NULL THEN
        RAISE EXCEPTION '*Stock Location/Handling Unit ''%'' does not exist', $1;
    END IF;
    RETURN v_id;
END $$;

CREATE FUNCTION dbo.usp_ProcessStockLocation_StockCageParentStockLocationID(parentstocklocationname text DEFAULT NULL, stocklocationid integer DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$ SELECT dbo.stocklocation_move(dbo.stocklocation_parentid($1), $2, 3) $$;
CREATE FUNCTION dbo.usp_ProcessStockLocation_HandlingUnitParentStockLocationID(parentstocklocationname text DEFAULT NULL, stocklocationid integer DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$ SELECT dbo.stocklocation_move(dbo.stocklocation_parentid($1), $2, 7) $$;
CREATE FUNCTION dbo.usp_ProcessStockLocation_DeliveryPalletParentStockLocationID(parentstocklocationname text DEFAULT NULL, stocklocationid integer DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$ SELECT dbo.stocklocation_move(dbo.stocklocation_parentid($1), $2, 2) $$;
CREATE FUNCTION dbo.usp_ProcessStockLocation_DispatchPalletParentStockLocationID(parentstocklocationname text DEFAULT NULL, stocklocationid integer DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$ SELECT dbo.stocklocation_move(dbo.stocklocation_parentid($1), $2, 8) $$;

-- Completes the check-in of a delivery pallet (Undo: reopens it): a completed pallet is no longer active.
CREATE FUNCTION dbo.usp_ProcessStockLocation_DeliveryPalletCheckIn(undo boolean DEFAULT NULL, deliverypalletstocklocationid integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    UPDATE dbo.stocklocation s SET isdeliverypalletcheckedin = NOT coalesce($1, false), isactive = coalesce($1, false),
        isnotactive = NOT coalesce($1, false), stocklocationstatusid = CASE WHEN coalesce($1, false) THEN 2 ELSE 3 END
    WHERE s.stocklocationid = $2 AND s.stocklocationtypeid = 2;
    IF NOT FOUND THEN
        RAISE EXCEPTION '*Delivery Pallet % does not exist', $2;
    END IF;
END $$;

-- The check-in modes of a consignment order, kept on the order and on its delivery pallets.
CREATE FUNCTION dbo.usp_ProcessSalesOrderMode_Update(isdisposalcheckinanddestroy boolean DEFAULT NULL,
        istriagecheckinandprocess boolean DEFAULT NULL, salesorderid integer DEFAULT NULL, isnotcheckinphotoreq boolean DEFAULT NULL,
        isgasregulatorcheckin boolean DEFAULT NULL, deliverypalletstocklocationid integer DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$
    UPDATE dbo.stocklocation s SET isdisposalcheckinanddestroy = coalesce($1, false), istriagecheckinandprocess = coalesce($2, false),
        isnotcheckinphotoreq = coalesce($4, false), isgasregulatorcheckin = coalesce($5, false)
    WHERE s.stocklocationtypeid = 2 AND (s.salesorderid = $3 OR s.stocklocationid = $6);
$$;

-- Lists whose names the generated forms could not give.
CREATE FUNCTION dbo.usp_GetStockLocation_StockCageSearch(stockcagestocklocationname text DEFAULT NULL)
RETURNS TABLE(isinternal boolean, stockcagestocklocationid integer)
LANGUAGE sql STABLE AS $$
    SELECT coalesce(s.isinternal, false), s.stocklocationid
    FROM dbo.stocklocation s WHERE s.stocklocationid = dbo.stocklocation_stockcageid($1)
$$;

CREATE TYPE dbo.usp_getstocklocation_simplelist_row AS (locationid integer, stocklocationid integer, salesorderid integer,
    isactive boolean, stocklocationname text, parentstocklocationname text, locationname text, stocklocationtypename text,
    parentparentstocklocationname text, stocklocationtypeid integer, isparenthandlingunit boolean, ishandlingunit boolean,
    isinternal boolean, ismoveable boolean);
CREATE FUNCTION dbo.usp_GetStockLocation_SimpleList(stocklocationid integer DEFAULT NULL, isactive boolean DEFAULT NULL,
        stocklocationname text DEFAULT NULL)
RETURNS SETOF dbo.usp_getstocklocation_simplelist_row LANGUAGE sql STABLE AS $$
    SELECT s.locationid, s.stocklocationid, s.salesorderid, coalesce(s.isactive, true), s.stocklocationname, p.stocklocationname,
           l.locationname, t.stocklocationtypename, pp.stocklocationname, s.stocklocationtypeid, coalesce(p.stocklocationtypeid = 7, false),
           s.stocklocationtypeid = 7, coalesce(s.isinternal, false), s.stocklocationtypeid IN (2, 3, 7, 8)
    FROM dbo.stocklocation s
    LEFT JOIN dbo.stocklocation p ON p.stocklocationid = s.parentstocklocationid
    LEFT JOIN dbo.stocklocation pp ON pp.stocklocationid = p.parentstocklocationid
    LEFT JOIN dbo.location l ON l.locationid = s.locationid
    LEFT JOIN dbo.stocklocationtype t ON t.stocklocationtypeid = s.stocklocationtypeid
    WHERE ($1 IS NULL OR s.stocklocationid = $1) AND (NOT coalesce($2, false) OR coalesce(s.isactive, true))
      AND ($3 IS NULL OR upper(s.stocklocationname) = upper(btrim($3)))
      AND s.stocklocationtypeid NOT IN (4, 9)
    ORDER BY s.stocklocationid
$$;

CREATE TYPE dbo.usp_getstocklocation_stocklayersimplelist_row AS (isactive boolean, stockcagestocklocationid integer,
    stocklocationid integer, stocklocationname text);
CREATE FUNCTION dbo.usp_GetStockLocation_StockLayerSimpleList(isactive boolean DEFAULT NULL, stockcagestocklocationid integer DEFAULT NULL)
RETURNS SETOF dbo.usp_getstocklocation_stocklayersimplelist_row LANGUAGE sql STABLE AS $$
    SELECT coalesce(s.isactive, true), s.parentstocklocationid, s.stocklocationid, s.stocklocationname
    FROM dbo.stocklocation s
    WHERE s.stocklocationtypeid = 4 AND ($2 IS NULL OR s.parentstocklocationid = $2) AND (NOT coalesce($1, false) OR coalesce(s.isactive, true))
    ORDER BY s.parentstocklocationid, s.stocklocationno
$$;

-- The layers of a cage, and the assets standing in a cage or layer, under their own names.
CREATE TYPE dbo."usp_getstocklocation_stocklayerlist_row" AS ("assetcount" integer, "isactive" boolean, "isstocklayercomplete" boolean, "stocklayercompletedtext" text, "stocklocationid" integer, "stocklocationname" text, "isnotstocklayercomplete" boolean, "stockcagestocklocationid" integer, "stocklocationstatusname" text, "trafficlightid" integer, "stockcagestocklocationname" text, "stocklayerstocklocationname" text, "stocklocationno" integer);
CREATE FUNCTION dbo."usp_getstocklocation_stocklayerlist"("isactive" boolean DEFAULT NULL, "stockcagestocklocationid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getstocklocation_stocklayerlist_row" LANGUAGE sql STABLE AS $$
    SELECT t."assetcount",
           t."isactive",
           t."isstocklayercomplete",
           t."stocklayercompletedtext",
           t."stocklocationid",
           t."stocklocationname",
           t."isnotstocklayercomplete",
           t."stockcagestocklocationid",
           (SELECT x."stocklocationstatusname" FROM dbo."stocklocationstatus" x WHERE x."stocklocationstatusid" = t."stocklocationstatusid"),
           t."trafficlightid",
           (SELECT c."stocklocationname" FROM dbo."stocklocation" c WHERE c."stocklocationid" = t."stockcagestocklocationid"),
           t."stocklocationname",
           t."stocklocationno"
    FROM dbo."stocklocation" t
    WHERE t."stocklocationtypeid" = 4 AND (NOT coalesce($1, false) OR t."isactive")
      AND ($2 IS NULL OR t."stockcagestocklocationid" = $2)
    ORDER BY t."stocklocationno"
$$;

CREATE TYPE dbo."usp_getasset_stockcagelist_row" AS ("assetmatchtypename" text, "assetmodelname" text, "assetserialno" text, "assetstatusname" text, "assettypename" text, "criticalfailserviceitemshortnotes" text, "manufacturername" text, "salesorderno" integer, "servicecontractname" text, "stocklayerstocklocationid" integer, "stocklayerstocklocationname" text, "assetid" integer, "stockcagestocklocationid" integer, "consignmentclientname" text, "trafficlightid" integer, "dispatchorderno" integer, "modelgroupname" text, "criticalfailurecategoryname" text, "compositeownerclientname" text);
CREATE FUNCTION dbo."usp_getasset_stockcagelist"("stocklayerstocklocationid" integer DEFAULT NULL, "stockcagestocklocationid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getasset_stockcagelist_row" LANGUAGE sql STABLE AS $$
    SELECT t."assetmatchtypename",
           (SELECT x."assetmodelname" FROM dbo."assetmodel" x WHERE x."assetmodelid" = t."assetmodelid"),
           t."assetserialno",
           (SELECT x."assetstatusname" FROM dbo."assetstatus" x WHERE x."assetstatusid" = t."assetstatusid"),
           (SELECT x."assettypename" FROM dbo."assettype" x WHERE x."assettypeid" = t."assettypeid"),
           t."criticalfailserviceitemshortnotes",
           (SELECT x."manufacturername" FROM dbo."manufacturer" x WHERE x."manufacturerid" = t."manufacturerid"),
           t."salesorderno",
           (SELECT x."servicecontractname" FROM dbo."servicecontract" x WHERE x."servicecontractid" = t."servicecontractid"),
           t."stocklayerstocklocationid",
           (SELECT x."stocklocationname" FROM dbo."stocklocation" x WHERE x."stocklocationid" = t."stocklayerstocklocationid"),
           t."assetid",
           t."stockcagestocklocationid",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."consignmentclientid"),
           t."trafficlightid",
           (SELECT coalesce(x.dispatchorderno, x.dispatchorderid) FROM dbo.salesorderline l JOIN dbo.dispatchorder x ON x.dispatchorderid = l.dispatchorderid
            WHERE l.salesorderlineid = t.salesorderlineid), -- the dispatch order its line is on
           (SELECT x."modelgroupname" FROM dbo."modelgroup" x WHERE x."modelgroupid" = t."modelgroupid"),
           (SELECT x."failurecategoryname" FROM dbo."failurecategory" x WHERE x."failurecategoryid" = t."criticalfailurecategoryid"),
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."compositeownerclientid")
    FROM dbo."asset" t
    WHERE t."isinstock" AND ($1 IS NULL OR t."stocklayerstocklocationid" = $1) AND ($2 IS NULL OR t."stockcagestocklocationid" = $2)
    ORDER BY t."assetid"
$$;

-- Lists of cages, handling units and delivery pallets, under their own names and types.
-- (was generated) Silos/StockLocation_DeliveryPalletList
CREATE TYPE dbo."usp_getstocklocation_deliverypalletlist_row" AS ("parentstocklocationname" text, "salesorderid" integer, "salesorderlinecount" integer, "stocklocationid" integer, "stocklocationname" text, "stocklocationstatusname" text, "trafficlightid" integer, "isactive" boolean, "isnotactive" boolean, "locationid" integer, "locationname" text, "parentstocklocationid" integer, "stocklocationstatusid" integer);
CREATE FUNCTION dbo."usp_getstocklocation_deliverypalletlist"("salesorderid" integer DEFAULT NULL, "locationid" integer DEFAULT NULL, "parentstocklocationid" integer DEFAULT NULL, "stocklocationstatusid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getstocklocation_deliverypalletlist_row" LANGUAGE sql STABLE AS $$
    SELECT (SELECT p."stocklocationname" FROM dbo."stocklocation" p WHERE p."stocklocationid" = t."parentstocklocationid"), -- where it stands
           t."salesorderid",
           (SELECT count(*)::int FROM dbo.salesorderline l WHERE l.deliverypalletstocklocationid = t.stocklocationid), -- the lines checked in from it
           t."stocklocationid",
           t."stocklocationname",
           (SELECT x."stocklocationstatusname" FROM dbo."stocklocationstatus" x WHERE x."stocklocationstatusid" = t."stocklocationstatusid"),
           t."trafficlightid",
           t."isactive",
           t."isnotactive",
           t."locationid",
           (SELECT x."locationname" FROM dbo."location" x WHERE x."locationid" = t."locationid"),
           t."parentstocklocationid",
           t."stocklocationstatusid"
    FROM dbo."stocklocation" t
    WHERE t."stocklocationtypeid" = 2
      AND ($1 IS NULL OR t."salesorderid" = $1)
      AND ($2 IS NULL OR t."locationid" = $2)
      AND ($3 IS NULL OR t."parentstocklocationid" = $3)
      AND ($4 IS NULL OR t."stocklocationstatusid" = $4)
    ORDER BY t."stocklocationid"
$$;

-- (was generated) Silos/StockLocation_HandlingUnit
CREATE TYPE dbo."usp_getstocklocation_handlingunit_row" AS ("handlingunitstocklocationid" integer, "isactive" boolean, "locationid" integer, "locationname" text, "parentstocklocationid" integer, "parentstocklocationname" text, "stocklocationid" integer, "stocklocationname" text, "consignmentclientid" integer, "consignmentclientname" text, "isinternal" boolean, "stockcagecount" integer, "stockcagemovementcount" integer, "handlingunitmovementcount" integer, "assetcount" integer);
CREATE FUNCTION dbo."usp_getstocklocation_handlingunit"("stocklocationid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getstocklocation_handlingunit_row" LANGUAGE sql STABLE AS $$
    SELECT t."handlingunitstocklocationid",
           t."isactive",
           t."locationid",
           (SELECT x."locationname" FROM dbo."location" x WHERE x."locationid" = t."locationid"),
           t."parentstocklocationid",
           (SELECT p."stocklocationname" FROM dbo."stocklocation" p WHERE p."stocklocationid" = t."parentstocklocationid"), -- where it stands (Batch Add stores no name)
           t."stocklocationid",
           t."stocklocationname",
           t."consignmentclientid",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."consignmentclientid"),
           t."isinternal",
           (SELECT count(*)::int FROM dbo.stocklocation c WHERE c.parentstocklocationid = t.stocklocationid AND c.stocklocationtypeid = 3),
           -- its movement tabs' counts: the cages moved into or out of it, and its own moves
           (SELECT count(*)::int FROM dbo."stocklocationmovement" m JOIN dbo."stocklocation" c ON c."stocklocationid" = m."itemstocklocationid"
            WHERE c."stocklocationtypeid" = 3 AND t."stocklocationid" IN (m."fromstocklocationstocklocationid", m."tostocklocationstocklocationid")),
           (SELECT count(*)::int FROM dbo."stocklocationmovement" m WHERE m."itemstocklocationid" = t."stocklocationid"),
           (SELECT coalesce(sum(c.assetcount), 0)::int FROM dbo.stocklocation c WHERE c.parentstocklocationid = t.stocklocationid AND c.stocklocationtypeid = 3)
    FROM dbo."stocklocation" t
    WHERE t."stocklocationtypeid" = 7
      AND ($1 IS NULL OR t."stocklocationid" = $1)
    ORDER BY t."stocklocationid"
$$;

-- (was generated) Silos/StockLocation_HandlingUnitList
CREATE TYPE dbo."usp_getstocklocation_handlingunitlist_row" AS ("addedtext" text, "isactive" boolean, "locationid" integer, "locationname" text, "parentstocklocationid" integer, "parentstocklocationname" text, "stocklocationid" integer, "stocklocationname" text, "consignmentclientid" integer, "consignmentclientname" text, "isinternal" boolean, "stockcagecount" integer, "assetcount" integer, "islastadded" boolean);
CREATE FUNCTION dbo."usp_getstocklocation_handlingunitlist"("isactive" boolean DEFAULT NULL, "locationid" integer DEFAULT NULL, "parentstocklocationid" integer DEFAULT NULL, "stocklocationname" text DEFAULT NULL, "consignmentclientid" integer DEFAULT NULL, "isinternal" boolean DEFAULT NULL, "islastadded" boolean DEFAULT NULL)
RETURNS SETOF dbo."usp_getstocklocation_handlingunitlist_row" LANGUAGE sql STABLE AS $$
    SELECT t."addedtext",
           t."isactive",
           t."locationid",
           (SELECT x."locationname" FROM dbo."location" x WHERE x."locationid" = t."locationid"),
           t."parentstocklocationid",
           dbo.stocklocation_fullname(t."parentstocklocationid"),
           t."stocklocationid",
           t."stocklocationname",
           t."consignmentclientid",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."consignmentclientid"),
           t."isinternal",
           (SELECT count(*)::int FROM dbo.stocklocation c WHERE c.parentstocklocationid = t.stocklocationid AND c.stocklocationtypeid = 3),
           (SELECT coalesce(sum(c.assetcount), 0)::int FROM dbo.stocklocation c WHERE c.parentstocklocationid = t.stocklocationid AND c.stocklocationtypeid = 3),
           t."islastadded"
    FROM dbo."stocklocation" t
    WHERE t."stocklocationtypeid" = 7 AND ($4 IS NULL OR upper(t."stocklocationname") = upper(btrim($4)))
      AND (NOT coalesce($1, false) OR t."isactive")
      AND ($2 IS NULL OR t."locationid" = $2)
      AND ($3 IS NULL OR t."parentstocklocationid" = $3)
      AND ($5 IS NULL OR t."consignmentclientid" = $5)
      AND (NOT coalesce($6, false) OR t."isinternal")
      AND (NOT coalesce($7, false) OR t."islastadded")
    ORDER BY t."stocklocationid"
$$;

-- (was generated) Silos/StockLocation_StockCage
CREATE TYPE dbo."usp_getstocklocation_stockcage_row" AS ("layercount" integer, "locationid" integer, "locationname" text, "stockcageassettypename" text, "stockcageservicecontractid" integer, "stockcageservicecontractname" text, "stocklocationid" integer, "assetcount" integer, "stockcageassetmodelname" text, "stockcageassetstatusname" text, "stocklocationname" text, "isactive" boolean, "stockcagestocklocationid" integer, "stockcageassetstatustrafficlightid" integer, "isstockcageforeignasset" boolean, "assetmovementcount" integer, "stockcagemovementcount" integer, "stockcagefailurecategoryname" text, "stockcagemodelgroupname" text, "consignmentclientid" integer, "consignmentclientname" text, "isinternal" boolean, "handlingunitstocklocationname" text, "stocklocationstocklocationname" text, "stockcageassetmodelid" integer, "stockcageassetstatusid" integer, "stockcagefailurecategoryid" integer, "stockcagemodelgroupid" integer, "isallcriticalfailwithwarranty" boolean, "stocklocationstatusname" text, "trafficlightid" integer, "isclosed" boolean, "isempty" boolean, "iscomplete" boolean, "ischeckedinservicecontractreq" boolean, "isnotclosed" boolean, "assettypeid" integer, "dispatchorderid" integer, "closedtext" text, "completedtext" text, "addedtext" text, "isstockcagerepatriation" boolean, "stockcageownerclientid" integer, "stockcageownerclientname" text, "stockcagereturnreasonid" integer, "stockcagereturnreasonname" text, "isgasregulator" boolean);
CREATE FUNCTION dbo."usp_getstocklocation_stockcage"("stocklocationid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getstocklocation_stockcage_row" LANGUAGE sql STABLE AS $$
    SELECT t."layercount",
           t."locationid",
           (SELECT x."locationname" FROM dbo."location" x WHERE x."locationid" = t."locationid"),
           (SELECT x."assettypename" FROM dbo."assettype" x WHERE x."assettypeid" = t."assettypeid"),
           t."stockcageservicecontractid",
           (SELECT x."servicecontractname" FROM dbo."servicecontract" x WHERE x."servicecontractid" = t."stockcageservicecontractid"),
           t."stocklocationid",
           t."assetcount",
           (SELECT x."assetmodelname" FROM dbo."assetmodel" x WHERE x."assetmodelid" = t."stockcageassetmodelid"),
           (SELECT x."assetstatusname" FROM dbo."assetstatus" x WHERE x."assetstatusid" = t."stockcageassetstatusid"),
           t."stocklocationname",
           t."isactive",
           t."stockcagestocklocationid",
           t."stockcageassetstatustrafficlightid",
           t."isstockcageforeignasset",
           -- its movement tabs' counts: the asset movements into or out of it (423's Movement_StockCageAssetList), and its own moves
           (SELECT count(*)::int FROM (SELECT m."stockcagestocklocationid" AS cageid, lag(m."stockcagestocklocationid")
                OVER (PARTITION BY m."assetid" ORDER BY m."movementid") AS fromcageid FROM dbo."movement" m) m
            WHERE t."stocklocationid" IN (m.cageid, m.fromcageid)),
           (SELECT count(*)::int FROM dbo."stocklocationmovement" m WHERE m."itemstocklocationid" = t."stocklocationid"),
           (SELECT x."failurecategoryname" FROM dbo."failurecategory" x WHERE x."failurecategoryid" = t."stockcagefailurecategoryid"),
           (SELECT x."modelgroupname" FROM dbo."modelgroup" x WHERE x."modelgroupid" = t."stockcagemodelgroupid"),
           t."consignmentclientid",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."consignmentclientid"),
           t."isinternal",
           dbo.stocklocation_fullname(t."handlingunitstocklocationid"),
           dbo.stocklocation_fullname(t."stocklocationstocklocationid"),
           t."stockcageassetmodelid",
           t."stockcageassetstatusid",
           t."stockcagefailurecategoryid",
           t."stockcagemodelgroupid",
           coalesce((SELECT x."isallcriticalfailwithwarranty" FROM dbo."assetstatus" x WHERE x."assetstatusid" = t."stockcageassetstatusid"), false), -- its status's
           (SELECT x."stocklocationstatusname" FROM dbo."stocklocationstatus" x WHERE x."stocklocationstatusid" = t."stocklocationstatusid"),
           t."trafficlightid",
           t."isclosed",
           t."isempty",
           t."iscomplete",
           coalesce((SELECT x."ischeckedinservicecontractreq" FROM dbo."assetstatus" x WHERE x."assetstatusid" = t."stockcageassetstatusid"), false),
           t."isnotclosed",
           t."assettypeid",
           t."dispatchorderid",
           t."closedtext",
           t."completedtext",
           t."addedtext",
           t."isstockcagerepatriation",
           t."stockcageownerclientid",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."stockcageownerclientid"),
           t."stockcagereturnreasonid",
           (SELECT x."returnreasonname" FROM dbo."returnreason" x WHERE x."returnreasonid" = t."stockcagereturnreasonid"),
           coalesce((SELECT x."isgasregulator" OR x."assettypename" = 'Gas Regulator' FROM dbo."assettype" x WHERE x."assettypeid" = t."assettypeid"), false) -- its asset type is (427)
    FROM dbo."stocklocation" t
    WHERE t."stocklocationtypeid" = 3
      AND ($1 IS NULL OR t."stocklocationid" = $1)
    ORDER BY t."stocklocationid"
$$;

-- (was generated) Silos/StockLocation_StockCageByHandlingUnitList
CREATE TYPE dbo."usp_getstocklocation_stockcagebyhandlingunitlist_row" AS ("addedtext" text, "assetcount" integer, "consignmentclientname" text, "isactive" boolean, "isinternal" boolean, "isstockcageforeignasset" boolean, "layercount" integer, "stockcageassetmodelname" text, "stockcageassetstatusname" text, "stockcageassettypename" text, "stockcagefailurecategoryname" text, "stockcagemodelgroupname" text, "stockcageservicecontractname" text, "stocklocationid" integer, "stocklocationname" text, "handlingunitstocklocationid" integer, "trafficlightid" integer, "stocklocationstatusname" text);
CREATE FUNCTION dbo."usp_getstocklocation_stockcagebyhandlingunitlist"("handlingunitstocklocationid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getstocklocation_stockcagebyhandlingunitlist_row" LANGUAGE sql STABLE AS $$
    SELECT t."addedtext",
           t."assetcount",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."consignmentclientid"),
           t."isactive",
           t."isinternal",
           t."isstockcageforeignasset",
           t."layercount",
           (SELECT x."assetmodelname" FROM dbo."assetmodel" x WHERE x."assetmodelid" = t."stockcageassetmodelid"),
           (SELECT x."assetstatusname" FROM dbo."assetstatus" x WHERE x."assetstatusid" = t."stockcageassetstatusid"),
           (SELECT x."assettypename" FROM dbo."assettype" x WHERE x."assettypeid" = t."assettypeid"),
           (SELECT x."failurecategoryname" FROM dbo."failurecategory" x WHERE x."failurecategoryid" = t."stockcagefailurecategoryid"),
           (SELECT x."modelgroupname" FROM dbo."modelgroup" x WHERE x."modelgroupid" = t."stockcagemodelgroupid"),
           (SELECT x."servicecontractname" FROM dbo."servicecontract" x WHERE x."servicecontractid" = t."stockcageservicecontractid"),
           t."stocklocationid",
           t."stocklocationname",
           t."handlingunitstocklocationid",
           t."trafficlightid",
           (SELECT x."stocklocationstatusname" FROM dbo."stocklocationstatus" x WHERE x."stocklocationstatusid" = t."stocklocationstatusid")
    FROM dbo."stocklocation" t
    WHERE t."stocklocationtypeid" = 3
      AND ($1 IS NULL OR t."handlingunitstocklocationid" = $1)
    ORDER BY t."stocklocationid"
$$;

-- (was generated) Silos/StockLocation_StockCageList
CREATE TYPE dbo."usp_getstocklocation_stockcagelist_row" AS ("isactive" boolean, "locationid" integer, "stocklocationid" integer, "stocklocationname" text, "assetcount" integer, "layercount" integer, "stockcageassetmodelid" integer, "stockcageassetmodelname" text, "stockcageassetstatusid" integer, "stockcageassetstatusname" text, "stockcageassettypename" text, "stockcageservicecontractid" integer, "stockcageservicecontractname" text, "locationname" text, "addedtext" text, "stockcagefailurecategoryid" integer, "stockcagefailurecategoryname" text, "stockcagemodelgroupid" integer, "stockcagemodelgroupname" text, "consignmentclientid" integer, "consignmentclientname" text, "handlingunitstocklocationname" text, "stocklocationstocklocationname" text, "stocklocationstocklocationid" integer, "stocklocationstatusname" text, "trafficlightid" integer, "filterstocklocationstatusid" integer, "assettypeid" integer, "dayssincelastassetauditstocktake" text, "dayssincelastnonassetauditstocktake" text, "lastassetauditstocktakedate" date, "lastnonassetauditstocktakedate" date, "stockcageownerclientid" integer, "stockcageownerclientname" text, "stockcagereturnreasonid" integer, "stockcagereturnreasonname" text, "workflowtypename" text, "isinternal" boolean, "isstockcageforeignasset" boolean, "isstockcagerepatriation" boolean);
CREATE FUNCTION dbo."usp_getstocklocation_stockcagelist"("isactive" boolean DEFAULT NULL, "locationid" integer DEFAULT NULL, "stocklocationname" text DEFAULT NULL, "stockcageassetmodelid" integer DEFAULT NULL, "stockcageassetstatusid" integer DEFAULT NULL, "stockcageservicecontractid" integer DEFAULT NULL, "addeddate" date DEFAULT NULL, "stockcagefailurecategoryid" integer DEFAULT NULL, "stockcagemodelgroupid" integer DEFAULT NULL, "consignmentclientid" integer DEFAULT NULL, "handlingunitstocklocationname" text DEFAULT NULL, "stocklocationstocklocationid" integer DEFAULT NULL, "filterstocklocationstatusid" integer DEFAULT NULL, "assettypeid" integer DEFAULT NULL, "lastassetauditstocktakedatefrom" date DEFAULT NULL, "lastassetauditstocktakedateto" date DEFAULT NULL, "lastnonassetauditstocktakedatefrom" date DEFAULT NULL, "lastnonassetauditstocktakedateto" date DEFAULT NULL, "stockcageownerclientid" integer DEFAULT NULL, "stockcagereturnreasonid" integer DEFAULT NULL, "isinternal" boolean DEFAULT NULL, "isstockcageforeignasset" boolean DEFAULT NULL, "isstockcagerepatriation" boolean DEFAULT NULL)
RETURNS SETOF dbo."usp_getstocklocation_stockcagelist_row" LANGUAGE sql STABLE AS $$
    SELECT t."isactive",
           t."locationid",
           t."stocklocationid",
           t."stocklocationname",
           t."assetcount",
           t."layercount",
           t."stockcageassetmodelid",
           (SELECT x."assetmodelname" FROM dbo."assetmodel" x WHERE x."assetmodelid" = t."stockcageassetmodelid"),
           t."stockcageassetstatusid",
           (SELECT x."assetstatusname" FROM dbo."assetstatus" x WHERE x."assetstatusid" = t."stockcageassetstatusid"),
           (SELECT x."assettypename" FROM dbo."assettype" x WHERE x."assettypeid" = t."assettypeid"),
           t."stockcageservicecontractid",
           (SELECT x."servicecontractname" FROM dbo."servicecontract" x WHERE x."servicecontractid" = t."stockcageservicecontractid"),
           (SELECT x."locationname" FROM dbo."location" x WHERE x."locationid" = t."locationid"),
           t."addedtext",
           t."stockcagefailurecategoryid",
           (SELECT x."failurecategoryname" FROM dbo."failurecategory" x WHERE x."failurecategoryid" = t."stockcagefailurecategoryid"),
           t."stockcagemodelgroupid",
           (SELECT x."modelgroupname" FROM dbo."modelgroup" x WHERE x."modelgroupid" = t."stockcagemodelgroupid"),
           t."consignmentclientid",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."consignmentclientid"),
           dbo.stocklocation_fullname(t."handlingunitstocklocationid"),
           dbo.stocklocation_fullname(t."stocklocationstocklocationid"),
           t."stocklocationstocklocationid",
           (SELECT x."stocklocationstatusname" FROM dbo."stocklocationstatus" x WHERE x."stocklocationstatusid" = t."stocklocationstatusid"),
           t."trafficlightid",
           t."filterstocklocationstatusid",
           t."assettypeid",
           (current_date - d.lastasset)::text, -- days since its last complete stocktake with an asset audit, and without
           (current_date - d.lastnonasset)::text,
           d.lastasset,
           d.lastnonasset,
           t."stockcageownerclientid",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."stockcageownerclientid"),
           t."stockcagereturnreasonid",
           (SELECT x."returnreasonname" FROM dbo."returnreason" x WHERE x."returnreasonid" = t."stockcagereturnreasonid"),
           (SELECT w."workflowtypename" FROM dbo."modelgroup" g JOIN dbo."workflowtype" w ON w."workflowtypeid" = g."workflowtypeid"
            WHERE g."modelgroupid" = t."stockcagemodelgroupid"), -- its model group's
           t."isinternal",
           t."isstockcageforeignasset",
           t."isstockcagerepatriation"
    FROM dbo."stocklocation" t
    CROSS JOIN LATERAL (SELECT max(k."stocktakedate") FILTER (WHERE k."isassetaudit") AS lastasset,
                               coalesce(max(k."stocktakedate") FILTER (WHERE NOT k."isassetaudit"), t."lastnonassetauditstocktakedate") AS lastnonasset
                        FROM dbo."stocktakestocklocation" l JOIN dbo."stocktake" k ON k."stocktakeid" = l."stocktakeid"
                        WHERE l."stocklocationid" = t."stocklocationid" AND k."iscomplete") d
    WHERE t."stocklocationtypeid" = 3 AND ($3 IS NULL OR upper(t."stocklocationname") = upper(btrim($3)))
      AND (NOT coalesce($1, false) OR t."isactive")
      AND ($2 IS NULL OR t."locationid" = $2)
      AND ($4 IS NULL OR t."stockcageassetmodelid" = $4)
      AND ($5 IS NULL OR t."stockcageassetstatusid" = $5)
      AND ($6 IS NULL OR t."stockcageservicecontractid" = $6)
      AND ($8 IS NULL OR t."stockcagefailurecategoryid" = $8)
      AND ($9 IS NULL OR t."stockcagemodelgroupid" = $9)
      AND ($10 IS NULL OR t."consignmentclientid" = $10)
      AND (nullif(btrim($11), '') IS NULL OR upper(dbo.stocklocation_fullname(t."handlingunitstocklocationid")) = upper(btrim($11)))
      AND ($12 IS NULL OR t."stocklocationstocklocationid" = $12)
      AND ($13 IS NULL OR t."stocklocationstatusid" = $13)
      AND ($14 IS NULL OR t."assettypeid" = $14)
      AND ($7 IS NULL OR t."addeddatetime"::date = $7)
      AND ($15 IS NULL OR d.lastasset >= $15) AND ($16 IS NULL OR d.lastasset <= $16)
      AND ($17 IS NULL OR d.lastnonasset >= $17) AND ($18 IS NULL OR d.lastnonasset <= $18)
      AND ($19 IS NULL OR t."stockcageownerclientid" = $19)
      AND ($20 IS NULL OR t."stockcagereturnreasonid" = $20)
      AND (NOT coalesce($21, false) OR t."isinternal")
      AND (NOT coalesce($22, false) OR t."isstockcageforeignasset")
      AND (NOT coalesce($23, false) OR t."isstockcagerepatriation")
    ORDER BY t."stocklocationid"
$$;

-- (was generated) Silos/StockLocation_StockCageSimpleList
CREATE TYPE dbo."usp_getstocklocation_stockcagesimplelist_row" AS ("handlingunitstocklocationid" integer, "stocklocationid" integer, "stocklocationname" text);
-- Each cage with the handling unit it stands in and each one it was moved into or out of (Handling Unit Details' cage filter).
CREATE FUNCTION dbo."usp_getstocklocation_stockcagesimplelist"("handlingunitstocklocationid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getstocklocation_stockcagesimplelist_row" LANGUAGE sql STABLE AS $$
    SELECT DISTINCT h.id, t."stocklocationid", t."stocklocationname"
    FROM dbo."stocklocation" t
    CROSS JOIN LATERAL (SELECT t."handlingunitstocklocationid" AS id
                        UNION SELECT u."stocklocationid" FROM dbo."stocklocationmovement" m JOIN dbo."stocklocation" u
                            ON u."stocklocationid" IN (m."fromstocklocationstocklocationid", m."tostocklocationstocklocationid") AND u."stocklocationtypeid" = 7
                        WHERE m."itemstocklocationid" = t."stocklocationid") h
    WHERE t."stocklocationtypeid" = 3 AND ($1 IS NULL OR h.id = $1)
    ORDER BY t."stocklocationid", h.id
$$;

-- A stock item scanned in a place of a stock location stocktake, found in the handling unit named (a unit in none): Expected
-- where it stands (in the place, or in its own unit standing there), Expected In Different HU where it stands there but was
-- found in another unit or none, Expected In Unexpected HU in its own unit standing elsewhere, else Unexpected. The save
-- (usp_SaveStocktakeItem, 243) and Add Stock Item's lookup below give it.
CREATE FUNCTION dbo.stocktakeitem_statusid(stocklocationid integer, stocktakestocklocationid integer, parenthandlingunitname text)
RETURNS integer LANGUAGE sql STABLE AS $$
    SELECT CASE WHEN s.parentstocklocationid = f.id THEN CASE WHEN f.id = l.stocklocationid OR h.parentstocklocationid = l.stocklocationid THEN 1 ELSE 9 END
                WHEN s.parentstocklocationid = l.stocklocationid OR p.parentstocklocationid = l.stocklocationid THEN 7 ELSE 2 END
    FROM dbo.stocklocation s
    JOIN dbo.stocktakestocklocation l ON l.stocktakestocklocationid = $2
    LEFT JOIN dbo.stocklocation p ON p.stocklocationid = s.parentstocklocationid AND p.stocklocationtypeid = 7
    LEFT JOIN dbo.stocklocation h ON h.stocklocationtypeid = 7 AND upper(h.stocklocationname) = upper(btrim($3))
    CROSS JOIN LATERAL (SELECT CASE WHEN s.stocklocationtypeid = 7 OR nullif(btrim($3), '') IS NULL THEN l.stocklocationid ELSE h.stocklocationid END AS id) f
    WHERE s.stocklocationid = $1
$$;

-- (was generated) Silos/StockLocation_StockTakeSearch
-- Add Stock Item's lookup: the stock item of that name with the status its save would give in the stocktake place, in the
-- handling unit given, or Duplicate when scanned there already.
CREATE TYPE dbo."usp_getstocklocation_stocktakesearch_row" AS ("parenthandlingunitstocklocationname" text, "stocklocationname" text, "stocktakeitemstatusid" integer, "stocktakeitemstatusname" text, "stocktakestocklocationid" integer, "ishandlingunit" boolean, "trafficlightid" integer);
CREATE FUNCTION dbo."usp_getstocklocation_stocktakesearch"("parenthandlingunitstocklocationname" text DEFAULT NULL, "stocklocationname" text DEFAULT NULL, "stocktakestocklocationid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getstocklocation_stocktakesearch_row" LANGUAGE sql STABLE AS $$
    SELECT $1,
           t."stocklocationname",
           v.id,
           (SELECT x."stocktakeitemstatusname" FROM dbo."stocktakeitemstatus" x WHERE x."stocktakeitemstatusid" = v.id),
           $3,
           t."ishandlingunit",
           (SELECT x."trafficlightid" FROM dbo."stocktakeitemstatus" x WHERE x."stocktakeitemstatusid" = v.id)
    FROM dbo."stocklocation" t
    CROSS JOIN LATERAL (SELECT coalesce((SELECT 5 FROM dbo.stocktakeitem i WHERE i.stocktakestocklocationid = $3 AND i.stocktakeitemstatusid NOT IN (6, 8, 12)
                                           AND upper(i.stocklocationname) = upper(t.stocklocationname) LIMIT 1),
                                        dbo.stocktakeitem_statusid(t.stocklocationid, $3, $1)) AS id) v
    WHERE ($2 IS NULL OR upper(t."stocklocationname") = upper(btrim($2))) AND t."stocklocationtypeid" IN (2, 3, 7, 8)
    ORDER BY t."stocklocationid"
$$;

-- Check-in's suggested cage: the newest open cage made for assets of exactly these attributes (in that
-- warehouse), which GenerateStockCage makes when there is none.
CREATE TYPE dbo.usp_getstocklocation_suggestedstockcagecheckin_row AS (assetmatchtypeid integer, assetmodelid integer, assettypeid integer,
    consignmentclientid integer, hascheckinphoto boolean, layercount integer, locationid integer, parentstocklocationfullname text,
    salesorderid integer, servicecontractid integer, stockcagestocklocationid integer, stockcagestocklocationname text,
    compositeownerclientid integer, returnreasonid integer);
CREATE FUNCTION dbo.usp_GetStockLocation_SuggestedStockCageCheckIn(assetmatchtypeid integer DEFAULT NULL, assetmodelid integer DEFAULT NULL,
        assettypeid integer DEFAULT NULL, consignmentclientid integer DEFAULT NULL, hascheckinphoto boolean DEFAULT NULL,
        locationid integer DEFAULT NULL, salesorderid integer DEFAULT NULL, servicecontractid integer DEFAULT NULL,
        compositeownerclientid integer DEFAULT NULL, returnreasonid integer DEFAULT NULL)
RETURNS SETOF dbo.usp_getstocklocation_suggestedstockcagecheckin_row LANGUAGE sql STABLE AS $$
    SELECT t.assetmatchtypeid, t.assetmodelid, t.assettypeid, t.consignmentclientid, t.hascheckinphoto, t.layercount, t.locationid,
           dbo.stocklocation_fullname(t.parentstocklocationid), t.salesorderid, t.servicecontractid, t.stocklocationid, t.stocklocationname,
           t.ownerclientid, t.returnreasonid
    FROM dbo.stocklocation t
    WHERE t.stocklocationtypeid = 3 AND t.isactive AND NOT t.iscomplete AND NOT t.isclosed AND NOT t.isinternal
      AND t.assetmatchtypeid IS NOT DISTINCT FROM $1 AND t.assetmodelid IS NOT DISTINCT FROM $2 AND t.assettypeid IS NOT DISTINCT FROM $3
      AND t.consignmentclientid IS NOT DISTINCT FROM $4 AND t.hascheckinphoto = coalesce($5, false) AND ($6 IS NULL OR t.locationid = $6)
      AND t.salesorderid IS NOT DISTINCT FROM $7 AND t.servicecontractid IS NOT DISTINCT FROM $8
      AND t.ownerclientid IS NOT DISTINCT FROM $9 AND t.returnreasonid IS NOT DISTINCT FROM $10
    ORDER BY t.stocklocationid DESC LIMIT 1
$$;
