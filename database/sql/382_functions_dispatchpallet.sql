-- Dispatch pallets (stock locations of type 8, named "P<id>", made by StockLocation_AddDispatchPallet in 256) as the
-- Dispatch Order's pallets tab, Dispatch Pallets and Add Dispatch Pallets to Dispatch Load list them, written by
-- hand: each pallet with its dispatch order, warehouse place, load and the picked assets on it. A pallet can go on a
-- load once it is closed or complete and has picked assets not yet loaded. 210_functions_silos.sql leaves these
-- procedures to this file.

CREATE FUNCTION dbo.DispatchPallet_Name(s dbo.stocklocation)
RETURNS text LANGUAGE sql IMMUTABLE AS $$
    SELECT coalesce(s.stockcagestocklocationname, 'P' || s.stocklocationid)
$$;

CREATE FUNCTION dbo.DispatchPallet_AssetCount(s dbo.stocklocation, DispatchApprovedStatusIDs integer[])
RETURNS integer LANGUAGE sql STABLE AS $$
    SELECT count(*)::int FROM dbo.salesorderline l
    WHERE upper(l.dispatchpalletstocklocationname) = upper(dbo.DispatchPallet_Name(s)) AND l.dispatchapprovedstatusid = ANY ($2)
$$;

CREATE TYPE dbo."usp_getstocklocation_dispatchpalletlist_row" AS ("addedtext" text, "dispatchpalletstocklocationid" integer, "dispatchpalletstocklocationname" text, "layercount" integer, "locationid" integer, "locationname" text, "stocklocationstatusname" text, "stocklocationstocklocationname" text, "trafficlightid" integer, "dispatchorderid" integer, "dispatchloadid" integer, "isactive" boolean, "dispatchloadnotext" text, "dispatchtoshortaddress" text, "dispatchtoclientid" integer, "dispatchtoclientname" text, "consignmentclientname" text, "dispatchorderno" integer, "stocklocationstocklocationid" integer, "filterstocklocationstatusid" integer, "dispatchorderstatusname" text, "salesorderline_isinstockcount" integer);
CREATE FUNCTION dbo.usp_GetStockLocation_DispatchPalletList(DispatchPalletStockLocationName text DEFAULT NULL, LocationID integer DEFAULT NULL,
        DispatchOrderID integer DEFAULT NULL, DispatchLoadID integer DEFAULT NULL, DispatchToClientID integer DEFAULT NULL,
        StockLocationStockLocationID integer DEFAULT NULL, FilterStockLocationStatusID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getstocklocation_dispatchpalletlist_row" LANGUAGE sql STABLE AS $$
    SELECT s.addedtext, s.stocklocationid, dbo.DispatchPallet_Name(s), s.layercount, s.locationid,
           (SELECT x.locationname FROM dbo.location x WHERE x.locationid = s.locationid),
           (SELECT x.stocklocationstatusname FROM dbo.stocklocationstatus x WHERE x.stocklocationstatusid = s.stocklocationstatusid),
           s.parentstocklocationname, CASE WHEN s.isclosed OR s.iscomplete THEN 1 ELSE 2 END, s.dispatchorderid, s.dispatchloadid,
           coalesce(s.isactive, true), (SELECT d.dispatchloadnotext FROM dbo.dispatchload d WHERE d.dispatchloadid = s.dispatchloadid),
           o.dispatchtofulladdress, o.dispatchtoclientid, (SELECT c.clientname FROM dbo.client c WHERE c.clientid = o.dispatchtoclientid),
           (SELECT c.clientname FROM dbo.client c WHERE c.clientid = o.consignmentclientid), o.dispatchorderno,
           (SELECT min(p.stocklocationid) FROM dbo.stocklocation p WHERE p.stocklocationtypeid = 1 AND p.stocklocationname = s.parentstocklocationname),
           s.stocklocationstatusid, o.dispatchorderstatusname, dbo.DispatchPallet_AssetCount(s, ARRAY[2, 3])
    FROM dbo.stocklocation s LEFT JOIN dbo.dispatchorder o ON o.dispatchorderid = s.dispatchorderid
    WHERE s.stocklocationtypeid = 8
      AND ($1 IS NULL OR upper(dbo.DispatchPallet_Name(s)) = upper(btrim($1))) AND ($2 IS NULL OR s.locationid = $2)
      AND ($3 IS NULL OR s.dispatchorderid = $3) AND ($4 IS NULL OR s.dispatchloadid = $4) AND ($5 IS NULL OR o.dispatchtoclientid = $5)
      AND ($6 IS NULL OR s.parentstocklocationname = (SELECT p.stocklocationname FROM dbo.stocklocation p WHERE p.stocklocationid = $6))
      AND ($7 IS NULL OR s.stocklocationstatusid = $7)
    ORDER BY s.stocklocationid
$$;

CREATE TYPE dbo."usp_getstocklocation_dispatchpalletiscompleteorclosedlist_row" AS ("dispatchorderid" integer, "dispatchpalletstocklocationid" integer, "dispatchpalletstocklocationname" text, "layercount" integer, "locationid" integer, "locationname" text, "stocklocationstatusname" text, "stocklocationstocklocationid" integer, "stocklocationstocklocationname" text, "trafficlightid" integer, "isselected" boolean, "dispatchorderfullname" text, "salesorderline_isinstockcount" integer);
CREATE FUNCTION dbo.usp_GetStockLocation_DispatchPalletIsCompleteOrClosedList(DispatchOrderID integer DEFAULT NULL,
        DispatchPalletStockLocationName text DEFAULT NULL, LocationID integer DEFAULT NULL, StockLocationStockLocationID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getstocklocation_dispatchpalletiscompleteorclosedlist_row" LANGUAGE sql STABLE AS $$
    SELECT p.dispatchorderid, p.dispatchpalletstocklocationid, p.dispatchpalletstocklocationname, p.layercount, p.locationid, p.locationname,
           p.stocklocationstatusname, p.stocklocationstocklocationid, p.stocklocationstocklocationname, p.trafficlightid, false,
           (SELECT o.dispatchorderfullname FROM dbo.dispatchorder o WHERE o.dispatchorderid = p.dispatchorderid),
           p.salesorderline_isinstockcount
    FROM dbo.usp_GetStockLocation_DispatchPalletList($2, $3, $1, NULL, NULL, $4, NULL) p
    JOIN dbo.stocklocation s ON s.stocklocationid = p.dispatchpalletstocklocationid
    WHERE (s.isclosed OR s.iscomplete) AND dbo.DispatchPallet_AssetCount(s, ARRAY[2]) > 0
$$;

-- Dispatch Pallet Details: one pallet with its state (closed, complete, on a load, empty) and what is on it; its save
-- keeps the pallet's active flag and layer count, and a changed load as Add Dispatch Pallets (and X) set it.
CREATE TYPE dbo."usp_getstocklocation_dispatchpallet_row" AS ("dispatchpalletmovementcount" integer, "dispatchpalletstocklocationid" integer, "isactive" boolean, "isclosed" boolean, "iscomplete" boolean, "isempty" boolean, "isnotclosed" boolean, "layercount" integer, "locationid" integer, "locationname" text, "stocklocationid" integer, "stocklocationname" text, "stocklocationstatusname" text, "stocklocationstocklocationname" text, "trafficlightid" integer, "dispatchorderid" integer, "parentstocklocationname" text, "dispatchloadid" integer, "subtitletext" text, "addedtext" text, "closedtext" text, "completedtext" text, "isonload" boolean, "totalmovementcount" integer, "salesorderline_isinstockcount" integer);
CREATE FUNCTION dbo.usp_GetStockLocation_DispatchPallet(StockLocationID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getstocklocation_dispatchpallet_row" LANGUAGE sql STABLE AS $$
    SELECT dbo.DispatchPallet_AssetCount(s, ARRAY[2, 3, 4]), s.stocklocationid, coalesce(s.isactive, true), coalesce(s.isclosed, false),
           coalesce(s.iscomplete, false), dbo.DispatchPallet_AssetCount(s, ARRAY[2, 3, 4]) = 0, NOT coalesce(s.isclosed, false),
           s.layercount, s.locationid, (SELECT x.locationname FROM dbo.location x WHERE x.locationid = s.locationid),
           s.stocklocationid, dbo.DispatchPallet_Name(s),
           (SELECT x.stocklocationstatusname FROM dbo.stocklocationstatus x WHERE x.stocklocationstatusid = s.stocklocationstatusid),
           s.parentstocklocationname, CASE WHEN s.isclosed OR s.iscomplete THEN 1 ELSE 2 END, s.dispatchorderid, s.parentstocklocationname,
           s.dispatchloadid, dbo.DispatchPallet_Name(s) || coalesce(' ' || (SELECT o.dispatchorderfullname FROM dbo.dispatchorder o
               WHERE o.dispatchorderid = s.dispatchorderid), ''),
           s.addedtext, s.closedtext, s.completedtext, s.dispatchloadid IS NOT NULL,
           dbo.DispatchPallet_AssetCount(s, ARRAY[2, 3, 4]), dbo.DispatchPallet_AssetCount(s, ARRAY[2, 3])
    FROM dbo.stocklocation s
    WHERE s.stocklocationid = $1 AND s.stocklocationtypeid = 8
$$;

CREATE FUNCTION dbo.usp_SaveStockLocation_DispatchPallet(IsActive boolean DEFAULT NULL, LayerCount integer DEFAULT NULL,
        INOUT DispatchPalletStockLocationID integer DEFAULT NULL, DispatchLoadID integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
DECLARE
    v_old integer := (SELECT s.dispatchloadid FROM dbo.stocklocation s WHERE s.stocklocationid = $3);
BEGIN
    IF v_old IS DISTINCT FROM $4 AND v_old IS NOT NULL THEN
        PERFORM dbo.usp_ProcessStockLocation_AssignDispatchPalletDispatchLoadID(v_old, $3, true);
    END IF;
    IF v_old IS DISTINCT FROM $4 AND $4 IS NOT NULL THEN
        PERFORM dbo.usp_ProcessStockLocation_AssignDispatchPalletDispatchLoadID($4, $3);
    END IF;
    UPDATE dbo.stocklocation s SET isactive = coalesce($1, s.isactive), layercount = coalesce($2, s.layercount)
    WHERE s.stocklocationid = $3 AND s.stocklocationtypeid = 8
    RETURNING s.stocklocationid INTO DispatchPalletStockLocationID;
END $$;
