-- Consignment Loads (Silos/SalesOrderLoad): a load's cancelled text is a text (when it was cancelled, 255's
-- usp_ProcessSalesOrderLoad_Cancel), as SalesOrderLoad.Details reads it; its originators are its orders'. Of its orders
-- not cancelled: Delivered when all are delivered, Delivered Partial when some are, Complete when all are complete (Order
-- Complete or Fully Invoiced, as the orders list's All Not Complete counts them, 257).
-- 210_functions_silos.sql leaves this procedure to this file.
DO $$ BEGIN
    IF (SELECT data_type FROM information_schema.columns WHERE table_schema = 'dbo' AND table_name = 'salesorderload'
        AND column_name = 'cancelledtext') = 'boolean' THEN
        ALTER TABLE dbo.salesorderload ALTER COLUMN cancelledtext DROP DEFAULT, ALTER COLUMN cancelledtext DROP NOT NULL,
            ALTER COLUMN cancelledtext TYPE text USING NULL;
    END IF;
END $$;

-- A load's originators: the originator clients of its orders, by name.
CREATE FUNCTION dbo.SalesOrderLoad_OriginatorNames(SalesOrderLoadID integer)
RETURNS text LANGUAGE sql STABLE AS $$
    SELECT string_agg(DISTINCT c.clientname, ', ') FROM dbo.salesorder o JOIN dbo.client c ON c.clientid = o.originatorclientid
    WHERE o.salesorderloadid = $1
$$;

CREATE TYPE dbo."usp_getsalesorderload_row" AS ("drivername" text, "haulierbookingref" text, "haulierid" integer, "loadtypeid" integer, "notes" text, "salesorderloadid" integer, "vehiclereg" text, "salesordercount" integer, "scheduledcollectiondate" date, "scheduleddeliverydate" date, "salesorderloadstatusname" text, "trafficlightid" integer, "iscancelled" boolean, "iscomplete" boolean, "isdelivered" boolean, "addedtext" text, "cancelledtext" text, "loadfullname" text, "isdeliveredpartial" boolean, "originatorclientnametext" text, "loadnotext" text);
CREATE FUNCTION dbo."usp_getsalesorderload"("salesorderloadid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderload_row" LANGUAGE sql STABLE AS $$
    SELECT t."drivername",
           t."haulierbookingref",
           t."haulierid",
           t."loadtypeid",
           t."notes",
           t."salesorderloadid",
           t."vehiclereg",
           (SELECT count(*)::int FROM dbo."salesorder" x WHERE x."salesorderloadid" = t."salesorderloadid"),
           t."scheduledcollectiondate",
           t."scheduleddeliverydate",
           t."salesorderloadstatusname",
           t."trafficlightid",
           t."iscancelled",
           o.n > 0 AND o.complete = o.n,
           o.n > 0 AND o.delivered = o.n,
           t."addedtext",
           t."cancelledtext",
           t."loadfullname",
           o.delivered > 0 AND o.delivered < o.n,
           dbo.SalesOrderLoad_OriginatorNames(t."salesorderloadid"),
           t."loadnotext"
    FROM dbo."salesorderload" t,
         LATERAL (SELECT count(*) AS n, count(*) FILTER (WHERE x.salesorderstatusid IN (9, 12)) AS complete,
                         count(*) FILTER (WHERE x.actualdeliverydatetime IS NOT NULL OR x.salesorderstatusid NOT IN (1, 2, 11)) AS delivered
                  FROM dbo."salesorder" x WHERE x."salesorderloadid" = t."salesorderloadid" AND x.salesorderstatusid IS DISTINCT FROM 7) o
    WHERE ($1 IS NULL OR t."salesorderloadid" = $1)
    ORDER BY t."salesorderloadid"
$$;
