-- Dispatch loads (Silos/DispatchLoad_List, screen DispatchLoad.List), written by hand because the Silo sends seven
-- filters: haulier, load type, the dispatch date range, the load number and, when true, chargeable loads only,
-- each left out when NULL. FilterDispatchLoadStatusID is taken but not applied: its filter values stand for
-- groups of statuses (composite values), which no column of the load holds. 210_functions_silos.sql leaves
-- this procedure to this file.

CREATE TYPE dbo."usp_getdispatchload_list_row" AS ("dispatchdate" date, "dispatchloadid" integer, "dispatchloadstatusname" text, "dispatchpalletcount" integer, "drivername" text, "haulierid" integer, "hauliername" text, "loadtypeid" integer, "loadtypename" text, "trafficlightid" integer, "vehiclereg" text, "haulierbookingref" text, "filterdispatchloadstatusid" integer, "dispatchloadnotext" text, "dispatchloadno" integer, "isallopen" boolean, "dispatchtoclientnametext" text, "dispatchtoshortaddress" text, "ischargeable" boolean);
CREATE FUNCTION dbo.usp_GetDispatchLoad_List(HaulierID integer DEFAULT NULL, LoadTypeID integer DEFAULT NULL,
        DateFrom date DEFAULT NULL, DateTo date DEFAULT NULL, FilterDispatchLoadStatusID integer DEFAULT NULL,
        DispatchLoadNo integer DEFAULT NULL, IsChargeable boolean DEFAULT NULL)
RETURNS SETOF dbo."usp_getdispatchload_list_row" LANGUAGE sql STABLE AS $$
    SELECT t."dispatchdate",
           t."dispatchloadid",
           t."dispatchloadstatusname",
           t."dispatchpalletcount",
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
           t."dispatchtoclientnametext",
           t."dispatchtoshortaddress",
           t."ischargeable"
    FROM dbo."dispatchload" t
    WHERE ($1 IS NULL OR t."haulierid" = $1)
      AND ($2 IS NULL OR t."loadtypeid" = $2)
      AND ($3 IS NULL OR t."dispatchdate" >= $3)
      AND ($4 IS NULL OR t."dispatchdate" <= $4)
      AND ($6 IS NULL OR t."dispatchloadno" = $6)
      AND (NOT coalesce($7, false) OR t."ischargeable")
    ORDER BY t."dispatchloadid"
$$;
