-- Consignment order lines by their match type (SalesOrder.Details' lines tab and the filters of the asset
-- screens), written by hand. The match type filters offer the composite values of Enums.AssetMatchType (-5 All
-- Original, the tab's first choice, -4 All, -3 All Checked In, -2 All Except Foreign, -1 All Foreign) before the
-- match types; a screen of checked-in assets (IsAllCheckedInAsset) is offered only the checked-in ones.
-- 210_functions_silos.sql leaves these procedures to this file.

CREATE TYPE dbo."usp_getassetmatchtype_row" AS ("assetmatchtypeid" integer, "assetmatchtypename" text, "isallcheckedinasset" boolean);
CREATE FUNCTION dbo.usp_GetAssetMatchType(IsAllCheckedInAsset boolean DEFAULT NULL)
RETURNS SETOF dbo."usp_getassetmatchtype_row" LANGUAGE sql STABLE AS $$
    SELECT c.id, c.name, coalesce($1, false)
    FROM (VALUES (-5, 'All Original', 1), (-4, 'All', 2), (-3, 'All Checked In', 3), (-2, 'All Except Foreign', 4),
                 (-1, 'All Foreign', 5)) c(id, name, sortorder)
    WHERE NOT coalesce($1, false) OR c.id >= -3
    UNION ALL
    SELECT t.assetmatchtypeid, t.assetmatchtypename, t.isallcheckedinasset
    FROM dbo.assetmatchtype t
    WHERE NOT coalesce($1, false) OR t.assetmatchtypeid NOT IN (5, 6, 12)
    ORDER BY 1
$$;

-- A line's match type: Filter Asset Match Type picks a composite value or one match type.
CREATE TYPE dbo."usp_getsalesorderline_list_row" AS ("assetserialno" text, "salesorderid" integer, "assetmatchtypename" text, "assetstatusid" integer, "assetid" integer, "assetstatusname" text, "badgeclientname" text, "clientpalletref" text, "consignmentclientname" text, "dispatchorderid" integer, "dispatchordernotext" text, "hasdispatchorderid" integer, "labelclientname" text, "manufacturerserialno" text, "moduleserialno" text, "salesorderlineid" integer, "salesorderno" integer, "trafficlightid" integer, "filterassetmatchtypeid" integer, "transferfromoriginatorclientname" text, "transferfromsalesorderid" integer, "transferfromsalesorderno" text, "transfertosalesorderid" integer, "transfertosalesorderno" text, "hasassetid" integer, "hastransferfromsalesorderid" integer, "hastransfertosalesorderid" integer, "hasdropdown" boolean, "originalassetmodelname" text, "originalassettypename" text, "originalmanufacturername" text, "originalmanufactureyear" integer, "originalservicecontractid" integer, "originalservicecontractname" text, "originalservicetypeid" integer, "servicecontractname" text, "hasservicecontractid" integer, "servicecontractid" integer, "hasoriginalservicecontractid" integer, "suggestedownerclientname" text, "stocklayerstocklocationfullname" text, "returnreasonname" text, "trackingcode" text, "salesorderlineinvoicestatusname" text);
CREATE FUNCTION dbo."usp_getsalesorderline_list"("salesorderid" integer DEFAULT NULL, "assetstatusid" integer DEFAULT NULL, "filterassetmatchtypeid" integer DEFAULT NULL, "originalservicecontractid" integer DEFAULT NULL, "originalservicetypeid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_list_row" LANGUAGE sql STABLE AS $$
    SELECT t."assetserialno",
           t."salesorderid",
           (SELECT x."assetmatchtypename" FROM dbo."assetmatchtype" x WHERE x."assetmatchtypeid" = t."assetmatchtypeid"),
           t."assetstatusid",
           t."assetid",
           (SELECT x."assetstatusname" FROM dbo."assetstatus" x WHERE x."assetstatusid" = t."assetstatusid"),
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."badgeclientid"),
           t."clientpalletref",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."consignmentclientid"),
           t."dispatchorderid",
           t."dispatchordernotext",
           t."hasdispatchorderid",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."labelclientid"),
           coalesce(t."manufacturerserialno", a."manufacturerserialno"),
           coalesce(t."moduleserialno", a."moduleserialno"),
           t."salesorderlineid",
           t."salesorderno",
           t."trafficlightid",
           t."filterassetmatchtypeid",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = f."originatorclientid"),
           f."salesorderid",
           f."salesorderno"::text,
           o."salesorderid",
           o."salesorderno"::text,
           t."hasassetid",
           CASE WHEN f."salesorderid" IS NOT NULL THEN 1 END,
           CASE WHEN o."salesorderid" IS NOT NULL THEN 1 END,
           -- its menu has an item to open: the asset, a contract, the dispatch order or a transfer order
           coalesce(t."assetid", t."originalservicecontractid", t."servicecontractid", t."dispatchorderid", f."salesorderid", o."salesorderid") IS NOT NULL,
           (SELECT x."assetmodelname" FROM dbo."assetmodel" x WHERE x."assetmodelid" = t."originalassetmodelid"),
           (SELECT x."assettypename" FROM dbo."assettype" x WHERE x."assettypeid" = t."originalassettypeid"),
           (SELECT x."manufacturername" FROM dbo."manufacturer" x WHERE x."manufacturerid" = t."originalmanufacturerid"),
           t."originalmanufactureyear",
           t."originalservicecontractid",
           (SELECT x."servicecontractname" FROM dbo."servicecontract" x WHERE x."servicecontractid" = t."originalservicecontractid"),
           t."originalservicetypeid",
           (SELECT x."servicecontractname" FROM dbo."servicecontract" x WHERE x."servicecontractid" = t."servicecontractid"),
           t."hasservicecontractid",
           t."servicecontractid",
           t."hasoriginalservicecontractid",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."suggestedownerclientid"),
           t."stocklayerstocklocationfullname",
           (SELECT x."returnreasonname" FROM dbo."returnreason" x WHERE x."returnreasonid" = t."returnreasonid"),
           t."trackingcode",
           t."salesorderlineinvoicestatusname"
    FROM dbo."salesorderline" t
    LEFT JOIN dbo."asset" a ON a."assetid" = t."assetid"
    -- transferred to: the transfer order that holds the line; from: the order the line's asset was on when its
    -- own order (a transfer order) took it
    LEFT JOIN LATERAL (SELECT y.* FROM dbo."salesordertransferline" x JOIN dbo."salesorder" y ON y."salesorderid" = x."salesorderid"
                       WHERE x."salesorderlineid" = t."salesorderlineid" AND x."salesorderid" <> t."salesorderid"
                       ORDER BY x."salesordertransferlineid" DESC LIMIT 1) o ON true
    LEFT JOIN LATERAL (SELECT y.* FROM dbo."salesordertransferline" x JOIN dbo."salesorder" y ON y."salesorderid" = x."currentsalesorderid"
                       WHERE x."salesorderid" = t."salesorderid" AND x."currentsalesorderid" <> t."salesorderid"
                       AND (x."assetid" = t."assetid" OR upper(x."assetserialno") = upper(t."assetserialno"))
                       ORDER BY x."salesordertransferlineid" DESC LIMIT 1) f ON true
    WHERE ($1 IS NULL OR t."salesorderid" = $1)
      AND ($2 IS NULL OR t."assetstatusid" = $2)
      AND dbo.SalesOrderLine_IsMatchType(t, $3)
      AND ($4 IS NULL OR t."originalservicecontractid" = $4)
    ORDER BY t."salesorderlineid"
$$;
