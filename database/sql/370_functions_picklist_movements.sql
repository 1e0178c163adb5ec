-- Transfer List Details' Item Movements tab (Silos/StockLocationMovement_PickListList): the moves
-- that list made, with the stock locations' own names. 210_functions_silos.sql leaves it to this file.

CREATE TYPE dbo.usp_getstocklocationmovement_picklistlist_row AS (addedtext text, fromlocationname text,
    fromstocklocationstocklocationname text, itemstocklocationname text, movementid integer, movementtypename text,
    picklistid integer, tolocationname text, tostocklocationstocklocationname text);
CREATE FUNCTION dbo.usp_GetStockLocationMovement_PickListList(picklistid integer DEFAULT NULL)
RETURNS SETOF dbo.usp_getstocklocationmovement_picklistlist_row LANGUAGE sql STABLE AS $$
    SELECT coalesce(m.addedtext, to_char(m.addeddatetime, 'DD/MM/YYYY HH24:MI')),
           (SELECT l.locationname FROM dbo.location l WHERE l.locationid = m.fromlocationid),
           (SELECT s.stocklocationname FROM dbo.stocklocation s WHERE s.stocklocationid = m.fromstocklocationstocklocationid),
           (SELECT s.stocklocationname FROM dbo.stocklocation s WHERE s.stocklocationid = m.itemstocklocationid),
           m.stocklocationmovementid,
           (SELECT t.movementtypename FROM dbo.movementtype t WHERE t.movementtypeid = m.movementtypeid),
           m.picklistid,
           (SELECT l.locationname FROM dbo.location l WHERE l.locationid = m.tolocationid),
           (SELECT s.stocklocationname FROM dbo.stocklocation s WHERE s.stocklocationid = m.tostocklocationstocklocationid)
    FROM dbo.stocklocationmovement m
    WHERE m.picklistid = $1
    ORDER BY m.stocklocationmovementid
$$;
