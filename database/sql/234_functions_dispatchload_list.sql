-- Dispatch loads (Silos/DispatchLoad_List, screen DispatchLoad.List), written by hand because the Silo sends seven
-- filters: haulier, load type, the dispatch date range, the load number and, when true, chargeable loads only,
-- each left out when NULL, and the status (-1 All Open: neither dispatched nor cancelled, 433). No Of counts the
-- pallets on the load; Dispatch To names its orders' dispatch-to clients and addresses. 210_functions_silos.sql
-- leaves this procedure to this file.

CREATE TYPE dbo."usp_getdispatchload_list_row" AS ("dispatchdate" date, "dispatchloadid" integer, "dispatchloadstatusname" text, "dispatchpalletcount" integer, "drivername" text, "haulierid" integer, "hauliername" text, "loadtypeid" integer, "loadtypename" text, "trafficlightid" integer, "vehiclereg" text, "haulierbookingref" text, "filterdispatchloadstatusid" integer, "dispatchloadnotext" text, "dispatchloadno" integer, "isallopen" boolean, "dispatchtoclientnametext" text, "dispatchtoshortaddress" text, "ischargeable" boolean);
CREATE FUNCTION dbo.usp_GetDispatchLoad_List(HaulierID integer DEFAULT NULL, LoadTypeID integer DEFAULT NULL,
        DateFrom date DEFAULT NULL, DateTo date DEFAULT NULL, FilterDispatchLoadStatusID integer DEFAULT NULL,
        DispatchLoadNo integer DEFAULT NULL, IsChargeable boolean DEFAULT NULL)
RETURNS SETOF dbo."usp_getdispatchload_list_row" LANGUAGE sql STABLE AS $$
    SELECT t."dispatchdate",
           t."dispatchloadid",
           t."dispatchloadstatusname",
           (SELECT count(*)::int FROM dbo."stocklocation" p WHERE p."stocklocationtypeid" = 8 AND p."dispatchloadid" = t."dispatchloadid"),
           t."drivername",
           t."haulierid",
           (SELECT x."hauliername" FROM dbo."haulier" x WHERE x."haulierid" = t."haulierid"),
           t."loadtypeid",
           (SELECT x."loadtypename" FROM dbo."loadtype" x WHERE x."loadtypeid" = t."loadtypeid"),
           t."trafficlightid",
           t."vehiclereg",
           t."haulierbookingref",
           t."filterdispatchloadstatusid",
           t."dispatchloadnotext",
           t."dispatchloadno",
           t."isallopen",
           (SELECT string_agg(DISTINCT c."clientname", ', ') FROM dbo."dispatchloadorder" lo
            JOIN dbo."dispatchorder" o ON o."dispatchorderid" = lo."dispatchorderid" JOIN dbo."client" c ON c."clientid" = o."dispatchtoclientid"
            WHERE lo."dispatchloadid" = t."dispatchloadid"),
           (SELECT string_agg(DISTINCT o."dispatchtofulladdress", '; ') FROM dbo."dispatchloadorder" lo
            JOIN dbo."dispatchorder" o ON o."dispatchorderid" = lo."dispatchorderid" WHERE lo."dispatchloadid" = t."dispatchloadid"),
           t."ischargeable"
    FROM dbo."dispatchload" t
    WHERE ($1 IS NULL OR t."haulierid" = $1)
      AND ($2 IS NULL OR t."loadtypeid" = $2)
      AND ($3 IS NULL OR t."dispatchdate" >= $3)
      AND ($4 IS NULL OR t."dispatchdate" <= $4)
      AND ($5 IS NULL OR CASE WHEN $5 = -1 THEN coalesce(t."filterdispatchloadstatusid", 1) NOT IN (3, 4)
                              ELSE coalesce(t."filterdispatchloadstatusid", 1) = $5 END)
      AND ($6 IS NULL OR t."dispatchloadno" = $6)
      AND (NOT coalesce($7, false) OR t."ischargeable")
    ORDER BY t."dispatchloadid"
$$;
