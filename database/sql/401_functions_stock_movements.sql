-- Stock Item Movements' CSV export and the stocktake's temporary stock cage, written by hand:
-- stock items and places are named from dbo.stocklocation (240's dbo.stocklocation_fullname), never from
-- dbo.location by a stock location's ID. 210_functions_silos.sql leaves these procedures to this file.

-- Silos/StockLocationMovement_ReportList: the rows Stock Item Movements lists for the same filters (244).
CREATE TYPE dbo."usp_getstocklocationmovement_reportlist_row" AS ("addedbyuid" integer, "addedbyuserinitials" text, "addeddate" date, "addeddatetime" timestamp, "consignmentclientid" integer, "consignmentclientname" text, "dispatchorderno" integer, "fromhandlingunitstocklocationname" text, "fromlocationid" integer, "fromlocationname" text, "fromstocklocationstocklocationid" integer, "fromstocklocationstocklocationname" text, "isinternal" boolean, "itemstocklocationname" text, "itemstocklocationtypeid" integer, "itemstocklocationtypename" text, "movementtypeid" integer, "movementtypename" text, "picklistref" text, "stockcageownerclientid" integer, "stockcageownerclientname" text, "stocktakeref" text, "tohandlingunitstocklocationname" text, "tolocationid" integer, "tolocationname" text, "tostocklocationstocklocationid" integer, "tostocklocationstocklocationname" text);
CREATE FUNCTION dbo."usp_getstocklocationmovement_reportlist"("addedfromdate" date DEFAULT NULL, "addedtodate" date DEFAULT NULL, "addedbyuid" integer DEFAULT NULL, "consignmentclientid" integer DEFAULT NULL, "dispatchorderno" integer DEFAULT NULL, "fromhandlingunitstocklocationname" text DEFAULT NULL, "fromlocationid" integer DEFAULT NULL, "fromstocklocationstocklocationid" integer DEFAULT NULL, "isinternal" boolean DEFAULT NULL, "itemstocklocationname" text DEFAULT NULL, "itemstocklocationtypeid" integer DEFAULT NULL, "movementtypeid" integer DEFAULT NULL, "picklistref" text DEFAULT NULL, "stockcageownerclientid" integer DEFAULT NULL, "stocktakeref" text DEFAULT NULL, "tohandlingunitstocklocationname" text DEFAULT NULL, "tolocationid" integer DEFAULT NULL, "tostocklocationstocklocationid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getstocklocationmovement_reportlist_row" LANGUAGE sql STABLE AS $$
    SELECT m.addedbyuid, m.addedbyuserinitials, m.addeddatetime::date, m.addeddatetime, m.consignmentclientid, m.consignmentclientname,
           m.dispatchorderno, m.fromhandlingunitstocklocationname, m.fromlocationid, m.fromlocationname, m.fromstocklocationstocklocationid,
           m.fromstocklocationstocklocationname, m.isinternal, m.itemstocklocationname, m.itemstocklocationtypeid, m.itemstocklocationtypename,
           m.movementtypeid, m.movementtypename, m.picklistref, m.stockcageownerclientid, m.stockcageownerclientname, m.stocktakeref,
           m.tohandlingunitstocklocationname, m.tolocationid, m.tolocationname, m.tostocklocationstocklocationid, m.tostocklocationstocklocationname
    FROM dbo.usp_getstocklocationmovement_list($6, $16, $10, $13, $15, $1, $2, $3, $4, $5, $7, $8, $9, $11, $12, $14, $17, $18) m
$$;

-- Silos/StocktakeStockLocation_TempStockCageStockLocationID: the cage a stocktake's scanned assets go to (its temporary cage, else
-- the cage counted), its layers and where it stands.
CREATE TYPE dbo."usp_getstocktakestocklocation_tempstockcagestocklocationid_row" AS ("layercount" integer, "parentstocklocationfullname" text, "stockcagestocklocationid" integer, "stockcagestocklocationname" text, "stocktakestocklocationid" integer);
CREATE FUNCTION dbo."usp_getstocktakestocklocation_tempstockcagestocklocationid"("stocktakestocklocationid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getstocktakestocklocation_tempstockcagestocklocationid_row" LANGUAGE sql STABLE AS $$
    SELECT c."layercount",
           dbo.stocklocation_fullname(c."parentstocklocationid"),
           c."stocklocationid",
           c."stocklocationname",
           t."stocktakestocklocationid"
    FROM dbo."stocktakestocklocation" t
    LEFT JOIN dbo."stocklocation" c ON c."stocklocationid" = coalesce(t."tempstockcagestocklocationid", t."stockcagestocklocationid")
    WHERE ($1 IS NULL OR t."stocktakestocklocationid" = $1)
    ORDER BY t."stocktakestocklocationid"
$$;
