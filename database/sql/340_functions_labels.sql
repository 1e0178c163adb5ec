-- Stock location labels (Silos/StockLocation_*Label, reports StockLocationLabel*): the stock location's own
-- name and client, which the label prints above and in its barcode; a delivery pallet's order.
-- 210_functions_silos.sql leaves these procedures to this file.

-- A stock location is named by its type and number: a delivery pallet "D7", a cage "C12", its layers by
-- number, a handling unit "H5", a dispatch pallet "P9", a warehouse place by its own text. The same column
-- as 240_functions_stocklocation.sql adds (that one stands when both run).
ALTER TABLE dbo.stocklocation ADD COLUMN IF NOT EXISTS stocklocationname text GENERATED ALWAYS AS (
    CASE stocklocationtypeid WHEN 2 THEN 'D' || stocklocationid WHEN 3 THEN 'C' || stocklocationid
        WHEN 4 THEN stocklocationno::text WHEN 7 THEN 'H' || stocklocationid WHEN 8 THEN 'P' || stocklocationid
        WHEN 9 THEN stocklocationno::text ELSE coalesce(stocklocationnotext, 'L' || stocklocationid) END) STORED;

-- The client a cage or handling unit holds stock for: its consignment client, else the name kept on it.
CREATE FUNCTION dbo.stocklocation_clientname(id integer) RETURNS text LANGUAGE sql STABLE AS $$
    SELECT coalesce(c.clientname, s.compositeclientname)
    FROM dbo.stocklocation s LEFT JOIN dbo.client c ON c.clientid = s.consignmentclientid
    WHERE s.stocklocationid = $1
$$;

CREATE TYPE dbo.usp_getstocklocation_stockcagelabel_row AS (compositeclientname text, stocklocationid integer,
        stocklocationname text, stocklocationtypename text);
CREATE FUNCTION dbo.usp_GetStockLocation_StockCageLabel(stocklocationid integer DEFAULT NULL)
RETURNS SETOF dbo.usp_getstocklocation_stockcagelabel_row LANGUAGE sql STABLE AS $$
    SELECT dbo.stocklocation_clientname(s.stocklocationid), s.stocklocationid, s.stocklocationname, t.stocklocationtypename
    FROM dbo.stocklocation s LEFT JOIN dbo.stocklocationtype t ON t.stocklocationtypeid = s.stocklocationtypeid
    WHERE s.stocklocationid = $1
$$;

CREATE TYPE dbo.usp_getstocklocation_handlingunitlabel_row AS (compositeclientname text, stocklocationid integer,
        stocklocationname text, stocklocationtypename text);
CREATE FUNCTION dbo.usp_GetStockLocation_HandlingUnitLabel(stocklocationid integer DEFAULT NULL)
RETURNS SETOF dbo.usp_getstocklocation_handlingunitlabel_row LANGUAGE sql STABLE AS $$
    SELECT * FROM dbo.usp_GetStockLocation_StockCageLabel($1)
$$;

CREATE TYPE dbo.usp_getstocklocation_deliverypalletlabel_row AS (locationname text, originatorclientname text,
        salesorderno integer, salesordernotext text, stocklocationid integer, stocklocationname text,
        stocklocationnotext text, stocklocationtypename text, consignmentclientname text);
CREATE FUNCTION dbo.usp_GetStockLocation_DeliveryPalletLabel(stocklocationid integer DEFAULT NULL)
RETURNS SETOF dbo.usp_getstocklocation_deliverypalletlabel_row LANGUAGE sql STABLE AS $$
    SELECT l.locationname, coalesce(s.originatorclientname, oc.clientname), coalesce(s.salesorderno, o.salesorderno),
           coalesce(s.salesordernotext, o.salesorderno::text), s.stocklocationid, s.stocklocationname, s.stocklocationnotext,
           t.stocklocationtypename, c.clientname
    FROM dbo.stocklocation s LEFT JOIN dbo.stocklocationtype t ON t.stocklocationtypeid = s.stocklocationtypeid
        LEFT JOIN dbo.location l ON l.locationid = s.locationid LEFT JOIN dbo.salesorder o ON o.salesorderid = s.salesorderid
        LEFT JOIN dbo.client c ON c.clientid = coalesce(s.consignmentclientid, o.consignmentclientid)
        LEFT JOIN dbo.client oc ON oc.clientid = o.originatorclientid
    WHERE s.stocklocationid = $1
$$;

CREATE TYPE dbo.usp_getstocklocation_dispatchpalletlabel_row AS (addeddatetime timestamp, compositeconsignmentclientname text,
        dispatchorderno integer, dispatchordernotext text, dispatchtoclientname text, dispatchtoshortaddress text,
        stocklocationid integer, stocklocationname text, stocklocationtypename text, ownerclientname text);
CREATE FUNCTION dbo.usp_GetStockLocation_DispatchPalletLabel(stocklocationid integer DEFAULT NULL)
RETURNS SETOF dbo.usp_getstocklocation_dispatchpalletlabel_row LANGUAGE sql STABLE AS $$
    SELECT s.addeddatetime, coalesce(s.compositeconsignmentclientname, cc.clientname), coalesce(s.dispatchorderno, x.dispatchorderno),
           coalesce(s.dispatchordernotext, x.dispatchordernotext), d.clientname, coalesce(s.dispatchtoshortaddress, x.dispatchtofulladdress),
           s.stocklocationid, s.stocklocationname, t.stocklocationtypename, o.clientname
    FROM dbo.stocklocation s LEFT JOIN dbo.stocklocationtype t ON t.stocklocationtypeid = s.stocklocationtypeid
        LEFT JOIN dbo.dispatchorder x ON x.dispatchorderid = s.dispatchorderid
        LEFT JOIN dbo.client cc ON cc.clientid = x.consignmentclientid
        LEFT JOIN dbo.client d ON d.clientid = coalesce(s.dispatchtoclientid, x.dispatchtoclientid)
        LEFT JOIN dbo.client o ON o.clientid = coalesce(s.ownerclientid, x.ownerclientid)
    WHERE s.stocklocationid = $1
$$;

CREATE TYPE dbo.usp_getstocklocation_label_row AS (stocklocationid integer, stocklocationname text, stocklocationtypename text,
        originatorclientname text, compositeconsignmentclientname text, locationname text, stocklocationnotext text,
        salesorderno integer, salesordernotext text, addeddatetime timestamp, dispatchorderno integer,
        dispatchordernotext text, dispatchtoclientname text, dispatchtoshortaddress text, ownerclientname text);
CREATE FUNCTION dbo.usp_GetStockLocation_Label(stocklocationid integer DEFAULT NULL)
RETURNS SETOF dbo.usp_getstocklocation_label_row LANGUAGE sql STABLE AS $$
    SELECT s.stocklocationid, s.stocklocationname, t.stocklocationtypename, s.originatorclientname,
           coalesce(s.compositeconsignmentclientname, dbo.stocklocation_clientname(s.stocklocationid)), l.locationname,
           s.stocklocationnotext, s.salesorderno, s.salesordernotext, s.addeddatetime, s.dispatchorderno,
           s.dispatchordernotext, d.clientname, s.dispatchtoshortaddress, o.clientname
    FROM dbo.stocklocation s LEFT JOIN dbo.stocklocationtype t ON t.stocklocationtypeid = s.stocklocationtypeid
        LEFT JOIN dbo.location l ON l.locationid = s.locationid LEFT JOIN dbo.client d ON d.clientid = s.dispatchtoclientid
        LEFT JOIN dbo.client o ON o.clientid = s.ownerclientid
    WHERE s.stocklocationid = $1
$$;
