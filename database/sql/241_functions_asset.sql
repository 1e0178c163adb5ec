-- Assets: where a checked-in asset stands, its order's totals, its processing steps, its type and
-- storage, written by hand. Check-in (220) records the cage and layer names on the order line; the line's
-- CalcTotals puts the asset there (Asset/SalesOrderLine StockCage/StockLayerStockLocationID, a Movement row
-- when it moves) and recounts the cage. 210_functions_silos.sql leaves these procedures to this file.

CREATE FUNCTION dbo.usp_ProcessSalesOrderLine_CalcTotals(salesorderlineid integer DEFAULT NULL, isovernight boolean DEFAULT NULL,
        dispatchorderid integer DEFAULT NULL, assetid integer DEFAULT NULL, isupdated boolean DEFAULT NULL, salesorderid integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE l record; v_cage integer; v_layer integer; v_old integer; v_oldcage integer; v_instock boolean; v_orderno integer; v_arrival date; v_stocktake integer;
BEGIN
    FOR l IN SELECT x.* FROM dbo.salesorderline x
             WHERE (x.salesorderlineid = $1 OR x.assetid = $4 OR x.salesorderid = $6 OR x.dispatchorderid = $3
                    OR coalesce($1, $3, $4, $6) IS NULL) -- no line named (the overnight job): every line
               AND x.checkedindate IS NOT NULL LOOP
        v_cage := dbo.stocklocation_stockcageid(l.stockcagestocklocationname);
        SELECT s.stocklocationid INTO v_layer FROM dbo.stocklocation s
        WHERE s.parentstocklocationid = v_cage AND s.stocklocationtypeid = 4 AND s.stocklocationname = btrim(l.stocklayerstocklocationname);
        IF v_cage IS NOT NULL AND v_layer IS NULL THEN
            CONTINUE WHEN coalesce($1, $3, $4, $6) IS NULL; -- the overnight run passes over a line it cannot place
            RAISE EXCEPTION '*Stock Cage ''%'' has no layer ''%''', l.stockcagestocklocationname, l.stocklayerstocklocationname;
        END IF;
        SELECT a.stocklayerstocklocationid, a.stockcagestocklocationid INTO v_old, v_oldcage FROM dbo.asset a WHERE a.assetid = l.assetid;
        -- a destroyed or dispatched line stays out of stock
        v_instock := v_layer IS NOT NULL AND l.destroyeddate IS NULL AND l.dispatcheddate IS NULL AND NOT coalesce(l.isdestroyed, false);
        SELECT coalesce(o.salesorderno, o.salesorderid), coalesce(o.actualdeliverydatetime::date, o.scheduleddeliverydate) INTO v_orderno, v_arrival
        FROM dbo.salesorder o WHERE o.salesorderid = l.salesorderid; -- its order's no and arrival date
        IF v_layer IS DISTINCT FROM v_old AND v_layer IS NOT NULL THEN
            IF EXISTS (SELECT 1 FROM dbo.stocklocation s WHERE s.stocklocationid = v_cage AND (s.isclosed OR s.iscomplete))
               OR EXISTS (SELECT 1 FROM dbo.stocklocation s WHERE s.stocklocationid = v_layer AND s.isstocklayercomplete) THEN
                RAISE EXCEPTION '*''% - L%'' is complete and takes no more assets', l.stockcagestocklocationname, l.stocklayerstocklocationname;
            END IF;
            v_stocktake := (dbo.movement_stocktakeasset(l.assetid, localtimestamp)).stocktakeid; -- moved as scanned on a stocktake (423)
            INSERT INTO dbo.movement (assetid, salesorderlineid, salesorderid, movementtypeid, fromstocklocationfullname,
                    tostocklocationfullname, tostocklocationid, toparentstocklocationid, istostocklayer, stockcagestocklocationid,
                    assetserialno, assetmodelid, assettypeid, manufacturerid, consignmentclientid, servicecontractid, addeddatetime, salesorderno,
                    addedbyuid, addedbyuserinitals, addedtext, stocktakeid, hasstocktakeid, stocktakeref)
            VALUES (l.assetid, l.salesorderlineid, l.salesorderid, CASE WHEN v_old IS NULL THEN 1 ELSE 2 END,
                    coalesce(dbo.stocklocation_fullname(v_old), (SELECT d.stocklocationname FROM dbo.stocklocation d
                        WHERE d.stocklocationid = l.deliverypalletstocklocationid)),
                    dbo.stocklocation_fullname(v_layer), v_layer, v_cage, true, v_cage, l.assetserialno, l.assetmodelid, l.assettypeid,
                    l.manufacturerid, l.consignmentclientid, l.servicecontractid, localtimestamp, v_orderno,
                    dbo.fn_CurrentDBUserID(), dbo.fn_CurrentUserInitials(), dbo.SavedByText(), -- who moved it and when
                    v_stocktake, CASE WHEN v_stocktake IS NOT NULL THEN 1 ELSE 0 END, (SELECT k.stocktakeref FROM dbo.stocktake k WHERE k.stocktakeid = v_stocktake));
        END IF;
        UPDATE dbo.asset a SET stockcagestocklocationid = v_cage, stocklayerstocklocationid = v_layer,
            isinstock = v_instock, isstocklayer = v_layer IS NOT NULL, isallinstock = v_instock,
            ischeckinphotoreq = l.ischeckinphotoreq, instockstocklocationno = (SELECT s.stocklocationno FROM dbo.stocklocation s WHERE s.stocklocationid = v_layer),
            salesorderno = v_orderno, compositedeliverydate = v_arrival,
            ownerclientid = coalesce(l.ownerclientid, l.suggestedownerclientid, a.ownerclientid, l.consignmentclientid),
            instockstockcagestocklocationid = v_cage, instockstocklocationname = dbo.stocklocation_fullname(v_layer),
            instockstocklayerstocklocationfullname = dbo.stocklocation_fullname(v_layer),
            instockstocklayerstocklocationname = l.stocklayerstocklocationname,
            stocklayerstocklocationfullname = dbo.stocklocation_fullname(v_layer), stocklocationfullname = dbo.stocklocation_fullname(v_layer),
            locationid = coalesce((SELECT s.locationid FROM dbo.stocklocation s WHERE s.stocklocationid = v_cage), a.locationid),
            assetstatusid = coalesce(a.assetstatusid, 9), salesorderlineid = l.salesorderlineid, hascheckinphoto = l.filerefid IS NOT NULL,
            servicecontractid = l.servicecontractid, compositeownerclientid = coalesce(l.ownerclientid, l.suggestedownerclientid, a.compositeownerclientid, l.consignmentclientid),
            servicecontractfullname = (SELECT y.servicecontractfullname FROM dbo.servicecontract y WHERE y.servicecontractid = l.servicecontractid),
            assetmatchtypename = (SELECT y.assetmatchtypename FROM dbo.assetmatchtype y WHERE y.assetmatchtypeid = l.assetmatchtypeid)
        WHERE a.assetid = l.assetid;
        UPDATE dbo.salesorderline x SET stockcagestocklocationid = v_cage, stocklayerstocklocationid = v_layer,
            isinstock = v_instock, stocklayerstocklocationfullname = dbo.stocklocation_fullname(v_layer),
            instockstocklocationname = dbo.stocklocation_fullname(v_layer), hascheckinphoto = x.filerefid IS NOT NULL,
            stocklocationfullname = dbo.stocklocation_fullname(v_layer), isallinstock = v_layer IS NOT NULL,
            locationid = coalesce((SELECT s.locationid FROM dbo.stocklocation s WHERE s.stocklocationid = v_cage), x.locationid),
            assettypename = (SELECT y.assettypename FROM dbo.assettype y WHERE y.assettypeid = x.assettypeid),
            assetmodelname = (SELECT y.assetmodelname FROM dbo.assetmodel y WHERE y.assetmodelid = x.assetmodelid),
            manufacturername = (SELECT y.manufacturername FROM dbo.manufacturer y WHERE y.manufacturerid = x.manufacturerid),
            servicetypeid = (SELECT y.servicetypeid FROM dbo.servicecontract y WHERE y.servicecontractid = x.servicecontractid),
            servicecontractfullname = (SELECT y.servicecontractfullname FROM dbo.servicecontract y WHERE y.servicecontractid = x.servicecontractid),
            compositeownerclientid = coalesce(x.ownerclientid, x.suggestedownerclientid, x.compositeownerclientid, x.consignmentclientid),
            salesorderno = v_orderno, salesorderlinetext = v_orderno::text, compositedeliverydate = v_arrival,
            assetstatusid = (SELECT a.assetstatusid FROM dbo.asset a WHERE a.assetid = x.assetid)
        WHERE x.salesorderlineid = l.salesorderlineid;
        PERFORM dbo.usp_ProcessSalesOrderLine_AssetServiceItemCalcTotals(salesorderlineid => l.salesorderlineid); -- its processing steps
        IF v_cage IS NOT NULL THEN PERFORM dbo.stocklocation_calctotals(v_cage); END IF;
        IF v_oldcage IS DISTINCT FROM v_cage AND v_oldcage IS NOT NULL THEN PERFORM dbo.stocklocation_calctotals(v_oldcage); END IF;
    END LOOP;
END $$;

-- An order's totals from its lines and delivery pallets (and its lines' own totals first).
CREATE FUNCTION dbo.usp_ProcessSalesOrder_CalcTotals(salesorderid integer DEFAULT NULL, dispatchorderid integer DEFAULT NULL,
        prevstockcagestocklocationid integer DEFAULT NULL, salesorderloadid integer DEFAULT NULL, isupdated boolean DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    IF coalesce($1, $2) IS NOT NULL THEN
        PERFORM dbo.usp_ProcessSalesOrderLine_CalcTotals(salesorderid => $1, dispatchorderid => $2);
    END IF;
    IF $3 IS NOT NULL THEN PERFORM dbo.stocklocation_calctotals($3); END IF;
    UPDATE dbo.stocklocation s SET salesorderlinecount = (SELECT count(*)::int FROM dbo.salesorderline x
        WHERE x.deliverypalletstocklocationid = s.stocklocationid)
    WHERE s.stocklocationtypeid = 2 AND s.salesorderid = $1;
    UPDATE dbo.salesorder o SET
        salesorderlinecheckedincount = (SELECT count(*)::int FROM dbo.salesorderline x WHERE x.salesorderid = o.salesorderid AND x.checkedindate IS NOT NULL),
        salesorderlinenotcheckedincount = (SELECT count(*)::int FROM dbo.salesorderline x WHERE x.salesorderid = o.salesorderid AND x.checkedindate IS NULL),
        salesorderlinealloriginalassetcount = (SELECT count(*)::int FROM dbo.salesorderline x WHERE x.salesorderid = o.salesorderid),
        hassalesorderline = EXISTS (SELECT 1 FROM dbo.salesorderline x WHERE x.salesorderid = o.salesorderid),
        hasnomissingsalesorderline = NOT EXISTS (SELECT 1 FROM dbo.salesorderline x WHERE x.salesorderid = o.salesorderid AND x.checkedindate IS NULL),
        hasmissingasset = EXISTS (SELECT 1 FROM dbo.salesorderline x WHERE x.salesorderid = o.salesorderid AND x.checkedindate IS NULL),
        hasnoforeignassetsalesorderline = NOT EXISTS (SELECT 1 FROM dbo.salesorderline x WHERE x.salesorderid = o.salesorderid AND x.isforeignasset),
        deliverypalletcount = (SELECT count(*)::int FROM dbo.stocklocation s WHERE s.stocklocationtypeid = 2 AND s.salesorderid = o.salesorderid),
        hasalldeliverypalletcheckedin = NOT EXISTS (SELECT 1 FROM dbo.stocklocation s WHERE s.stocklocationtypeid = 2
            AND s.salesorderid = o.salesorderid AND NOT coalesce(s.isdeliverypalletcheckedin, false)),
        hasprocessedasset = EXISTS (SELECT 1 FROM dbo.assetserviceitem i JOIN dbo.salesorderline x ON x.salesorderlineid = i.salesorderlineid
            WHERE x.salesorderid = o.salesorderid AND i.processeddatetime IS NOT NULL)
    WHERE o.salesorderid = $1;
END $$;

-- Completes (Undo: reopens, back to Delivered) the check-in of a consignment order.
CREATE FUNCTION dbo.usp_ProcessSalesOrder_CheckIn(salesorderid integer DEFAULT NULL, undo boolean DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    IF NOT coalesce($2, false) AND NOT EXISTS (SELECT 1 FROM dbo.salesorderline x WHERE x.salesorderid = $1 AND x.checkedindate IS NOT NULL) THEN
        RAISE EXCEPTION '*No assets have been checked in on this Consignment Order';
    END IF;
    UPDATE dbo.salesorder o SET ischeckedin = NOT coalesce($2, false), isnotcheckedin = coalesce($2, false),
        salesorderstatusid = CASE WHEN coalesce($2, false) THEN 3 ELSE 4 END,
        checkedintext = CASE WHEN coalesce($2, false) THEN NULL ELSE to_char(localtimestamp, 'DD/MM/YYYY HH24:MI') END
    WHERE o.salesorderid = $1;
    IF NOT FOUND THEN
        RAISE EXCEPTION '*Consignment Order % does not exist', $1;
    END IF;
    -- the lines not checked in are marked Missing (status and match type); Undo gives them back as delivered, expected
    UPDATE dbo.salesorderline l SET assetstatusid = CASE WHEN coalesce($2, false) THEN 4 ELSE 5 END,
        assetmatchtypeid = CASE WHEN coalesce($2, false) THEN 1 ELSE 5 END,
        filterassetmatchtypeid = CASE WHEN coalesce($2, false) THEN 1 ELSE 5 END
    WHERE l.salesorderid = $1 AND l.checkedindate IS NULL AND (l.assetstatusid = 5) = coalesce($2, false);
END $$;

-- A check-in photo taken later: the line gets the photo and the cage and layer the asset now goes to.
CREATE FUNCTION dbo.usp_ProcessSalesOrderLine_CheckInPhoto(filerefid integer DEFAULT NULL, INOUT salesorderlineid integer DEFAULT NULL,
        stockcagestocklocationname text DEFAULT NULL, stocklayerstocklocationname text DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
    IF $1 IS NULL THEN
        RAISE EXCEPTION '*Please take the Check In Photo';
    END IF;
    UPDATE dbo.salesorderline x SET filerefid = $1, ischeckinphotoreq = false, checkinphotodate = current_date,
        stockcagestocklocationname = coalesce($3, x.stockcagestocklocationname), stocklayerstocklocationname = coalesce($4, x.stocklayerstocklocationname)
    WHERE x.salesorderlineid = $2;
    IF NOT FOUND THEN
        RAISE EXCEPTION '*The consignment order line % does not exist', $2;
    END IF;
    UPDATE dbo.asset a SET ischeckinphotoreq = false, assetstatusid = CASE WHEN a.assetstatusid = 24 THEN 9 ELSE a.assetstatusid END
    WHERE a.salesorderlineid = $2;
    PERFORM dbo.usp_ProcessSalesOrderLine_CalcTotals(salesorderlineid => $2);
END $$;

CREATE FUNCTION dbo.usp_ProcessAsset_UpdateAssetType(INOUT assetid integer DEFAULT NULL, newassettypeid integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
    IF $2 IS NULL THEN
        RAISE EXCEPTION '*Please select the new Asset Type';
    END IF;
    UPDATE dbo.asset a SET assettypeid = $2, assetmodelid = CASE WHEN a.assettypeid = $2 THEN a.assetmodelid END WHERE a.assetid = $1;
    IF NOT FOUND THEN
        RAISE EXCEPTION '*Asset % does not exist', $1;
    END IF;
    UPDATE dbo.salesorderline x SET assettypeid = $2, assetmodelid = a.assetmodelid FROM dbo.asset a -- the line's model follows the asset's
    WHERE a.assetid = $1 AND x.salesorderlineid = a.salesorderlineid;
    PERFORM dbo.usp_ProcessSalesOrderLine_CalcTotals(assetid => $1);
END $$;

-- Asset Details' Save: the asset's line takes what it shares with the asset (the screen then recounts the line).
CREATE FUNCTION dbo.usp_SaveAsset(INOUT assetid integer DEFAULT NULL, assetmodelid integer DEFAULT NULL, manufactureyear integer DEFAULT NULL,
        moduleserialno text DEFAULT NULL, manufacturerserialno text DEFAULT NULL, manufacturerid integer DEFAULT NULL,
        badgeclientid integer DEFAULT NULL, labelclientid integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
    IF coalesce($1, 0) = 0 THEN
        INSERT INTO dbo.asset AS a (assetmodelid, manufactureyear, moduleserialno, manufacturerserialno, manufacturerid, badgeclientid, labelclientid)
        VALUES ($2, $3, $4, $5, $6, $7, $8) RETURNING a.assetid INTO usp_SaveAsset.assetid;
    ELSE
        UPDATE dbo.asset a SET assetmodelid = $2, manufactureyear = $3, moduleserialno = $4, manufacturerserialno = $5,
            manufacturerid = $6, badgeclientid = $7, labelclientid = $8 WHERE a.assetid = $1;
    END IF;
    UPDATE dbo.salesorderline x SET assetmodelid = $2, manufactureyear = $3, moduleserialno = $4, manufacturerserialno = $5,
        manufacturerid = $6, badgeclientid = $7, labelclientid = $8 FROM dbo.asset a
    WHERE a.assetid = usp_SaveAsset.assetid AND x.salesorderlineid = a.salesorderlineid;
END $$;

-- Storage of an asset (its line) or of every asset in a cage starts (Add) or ends (End) today; the count
-- of assets it changed comes back.
CREATE FUNCTION dbo.usp_ProcessAssetStorage_Add(salesorderlineid integer DEFAULT NULL, INOUT assetcount integer DEFAULT NULL,
        stockcagestocklocationname text DEFAULT NULL, locationid integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
DECLARE v_cage integer := dbo.stocklocation_stockcageid($3, $4);
BEGIN
    IF $1 IS NULL AND v_cage IS NULL THEN
        RAISE EXCEPTION '*Stock Cage ''%'' does not exist', $3;
    END IF;
    INSERT INTO dbo.assetstorage (salesorderlineid, assetid, startdate, stockcagestocklocationid, stockcagestocklocationname, locationid, addedtext)
    SELECT x.salesorderlineid, x.assetid, current_date, x.stockcagestocklocationid, x.stockcagestocklocationname, x.locationid,
           dbo.SavedByText() -- who started it and when
    FROM dbo.salesorderline x
    WHERE (x.salesorderlineid = $1 OR ($1 IS NULL AND x.stockcagestocklocationid = v_cage AND x.isinstock))
      AND NOT coalesce(x.isinstorage, false);
    GET DIAGNOSTICS assetcount = ROW_COUNT;
    UPDATE dbo.salesorderline x SET isinstorage = true, isnotinstorage = false
    WHERE x.salesorderlineid IN (SELECT s.salesorderlineid FROM dbo.assetstorage s WHERE s.enddate IS NULL);
    UPDATE dbo.asset a SET isinstorage = true, isnotinstorage = false
    WHERE a.assetid IN (SELECT s.assetid FROM dbo.assetstorage s WHERE s.enddate IS NULL);
END $$;

CREATE FUNCTION dbo.usp_ProcessAssetStorage_End(salesorderlineid integer DEFAULT NULL, INOUT assetcount integer DEFAULT NULL,
        stockcagestocklocationname text DEFAULT NULL, locationid integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
DECLARE v_cage integer := dbo.stocklocation_stockcageid($3, $4);
BEGIN
    IF $1 IS NULL AND v_cage IS NULL THEN
        RAISE EXCEPTION '*Stock Cage ''%'' does not exist', $3;
    END IF;
    UPDATE dbo.assetstorage s SET enddate = current_date, assetstoragedays = current_date - s.startdate,
        lastupdatedtext = dbo.SavedByText()
    WHERE s.enddate IS NULL AND (s.salesorderlineid = $1 OR ($1 IS NULL AND s.salesorderlineid IN
        (SELECT x.salesorderlineid FROM dbo.salesorderline x WHERE x.stockcagestocklocationid = v_cage)));
    GET DIAGNOSTICS assetcount = ROW_COUNT;
    UPDATE dbo.salesorderline x SET isinstorage = false, isnotinstorage = true
    WHERE coalesce(x.isinstorage, false) AND NOT EXISTS (SELECT 1 FROM dbo.assetstorage s WHERE s.salesorderlineid = x.salesorderlineid AND s.enddate IS NULL);
    UPDATE dbo.asset a SET isinstorage = false, isnotinstorage = true
    WHERE coalesce(a.isinstorage, false) AND NOT EXISTS (SELECT 1 FROM dbo.assetstorage s WHERE s.assetid = a.assetid AND s.enddate IS NULL);
END $$;

-- Processing: a line's service steps are its service contract's service items, in their order; the next
-- step is the first not processed. Saving a step records its result and who processed it when.
CREATE FUNCTION dbo.usp_ProcessSalesOrderLine_AssetServiceItemCalcTotals(isovernight boolean DEFAULT NULL, salesorderlineid integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    -- one line, or every checked-in line (the overnight job sends none)
    INSERT INTO dbo.assetserviceitem (salesorderlineid, serviceitemid, serviceitemtypeid, servicecontractid, assetserialno, assetmodelid,
            assettypeid, consignmentclientid, serviceitemfullname, isinstock)
    SELECT x.salesorderlineid, i.serviceitemid, i.serviceitemtypeid, i.servicecontractid, x.assetserialno, x.assetmodelid, x.assettypeid,
           x.consignmentclientid, i.serviceitemname, coalesce(x.isinstock, false)
    FROM dbo.salesorderline x JOIN dbo.serviceitem i ON i.servicecontractid = x.servicecontractid AND coalesce(i.isactive, true)
    WHERE ($2 IS NULL OR x.salesorderlineid = $2) AND x.checkedindate IS NOT NULL
      AND NOT EXISTS (SELECT 1 FROM dbo.assetserviceitem s WHERE s.salesorderlineid = x.salesorderlineid AND s.serviceitemid = i.serviceitemid)
    ORDER BY x.salesorderlineid, i.sortorder, i.serviceitemid;
    UPDATE dbo.assetserviceitem s SET islast = s.assetserviceitemid = (SELECT max(t.assetserviceitemid) FROM dbo.assetserviceitem t
        WHERE t.salesorderlineid = s.salesorderlineid),
        canhaveassetservicefile = s.processeddatetime IS NOT NULL -- a processed step takes its images
    WHERE ($2 IS NULL OR s.salesorderlineid = $2);
    UPDATE dbo.salesorderline x SET
        nextassetserviceitemid = (SELECT min(s.assetserviceitemid) FROM dbo.assetserviceitem s WHERE s.salesorderlineid = x.salesorderlineid
            AND s.processeddatetime IS NULL),
        hasprocessingcomplete = EXISTS (SELECT 1 FROM dbo.assetserviceitem s WHERE s.salesorderlineid = x.salesorderlineid)
            AND NOT EXISTS (SELECT 1 FROM dbo.assetserviceitem s WHERE s.salesorderlineid = x.salesorderlineid AND s.processeddatetime IS NULL),
        processeddatetime = (SELECT max(s.processeddatetime) FROM dbo.assetserviceitem s WHERE s.salesorderlineid = x.salesorderlineid),
        processingcompletecount = (SELECT count(*)::int FROM dbo.assetserviceitem s WHERE s.salesorderlineid = x.salesorderlineid
            AND s.processeddatetime IS NOT NULL),
        canbeprocessed = x.checkedindate IS NOT NULL,
        criticalfailurecategoryid = (SELECT s.failurecategoryid FROM dbo.assetserviceitem s -- its last critical step's (usp_SaveAssetServiceItem)
            WHERE s.salesorderlineid = x.salesorderlineid AND s.assetserviceitemstatusname = 'Critical Fail' ORDER BY s.processeddatetime DESC LIMIT 1)
    WHERE ($2 IS NULL OR x.salesorderlineid = $2) AND x.checkedindate IS NOT NULL;
    -- a destroyed, dispatched, transferred or approved asset keeps its status
    UPDATE dbo.asset a SET assetstatusid = CASE WHEN x.hasprocessingcomplete AND a.assetstatusid NOT IN (6, 7, 8, 17, 18) THEN 15 ELSE a.assetstatusid END,
        lastprocesseddatetime = x.processeddatetime, lastprocesseddate = x.processeddatetime::date,
        criticalfailurecategoryid = x.criticalfailurecategoryid,
        lastprocessedbyuid = p.processedbyuid, lastprocesseduserinitials = p.userinitials, -- who processed its last step, and when
        lastprocessedtext = concat_ws(' ', p.userinitials, to_char(p.processeddatetime, 'DD/MM/YYYY HH24:MI')),
        criticalfailserviceitemnotes = c.serviceitemnotes, criticalfailserviceitemshortnotes = c.serviceitemshortnotes -- its critical step's
    FROM dbo.salesorderline x LEFT JOIN LATERAL (SELECT s.processedbyuid, s.processeddatetime, u.userinitials FROM dbo.assetserviceitem s
        LEFT JOIN dbo.dbuser u ON u.dbuserid = s.processedbyuid WHERE s.salesorderlineid = x.salesorderlineid AND s.processeddatetime IS NOT NULL
        ORDER BY s.processeddatetime DESC LIMIT 1) p ON true
    LEFT JOIN LATERAL (SELECT s.serviceitemnotes, s.serviceitemshortnotes FROM dbo.assetserviceitem s
        WHERE s.salesorderlineid = x.salesorderlineid AND s.assetserviceitemstatusname = 'Critical Fail'
        ORDER BY s.processeddatetime DESC LIMIT 1) c ON true
    WHERE ($2 IS NULL OR x.salesorderlineid = $2) AND x.checkedindate IS NOT NULL AND a.assetid = x.assetid;
    UPDATE dbo.salesorderline x SET assetstatusid = a.assetstatusid -- the asset's line follows its status
    FROM dbo.asset a WHERE ($2 IS NULL OR x.salesorderlineid = $2) AND a.salesorderlineid = x.salesorderlineid
      AND x.assetstatusid IS DISTINCT FROM a.assetstatusid;
END $$;

CREATE FUNCTION dbo.usp_SaveAssetServiceItem(INOUT assetserviceitemid integer DEFAULT NULL, notes text DEFAULT NULL,
        repairsuccessynanswerid integer DEFAULT NULL, softwarecode text DEFAULT NULL, posttestresulttext text DEFAULT NULL,
        pretestresulttext text DEFAULT NULL, compositefailurecode text DEFAULT NULL, cannibalisepartsynanswerid integer DEFAULT NULL,
        simimeino text DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
    UPDATE dbo.assetserviceitem s SET serviceitemnotes = $2, serviceitemshortnotes = left($2, 50), repairsuccessynanswerid = $3,
        softwarecode = $4, posttestresulttext = $5, pretestresulttext = $6, compositefailurecode = $7,
        processeddatetime = localtimestamp, processedtext = to_char(localtimestamp, 'DD/MM/YYYY HH24:MI'),
        processedbyuid = dbo.fn_CurrentDBUserID(), failurecategoryid = f.failurecategoryid,
        assetserviceitemstatusname = CASE WHEN f.iscritical THEN 'Critical Fail' WHEN $3 IS NOT NULL THEN 'Pass After Repair'
            WHEN f.failurecategoryid IS NULL OR f.ispass THEN 'Pass' ELSE 'Non Critical Fail' END
    FROM (SELECT 1) one LEFT JOIN LATERAL (SELECT c.failurecategoryid, b.iscritical, b.ispass FROM dbo.usp_GetFailureCategory_ByServiceItem(nullif($7, ''),
        (SELECT t.serviceitemid FROM dbo.assetserviceitem t WHERE t.assetserviceitemid = $1)) b
        JOIN dbo.failurecategory c ON upper(b.compositefailurecode) IN (upper(c.compositefailurecode), upper(c.failurecode)) LIMIT 1) f ON nullif($7, '') IS NOT NULL
    WHERE s.assetserviceitemid = $1;
    IF NOT FOUND THEN
        RAISE EXCEPTION '*The processing step % does not exist', $1;
    END IF;
    IF $9 IS NOT NULL THEN
        UPDATE dbo.salesorderline x SET simimeino = $9 FROM dbo.assetserviceitem s
        WHERE s.assetserviceitemid = $1 AND x.salesorderlineid = s.salesorderlineid;
    END IF;
END $$;

-- A processing step (AssetServiceItem.Editor): its result, its asset and line, the steps before and after it.
CREATE TYPE dbo.usp_getassetserviceitem_row AS (assetserviceitemid integer, notes text, serviceitemid integer, softwarecode text,
    hassoftwarecode boolean, assetserviceitemfullname text, repairsuccessynanswerid integer, istestresultdiff boolean, isrepairable boolean,
    assetserviceitemstatusname text, compositetrafficlightid integer, salesorderlineid integer, posttestresulttext text,
    pretestresulttext text, isprocessinglocked boolean, clientid integer, compositefailurecode text, nextassetserviceitemid integer,
    prevassetserviceitemid integer, assetserialno text, serviceitemfullname text, iscompositecriticalfail boolean, isfail boolean,
    salesorderid integer, isprocessed boolean, isdestructionapproved boolean, isdispatchapproved boolean, istransferred boolean,
    iscriticalfail boolean, subsequentprocesseditemcount integer, cannibalisepartsynanswerid integer,
    isautodestructionapprovedoncriticalfail boolean, isnotsimrecoveryorreplacement boolean, simimeino text, ispass boolean,
    iscannibalisepartsreq boolean, issimimeinoreq boolean, iscannibaliseparts boolean, isallsimrecoveryorreplacement boolean);
CREATE FUNCTION dbo.usp_GetAssetServiceItem(assetserviceitemid integer DEFAULT NULL)
RETURNS SETOF dbo.usp_getassetserviceitem_row LANGUAGE sql STABLE AS $$
    SELECT s.assetserviceitemid, s.serviceitemnotes, s.serviceitemid, s.softwarecode, coalesce(i.hassoftwarecode, false),
        s.serviceitemfullname, s.repairsuccessynanswerid, coalesce(i.istestresultdiff, false), true,
        coalesce(s.assetserviceitemstatusname, 'Pending'), s.trafficlightid, s.salesorderlineid, s.posttestresulttext,
        s.pretestresulttext, coalesce(x.isdispatchapproved, false) OR coalesce(x.isdestructionapproved, false),
        x.consignmentclientid, s.compositefailurecode,
        (SELECT min(n.assetserviceitemid) FROM dbo.assetserviceitem n WHERE n.salesorderlineid = s.salesorderlineid AND n.assetserviceitemid > s.assetserviceitemid),
        (SELECT max(n.assetserviceitemid) FROM dbo.assetserviceitem n WHERE n.salesorderlineid = s.salesorderlineid AND n.assetserviceitemid < s.assetserviceitemid),
        coalesce(s.assetserialno, x.assetserialno), s.serviceitemfullname, coalesce(s.assetserviceitemstatusname = 'Critical Fail', false), -- its saved result's
        nullif(s.compositefailurecode, '') IS NOT NULL, x.salesorderid, s.processeddatetime IS NOT NULL,
        coalesce(x.isdestructionapproved, false), coalesce(x.isdispatchapproved, false), false, coalesce(s.assetserviceitemstatusname = 'Critical Fail', false),
        (SELECT count(*)::int FROM dbo.assetserviceitem n WHERE n.salesorderlineid = s.salesorderlineid AND n.assetserviceitemid > s.assetserviceitemid
            AND n.processeddatetime IS NOT NULL),
        NULL::integer, false, true, x.simimeino, s.processeddatetime IS NOT NULL AND nullif(s.compositefailurecode, '') IS NULL,
        false, false, false, false
    FROM dbo.assetserviceitem s
    LEFT JOIN dbo.salesorderline x ON x.salesorderlineid = s.salesorderlineid
    LEFT JOIN dbo.serviceitem i ON i.serviceitemid = s.serviceitemid
    WHERE ($1 IS NULL OR s.assetserviceitemid = $1)
    ORDER BY s.assetserviceitemid
$$;

-- Service Contract Req: the service contract given goes to the line given, else to every checked-in line
-- without one that matches the filters; the line and its asset leave the "Service Contract Req" status and the line's
-- totals (its processing steps) follow the contract.
CREATE FUNCTION dbo.usp_ProcessSalesOrderLine_ServiceContractID(servicecontractid integer DEFAULT NULL, assetmodelid integer DEFAULT NULL,
        assetserialno text DEFAULT NULL, assettypeid integer DEFAULT NULL, checkedindatefrom date DEFAULT NULL, checkedindateto date DEFAULT NULL,
        consignmentclientid integer DEFAULT NULL, manufacturerid integer DEFAULT NULL, manufactureyearfrom integer DEFAULT NULL,
        manufactureyearto integer DEFAULT NULL, stockcagestocklocationname text DEFAULT NULL, badgeclientid integer DEFAULT NULL,
        labelclientid integer DEFAULT NULL, salesorderlineid integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE v_lines integer[]; v_line integer;
BEGIN
    IF $1 IS NULL THEN
        RAISE EXCEPTION '*Please select a Service Contract';
    END IF;
    WITH lines AS (
        UPDATE dbo.salesorderline x SET servicecontractid = $1, assetstatusid = CASE WHEN x.assetstatusid = 26 THEN 9 ELSE x.assetstatusid END,
            servicecontractfullname = (SELECT c.servicecontractfullname FROM dbo.servicecontract c WHERE c.servicecontractid = $1)
        WHERE x.checkedindate IS NOT NULL AND (x.salesorderlineid = $14 OR ($14 IS NULL AND x.servicecontractid IS NULL
            AND ($2 IS NULL OR x.assetmodelid = $2) AND ($3 IS NULL OR upper(x.assetserialno) = upper(btrim($3)))
            AND ($4 IS NULL OR x.assettypeid = $4) AND ($5 IS NULL OR x.checkedindate >= $5) AND ($6 IS NULL OR x.checkedindate <= $6)
            AND ($7 IS NULL OR x.consignmentclientid = $7) AND ($8 IS NULL OR x.manufacturerid = $8)
            AND ($9 IS NULL OR x.manufactureyear >= $9) AND ($10 IS NULL OR x.manufactureyear <= $10)
            AND ($11 IS NULL OR upper(x.stockcagestocklocationname) = upper(btrim($11)))
            AND ($12 IS NULL OR x.badgeclientid = $12) AND ($13 IS NULL OR x.labelclientid = $13)))
        RETURNING x.assetid, x.salesorderlineid), assets AS (
    UPDATE dbo.asset a SET servicecontractid = $1, assetstatusid = CASE WHEN a.assetstatusid = 26 THEN 9 ELSE a.assetstatusid END
    WHERE a.assetid IN (SELECT l.assetid FROM lines l))
    SELECT array_agg(l.salesorderlineid) INTO v_lines FROM lines l;
    FOREACH v_line IN ARRAY coalesce(v_lines, '{}') LOOP
        PERFORM dbo.usp_ProcessSalesOrderLine_CalcTotals(salesorderlineid => v_line);
    END LOOP;
END $$;

-- Invalid Transfer Req: a client's lines in stock whose service contract is not one of that client's
-- active ones get the client's (default) active contract for their asset type as the suggested one.
CREATE FUNCTION dbo.usp_ProcessSalesOrderLine_CalcSuggestedServiceContractID(clientid integer DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$
    UPDATE dbo.salesorderline x SET suggestedservicecontractid = (SELECT c.servicecontractid FROM dbo.servicecontract c
            WHERE c.clientid = x.consignmentclientid AND c.isactive AND (c.assettypeid IS NULL OR c.assettypeid = x.assettypeid)
            ORDER BY c.isdefault DESC, c.servicecontractid LIMIT 1),
        isservicecontractdiff = true
    WHERE x.isinstock AND x.servicecontractid IS NOT NULL AND ($1 IS NULL OR x.consignmentclientid = $1) -- none: Service Contract Req
      AND NOT EXISTS (SELECT 1 FROM dbo.servicecontract c WHERE c.servicecontractid = x.servicecontractid
                      AND c.clientid = x.consignmentclientid AND c.isactive);
$$;

-- Undoing a reverse repair separation at check-in: the parent asset's 'Reverse Repair?' is No.
CREATE FUNCTION dbo.usp_ProcessAssetInstance_UpdateReverseRepairYNAnswerID(assetinstanceid integer DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$
    UPDATE dbo.salesorderline x SET reverserepairynanswerid = (SELECT y.ynanswerid FROM dbo.ynanswer y WHERE y.ynanswername = 'No')
    WHERE x.assetinstanceid = $1;
$$;

-- Asset Processing: the line last checked in, and the checked-in lines of a serial number (searched whole).
CREATE TYPE dbo.usp_getsalesorderline_lastcheckedin_row AS (hascompleteassetserviceitem boolean, istriagecheckinandprocess boolean,
    salesorderlineid integer);
CREATE FUNCTION dbo.usp_GetSalesOrderLine_LastCheckedIn()
RETURNS SETOF dbo.usp_getsalesorderline_lastcheckedin_row LANGUAGE sql STABLE AS $$
    SELECT EXISTS (SELECT 1 FROM dbo.assetserviceitem s WHERE s.salesorderlineid = t.salesorderlineid AND s.processeddatetime IS NOT NULL),
           coalesce((SELECT d.istriagecheckinandprocess FROM dbo.stocklocation d WHERE d.stocklocationid = t.deliverypalletstocklocationid), false), -- its pallet's mode
           t.salesorderlineid
    FROM dbo.salesorderline t WHERE t.checkedindate IS NOT NULL
    ORDER BY t.salesorderlineid DESC LIMIT 1
$$;

CREATE TYPE dbo.usp_getsalesorderline_processingsearch_row AS (assetmodelname text, assetserialno text, assetstatusname text,
    assettypename text, consignmentclientname text, manufacturername text, moduleserialno text, salesorderlineid integer,
    servicecontractname text, trafficlightid integer, weighbridgeticketname text);
CREATE FUNCTION dbo.usp_GetSalesOrderLine_ProcessingSearch(dbsearchtext text DEFAULT NULL, salesorderlineid integer DEFAULT NULL)
RETURNS SETOF dbo.usp_getsalesorderline_processingsearch_row LANGUAGE sql STABLE AS $$
    SELECT (SELECT x.assetmodelname FROM dbo.assetmodel x WHERE x.assetmodelid = t.assetmodelid), t.assetserialno,
           (SELECT x.assetstatusname FROM dbo.assetstatus x WHERE x.assetstatusid = t.assetstatusid),
           (SELECT x.assettypename FROM dbo.assettype x WHERE x.assettypeid = t.assettypeid),
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.consignmentclientid),
           (SELECT x.manufacturername FROM dbo.manufacturer x WHERE x.manufacturerid = t.manufacturerid),
           (SELECT a.moduleserialno FROM dbo.asset a WHERE a.assetid = t.assetid), -- its asset's (check-in writes it there, 220)
           t.salesorderlineid, (SELECT x.servicecontractname FROM dbo.servicecontract x WHERE x.servicecontractid = t.servicecontractid),
           t.trafficlightid, (SELECT o.weighbridgeticketname FROM dbo.salesorder o WHERE o.salesorderid = t.salesorderid) -- its order's receipt ref
    FROM dbo.salesorderline t
    WHERE t.checkedindate IS NOT NULL AND ($1 IS NULL OR upper(t.assetserialno) = upper(btrim($1)))
      AND ($2 IS NULL OR t.salesorderlineid = $2)
    ORDER BY t.salesorderlineid DESC
$$;

-- A processing step's files (AssetServiceItem_File.Editor): the uploaded file (FileRef) is attached to or
-- taken off the step.
CREATE TYPE dbo.usp_getassetservicefile_row AS (assetservicefileid integer, assetserviceitemid integer, lastupdatedtext text,
    filerefid integer, clientid integer, filesizemb numeric, filereffullname text);
CREATE FUNCTION dbo.usp_GetAssetServiceFile(assetserviceitemid integer DEFAULT NULL)
RETURNS SETOF dbo.usp_getassetservicefile_row LANGUAGE sql STABLE AS $$
    SELECT t.assetservicefileid, t.assetserviceitemid, t.lastupdatedtext, t.filerefid, f.clientid, f.filesizemb,
           f.filename || coalesce(f.fileextension, '')
    FROM dbo.assetservicefile t LEFT JOIN dbo.fileref f ON f.filerefid = t.filerefid
    WHERE ($1 IS NULL OR t.assetserviceitemid = $1)
    ORDER BY t.assetservicefileid
$$;

CREATE FUNCTION dbo.usp_SaveAssetServiceFile(INOUT assetservicefileid integer DEFAULT NULL, assetserviceitemid integer DEFAULT NULL,
        filerefid integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
    IF $3 IS NULL THEN
        RAISE EXCEPTION '*The file was not saved, please try again';
    END IF;
    IF coalesce($1, 0) = 0 THEN
        INSERT INTO dbo.assetservicefile AS t (assetserviceitemid) VALUES ($2) RETURNING t.assetservicefileid INTO usp_SaveAssetServiceFile.assetservicefileid;
    END IF;
    UPDATE dbo.assetservicefile t SET assetserviceitemid = $2, filerefid = $3, lastupdatedtext = to_char(localtimestamp, 'DD/MM/YYYY HH24:MI')
    WHERE t.assetservicefileid = usp_SaveAssetServiceFile.assetservicefileid;
END $$;

CREATE FUNCTION dbo.usp_DeleteAssetServiceFile(assetservicefileid integer DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$
    DELETE FROM dbo.assetservicefile t WHERE t.assetservicefileid = $1;
$$;

-- Check-in's match of a serial number on the order: a line of the order not yet checked in is the Expected
-- Asset (1); any other serial is a Foreign Asset Pending (4) when another client owns it (its asset's owner,
-- or the asset owner library's client where the consignment client's library lacks it; that owner is its
-- suggested owner), else an Additional Asset (2); with the asset of that serial where there is one, and the
-- suggested owner of the expected line. The composite type, model, maker and year are the asset's, else the
-- expected line's, for the check-in editor to start from.
CREATE TYPE dbo."usp_getsalesorderline_assetmatchtypeid_row" AS ("assetid" integer, "assetid_manufacturerserialno" text, "assetid_moduleserialno" text, "assetmatchtypeid" integer, "assetmatchtypename" text, "assetserialno" text, "assettypeid" integer, "badgeclientid" integer, "compositeassetmodelid" integer, "compositeassettypeid" integer, "compositemanufacturerid" integer, "compositemanufactureyear" integer, "labelclientid" integer, "salesorderid" integer, "salesorderlineid" integer, "trafficlightid" integer, "compositeconsignmentclientid" integer, "compositesalesorderid" integer, "suggestedownerclientid" integer, "duplicatetext" text);
CREATE FUNCTION dbo.usp_GetSalesOrderLine_AssetMatchTypeID(assetserialno text DEFAULT NULL, assettypeid integer DEFAULT NULL,
        badgeclientid integer DEFAULT NULL, labelclientid integer DEFAULT NULL, salesorderid integer DEFAULT NULL, duplicatetext text DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_assetmatchtypeid_row" LANGUAGE sql STABLE AS $$
    SELECT a.assetid, a.manufacturerserialno, a.moduleserialno, m.assetmatchtypeid, m.assetmatchtypename, btrim($1),
           coalesce($2, a.assettypeid), coalesce($3, a.badgeclientid), coalesce(a.assetmodelid, l.assetmodelid),
           coalesce($2, a.assettypeid, l.assettypeid), coalesce(a.manufacturerid, l.manufacturerid),
           coalesce(a.manufactureyear, l.manufactureyear), coalesce($4, a.labelclientid), $5, l.salesorderlineid, m.assetmatchtypeid, o.consignmentclientid, $5,
           coalesce(f.clientid, a.ownerclientid, l.suggestedownerclientid), $6
    FROM dbo.salesorder o
    LEFT JOIN dbo.salesorderline l ON l.salesorderid = o.salesorderid AND upper(l.assetserialno) = upper(btrim($1)) AND l.checkedindate IS NULL
    LEFT JOIN dbo.asset a ON a.assetid = coalesce(l.assetid, (SELECT x.assetid FROM dbo.asset x WHERE upper(x.assetserialno) = upper(btrim($1))
        ORDER BY x.assetid DESC LIMIT 1))
    LEFT JOIN LATERAL (SELECT coalesce(nullif(a.ownerclientid, o.consignmentclientid), (SELECT k.clientid FROM dbo.clientasset k
        WHERE upper(k.assetserialno) = upper(btrim($1)) AND NOT EXISTS (SELECT 1 FROM dbo.clientasset x
            WHERE upper(x.assetserialno) = upper(btrim($1)) AND x.clientid = o.consignmentclientid)
        ORDER BY k.clientassetid LIMIT 1)) AS clientid) f ON l.salesorderlineid IS NULL
    JOIN dbo.assetmatchtype m ON m.assetmatchtypeid = CASE WHEN l.salesorderlineid IS NOT NULL THEN 1 WHEN f.clientid IS NOT NULL THEN 4 ELSE 2 END
    WHERE o.salesorderid = $5 AND nullif(btrim($1), '') IS NOT NULL
    LIMIT 1
$$;

-- Check-in's service contract for the asset: its line's contract, else the active contract of the order's
-- client (or the suggested owner's) for the asset type, a default one first; one row with what the contract
-- requires at check-in (all false without one). The lookup is complete once the asset type is known.
CREATE TYPE dbo."usp_getsalesorderline_servicecontractid_row" AS ("assetmodelid" integer, "assetserialno" text, "assettypeid" integer, "manufacturerid" integer, "salesorderlineid" integer, "servicecontractid" integer, "manufactureyear" integer, "isassetmodelreq" boolean, "isbadgeclientreq" boolean, "islabelclientreq" boolean, "ismanufacturerserialnoreq" boolean, "ismoduleserialnoreq" boolean, "ismanufacturerreq" boolean, "ismanufactureyearreq" boolean, "isservicecontractlookupcomplete" boolean, "isnoofcapsreq" boolean, "salesorderid" integer, "assetmatchtypeid" integer, "ischeckinphotoreq" boolean, "isautodestructionapprovedoncheckin" boolean, "istriagerefurbishment" boolean, "modelgroupname" text, "suggestedownerclientid" integer, "iscleanatcheckinreq" boolean, "isrepairatcheckinreq" boolean, "issimrecoveryatdestruction" boolean, "isrepatriation" boolean, "webuid" integer);
CREATE FUNCTION dbo.usp_GetSalesOrderLine_ServiceContractID(assetmodelid integer DEFAULT NULL, assetserialno text DEFAULT NULL,
        assettypeid integer DEFAULT NULL, manufacturerid integer DEFAULT NULL, salesorderlineid integer DEFAULT NULL,
        manufactureyear integer DEFAULT NULL, salesorderid integer DEFAULT NULL, assetmatchtypeid integer DEFAULT NULL,
        suggestedownerclientid integer DEFAULT NULL, webuid integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_servicecontractid_row" LANGUAGE sql STABLE AS $$
    SELECT $1, $2, $3, $4, $5, c.servicecontractid, $6, coalesce(c.isassetmodelreq, false), coalesce(c.isbadgeclientreq, false),
           coalesce(c.islabelclientreq, false), coalesce(c.ismanufacturerserialnoreq, false), coalesce(c.ismoduleserialnoreq, false),
           coalesce(c.ismanufacturerreq, false), coalesce(c.ismanufactureyearreq, false), $3 IS NOT NULL, false, $7, $8,
           coalesce(c.ischeckinphotoreq, false), coalesce(c.isautodestructionapprovedoncheckin, false), coalesce(c.istriagerefurbishment, false),
           NULL::text, $9, false, false, coalesce(c.issimrecoveryatdestruction, false), coalesce(c.isrepatriation, false), $10
    FROM (SELECT 1) one LEFT JOIN LATERAL (
        SELECT s.* FROM dbo.servicecontract s
        WHERE s.servicecontractid = (SELECT l.servicecontractid FROM dbo.salesorderline l WHERE l.salesorderlineid = $5)
           OR (s.isactive AND (s.assettypeid IS NULL OR s.assettypeid = $3)
               AND s.clientid IN ((SELECT o.consignmentclientid FROM dbo.salesorder o WHERE o.salesorderid = $7), $9))
        ORDER BY s.servicecontractid = (SELECT l.servicecontractid FROM dbo.salesorderline l WHERE l.salesorderlineid = $5) DESC NULLS LAST,
                 s.isdefault DESC, s.servicecontractid
        LIMIT 1) c ON true
$$;
