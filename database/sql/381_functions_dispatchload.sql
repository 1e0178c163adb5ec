-- Dispatch Load Details (Silos/DispatchLoad), written by hand: the load with its status, the dispatch pallets and
-- assets put on it and its dispatch orders; open (IsAllOpen) until dispatched or cancelled.
-- 210_functions_silos.sql leaves this procedure to this file.

-- Who added the load and when (its "Added:"), written by usp_SaveDispatchLoad (253) as it inserts the row.
ALTER TABLE dbo.dispatchload ADD COLUMN IF NOT EXISTS addedtext text;

CREATE TYPE dbo."usp_getdispatchload_row" AS ("dispatchdate" date, "dispatchloadid" integer, "drivername" text, "haulierid" integer, "loadtypeid" integer, "notes" text, "vehiclereg" text, "addedtext" text, "cancelledtext" text, "dispatchedtext" text, "dispatchloadstatusname" text, "dispatchpalletcount" integer, "trafficlightid" integer, "haulierbookingref" text, "dispatchloadnotext" text, "assetcount" integer, "isallopen" boolean, "dispatchloadordercount" integer, "ischargeable" boolean);
CREATE FUNCTION dbo.usp_GetDispatchLoad(DispatchLoadID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getdispatchload_row" LANGUAGE sql STABLE AS $$
    SELECT t.dispatchdate, t.dispatchloadid, t.drivername, t.haulierid, t.loadtypeid, t.notes, t.vehiclereg,
           t.addedtext,
           CASE WHEN t.filterdispatchloadstatusid = 4 THEN t.dispatchloadstatusname END,
           CASE WHEN t.filterdispatchloadstatusid = 3 THEN to_char(t.dispatchdate, 'DD/MM/YYYY') END,
           coalesce(t.dispatchloadstatusname, (SELECT s.dispatchloadstatusname FROM dbo.dispatchloadstatus s WHERE s.dispatchloadstatusid = 1)),
           (SELECT count(DISTINCT upper(l.dispatchpalletstocklocationname))::int FROM dbo.salesorderline l WHERE l.dispatchloadid = t.dispatchloadid),
           coalesce(t.trafficlightid, 2), t.haulierbookingref, t.dispatchloadnotext,
           (SELECT count(*)::int FROM dbo.salesorderline l WHERE l.dispatchloadid = t.dispatchloadid),
           coalesce(t.filterdispatchloadstatusid, 1) NOT IN (3, 4),
           (SELECT count(*)::int FROM dbo.dispatchloadorder lo WHERE lo.dispatchloadid = t.dispatchloadid),
           t.ischargeable
    FROM dbo.dispatchload t
    WHERE ($1 IS NULL OR t.dispatchloadid = $1)
    ORDER BY t.dispatchloadid
$$;
