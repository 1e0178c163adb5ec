-- Conveyor and stocktake lists and lookups, written by hand: each applies every parameter its
-- callers send, and works out from the rows that hold them the names, counts, texts and flags the screens read
-- (the generated forms returned stored columns nothing writes). Traffic lights without a rule stay as stored.
-- 210_functions_silos.sql leaves these procedures to this file.

-- Which stocktake item statuses the Stocktake Details filters offer: a user can pick each status that a row is
-- given (not Unrecognised or Duplicate, which only a scan shows); asset statuses and item (stock location) statuses.
UPDATE dbo.stocktakeitemstatus s SET isuseroption = s.stocktakeitemstatusid NOT IN (4, 5),
    isallasset = s.stocktakeitemstatusid IN (1, 2, 3, 6) OR s.stocktakeitemstatusid BETWEEN 13 AND 19,
    isallitem = s.stocktakeitemstatusid IN (1, 2, 3, 6) OR s.stocktakeitemstatusid BETWEEN 7 AND 12;

-- Conveyor Asset (a Re-Sort call's row).
CREATE TYPE dbo."usp_getconveyorasset_row" AS ("conveyorassetid" integer, "errormessage" text, "warningmessage" text, "laneno" text);
CREATE FUNCTION dbo."usp_getconveyorasset"("conveyorassetid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getconveyorasset_row" LANGUAGE sql STABLE AS $$
    SELECT t."conveyorassetid", t."errormessage", t."warningmessage", t."laneno"
    FROM dbo."conveyorasset" t
    WHERE ($1 IS NULL OR t."conveyorassetid" = $1)
    ORDER BY t."conveyorassetid"
$$;

-- The conveyor modes; IsConveyorOutput keeps the modes that send stock cages to lanes.
CREATE TYPE dbo."usp_getconveyormode_row" AS ("conveyormodeid" integer, "ischeckin" boolean, "ispostcheckinresort" boolean, "modename" text, "isdispatchpick" boolean, "isstocktakeresort" boolean, "isconveyoroutput" boolean, "isdispatchpalletresort" boolean);
CREATE FUNCTION dbo."usp_getconveyormode"("conveyormodeid" integer DEFAULT NULL, "isconveyoroutput" boolean DEFAULT NULL)
RETURNS SETOF dbo."usp_getconveyormode_row" LANGUAGE sql STABLE AS $$
    SELECT t."conveyormodeid", t."ischeckin", t."ispostcheckinresort", t."modename", t."isdispatchpick", t."isstocktakeresort",
           t."isconveyoroutput", t."isdispatchpalletresort"
    FROM dbo."conveyormode" t
    WHERE ($1 IS NULL OR t."conveyormodeid" = $1) AND (NOT coalesce($2, false) OR t."isconveyoroutput")
    ORDER BY t."conveyormodeid"
$$;

-- Conveyor Settings' Dispatch Order: the dispatch order of a stock cage's Dispatch Pick (4) output row, with its number.
CREATE TYPE dbo."usp_getconveyoroutput_bystockcagestocklocationid_row" AS ("dispatchorderid" integer, "dispatchorderno" integer, "stockcagestocklocationid" integer);
CREATE FUNCTION dbo."usp_getconveyoroutput_bystockcagestocklocationid"("stockcagestocklocationid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getconveyoroutput_bystockcagestocklocationid_row" LANGUAGE sql STABLE AS $$
    SELECT t."dispatchorderid", coalesce(d."dispatchorderno", d."dispatchorderid"), t."stockcagestocklocationid"
    FROM dbo."conveyoroutput" t
    JOIN dbo."dispatchorder" d ON d."dispatchorderid" = t."dispatchorderid"
    WHERE t."stockcagestocklocationid" = $1 AND t."conveyormodeid" = 4
    ORDER BY t."conveyoroutputid"
$$;

-- Conveyor CI Movements: assets checked in from the conveyor (their line has its API call) and moved into a
-- stock cage, from the conveyor lane; Show My Items Only keeps the user's moves, Show Last 10 the latest ten.
CREATE TYPE dbo."usp_getmovement_checkinmovedfromconveyorlist_row" AS ("addedbyuserintials" text, "addeddatetime" timestamp, "assetid" integer, "assetmodelname" text, "assetserialno" text, "assettypename" text, "compositeownerclientname" text, "consignmentclientname" text, "iscurrentuser" boolean, "isrecent" boolean, "modelgroupname" text, "movementid" integer, "salesorderid" integer, "servicecontractname" text, "tostocklocationfullname" text, "stockcagestocklocationid" integer, "fromstocklocationname" text);
CREATE FUNCTION dbo."usp_getmovement_checkinmovedfromconveyorlist"("iscurrentuser" boolean DEFAULT NULL, "isrecent" boolean DEFAULT NULL)
RETURNS SETOF dbo."usp_getmovement_checkinmovedfromconveyorlist_row" LANGUAGE sql STABLE AS $$
    SELECT t."addedbyuserinitals", t."addeddatetime", t."assetid",
           (SELECT x."assetmodelname" FROM dbo."assetmodel" x WHERE x."assetmodelid" = t."assetmodelid"),
           t."assetserialno",
           (SELECT x."assettypename" FROM dbo."assettype" x WHERE x."assettypeid" = t."assettypeid"),
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = coalesce(t."compositeownerclientid", l."compositeownerclientid")),
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."consignmentclientid"),
           t."addedbyuid" = dbo.fn_CurrentDBUserID(), coalesce($2, false),
           (SELECT x."modelgroupname" FROM dbo."modelgroup" x WHERE x."modelgroupid" = coalesce(t."modelgroupid", l."modelgroupid")),
           t."movementid", t."salesorderid",
           (SELECT x."servicecontractname" FROM dbo."servicecontract" x WHERE x."servicecontractid" = t."servicecontractid"),
           t."tostocklocationfullname", t."stockcagestocklocationid",
           coalesce(l."conveyorstocklocationname", t."fromstocklocationfullname")
    FROM dbo."movement" t
    JOIN dbo."salesorderline" l ON l."salesorderlineid" = t."salesorderlineid" AND l."assetcheckinid" IS NOT NULL
    WHERE t."istostocklayer" AND (NOT coalesce($1, false) OR t."addedbyuid" = dbo.fn_CurrentDBUserID())
    ORDER BY CASE WHEN $2 THEN t."addeddatetime" END DESC NULLS LAST, t."movementid" LIMIT CASE WHEN $2 THEN 10 END
$$;

-- Stocktake Details: the stocktake with its counts, texts and percentages of handling units (its items' statuses)
-- and of the asset audit (its assets found in, pending in and missing from the audit).
CREATE TYPE dbo."usp_getstocktake_row" AS ("locationid" integer, "stocktakeid" integer, "stocktaketypeid" integer, "stocktakeref" text, "stocktakestocklocationcount" integer, "stocktakedate" date, "missingpercent" numeric, "consignmentclientid" integer, "iscancelled" boolean, "iscomplete" boolean, "stocktakestatusname" text, "trafficlightid" integer, "isnotcancelled" boolean, "missingtext" text, "pendingpercent" numeric, "pendingtext" text, "movementcount" integer, "stocklocationmovementcount" integer, "totalstocktakeassetcount" integer, "totalstocktakeitemcount" integer, "stocktakefullname" text, "expectedindifferenthupercent" numeric, "expectedindifferenthutext" text, "expectedinunexpectedhucount" integer, "missingfromunexpectedhucount" integer, "missinginmissinghupercent" numeric, "missinginmissinghutext" text, "pendinginunexpectedhucount" integer, "pendinginpendinghupercent" numeric, "pendinginpendinghutext" text, "isstockcageassetwithoutresort" boolean, "hasnostocktakeassetauditimport" boolean, "hasstocktakeassetauditimport" boolean, "hasstocktakeassetauditimport_invalidimport" boolean, "hasstocktakeassetauditimport_validimport" boolean, "isassetaudit" boolean, "missingfromassetauditpercent" numeric, "missingfromassetaudittext" text, "pendinginassetaudittext" text, "stocktakeassetauditimport_invalidcount" integer, "stocktakeassetauditimport_validcount" integer, "isnotassetaudit" boolean, "hasnostocktakeassetaudit" boolean, "hasstocktakeassetaudit" boolean, "stocktakeassetauditcount" integer, "pendinginassetauditpercent" numeric, "foundinassetauditpercent" numeric, "foundinassetaudittext" text, "allexpectedpercent" numeric, "allexpectedtext" text, "allunexpectedcount" integer, "isdispatchpalletassetwithresort" boolean);
CREATE FUNCTION dbo."usp_getstocktake"("stocktakeid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getstocktake_row" LANGUAGE sql STABLE AS $$
    SELECT t."locationid", t."stocktakeid", t."stocktaketypeid", t."stocktakeref",
           (SELECT count(*)::int FROM dbo."stocktakestocklocation" x WHERE x."stocktakeid" = t."stocktakeid"),
           t."stocktakedate", t."missingpercent", t."consignmentclientid", t."iscancelled", t."iscomplete",
           (SELECT x."stocktakestatusname" FROM dbo."stocktakestatus" x WHERE x."stocktakestatusid" = t."stocktakestatusid"),
           t."trafficlightid", t."isnotcancelled", t."missingtext", t."pendingpercent", t."pendingtext",
           (SELECT count(*)::int FROM dbo."movement" x WHERE x."stocktakeid" = t."stocktakeid"),
           (SELECT count(*)::int FROM dbo."stocklocationmovement" x WHERE x."stocktakeid" = t."stocktakeid"),
           t."totalstocktakeassetcount", t."totalstocktakeitemcount", t."stocktakefullname",
           dbo.stocktake_percent(i.expectedindifferent, o.original), dbo.stocktake_oftext(i.expectedindifferent, o.original),
           i.expectedinunexpected::int, i.missingfromunexpected::int,
           dbo.stocktake_percent(i.missinginmissing, o.original), dbo.stocktake_oftext(i.missinginmissing, o.original),
           i.pendinginunexpected::int,
           dbo.stocktake_percent(i.pendinginpending, o.original), dbo.stocktake_oftext(i.pendinginpending, o.original),
           t."isstockcageassetwithoutresort", t."hasnostocktakeassetauditimport", t."hasstocktakeassetauditimport",
           t."hasstocktakeassetauditimport_invalidimport", t."hasstocktakeassetauditimport_validimport", t."isassetaudit",
           dbo.stocktake_percent(a.missing, a.total), dbo.stocktake_oftext(a.missing, a.total), dbo.stocktake_oftext(a.pending, a.total),
           t."stocktakeassetauditimport_invalidcount", t."stocktakeassetauditimport_validcount", t."isnotassetaudit",
           t."hasnostocktakeassetaudit", t."hasstocktakeassetaudit",
           (SELECT count(*)::int FROM dbo."stocktakeassetaudit" x WHERE x."stocktakeid" = t."stocktakeid"),
           dbo.stocktake_percent(a.pending, a.total), dbo.stocktake_percent(a.found, a.total), dbo.stocktake_oftext(a.found, a.total),
           t."allexpectedpercent", t."allexpectedtext", t."allunexpectedcount", t."isdispatchpalletassetwithresort"
    FROM dbo."stocktake" t
    CROSS JOIN LATERAL (SELECT sum(l."originalcount") AS original FROM dbo."stocktakestocklocation" l WHERE l."stocktakeid" = t."stocktakeid") o
    CROSS JOIN LATERAL (SELECT count(*) FILTER (WHERE x."stocktakeitemstatusid" = 7) AS expectedindifferent,
                               count(*) FILTER (WHERE x."stocktakeitemstatusid" = 8) AS pendinginunexpected,
                               count(*) FILTER (WHERE x."stocktakeitemstatusid" = 9) AS expectedinunexpected,
                               count(*) FILTER (WHERE x."stocktakeitemstatusid" = 10) AS missingfromunexpected,
                               count(*) FILTER (WHERE x."stocktakeitemstatusid" = 11) AS missinginmissing,
                               count(*) FILTER (WHERE x."stocktakeitemstatusid" = 12) AS pendinginpending
                        FROM dbo."stocktakeitem" x WHERE x."stocktakeid" = t."stocktakeid") i
    CROSS JOIN LATERAL (SELECT count(*) AS total, count(*) FILTER (WHERE x."isallfoundinassetaudit") AS found,
                               count(*) FILTER (WHERE x."stocktakeitemstatusid" = 13) AS pending,
                               count(*) FILTER (WHERE x."stocktakeitemstatusid" = 16) AS missing
                        FROM dbo."stocktakeasset" x WHERE x."stocktakeid" = t."stocktakeid") a
    WHERE ($1 IS NULL OR t."stocktakeid" = $1)
    ORDER BY t."stocktakeid"
$$;

-- Stocktakes: by location, type, client, status, the ref typed (in any case) and the stocktake date (the day of Date To included).
CREATE TYPE dbo."usp_getstocktake_list_row" AS ("locationid" integer, "locationname" text, "stocktakeid" integer, "stocktakeref" text, "stocktaketypeid" integer, "stocktaketypename" text, "stocktakedate" date, "consignmentclientid" integer, "consignmentclientname" text, "stocktakestatusid" integer, "stocktakestatusname" text, "trafficlightid" integer);
CREATE FUNCTION dbo."usp_getstocktake_list"("locationid" integer DEFAULT NULL, "stocktakeref" text DEFAULT NULL, "stocktaketypeid" integer DEFAULT NULL, "datefrom" date DEFAULT NULL, "dateto" date DEFAULT NULL, "consignmentclientid" integer DEFAULT NULL, "stocktakestatusid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getstocktake_list_row" LANGUAGE sql STABLE AS $$
    SELECT t."locationid",
           (SELECT x."locationname" FROM dbo."location" x WHERE x."locationid" = t."locationid"),
           t."stocktakeid", t."stocktakeref", t."stocktaketypeid",
           (SELECT x."stocktaketypename" FROM dbo."stocktaketype" x WHERE x."stocktaketypeid" = t."stocktaketypeid"),
           t."stocktakedate", t."consignmentclientid",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."consignmentclientid"),
           t."stocktakestatusid",
           (SELECT x."stocktakestatusname" FROM dbo."stocktakestatus" x WHERE x."stocktakestatusid" = t."stocktakestatusid"),
           t."trafficlightid"
    FROM dbo."stocktake" t
    WHERE ($1 IS NULL OR t."locationid" = $1)
      AND (nullif(btrim($2), '') IS NULL OR upper(t."stocktakeref") = upper(btrim($2)))
      AND ($3 IS NULL OR t."stocktaketypeid" = $3)
      AND ($4 IS NULL OR t."stocktakedate" >= $4) AND ($5 IS NULL OR t."stocktakedate" <= $5)
      AND ($6 IS NULL OR t."consignmentclientid" = $6)
      AND ($7 IS NULL OR t."stocktakestatusid" = $7)
    ORDER BY t."stocktakeid"
$$;

-- A scanned stocktake asset for its editor, with what its asset, type, contract and stocktake say of it.
CREATE TYPE dbo."usp_getstocktakeasset_row" AS ("assetid" integer, "assetmodelid" integer, "assetserialno" text, "assetstatusid" integer, "assetstatusname" text, "assettypeid" integer, "assettypename" text, "badgeclientid" integer, "consignmentclientname" text, "hasmoduleserialno" boolean, "isassetmodelreq" boolean, "isbadgeclientreq" boolean, "iscompositemoduleserialnoreq" boolean, "islabelclientreq" boolean, "ismanufacturerserialnoreq" boolean, "ismoduleserialnoreq" boolean, "labelclientid" integer, "manufacturerid" integer, "manufacturerserialno" text, "manufactureyear" integer, "modelgroupname" text, "moduleserialno" text, "servicecontractname" text, "stocktakeassetid" integer, "stocktakestocklocationid" integer, "stocktakeid" integer, "assetstatustrafficlightid" integer, "stocktakeitemstatusid" integer, "stocktakeitemstatustrafficlightid" integer, "servicecontractid" integer, "filerefid" integer, "isallfoundinassetaudit" boolean, "consignmentclientid" integer, "compositeownerclientname" text, "returnreasonname" text, "locationid" integer, "dispatchorderavailabletoprocessbyuid" integer, "dispatchorderid" integer, "dispatchorderno" integer, "isallinvalidasset" boolean, "isdispatchpalletassetwithresort" boolean, "isgasregulator" boolean);
CREATE FUNCTION dbo."usp_getstocktakeasset"("stocktakeassetid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getstocktakeasset_row" LANGUAGE sql STABLE AS $$
    SELECT t."assetid", t."assetmodelid", t."assetserialno", t."assetstatusid",
           (SELECT x."assetstatusname" FROM dbo."assetstatus" x WHERE x."assetstatusid" = t."assetstatusid"),
           t."assettypeid",
           (SELECT x."assettypename" FROM dbo."assettype" x WHERE x."assettypeid" = t."assettypeid"),
           t."badgeclientid",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."consignmentclientid"),
           coalesce(y."hasmoduleserialno", a."hasmoduleserialno", false),
           coalesce(a."isassetmodelreq", false), coalesce(a."isbadgeclientreq", false), coalesce(a."iscompositemoduleserialnoreq", false),
           coalesce(a."islabelclientreq", false), coalesce(a."ismanufacturerserialnoreq", false), coalesce(a."ismoduleserialnoreq", false),
           t."labelclientid", t."manufacturerid", t."manufacturerserialno", t."manufactureyear",
           (SELECT x."modelgroupname" FROM dbo."modelgroup" x WHERE x."modelgroupid" = a."modelgroupid"),
           t."moduleserialno",
           (SELECT x."servicecontractname" FROM dbo."servicecontract" x WHERE x."servicecontractid" = a."servicecontractid"),
           t."stocktakeassetid", t."stocktakestocklocationid", t."stocktakeid",
           t."assetstatustrafficlightid", t."stocktakeitemstatusid", t."stocktakeitemstatustrafficlightid",
           a."servicecontractid", t."filerefid", t."isallfoundinassetaudit", t."consignmentclientid",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = coalesce(a."compositeownerclientid", a."ownerclientid")),
           (SELECT x."returnreasonname" FROM dbo."returnreason" x WHERE x."returnreasonid" = a."returnreasonid"),
           coalesce(k."locationid", a."locationid"), a."dispatchorderavailabletoprocessbyuid", a."dispatchorderid",
           (SELECT coalesce(x."dispatchorderno", x."dispatchorderid") FROM dbo."dispatchorder" x WHERE x."dispatchorderid" = a."dispatchorderid"),
           coalesce(a."isallinvalidasset", false), coalesce(k."stocktaketypeid" = 5, false), coalesce(y."isgasregulator", false)
    FROM dbo."stocktakeasset" t
    LEFT JOIN dbo."asset" a ON a."assetid" = t."assetid"
    LEFT JOIN dbo."assettype" y ON y."assettypeid" = coalesce(t."assettypeid", a."assettypeid")
    LEFT JOIN dbo."stocktake" k ON k."stocktakeid" = t."stocktakeid"
    WHERE ($1 IS NULL OR t."stocktakeassetid" = $1)
    ORDER BY t."stocktakeassetid"
$$;

-- The stocktake's asset audit, each row with the re-sort and photo of its asset's scan on the stocktake.
CREATE TYPE dbo."usp_getstocktakeassetaudit_row" AS ("assetid" integer, "assetmodelname" text, "assetserialno" text, "assettypename" text, "consignmentclientname" text, "expectedstocklayerstocklocationfullname" text, "resortstocklayerstocklocationfullname" text, "stocktakeassetauditid" integer, "stocktakeid" integer, "stocktakeitemstatusname" text, "trafficlightid" integer, "hasresort" boolean, "filerefid" integer, "hasfilerefid" integer, "expectedstocklocationid" integer, "resortstocklocationid" integer);
CREATE FUNCTION dbo."usp_getstocktakeassetaudit"("stocktakeid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getstocktakeassetaudit_row" LANGUAGE sql STABLE AS $$
    SELECT t."assetid", t."assetmodelname", t."assetserialno", t."assettypename", t."consignmentclientname",
           t."expectedstocklayerstocklocationfullname", s."resortstocklayerstocklocationfullname", t."stocktakeassetauditid",
           t."stocktakeid", t."stocktakeitemstatusname", t."trafficlightid", coalesce(s."hasresort", false), s."filerefid",
           (s."filerefid" IS NOT NULL)::int, t."expectedstocklocationid",
           (SELECT l."stocklocationid" FROM dbo."stocklocation" c JOIN dbo."stocklocation" l ON l."parentstocklocationid" = c."stocklocationid"
                AND l."stocklocationtypeid" = 4 AND c."stocklocationtypeid" = 3
            WHERE c."stocklocationname" || ' - L' || l."stocklocationname" = s."resortstocklayerstocklocationfullname" LIMIT 1)
    FROM dbo."stocktakeassetaudit" t
    LEFT JOIN LATERAL (SELECT x.* FROM dbo."stocktakeasset" x WHERE x."stocktakeid" = t."stocktakeid" AND x."assetid" = t."assetid"
                       ORDER BY x."stocktakeassetid" DESC LIMIT 1) s ON true
    WHERE ($1 IS NULL OR t."stocktakeid" = $1)
    ORDER BY t."stocktakeassetauditid"
$$;

-- A scanned stocktake item for its editor, with the stocktake place it was scanned in.
CREATE TYPE dbo."usp_getstocktakeitem_row" AS ("stocklocationname" text, "stocktakeitemid" integer, "stocktakestocklocationid" integer, "stocklocationstocklocationname" text, "parenthandlingunitstocklocationname" text, "stocktakeitemstatusid" integer, "stocktakeitemstatusname" text, "trafficlightid" integer, "stocktakeid" integer);
CREATE FUNCTION dbo."usp_getstocktakeitem"("stocktakeitemid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getstocktakeitem_row" LANGUAGE sql STABLE AS $$
    SELECT t."stocklocationname", t."stocktakeitemid", t."stocktakestocklocationid",
           (SELECT x."stocklocationname" FROM dbo."stocktakestocklocation" x WHERE x."stocktakestocklocationid" = t."stocktakestocklocationid"),
           t."parenthandlingunitstocklocationname", t."stocktakeitemstatusid",
           (SELECT x."stocktakeitemstatusname" FROM dbo."stocktakeitemstatus" x WHERE x."stocktakeitemstatusid" = t."stocktakeitemstatusid"),
           t."trafficlightid", t."stocktakeid"
    FROM dbo."stocktakeitem" t
    WHERE ($1 IS NULL OR t."stocktakeitemid" = $1)
    ORDER BY t."stocktakeitemid"
$$;

-- The statuses a filter offers: IsUserOption those a user picks, IsAllAsset the assets', IsAllItem the items'.
CREATE TYPE dbo."usp_getstocktakeitemstatus_row" AS ("stocktakeitemstatusid" integer, "stocktakeitemstatusname" text, "trafficlightid" integer, "isuseroption" boolean, "isallasset" boolean, "isallitem" boolean);
CREATE FUNCTION dbo."usp_getstocktakeitemstatus"("stocktakeitemstatusid" integer DEFAULT NULL, "isuseroption" boolean DEFAULT NULL, "isallasset" boolean DEFAULT NULL, "isallitem" boolean DEFAULT NULL)
RETURNS SETOF dbo."usp_getstocktakeitemstatus_row" LANGUAGE sql STABLE AS $$
    SELECT t."stocktakeitemstatusid", t."stocktakeitemstatusname", t."trafficlightid", t."isuseroption", t."isallasset", t."isallitem"
    FROM dbo."stocktakeitemstatus" t
    WHERE ($1 IS NULL OR t."stocktakeitemstatusid" = $1) AND (NOT coalesce($2, false) OR t."isuseroption")
      AND (NOT coalesce($3, false) OR t."isallasset") AND (NOT coalesce($4, false) OR t."isallitem")
    ORDER BY t."stocktakeitemstatusid"
$$;

-- A stocktake place with its stocktake's kind.
CREATE TYPE dbo."usp_getstocktakestocklocation_row" AS ("haspending" boolean, "isassetaudit" boolean, "stocklocationname" text, "stocktakestocklocationid" integer, "stocklocationid" integer, "stocktakeid" integer, "locationid" integer, "stocktaketypeid" integer, "isdispatchpalletassetwithresort" boolean);
CREATE FUNCTION dbo."usp_getstocktakestocklocation"("stocktakestocklocationid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getstocktakestocklocation_row" LANGUAGE sql STABLE AS $$
    SELECT t."haspending", coalesce(k."isassetaudit", false), t."stocklocationname", t."stocktakestocklocationid", t."stocklocationid",
           t."stocktakeid", t."locationid", t."stocktaketypeid", coalesce(k."stocktaketypeid" = 5, false)
    FROM dbo."stocktakestocklocation" t
    LEFT JOIN dbo."stocktake" k ON k."stocktakeid" = t."stocktakeid"
    WHERE ($1 IS NULL OR t."stocktakestocklocationid" = $1)
    ORDER BY t."stocktakestocklocationid"
$$;

-- A stocktake's dispatch pallets, with who completed each.
CREATE TYPE dbo."usp_getstocktakestocklocation_dispatchpalletlist_row" AS ("stocktakeid" integer, "stocktakestocklocationid" integer, "completeddatetime" timestamp, "completedbyuserinitials" text, "expectedcount" integer, "originalcount" integer, "unexpectedcount" integer, "stocklocationname" text, "missingcount" integer, "isnotcomplete" boolean, "pendingcount" integer, "stocklocationid" integer, "stocktakestatusname" text, "trafficlightid" integer, "locationname" text);
CREATE FUNCTION dbo."usp_getstocktakestocklocation_dispatchpalletlist"("stocklocationname" text DEFAULT NULL, "stocktakeid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getstocktakestocklocation_dispatchpalletlist_row" LANGUAGE sql STABLE AS $$
    SELECT t."stocktakeid", t."stocktakestocklocationid", t."completeddatetime", t."completedbyuserinitials", t."expectedcount",
           t."originalcount", t."unexpectedcount", t."stocklocationname", t."missingcount", t."isnotcomplete", t."pendingcount",
           t."stocklocationid", t."stocktakestatusname", t."trafficlightid",
           (SELECT x."locationname" FROM dbo."location" x WHERE x."locationid" = t."locationid")
    FROM dbo."stocktakestocklocation" t
    WHERE ($1 IS NULL OR upper(t."stocklocationname") = upper($1))
      AND ($2 IS NULL OR t."stocktakeid" = $2)
    ORDER BY t."stocktakestocklocationid"
$$;

-- Places of stocktakes for drop-downs: IsInternal keeps internal stock cages, IsNotCompleteOrCancelled those still
-- to count on an open stocktake, IsStockCageAssetWithResort those of "Stock Cage Asset With Resort" stocktakes.
CREATE TYPE dbo."usp_getstocktakestocklocation_simplelist_row" AS ("stocklocationname" text, "stocktakestocklocationid" integer, "iscomplete" boolean, "stocktakeid" integer, "isinternal" boolean, "isnotcompleteorcancelled" boolean, "isstockcageassetwithresort" boolean);
CREATE FUNCTION dbo."usp_getstocktakestocklocation_simplelist"("stocktakestocklocationid" integer DEFAULT NULL, "stocktakeid" integer DEFAULT NULL, "isinternal" boolean DEFAULT NULL, "isnotcompleteorcancelled" boolean DEFAULT NULL, "isstockcageassetwithresort" boolean DEFAULT NULL)
RETURNS SETOF dbo."usp_getstocktakestocklocation_simplelist_row" LANGUAGE sql STABLE AS $$
    SELECT * FROM (
        SELECT t."stocklocationname", t."stocktakestocklocationid", coalesce(t."iscomplete", false), t."stocktakeid",
               coalesce(c."isinternal", t."isinternal", false) AS isinternal,
               NOT coalesce(t."iscomplete", false) AND coalesce(k."stocktakestatusid" = 1, false) AS isnotcompleteorcancelled,
               coalesce(k."stocktaketypeid" = 2, false) AS isstockcageassetwithresort
        FROM dbo."stocktakestocklocation" t
        JOIN dbo."stocktake" k ON k."stocktakeid" = t."stocktakeid"
        LEFT JOIN dbo."stocklocation" c ON c."stocklocationid" = t."stocklocationid"
        WHERE ($1 IS NULL OR t."stocktakestocklocationid" = $1) AND ($2 IS NULL OR t."stocktakeid" = $2)
        ORDER BY t."stocktakestocklocationid") s
    WHERE (NOT coalesce($3, false) OR s.isinternal) AND (NOT coalesce($4, false) OR s.isnotcompleteorcancelled)
      AND (NOT coalesce($5, false) OR s.isstockcageassetwithresort)
$$;

-- A stock location stocktake's places, with the counts of their items by handling unit status.
CREATE TYPE dbo."usp_getstocktakestocklocation_stocklocationlist_row" AS ("completedbyuserinitials" text, "completeddatetime" timestamp, "expectedcount" integer, "isnotcomplete" boolean, "missingcount" integer, "originalcount" integer, "pendingcount" integer, "stocklocationid" integer, "stocktakeid" integer, "stocktakestatusname" text, "stocktakestocklocationid" integer, "trafficlightid" integer, "unexpectedcount" integer, "expectedindifferenthucount" integer, "expectedinunexpectedhucount" integer, "missingfromunexpectedhucount" integer, "missinginmissinghucount" integer, "pendinginunexpectedhucount" integer, "pendinginpendinghucount" integer);
CREATE FUNCTION dbo."usp_getstocktakestocklocation_stocklocationlist"("stocktakeid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getstocktakestocklocation_stocklocationlist_row" LANGUAGE sql STABLE AS $$
    SELECT t."completedbyuserinitials", t."completeddatetime", t."expectedcount", t."isnotcomplete", t."missingcount",
           t."originalcount", t."pendingcount", t."stocklocationid", t."stocktakeid", t."stocktakestatusname",
           t."stocktakestocklocationid", t."trafficlightid", t."unexpectedcount",
           (SELECT count(*)::int FROM dbo."stocktakeitem" x WHERE x."stocktakestocklocationid" = t."stocktakestocklocationid" AND x."stocktakeitemstatusid" = 7),
           (SELECT count(*)::int FROM dbo."stocktakeitem" x WHERE x."stocktakestocklocationid" = t."stocktakestocklocationid" AND x."stocktakeitemstatusid" = 9),
           (SELECT count(*)::int FROM dbo."stocktakeitem" x WHERE x."stocktakestocklocationid" = t."stocktakestocklocationid" AND x."stocktakeitemstatusid" = 10),
           (SELECT count(*)::int FROM dbo."stocktakeitem" x WHERE x."stocktakestocklocationid" = t."stocktakestocklocationid" AND x."stocktakeitemstatusid" = 11),
           (SELECT count(*)::int FROM dbo."stocktakeitem" x WHERE x."stocktakestocklocationid" = t."stocktakestocklocationid" AND x."stocktakeitemstatusid" = 8),
           (SELECT count(*)::int FROM dbo."stocktakeitem" x WHERE x."stocktakestocklocationid" = t."stocktakestocklocationid" AND x."stocktakeitemstatusid" = 12)
    FROM dbo."stocktakestocklocation" t
    WHERE ($1 IS NULL OR t."stocktakeid" = $1)
    ORDER BY t."stocktakestocklocationid"
$$;
