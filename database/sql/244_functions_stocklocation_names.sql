-- Lists of the asset area that name stock locations: the generated forms (210) read those names
-- from dbo.location by a stock location's ID; here they read the stock location's own name (240's
-- dbo.stocklocation_fullname: a layer as "C12 - L3"). Otherwise as generated.

-- A line of a match type filter's choice: its own match type, or a composite value of Enums.AssetMatchType (375: -5 All
-- Original, -4 All, -3 All Checked In, -2 All Except Foreign, -1 All Foreign); no line (NULL) only for All or none
CREATE FUNCTION dbo.SalesOrderLine_IsMatchType(l dbo.salesorderline, MatchTypeID integer)
RETURNS boolean LANGUAGE sql STABLE AS $$
    SELECT $2 IS NULL OR $2 = -4
        OR ($2 = -5 AND ($1).assetmatchtypeid IS DISTINCT FROM 12) OR ($2 = -3 AND ($1).checkedindate IS NOT NULL)
        OR ($2 = -2 AND NOT (coalesce(($1).isforeignasset, false) OR coalesce(($1).assetmatchtypeid IN (3, 4, 10, 11), false)))
        OR ($2 = -1 AND (coalesce(($1).isforeignasset, false) OR coalesce(($1).assetmatchtypeid IN (3, 4, 10, 11), false)))
        OR coalesce(coalesce(($1).filterassetmatchtypeid, ($1).assetmatchtypeid) = $2, false)
$$;

-- (was generated) Silos/Asset_List: its Stock Item Ref is the cage ("C12", the Layer beside it), its Receipt Ref its order's;
-- the delivery dates are its arrival date's (the Silo narrows by the other filters itself)
CREATE TYPE dbo."usp_getasset_list_row" AS ("assetid" integer, "assetmodelid" integer, "assetserialno" text, "assettypeid" integer, "assettypename" text, "locationid" integer, "manufactureyear" integer, "moduleserialno" text, "assetmatchtypename" text, "assetstatusname" text, "compositedeliverydate" date, "servicecontractname" text, "manufacturerserialno" text, "consignmentclientname" text, "filterassetstatusid" integer, "salesorderno" integer, "trafficlightid" integer, "assetmodelname" text, "manufacturerid" integer, "manufacturername" text, "salesorderlinecount" integer, "badgeclientid" integer, "badgeclientname" text, "labelclientid" integer, "labelclientname" text, "weighbridgeticketname" text, "criticalfailserviceitemshortnotes" text, "isinstorage" boolean, "isnotinstorage" boolean, "salesorderid" integer, "consignmentclientid" integer, "servicecontractid" integer, "lastprocessedtext" text, "filterservicetypeid" integer, "hasnomanufactureyear" boolean, "criticalfailurecategoryid" integer, "criticalfailurecategoryname" text, "instockhandlingunitstocklocationname" text, "instockstockcagestocklocationid" integer, "instockstocklocationstocklocationid" integer, "instockstocklocationstocklocationname" text, "locationname" text, "filterassetmatchtypeid" integer, "modelgroupname" text, "instockdispatchpalletstocklocationid" integer, "isdispatchlayer" boolean, "isinstockanddispatchlayerorstocklayer" boolean, "isstocklayer" boolean, "instockstocklocationname" text, "instockstocklocationno" integer, "compositeownerclientid" integer, "compositeownerclientname" text, "returnreasonid" integer, "returnreasonname" text, "modelgroupid" integer, "workflowtypeid" integer, "workflowtypename" text);
CREATE FUNCTION dbo."usp_getasset_list"("assetmodelid" integer DEFAULT NULL, "assetserialno" text DEFAULT NULL, "assettypeid" integer DEFAULT NULL, "locationid" integer DEFAULT NULL, "manufactureyear" integer DEFAULT NULL, "deliveryfromdate" date DEFAULT NULL, "deliverytodate" date DEFAULT NULL, "filterassetstatusid" integer DEFAULT NULL, "manufacturerid" integer DEFAULT NULL, "badgeclientid" integer DEFAULT NULL, "labelclientid" integer DEFAULT NULL, "isinstorage" boolean DEFAULT NULL, "isnotinstorage" boolean DEFAULT NULL, "salesorderid" integer DEFAULT NULL, "consignmentclientid" integer DEFAULT NULL, "servicecontractid" integer DEFAULT NULL, "filterservicetypeid" integer DEFAULT NULL, "hasnomanufactureyear" boolean DEFAULT NULL, "criticalfailurecategoryid" integer DEFAULT NULL, "instockhandlingunitstocklocationname" text DEFAULT NULL, "instockstocklocationstocklocationid" integer DEFAULT NULL, "filterassetmatchtypeid" integer DEFAULT NULL, "instockstocklocationname" text DEFAULT NULL, "instockstocklocationno" integer DEFAULT NULL, "compositeownerclientid" integer DEFAULT NULL, "returnreasonid" integer DEFAULT NULL, "modelgroupid" integer DEFAULT NULL, "workflowtypeid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getasset_list_row" LANGUAGE sql STABLE AS $$
    SELECT t."assetid",
           t."assetmodelid",
           t."assetserialno",
           t."assettypeid",
           (SELECT x."assettypename" FROM dbo."assettype" x WHERE x."assettypeid" = t."assettypeid"),
           t."locationid",
           t."manufactureyear",
           t."moduleserialno",
           t."assetmatchtypename",
           (SELECT x."assetstatusname" FROM dbo."assetstatus" x WHERE x."assetstatusid" = t."assetstatusid"),
           t."compositedeliverydate",
           (SELECT x."servicecontractname" FROM dbo."servicecontract" x WHERE x."servicecontractid" = t."servicecontractid"),
           t."manufacturerserialno",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."consignmentclientid"),
           t."filterassetstatusid",
           t."salesorderno",
           t."trafficlightid",
           (SELECT x."assetmodelname" FROM dbo."assetmodel" x WHERE x."assetmodelid" = t."assetmodelid"),
           t."manufacturerid",
           (SELECT x."manufacturername" FROM dbo."manufacturer" x WHERE x."manufacturerid" = t."manufacturerid"),
           (SELECT count(*)::int FROM dbo."salesorderline" x WHERE x."assetid" = t."assetid"),
           t."badgeclientid",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."badgeclientid"),
           t."labelclientid",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."labelclientid"),
           (SELECT o.weighbridgeticketname FROM dbo.salesorder o WHERE o.salesorderid = t.salesorderid), -- its order's receipt ref
           t."criticalfailserviceitemshortnotes",
           t."isinstorage",
           t."isnotinstorage",
           t."salesorderid",
           t."consignmentclientid",
           t."servicecontractid",
           t."lastprocessedtext",
           t."filterservicetypeid",
           t.manufactureyear IS NULL,
           t."criticalfailurecategoryid",
           (SELECT x."failurecategoryname" FROM dbo."failurecategory" x WHERE x."failurecategoryid" = t."criticalfailurecategoryid"),
           coalesce(t."instockhandlingunitstocklocationname", CASE WHEN p.stocklocationtypeid = 7 THEN p.stocklocationname END),
           t."instockstockcagestocklocationid",
           t."instockstocklocationstocklocationid",
           dbo.stocklocation_fullname(coalesce(t."instockstocklocationstocklocationid", CASE WHEN p.stocklocationtypeid = 7 THEN p.parentstocklocationid ELSE p.stocklocationid END)),
           (SELECT x."locationname" FROM dbo."location" x WHERE x."locationid" = t."locationid"),
           t."filterassetmatchtypeid",
           (SELECT x."modelgroupname" FROM dbo."modelgroup" x WHERE x."modelgroupid" = t."modelgroupid"),
           t."instockdispatchpalletstocklocationid",
           d.isdispatchlayer, -- picked onto a dispatch pallet's layer, not yet dispatched
           coalesce(t.isinstock, false) AND (d.isdispatchlayer OR coalesce(t.isstocklayer, false)),
           t."isstocklayer",
           c.stocklocationname, -- the Stock Item Ref: its cage ("C4"), the layer in its own column
           t."instockstocklocationno",
           t."compositeownerclientid",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."compositeownerclientid"),
           t."returnreasonid",
           (SELECT x."returnreasonname" FROM dbo."returnreason" x WHERE x."returnreasonid" = t."returnreasonid"),
           t."modelgroupid",
           t."workflowtypeid",
           (SELECT x."workflowtypename" FROM dbo."workflowtype" x WHERE x."workflowtypeid" = t."workflowtypeid")
    FROM dbo."asset" t -- where its cage stands: a handling unit, or a place
    LEFT JOIN dbo.stocklocation c ON c.stocklocationid = t.stockcagestocklocationid AND t.isinstock
    LEFT JOIN dbo.stocklocation p ON p.stocklocationid = c.parentstocklocationid
    LEFT JOIN dbo.salesorderline l ON l.salesorderlineid = t.salesorderlineid -- its line
    CROSS JOIN LATERAL (SELECT coalesce(l.dispatchlayerstocklocationname IS NOT NULL AND l.dispatcheddate IS NULL, false) AS isdispatchlayer) d
    WHERE ($1 IS NULL OR t."assetmodelid" = $1)
      AND ($2 IS NULL OR upper(t."assetserialno") = upper($2))
      AND ($3 IS NULL OR t."assettypeid" = $3)
      AND ($5 IS NULL OR t."manufactureyear" = $5)
      AND ($9 IS NULL OR t."manufacturerid" = $9)
      AND ($10 IS NULL OR t."badgeclientid" = $10)
      AND ($11 IS NULL OR t."labelclientid" = $11)
      AND ($15 IS NULL OR t."consignmentclientid" = $15)
      AND ($6 IS NULL OR t.compositedeliverydate >= $6) AND ($7 IS NULL OR t.compositedeliverydate <= $7) -- its arrival date
      AND ($8 IS NULL OR t.assetstatusid = $8) AND ($17 IS NULL OR EXISTS (SELECT 1 FROM dbo.servicecontract x
           WHERE x.servicecontractid = t.servicecontractid AND x.servicetypeid = $17)) -- the status and service type asked
      AND dbo.SalesOrderLine_IsMatchType(l, $22) -- its line's match type, or a composite value
    ORDER BY t."assetid"
$$;

-- (was generated) Silos/Asset_OverviewList
CREATE TYPE dbo."usp_getasset_overviewlist_row" AS ("assetid" integer, "assetmodelname" text, "assetserialno" text, "assetstatusname" text, "assettypename" text, "locationid" integer, "servicecontractname" text, "trafficlightid" integer, "manufactureyear" integer, "criticalfailurecategoryname" text, "instockstockcagestocklocationname" text, "instockstocklayerstocklocationfullname" text, "instockstocklayerstocklocationname" text, "modelgroupname" text, "compositeownerclientname" text);
CREATE FUNCTION dbo."usp_getasset_overviewlist"("locationid" integer DEFAULT NULL, "manufactureyear" integer DEFAULT NULL, "instockstockcagestocklocationname" text DEFAULT NULL, "instockstocklayerstocklocationname" text DEFAULT NULL)
RETURNS SETOF dbo."usp_getasset_overviewlist_row" LANGUAGE sql STABLE AS $$
    SELECT t."assetid",
           (SELECT x."assetmodelname" FROM dbo."assetmodel" x WHERE x."assetmodelid" = t."assetmodelid"),
           t."assetserialno",
           (SELECT x."assetstatusname" FROM dbo."assetstatus" x WHERE x."assetstatusid" = t."assetstatusid"),
           (SELECT x."assettypename" FROM dbo."assettype" x WHERE x."assettypeid" = t."assettypeid"),
           t."locationid",
           (SELECT x."servicecontractname" FROM dbo."servicecontract" x WHERE x."servicecontractid" = t."servicecontractid"),
           t."trafficlightid",
           t."manufactureyear",
           (SELECT x."failurecategoryname" FROM dbo."failurecategory" x WHERE x."failurecategoryid" = t."criticalfailurecategoryid"),
           dbo.stocklocation_fullname(t."instockstockcagestocklocationid"),
           t."instockstocklayerstocklocationfullname",
           t."instockstocklayerstocklocationname",
           (SELECT x."modelgroupname" FROM dbo."modelgroup" x WHERE x."modelgroupid" = t."modelgroupid"),
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."compositeownerclientid")
    FROM dbo."asset" t
    WHERE ($2 IS NULL OR t."manufactureyear" = $2) AND ($1 IS NULL OR t."locationid" = $1)
      AND ($3 IS NULL OR t."isinstock" AND t."stockcagestocklocationid" = dbo.stocklocation_stockcageid($3))
      AND ($4 IS NULL OR t."isinstock" AND t."stocklayerstocklocationid" IN (SELECT s.stocklocationid FROM dbo.stocklocation s
           WHERE s.stocklocationtypeid = 4 AND s.stocklocationname = btrim($4)))
    ORDER BY t."assetid"
$$;

-- (was generated) Silos/Asset_Query
CREATE TYPE dbo."usp_getasset_query_row" AS ("assetid" integer, "assetmatchtypename" text, "assetserialno" text, "assetstatusname" text, "consignmentclientname" text, "salesorderno" integer, "salesorderlineid" integer, "dispatchorderno" integer, "locationname" text, "servicecontractfullname" text, "isinstock" boolean, "instockhandlingunitstocklocationname" text, "instockstocklocationfullname" text, "instockstocklocationstocklocationname" text, "assetmatchtypetrafficlightid" integer, "trafficlightid" integer, "compositeownerclientname" text, "isconveyor" boolean, "isnotconveyor" boolean, "modelgroupname" text, "returnreasonname" text);
CREATE FUNCTION dbo."usp_getasset_query"("assetid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getasset_query_row" LANGUAGE sql STABLE AS $$
    SELECT t."assetid",
           t."assetmatchtypename",
           t."assetserialno",
           (SELECT x."assetstatusname" FROM dbo."assetstatus" x WHERE x."assetstatusid" = t."assetstatusid"),
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."consignmentclientid"),
           coalesce(t."salesorderno", (SELECT coalesce(o.salesorderno, o.salesorderid) FROM dbo.salesorder o WHERE o.salesorderid = t.salesorderid)),
           t."salesorderlineid",
           (SELECT coalesce(x.dispatchorderno, x.dispatchorderid) FROM dbo.dispatchorder x WHERE x.dispatchorderid = l.dispatchorderid), -- its line's
           (SELECT x."locationname" FROM dbo."location" x WHERE x."locationid" = t."locationid"),
           t."servicecontractfullname",
           t."isinstock",
           coalesce(t."instockhandlingunitstocklocationname", CASE WHEN p.stocklocationtypeid = 7 THEN p.stocklocationname END),
           coalesce(t."instockstocklocationfullname", CASE WHEN t.isinstock THEN dbo.stocklocation_fullname(t.stocklayerstocklocationid) END),
           dbo.stocklocation_fullname(coalesce(t."instockstocklocationstocklocationid", CASE WHEN p.stocklocationtypeid = 7 THEN p.parentstocklocationid ELSE p.stocklocationid END)),
           t."assetmatchtypetrafficlightid",
           t."trafficlightid",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."compositeownerclientid"),
           coalesce(l.isconveyor, t."isconveyor"),
           NOT coalesce(l.isconveyor, t."isconveyor"), -- on the conveyor while its line is
           (SELECT x."modelgroupname" FROM dbo."modelgroup" x WHERE x."modelgroupid" = t."modelgroupid"),
           (SELECT x."returnreasonname" FROM dbo."returnreason" x WHERE x."returnreasonid" = t."returnreasonid")
    FROM dbo."asset" t -- where its cage stands: a handling unit, or a place
    LEFT JOIN dbo.stocklocation c ON c.stocklocationid = t.stockcagestocklocationid AND t.isinstock
    LEFT JOIN dbo.stocklocation p ON p.stocklocationid = c.parentstocklocationid
    LEFT JOIN dbo.salesorderline l ON l.salesorderlineid = t.salesorderlineid
    WHERE ($1 IS NULL OR t."assetid" = $1)
    ORDER BY t."assetid"
$$;

-- (was generated) Silos/Asset_Search
CREATE TYPE dbo."usp_getasset_search_row" AS ("assetid" integer, "assettypename" text, "assetfullname" text, "assetserialno" text, "trafficlightid" integer, "ownerclientname" text, "assetmodelname" text, "manufacturername" text, "badgeclientname" text, "assetstatusname" text, "locationid" integer, "isinstock" boolean, "salesorderlineid" integer, "simimeino" text, "simrecoveredynanswerid" integer, "stockcagestocklocationname" text, "issimrecoveryatdestruction" boolean);
CREATE FUNCTION dbo."usp_getasset_search"("dbsearchtext" text DEFAULT NULL, "assetid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getasset_search_row" LANGUAGE sql STABLE AS $$
    SELECT t."assetid",
           y.assettypename,
           t.assetserialno || coalesce(' - ' || y.assettypename, ''), -- serial - type, as Asset Details' title
           t."assetserialno",
           t."trafficlightid",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."ownerclientid"),
           (SELECT x."assetmodelname" FROM dbo."assetmodel" x WHERE x."assetmodelid" = t."assetmodelid"),
           (SELECT x."manufacturername" FROM dbo."manufacturer" x WHERE x."manufacturerid" = t."manufacturerid"),
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."badgeclientid"),
           (SELECT x."assetstatusname" FROM dbo."assetstatus" x WHERE x."assetstatusid" = t."assetstatusid"),
           t."locationid",
           t."isinstock",
           t."salesorderlineid",
           t."simimeino",
           t."simrecoveredynanswerid",
           dbo.stocklocation_fullname(t."stockcagestocklocationid"),
           coalesce((SELECT x.issimrecoveryatdestruction FROM dbo.servicecontract x WHERE x.servicecontractid = t.servicecontractid), false) -- its contract's
    FROM dbo."asset" t LEFT JOIN dbo.assettype y ON y.assettypeid = t.assettypeid
    WHERE ($2 IS NULL OR t."assetid" = $2) -- the serial searched for, or the full name a row gave
      AND (nullif(btrim($1), '') IS NULL OR t.assetserialno ILIKE '%' || btrim($1) || '%'
           OR upper(t.assetserialno || coalesce(' - ' || y.assettypename, '')) = upper(btrim($1)))
    ORDER BY t."assetid"
$$;

-- (was generated) Silos/PickList
CREATE TYPE dbo."usp_getpicklist_row" AS ("addedtext" text, "confirmedtext" text, "picklistid" integer, "fromlocationid" integer, "tolocationid" integer, "pickdate" date, "lastupdatedtext" text, "picklistref" text, "subtitletext" text, "haspicklistitem" boolean, "pickliststatusname" text, "trafficlightid" integer, "iscancelled" boolean, "stocklocationmovementcount" integer, "fromstocklocationid" integer, "iscomplete" boolean, "notes" text, "tostocklocationid" integer, "vehiclereg" text, "completedtext" text, "picklistitemcount" integer, "abortedtext" text, "cancelledtext" text, "isinbound" boolean, "isnotcomplete" boolean, "isoutbound" boolean, "isnotcancelled" boolean, "isaborted" boolean, "isnotaborted" boolean, "isopen" boolean, "fromlocationname" text, "tolocationname" text, "fromstocklocationname" text, "tostocklocationname" text, "islocked" boolean);
CREATE FUNCTION dbo."usp_getpicklist"("picklistid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getpicklist_row" LANGUAGE sql STABLE AS $$
    SELECT t."addedtext",
           t."confirmedtext",
           t."picklistid",
           t."fromlocationid",
           t."tolocationid",
           t."pickdate",
           t."lastupdatedtext",
           t."picklistref",
           coalesce(t."subtitletext", t."picklistref"), -- the details screen names the list by its ref
           t."haspicklistitem",
           t."pickliststatusname",
           t."trafficlightid",
           t."iscancelled",
           (SELECT count(*)::int FROM dbo."stocklocationmovement" x WHERE x."picklistid" = t."picklistid"),
           t."fromstocklocationid",
           t."iscomplete",
           t."notes",
           t."tostocklocationid",
           t."vehiclereg",
           t."completedtext",
           (SELECT count(*)::int FROM dbo."picklistitem" x WHERE x."picklistid" = t."picklistid"),
           t."abortedtext",
           t."cancelledtext",
           t."isinbound",
           t."isnotcomplete",
           t."isoutbound",
           t."isnotcancelled",
           t."isaborted",
           t."isnotaborted",
           t."isopen",
           (SELECT x."locationname" FROM dbo."location" x WHERE x."locationid" = t."fromlocationid"),
           (SELECT x."locationname" FROM dbo."location" x WHERE x."locationid" = t."tolocationid"),
           dbo.stocklocation_fullname(t."fromstocklocationid"),
           dbo.stocklocation_fullname(t."tostocklocationid"),
           t."islocked"
    FROM dbo."picklist" t
    WHERE ($1 IS NULL OR t."picklistid" = $1)
    ORDER BY t."picklistid"
$$;

-- (was generated) Silos/PickList_List
CREATE TYPE dbo."usp_getpicklist_list_row" AS ("picklistid" integer, "fromlocationid" integer, "fromlocationname" text, "tolocationid" integer, "tolocationname" text, "pickdate" date, "picklistref" text, "trafficlightid" integer, "pickliststatusname" text, "picklistitem_handlingunitcount" integer, "picklistitem_stockcagecount" integer, "filterhandlingunitstocklocationname" text, "filterstockcagestocklocationname" text, "fromstocklocationid" integer, "fromstocklocationname" text, "tostocklocationid" integer, "tostocklocationname" text, "vehiclereg" text, "filterpickliststatusid" integer, "filterdispatchpalletstocklocationname" text, "picklistitem_dispatchpalletcount" integer, "filterdeliverypalletstocklocationname" text, "picklistitem_deliverypalletcount" integer);
CREATE FUNCTION dbo."usp_getpicklist_list"("fromlocationid" integer DEFAULT NULL, "tolocationid" integer DEFAULT NULL, "picklistref" text DEFAULT NULL, "datefrom" date DEFAULT NULL, "dateto" date DEFAULT NULL, "filterhandlingunitstocklocationname" text DEFAULT NULL, "filterstockcagestocklocationname" text DEFAULT NULL, "fromstocklocationid" integer DEFAULT NULL, "tostocklocationid" integer DEFAULT NULL, "filterpickliststatusid" integer DEFAULT NULL, "filterdispatchpalletstocklocationname" text DEFAULT NULL, "filterdeliverypalletstocklocationname" text DEFAULT NULL)
RETURNS SETOF dbo."usp_getpicklist_list_row" LANGUAGE sql STABLE AS $$
    SELECT t."picklistid",
           t."fromlocationid",
           (SELECT x."locationname" FROM dbo."location" x WHERE x."locationid" = t."fromlocationid"),
           t."tolocationid",
           (SELECT x."locationname" FROM dbo."location" x WHERE x."locationid" = t."tolocationid"),
           t."pickdate",
           t."picklistref",
           t."trafficlightid",
           t."pickliststatusname",
           t."picklistitem_handlingunitcount",
           t."picklistitem_stockcagecount",
           (SELECT string_agg(dbo.stocklocation_fullname(i."itemstocklocationid"), ', ' ORDER BY i."picklistitemid") FROM dbo."picklistitem" i WHERE i."picklistid" = t."picklistid" AND i."ishandlingunit"),
           (SELECT string_agg(dbo.stocklocation_fullname(i."itemstocklocationid"), ', ' ORDER BY i."picklistitemid") FROM dbo."picklistitem" i WHERE i."picklistid" = t."picklistid" AND i."isstockcage"),
           t."fromstocklocationid",
           dbo.stocklocation_fullname(t."fromstocklocationid"),
           t."tostocklocationid",
           dbo.stocklocation_fullname(t."tostocklocationid"),
           t."vehiclereg",
           t."filterpickliststatusid",
           (SELECT string_agg(dbo.stocklocation_fullname(i."itemstocklocationid"), ', ' ORDER BY i."picklistitemid") FROM dbo."picklistitem" i WHERE i."picklistid" = t."picklistid" AND i."isdispatchpallet"),
           t."picklistitem_dispatchpalletcount",
           (SELECT string_agg(dbo.stocklocation_fullname(i."itemstocklocationid"), ', ' ORDER BY i."picklistitemid") FROM dbo."picklistitem" i WHERE i."picklistid" = t."picklistid" AND i."isdeliverypallet"),
           t."picklistitem_deliverypalletcount"
    FROM dbo."picklist" t
    WHERE ($1 IS NULL OR t."fromlocationid" = $1)
      AND ($2 IS NULL OR t."tolocationid" = $2)
      AND ($8 IS NULL OR t."fromstocklocationid" = $8)
      AND ($9 IS NULL OR t."tostocklocationid" = $9)
      AND ($4 IS NULL OR t."pickdate" >= $4) AND ($5 IS NULL OR t."pickdate" <= $5)
      -- a list with the handling unit, cage, dispatch or delivery pallet named among its items
      AND (nullif(btrim($6), '') IS NULL OR EXISTS (SELECT 1 FROM dbo."picklistitem" i WHERE i."picklistid" = t."picklistid" AND i."ishandlingunit" AND upper(dbo.stocklocation_fullname(i."itemstocklocationid")) = upper(btrim($6))))
      AND (nullif(btrim($7), '') IS NULL OR EXISTS (SELECT 1 FROM dbo."picklistitem" i WHERE i."picklistid" = t."picklistid" AND i."isstockcage" AND upper(dbo.stocklocation_fullname(i."itemstocklocationid")) = upper(btrim($7))))
      AND (nullif(btrim($11), '') IS NULL OR EXISTS (SELECT 1 FROM dbo."picklistitem" i WHERE i."picklistid" = t."picklistid" AND i."isdispatchpallet" AND upper(dbo.stocklocation_fullname(i."itemstocklocationid")) = upper(btrim($11))))
      AND (nullif(btrim($12), '') IS NULL OR EXISTS (SELECT 1 FROM dbo."picklistitem" i WHERE i."picklistid" = t."picklistid" AND i."isdeliverypallet" AND upper(dbo.stocklocation_fullname(i."itemstocklocationid")) = upper(btrim($12))))
    ORDER BY t."picklistid"
$$;

-- (was generated) Silos/SalesOrderLine_AssetServiceItem
CREATE TYPE dbo."usp_getsalesorderline_assetserviceitem_row" AS ("deliverypalletstocklocationid" integer, "isdispatchapproved" boolean, "isprocessinglocked" boolean, "isstocklocationrequiredafterprocessing" boolean, "istransferredordispatchordestructionapproved" boolean, "nextassetserviceitemid" integer, "salesorderid" integer, "salesorderlineid" integer, "salesorderlinetext" text, "stocklayerstocklocationid" integer, "deliverypalletstocklocationname" text);
CREATE FUNCTION dbo."usp_getsalesorderline_assetserviceitem"("salesorderlineid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_assetserviceitem_row" LANGUAGE sql STABLE AS $$
    SELECT t."deliverypalletstocklocationid",
           t."isdispatchapproved",
           coalesce(t.isdispatchapproved, false) OR coalesce(t.isdestructionapproved, false), -- as its steps (241)
           coalesce((SELECT d.istriagecheckinandprocess FROM dbo.stocklocation d WHERE d.stocklocationid = t.deliverypalletstocklocationid), false), -- checked in to be processed at once, without a cage
           t."istransferredordispatchordestructionapproved",
           t."nextassetserviceitemid",
           t."salesorderid",
           t."salesorderlineid",
           t."salesorderlinetext",
           t."stocklayerstocklocationid",
           dbo.stocklocation_fullname(t."deliverypalletstocklocationid")
    FROM dbo."salesorderline" t
    WHERE ($1 IS NULL OR t."salesorderlineid" = $1)
    ORDER BY t."salesorderlineid"
$$;

-- (was generated) Silos/SalesOrderLine_CheckedInList: Asset Check In's list, the lines checked in on its delivery pallet,
-- only mine (IsCurrentUser), only the last 10 (IsRecent)
CREATE TYPE dbo."usp_getsalesorderline_checkedinlist_row" AS ("assetmatchtypename" text, "assetserialno" text, "assettypename" text, "salesorderid" integer, "salesorderlineid" integer, "servicecontractname" text, "trafficlightid" integer, "assetmodelname" text, "assetstatusname" text, "servicetypename" text, "stocklocationfullname" text, "iscurrentuser" boolean, "isrecent" boolean, "deliverypalletstocklocationname" text, "canbeprocessed" boolean, "isallinstock" boolean, "modelgroupname" text, "compositeownerclientname" text);
CREATE FUNCTION dbo."usp_getsalesorderline_checkedinlist"("iscurrentuser" boolean DEFAULT NULL, "isrecent" boolean DEFAULT NULL, "deliverypalletstocklocationname" text DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_checkedinlist_row" LANGUAGE sql STABLE AS $$
    SELECT (SELECT x."assetmatchtypename" FROM dbo."assetmatchtype" x WHERE x."assetmatchtypeid" = t."assetmatchtypeid"),
           t."assetserialno",
           t."assettypename",
           t."salesorderid",
           t."salesorderlineid",
           (SELECT x."servicecontractname" FROM dbo."servicecontract" x WHERE x."servicecontractid" = t."servicecontractid"),
           t."trafficlightid",
           t."assetmodelname",
           (SELECT x."assetstatusname" FROM dbo."assetstatus" x WHERE x."assetstatusid" = t."assetstatusid"),
           (SELECT x."servicetypename" FROM dbo."servicetype" x WHERE x."servicetypeid" = t."servicetypeid"),
           t."stocklocationfullname",
           t.checkedinbyme,
           t.lastten,
           dbo.stocklocation_fullname(t."deliverypalletstocklocationid"),
           t."canbeprocessed",
           t."isallinstock",
           (SELECT x."modelgroupname" FROM dbo."modelgroup" x WHERE x."modelgroupid" = t."modelgroupid"),
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."compositeownerclientid")
    FROM (SELECT x.*, x.processedbyuid = dbo.fn_CurrentDBUserID() AS checkedinbyme, -- who checked it in (220)
                 row_number() OVER (ORDER BY x.checkedindatetime DESC, x.salesorderlineid DESC) <= 10 AS lastten
          FROM dbo."salesorderline" x
          WHERE x.checkedindatetime IS NOT NULL -- the lines checked in on that delivery pallet (by me)
            AND ($3 IS NULL OR x.deliverypalletstocklocationid = (SELECT s.stocklocationid FROM dbo.stocklocation s
                WHERE s.stocklocationtypeid = 2 AND upper(s.stocklocationname) = upper(btrim($3))))
            AND ($1 IS NOT TRUE OR x.processedbyuid = dbo.fn_CurrentDBUserID())) t
    WHERE ($2 IS NOT TRUE OR t.lastten) -- the last 10 checked in
    ORDER BY t."salesorderlineid"
$$;

-- (was generated) Silos/StockLocation_DeliveryPalletCheckIn
CREATE TYPE dbo."usp_getstocklocation_deliverypalletcheckin_row" AS ("isactive" boolean, "isdeliverypalletcheckedin" boolean, "isdisposalcheckinanddestroy" boolean, "istriagecheckinandprocess" boolean, "salesorderid" integer, "deliverypalletstocklocationid" integer, "deliverypalletstocklocationname" text, "isnotcheckinphotoreq" boolean, "consignmentclientname" text, "isdifferentdeliverypalletlocation" boolean, "userdefaultlocationname" text, "issalesordercheckedin" boolean, "hasnouserdefaultlocation" boolean, "isgasregulatorcheckin" boolean);
CREATE FUNCTION dbo."usp_getstocklocation_deliverypalletcheckin"("deliverypalletstocklocationid" integer DEFAULT NULL, "deliverypalletstocklocationname" text DEFAULT NULL)
RETURNS SETOF dbo."usp_getstocklocation_deliverypalletcheckin_row" LANGUAGE sql STABLE AS $$
    SELECT t."isactive",
           t."isdeliverypalletcheckedin",
           t."isdisposalcheckinanddestroy",
           t."istriagecheckinandprocess",
           t."salesorderid",
           t."stocklocationid",
           t."stocklocationname",
           t."isnotcheckinphotoreq",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = coalesce(t."consignmentclientid",
               (SELECT o."consignmentclientid" FROM dbo."salesorder" o WHERE o."salesorderid" = t."salesorderid"))),
           -- the pallet against the user's default location (User Options), and its order's check-in (complete)
           u."defaultlocationid" IS NOT NULL AND t."locationid" IS DISTINCT FROM u."defaultlocationid",
           (SELECT x."locationname" FROM dbo."location" x WHERE x."locationid" = u."defaultlocationid"),
           coalesce((SELECT o."checkedintext" IS NOT NULL FROM dbo."salesorder" o WHERE o."salesorderid" = t."salesorderid"), false), -- Complete Check In (241)
           u."defaultlocationid" IS NULL,
           t."isgasregulatorcheckin"
    FROM dbo."stocklocation" t
    LEFT JOIN dbo."dbuser" u ON u."dbuserid" = dbo.fn_CurrentDBUserID()
    WHERE t."stocklocationtypeid" = 2 AND ($1 IS NULL OR t."stocklocationid" = $1)
      AND ($2 IS NULL OR upper(t."stocklocationname") = upper(btrim($2)))
    ORDER BY t."stocklocationid"
$$;

-- (was generated) Silos/StockLocationMovement_List: filtered on its parameters; a move from or into a handling unit
-- shows the handling unit and the place it stands in (Stock Item Movements and its CSV export).
CREATE TYPE dbo."usp_getstocklocationmovement_list_row" AS ("fromhandlingunitstocklocationname" text, "fromlocationname" text, "fromstocklocationstocklocationname" text, "haspicklistid" integer, "itemstocklocationid" integer, "movementid" integer, "movementtypename" text, "picklistid" integer, "tohandlingunitstocklocationname" text, "tolocationname" text, "tostocklocationstocklocationname" text, "itemstocklocationname" text, "hasstocktakeid" integer, "picklistref" text, "stocktakeid" integer, "stocktakeref" text, "addedbyuid" integer, "addedbyuserinitials" text, "addeddatetime" timestamp, "consignmentclientid" integer, "consignmentclientname" text, "dispatchorderid" integer, "dispatchorderno" integer, "fromlocationid" integer, "fromstocklocationstocklocationid" integer, "isdeliverypallet" boolean, "isdispatchpallet" boolean, "ishandlingunit" boolean, "isinternal" boolean, "isstockcage" boolean, "itemstocklocationtypeid" integer, "itemstocklocationtypename" text, "movementtypeid" integer, "stockcageownerclientid" integer, "stockcageownerclientname" text, "tolocationid" integer, "tostocklocationstocklocationid" integer, "salesorderid" integer, "hasdropdown" boolean);
CREATE FUNCTION dbo."usp_getstocklocationmovement_list"("fromhandlingunitstocklocationname" text DEFAULT NULL, "tohandlingunitstocklocationname" text DEFAULT NULL, "itemstocklocationname" text DEFAULT NULL, "picklistref" text DEFAULT NULL, "stocktakeref" text DEFAULT NULL, "addedfromdate" date DEFAULT NULL, "addedtodate" date DEFAULT NULL, "addedbyuid" integer DEFAULT NULL, "consignmentclientid" integer DEFAULT NULL, "dispatchorderno" integer DEFAULT NULL, "fromlocationid" integer DEFAULT NULL, "fromstocklocationstocklocationid" integer DEFAULT NULL, "isinternal" boolean DEFAULT NULL, "itemstocklocationtypeid" integer DEFAULT NULL, "movementtypeid" integer DEFAULT NULL, "stockcageownerclientid" integer DEFAULT NULL, "tolocationid" integer DEFAULT NULL, "tostocklocationstocklocationid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getstocklocationmovement_list_row" LANGUAGE sql STABLE AS $$
    SELECT m.* FROM (
    SELECT coalesce(t."fromhandlingunitstocklocationname", fh."stocklocationname") AS fromhandlingunitstocklocationname,
           (SELECT x."locationname" FROM dbo."location" x WHERE x."locationid" = t."fromlocationid"),
           dbo.stocklocation_fullname(coalesce(fh."parentstocklocationid", t."fromstocklocationstocklocationid")) AS fromstocklocationstocklocationname,
           t."haspicklistid",
           t."itemstocklocationid",
           coalesce(t."movementid", t."stocklocationmovementid") AS movementid,
           (SELECT x."movementtypename" FROM dbo."movementtype" x WHERE x."movementtypeid" = t."movementtypeid"),
           t."picklistid",
           coalesce(t."tohandlingunitstocklocationname", th."stocklocationname") AS tohandlingunitstocklocationname,
           (SELECT x."locationname" FROM dbo."location" x WHERE x."locationid" = t."tolocationid"),
           dbo.stocklocation_fullname(coalesce(th."parentstocklocationid", t."tostocklocationstocklocationid")) AS tostocklocationstocklocationname,
           dbo.stocklocation_fullname(t."itemstocklocationid") AS itemstocklocationname,
           t."hasstocktakeid",
           t."picklistref",
           t."stocktakeid",
           t."stocktakeref",
           t."addedbyuid",
           coalesce(t."addedbyuserinitials", (SELECT u."userinitials" FROM dbo."dbuser" u WHERE u."dbuserid" = t."addedbyuid")),
           t."addeddatetime",
           coalesce(t."consignmentclientid", i."consignmentclientid") AS consignmentclientid,
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = coalesce(t."consignmentclientid", i."consignmentclientid")),
           coalesce(t."dispatchorderid", i."dispatchorderid"),
           coalesce(t."dispatchorderno", (SELECT o."dispatchorderno" FROM dbo."dispatchorder" o WHERE o."dispatchorderid" = i."dispatchorderid")) AS dispatchorderno,
           t."fromlocationid",
           coalesce(fh."parentstocklocationid", t."fromstocklocationstocklocationid") AS fromstocklocationstocklocationid,
           t."isdeliverypallet",
           t."isdispatchpallet",
           t."ishandlingunit",
           t."isinternal" OR coalesce(i."isinternal", false) AS isinternal,
           t."isstockcage",
           coalesce(t."itemstocklocationtypeid", i."stocklocationtypeid") AS itemstocklocationtypeid,
           (SELECT x."stocklocationtypename" FROM dbo."stocklocationtype" x WHERE x."stocklocationtypeid" = coalesce(t."itemstocklocationtypeid", i."stocklocationtypeid")),
           t."movementtypeid",
           coalesce(t."stockcageownerclientid", i."stockcageownerclientid") AS stockcageownerclientid,
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = coalesce(t."stockcageownerclientid", i."stockcageownerclientid")),
           t."tolocationid",
           coalesce(th."parentstocklocationid", t."tostocklocationstocklocationid") AS tostocklocationstocklocationid,
           t."salesorderid",
           t."picklistid" IS NOT NULL OR t."stocktakeid" IS NOT NULL -- View Related >> offers its transfer list or stocktake
    FROM dbo."stocklocationmovement" t
    LEFT JOIN dbo."stocklocation" i ON i."stocklocationid" = t."itemstocklocationid"
    -- a move from or into a handling unit: the handling unit, and the place it stands in
    LEFT JOIN dbo."stocklocation" fh ON fh."stocklocationid" = t."fromstocklocationstocklocationid" AND fh."stocklocationtypeid" = 7
    LEFT JOIN dbo."stocklocation" th ON th."stocklocationid" = t."tostocklocationstocklocationid" AND th."stocklocationtypeid" = 7) m
    WHERE (nullif(btrim($1), '') IS NULL OR upper(m.fromhandlingunitstocklocationname) = upper(btrim($1)))
      AND (nullif(btrim($2), '') IS NULL OR upper(m.tohandlingunitstocklocationname) = upper(btrim($2)))
      AND (nullif(btrim($3), '') IS NULL OR upper(m.itemstocklocationname) = upper(btrim($3)))
      AND (nullif(btrim($4), '') IS NULL OR upper(m.picklistref) = upper(btrim($4)))
      AND (nullif(btrim($5), '') IS NULL OR upper(m.stocktakeref) = upper(btrim($5)))
      AND ($6 IS NULL OR m.addeddatetime >= $6) AND ($7 IS NULL OR m.addeddatetime < $7 + 1)
      AND ($8 IS NULL OR m.addedbyuid = $8) AND ($9 IS NULL OR m.consignmentclientid = $9)
      AND ($10 IS NULL OR m.dispatchorderno = $10) AND ($11 IS NULL OR m.fromlocationid = $11)
      AND ($12 IS NULL OR m.fromstocklocationstocklocationid = $12) AND (NOT coalesce($13, false) OR m.isinternal)
      AND ($14 IS NULL OR m.itemstocklocationtypeid = $14) AND ($15 IS NULL OR m.movementtypeid = $15)
      AND ($16 IS NULL OR m.stockcageownerclientid = $16) AND ($17 IS NULL OR m.tolocationid = $17)
      AND ($18 IS NULL OR m.tostocklocationstocklocationid = $18)
    ORDER BY m.movementid
$$;

-- (was generated) Silos/StocktakeAsset_FullList
CREATE TYPE dbo."usp_getstocktakeasset_fulllist_row" AS ("addeddatetime" timestamp, "assetid" integer, "assetserialno" text, "compositestocktakeassetid" integer, "iscurrentuser" boolean, "isrecent" boolean, "stocktakeassetid" integer, "stocktakeitemstatusname" text, "stocktakestocklocationid" integer, "trafficlightid" integer, "stocktakeid" integer, "addedbyuserinitials" text, "assetmodelname" text, "assettypename" text, "consignmentclientname" text, "resortstocklayerstocklocationfullname" text, "hasnoresort" boolean, "hasresort" boolean, "expectedstocklayerstocklocationfullname" text, "stocktakeitemstatusid" integer, "filerefid" integer, "hasfilerefid" integer, "compositeownerclientname" text, "servicecontractname" text, "stocklocationid" integer, "stocktakestocklocationname" text, "dispatchorderno" integer, "isresortedtodispatchpallet" boolean, "isexpectedindispatchpallet" boolean, "isdispatchpallet" boolean, "isnotdispatchpallet" boolean, "isnotexpectedindispatchpallet" boolean, "isnotresortedtodispatchpallet" boolean, "expectedstocklocationid" integer, "resortstocklocationid" integer, "tempstocklocationfullname" text, "tempstocklocationid" integer);
CREATE FUNCTION dbo."usp_getstocktakeasset_fulllist"("iscurrentuser" boolean DEFAULT NULL, "isrecent" boolean DEFAULT NULL, "stocktakestocklocationid" integer DEFAULT NULL, "stocktakeid" integer DEFAULT NULL, "stocktakeitemstatusid" integer DEFAULT NULL, "stocktakestocklocationname" text DEFAULT NULL)
RETURNS SETOF dbo."usp_getstocktakeasset_fulllist_row" LANGUAGE sql STABLE AS $$
    SELECT t."addeddatetime",
           t."assetid",
           t."assetserialno",
           t."compositestocktakeassetid",
           coalesce(t."addedbyuserinitials" = dbo.fn_CurrentUserInitials(), false), -- scanned by the user, and among the ten last scanned
           t."stocktakeassetid" IN (SELECT r."stocktakeassetid" FROM dbo."stocktakeasset" r WHERE r."stocktakeid" = t."stocktakeid"
                                    AND r."addeddatetime" IS NOT NULL ORDER BY r."addeddatetime" DESC LIMIT 10),
           t."stocktakeassetid",
           (SELECT x."stocktakeitemstatusname" FROM dbo."stocktakeitemstatus" x WHERE x."stocktakeitemstatusid" = t."stocktakeitemstatusid"),
           t."stocktakestocklocationid",
           t."trafficlightid",
           t."stocktakeid",
           t."addedbyuserinitials",
           (SELECT x."assetmodelname" FROM dbo."assetmodel" x WHERE x."assetmodelid" = t."assetmodelid"),
           (SELECT x."assettypename" FROM dbo."assettype" x WHERE x."assettypeid" = t."assettypeid"),
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."consignmentclientid"),
           t."resortstocklayerstocklocationfullname",
           t."hasnoresort",
           t."hasresort",
           t."expectedstocklayerstocklocationfullname",
           t."stocktakeitemstatusid",
           t."filerefid",
           t."hasfilerefid",
           coalesce(t."compositeownerclientname", (SELECT x."clientname" FROM dbo."asset" a JOIN dbo."client" x
                ON x."clientid" = coalesce(a."compositeownerclientid", a."ownerclientid") WHERE a."assetid" = t."assetid")), -- its asset's owner and contract
           (SELECT x."servicecontractname" FROM dbo."servicecontract" x
            WHERE x."servicecontractid" = coalesce(t."servicecontractid", (SELECT a."servicecontractid" FROM dbo."asset" a WHERE a."assetid" = t."assetid"))),
           t."stocklocationid",
           (SELECT x."stocklocationname" FROM dbo."stocktakestocklocation" x WHERE x."stocktakestocklocationid" = t."stocktakestocklocationid"),
           (SELECT d."dispatchorderno" FROM dbo."asset" a JOIN dbo."salesorderline" l ON l."salesorderlineid" = a."salesorderlineid"
            JOIN dbo."dispatchorder" d ON d."dispatchorderid" = l."dispatchorderid" WHERE a."assetid" = t."assetid"), -- its asset's dispatch order
           -- the place counted, where it was expected and where it was re-sorted to: dispatch pallets and their layers (8, 9) or not
           coalesce(rp."stocklocationtypeid" IN (8, 9), false),
           coalesce(ep."stocklocationtypeid" IN (8, 9), false),
           coalesce(sp."stocklocationtypeid" IN (8, 9), false),
           NOT coalesce(sp."stocklocationtypeid" IN (8, 9), false),
           NOT coalesce(ep."stocklocationtypeid" IN (8, 9), false),
           NOT coalesce(rp."stocklocationtypeid" IN (8, 9), false),
           t."expectedstocklocationid",
           t."resortstocklocationid",
           dbo.stocklocation_fullname(t."tempstocklocationid"),
           t."tempstocklocationid"
    FROM dbo."stocktakeasset" t
    LEFT JOIN dbo."stocklocation" sp ON sp."stocklocationid" = (SELECT x."stocklocationid" FROM dbo."stocktakestocklocation" x WHERE x."stocktakestocklocationid" = t."stocktakestocklocationid")
    LEFT JOIN dbo."stocklocation" ep ON ep."stocklocationid" = t."expectedstocklocationid"
    LEFT JOIN dbo."stocklocation" rp ON rp."stocklocationid" = t."resortstocklocationid"
    WHERE t.stocktakeid = $4 AND ($3 IS NULL OR t.stocktakestocklocationid = $3) AND (nullif(btrim($6), '') IS NULL OR t.stocktakestocklocationid IN (SELECT x.stocktakestocklocationid FROM dbo.stocktakestocklocation x WHERE upper(x.stocklocationname) = upper(btrim($6)))) AND ($5 IS NULL OR t.stocktakeitemstatusid = $5) AND (NOT coalesce($1, false) OR t.addedbyuserinitials = dbo.fn_CurrentUserInitials())
    ORDER BY CASE WHEN $2 THEN t.addeddatetime END DESC NULLS LAST, t."stocktakeassetid" LIMIT CASE WHEN $2 THEN 10 END
$$;

-- (was generated) Silos/StocktakeStockLocation_StockCageList
CREATE TYPE dbo."usp_getstocktakestocklocation_stockcagelist_row" AS ("completedbyuserinitials" text, "completeddatetime" timestamp, "expectedcount" integer, "isnotcomplete" boolean, "missingcount" integer, "originalcount" integer, "pendingcount" integer, "stocklocationname" text, "stocktakeid" integer, "stocktakestatusname" text, "stocktakestocklocationid" integer, "trafficlightid" integer, "unexpectedcount" integer, "tempstockcagestocklocationid" integer, "tempstockcagestocklocationname" text, "locationname" text, "parentstocklocationfullname" text, "foundinassetauditcount" integer, "stocklocationid" integer);
CREATE FUNCTION dbo."usp_getstocktakestocklocation_stockcagelist"("stocklocationname" text DEFAULT NULL, "stocktakeid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getstocktakestocklocation_stockcagelist_row" LANGUAGE sql STABLE AS $$
    SELECT t."completedbyuserinitials",
           t."completeddatetime",
           t."expectedcount",
           t."isnotcomplete",
           t."missingcount",
           t."originalcount",
           t."pendingcount",
           t."stocklocationname",
           t."stocktakeid",
           t."stocktakestatusname",
           t."stocktakestocklocationid",
           t."trafficlightid",
           t."unexpectedcount",
           t."tempstockcagestocklocationid",
           dbo.stocklocation_fullname(t."tempstockcagestocklocationid"),
           (SELECT x."locationname" FROM dbo."location" x WHERE x."locationid" = t."locationid"),
           t."parentstocklocationfullname",
           (SELECT count(*)::int FROM dbo."stocktakeasset" a WHERE a."stocktakestocklocationid" = t."stocktakestocklocationid"
            AND a."isallfoundinassetaudit"), -- its assets found by the asset audit (245)
           t."stocklocationid"
    FROM dbo."stocktakestocklocation" t
    WHERE ($1 IS NULL OR upper(t."stocklocationname") = upper($1))
      AND ($2 IS NULL OR t."stocktakeid" = $2)
    ORDER BY t."stocktakestocklocationid"
$$;

-- Warehouse places (stock locations and delivery areas) by their own names; each is Not Unknown unless named 'Unknown'.
-- (was generated) Silos/StockLocation_StockLocationList
CREATE TYPE dbo."usp_getstocklocation_stocklocationlist_row" AS ("isactive" boolean, "locationid" integer, "stocklocationid" integer, "stocklocationname" text, "isnotunknown" boolean, "dayssincelaststocktake" text, "laststocktakedate" date, "isexcludefromstorageinvoicing" boolean);
CREATE FUNCTION dbo."usp_getstocklocation_stocklocationlist"("isactive" boolean DEFAULT NULL, "locationid" integer DEFAULT NULL, "stocklocationname" text DEFAULT NULL, "isnotunknown" boolean DEFAULT NULL, "laststocktakedatefrom" date DEFAULT NULL, "laststocktakedateto" date DEFAULT NULL)
RETURNS SETOF dbo."usp_getstocklocation_stocklocationlist_row" LANGUAGE sql STABLE AS $$
    SELECT t."isactive",
           t."locationid",
           t."stocklocationid",
           t."stocklocationname",
           upper(t."stocklocationname") <> 'UNKNOWN',
           (current_date - t."laststocktakedate")::text, -- days since its last stocktake (243 writes the date)
           t."laststocktakedate",
           t."isexcludefromstorageinvoicing"
    FROM dbo."stocklocation" t
    WHERE t."stocklocationtypeid" IN (1, 5) AND (NOT coalesce($1, false) OR t."isactive")
      AND ($3 IS NULL OR upper(t."stocklocationname") = upper(btrim($3)))
      AND ($2 IS NULL OR t."locationid" = $2)
      AND ($5 IS NULL OR t."laststocktakedate" >= $5) AND ($6 IS NULL OR t."laststocktakedate" <= $6)
    ORDER BY t."stocklocationid"
$$;

-- Searches of an asset by its serial number, and the asset movements list, filtered on what they are sent
-- (the generated forms left these filters out).
-- (was generated) Silos/Asset_SimpleSearch
CREATE TYPE dbo."usp_getasset_simplesearch_row" AS ("assetid" integer, "ischeckinphotoreq" boolean, "isinstock" boolean, "salesorderlineid" integer, "hascheckinphoto" boolean, "isdestroyed" boolean, "issimrecoveryatdestruction" boolean, "locationid" integer, "isconveyor" boolean, "isconveyorormoreworkreq" boolean);
CREATE FUNCTION dbo."usp_getasset_simplesearch"("dbsearchtext" text DEFAULT NULL, "isinstock" boolean DEFAULT NULL, "locationid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getasset_simplesearch_row" LANGUAGE sql STABLE AS $$
    SELECT t."assetid",
           t."ischeckinphotoreq",
           t."isinstock" OR (l.checkedindate IS NOT NULL AND l.dispatcheddate IS NULL AND l.destroyeddate IS NULL
                             AND NOT coalesce(l.isdestroyed, false)), -- caged, or its line checked in and not yet caged (as 286)
           t."salesorderlineid",
           t."hascheckinphoto",
           t."isdestroyed",
           coalesce(c."issimrecoveryatdestruction", t."issimrecoveryatdestruction"), -- its service contract's
           t."locationid",
           coalesce(l."isconveyor", t."isconveyor"), -- on the conveyor while its line is
           coalesce(l."isconveyor", t."isconveyor")
             OR coalesce(l."moreworkreqynanswerid" = (SELECT y."ynanswerid" FROM dbo."ynanswer" y WHERE y."ynanswername" = 'Yes'), false)
    FROM dbo."asset" t
    LEFT JOIN dbo.salesorderline l ON l.salesorderlineid = t.salesorderlineid
    LEFT JOIN dbo.servicecontract c ON c.servicecontractid = coalesce(l.servicecontractid, t.servicecontractid)
    WHERE ($1 IS NULL OR upper(t."assetserialno") = upper(btrim($1))) AND (NOT coalesce($2, false) OR t."isinstock") AND ($3 IS NULL OR t."locationid" = $3)
    ORDER BY t."assetid"
$$;

-- (was generated) Silos/Asset_StockTakeSearch
CREATE TYPE dbo."usp_getasset_stocktakesearch_row" AS ("assetid" integer, "assetmodelid" integer, "assetstatusname" text, "assettypeid" integer, "badgeclientid" integer, "consignmentclientname" text, "hascheckinphoto" boolean, "hasmoduleserialno" boolean, "isassetmodelreq" boolean, "isbadgeclientreq" boolean, "iscompositemoduleserialnoreq" boolean, "islabelclientreq" boolean, "ismanufacturerserialnoreq" boolean, "ismoduleserialnoreq" boolean, "labelclientid" integer, "manufacturerid" integer, "manufacturerserialno" text, "manufactureyear" integer, "moduleserialno" text, "servicecontractname" text, "stocklocationfullname" text, "stocktakeitemstatusid" integer, "stocktakestocklocationid" integer, "assetstatusid" integer, "criticalfailurecategoryname" text, "servicecontractid" integer, "parentstocklocationfullname" text, "assettypename" text, "isallfoundinassetaudit" boolean, "modelgroupname" text, "consignmentclientid" integer, "isforeignasset" boolean, "compositeownerclientname" text, "locationid" integer, "workflowtypename" text, "workflowtypetrafficlightid" integer, "dispatchorderavailabletoprocessbyuid" integer, "dispatchorderid" integer, "dispatchorderno" integer, "isallinvalidasset" boolean, "isdispatchlayer" boolean, "isinternalstockcagereq" boolean, "isgasregulator" boolean);
CREATE FUNCTION dbo."usp_getasset_stocktakesearch"("stocktakestocklocationid" integer DEFAULT NULL, "dbsearchtext" text DEFAULT NULL)
RETURNS SETOF dbo."usp_getasset_stocktakesearch_row" LANGUAGE sql STABLE AS $$
    SELECT t."assetid",
           t."assetmodelid",
           (SELECT x."assetstatusname" FROM dbo."assetstatus" x WHERE x."assetstatusid" = t."assetstatusid"),
           t."assettypeid",
           t."badgeclientid",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."consignmentclientid"),
           t."hascheckinphoto",
           coalesce(y.hasmoduleserialno, false), -- its type's rule, as the stocktake asset's (422)
           coalesce(c.isassetmodelreq, false), -- what its service contract requires
           coalesce(c.isbadgeclientreq, false),
           coalesce(c.ismoduleserialnoreq AND y.hasmoduleserialno, false),
           coalesce(c.islabelclientreq, false),
           coalesce(c.ismanufacturerserialnoreq, false),
           coalesce(c.ismoduleserialnoreq, false),
           t."labelclientid",
           t."manufacturerid",
           t."manufacturerserialno",
           t."manufactureyear",
           t."moduleserialno",
           (SELECT x."servicecontractname" FROM dbo."servicecontract" x WHERE x."servicecontractid" = t."servicecontractid"),
           t."stocklocationfullname",
           -- what a scan in the stocktake place gives: Expected when pending there, Duplicate when scanned already, else Unexpected
           coalesce((SELECT CASE WHEN s."stocktakeitemstatusid" = 6 THEN 1 ELSE 5 END FROM dbo."stocktakeasset" s
                     WHERE s."stocktakestocklocationid" = $1 AND s."assetid" = t."assetid" LIMIT 1), 2),
           $1,
           t."assetstatusid",
           (SELECT x."failurecategoryname" FROM dbo."failurecategory" x WHERE x."failurecategoryid" = t."criticalfailurecategoryid"),
           t."servicecontractid",
           (SELECT dbo.stocklocation_fullname(s."parentstocklocationid") FROM dbo."stocklocation" s -- where its cage (or pallet) stands now, as 360
            WHERE s."stocklocationid" = coalesce(t."stockcagestocklocationid", t."dispatchpalletstocklocationid")),
           (SELECT x."assettypename" FROM dbo."assettype" x WHERE x."assettypeid" = t."assettypeid"),
           EXISTS (SELECT 1 FROM dbo.stocktakeassetaudit d JOIN dbo.stocktakestocklocation k ON k.stocktakeid = d.stocktakeid
                   WHERE k.stocktakestocklocationid = $1 AND d.assetid = t.assetid), -- in its stocktake's asset audit (245)
           (SELECT x."modelgroupname" FROM dbo."modelgroup" x WHERE x."modelgroupid" = t."modelgroupid"),
           t."consignmentclientid",
           coalesce(l.isforeignasset, false),
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."compositeownerclientid"),
           t."locationid",
           (SELECT x."workflowtypename" FROM dbo."workflowtype" x WHERE x."workflowtypeid" = t."workflowtypeid"),
           t."workflowtypetrafficlightid",
           t."dispatchorderavailabletoprocessbyuid",
           t."dispatchorderid",
           (SELECT coalesce(x.dispatchorderno, x.dispatchorderid) FROM dbo.dispatchorder x WHERE x.dispatchorderid = coalesce(t.dispatchorderid, l.dispatchorderid)),
           t."isallinvalidasset",
           coalesce(l.dispatchlayerstocklocationname IS NOT NULL AND l.dispatcheddate IS NULL, false), -- picked onto a dispatch layer
           t."isinternalstockcagereq",
           coalesce(y.isgasregulator, false)
    FROM dbo."asset" t LEFT JOIN dbo.salesorderline l ON l.salesorderlineid = t.salesorderlineid
    LEFT JOIN dbo.assettype y ON y.assettypeid = t.assettypeid
    LEFT JOIN dbo.servicecontract c ON c.servicecontractid = t.servicecontractid
    WHERE ($2 IS NULL OR upper(t."assetserialno") = upper(btrim($2)))
    ORDER BY t."assetid"
$$;

-- (was generated) Silos/Asset_StocktakeSimpleSearch
CREATE TYPE dbo."usp_getasset_stocktakesimplesearch_row" AS ("assetid" integer, "assetmodelname" text, "assetserialno" text, "assettypename" text, "badgeclientname" text, "manufacturername" text, "stocktakeitemstatusname" text, "stocktakestocklocationid" integer, "trafficlightid" integer);
CREATE FUNCTION dbo."usp_getasset_stocktakesimplesearch"("dbsearchtext" text DEFAULT NULL, "assetid" integer DEFAULT NULL, "stocktakestocklocationid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getasset_stocktakesimplesearch_row" LANGUAGE sql STABLE AS $$
    SELECT t."assetid",
           (SELECT x."assetmodelname" FROM dbo."assetmodel" x WHERE x."assetmodelid" = t."assetmodelid"),
           t."assetserialno",
           (SELECT x."assettypename" FROM dbo."assettype" x WHERE x."assettypeid" = t."assettypeid"),
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."badgeclientid"),
           (SELECT x."manufacturername" FROM dbo."manufacturer" x WHERE x."manufacturerid" = t."manufacturerid"),
           (SELECT x."stocktakeitemstatusname" FROM dbo."stocktakeitemstatus" x WHERE x."stocktakeitemstatusid" = t."stocktakeitemstatusid"),
           t."stocktakestocklocationid",
           t."trafficlightid"
    FROM dbo."asset" t
    WHERE ($1 IS NULL OR upper(t."assetserialno") = upper(btrim($1)))
      AND ($2 IS NULL OR t."assetid" = $2)
    ORDER BY t."assetid"
$$;

-- Select Stock Cages: the cages of a location (its place, handling unit, name, the assets in them) with what
-- their assets mix; a cage on the stocktake is selected.
CREATE TYPE dbo."usp_getstocklocation_stockcagemixedassetlist_row" AS ("assetcount" integer, "filterassetserialno" text, "filterconsignmentclientid" integer, "filterdispatchorderid" integer, "filtersalesorderid" integer, "filterservicecontractid" integer, "hasmixedasset" boolean, "hasmixedassetmodel" boolean, "hasmixedassetstatus" boolean, "hasmixedassettype" boolean, "hasmixedconsignmentclient" boolean, "hasmixedservicecontract" boolean, "isselected" boolean, "layercount" integer, "locationid" integer, "stockcagestocklocationid" integer, "stocklocationname" text, "isinternal" boolean, "isnotinternal" boolean, "handlingunitstocklocationname" text, "stocktakeid" integer, "hasmixedfailurecategory" boolean, "hasmixedforeignasset" boolean, "stocklocationstocklocationid" integer, "stocklocationstocklocationname" text, "hasmixedownerclient" boolean, "hasmixedrepatriation" boolean);
CREATE FUNCTION dbo.usp_GetStockLocation_StockCageMixedAssetList(filterassetserialno text DEFAULT NULL, filterconsignmentclientid integer DEFAULT NULL,
        filterdispatchorderid integer DEFAULT NULL, filtersalesorderid integer DEFAULT NULL, filterservicecontractid integer DEFAULT NULL,
        hasmixedasset boolean DEFAULT NULL, hasmixedassetmodel boolean DEFAULT NULL, hasmixedassetstatus boolean DEFAULT NULL,
        hasmixedassettype boolean DEFAULT NULL, hasmixedconsignmentclient boolean DEFAULT NULL, hasmixedservicecontract boolean DEFAULT NULL,
        locationid integer DEFAULT NULL, stocklocationname text DEFAULT NULL, isnotinternal boolean DEFAULT NULL,
        handlingunitstocklocationname text DEFAULT NULL, stocktakeid integer DEFAULT NULL, hasmixedfailurecategory boolean DEFAULT NULL,
        hasmixedforeignasset boolean DEFAULT NULL, stocklocationstocklocationid integer DEFAULT NULL, hasmixedownerclient boolean DEFAULT NULL,
        hasmixedrepatriation boolean DEFAULT NULL)
RETURNS SETOF dbo."usp_getstocklocation_stockcagemixedassetlist_row" LANGUAGE sql STABLE AS $$
    SELECT c.assetcount, $1, $2, $3, $4, $5, (m.models > 1 OR m.types > 1 OR m.statuses > 1 OR m.clients > 1 OR m.contracts > 1 OR m.failures > 1 OR m.foreign > 1 OR m.owners > 1 OR m.repats > 1), m.models > 1, m.statuses > 1, m.types > 1, m.clients > 1,
           m.contracts > 1, EXISTS (SELECT 1 FROM dbo.stocktakestocklocation s WHERE s.stocktakeid = $16 AND s.stocklocationid = c.stocklocationid),
           c.layercount, c.locationid, c.stocklocationid, c.stocklocationname, coalesce(c.isinternal, false), NOT coalesce(c.isinternal, false),
           h.stocklocationname, $16, m.failures > 1, m.foreign > 1, p.stocklocationid, p.stocklocationname, m.owners > 1, m.repats > 1
    FROM dbo.stocklocation c
    LEFT JOIN dbo.stocklocation h ON h.stocklocationid = c.parentstocklocationid AND h.stocklocationtypeid = 7
    LEFT JOIN dbo.stocklocation p ON p.stocklocationid = CASE WHEN h.stocklocationid IS NULL THEN c.parentstocklocationid ELSE h.parentstocklocationid END
    CROSS JOIN LATERAL (SELECT count(DISTINCT a.assetmodelid) models, count(DISTINCT a.assettypeid) types, count(DISTINCT a.assetstatusid) statuses,
            count(DISTINCT a.consignmentclientid) clients, count(DISTINCT a.servicecontractid) contracts, count(DISTINCT a.failurecategoryid) failures,
            count(DISTINCT coalesce(a.isforeignasset, false)) AS foreign, count(DISTINCT a.ownerclientid) owners,
            count(DISTINCT (SELECT x.isrepatriation FROM dbo.servicecontract x WHERE x.servicecontractid = a.servicecontractid)) repats,
            bool_or(upper(a.assetserialno) = upper(btrim($1))) serial, bool_or(a.consignmentclientid = $2) client,
            bool_or(a.dispatchorderid = $3) dispatch, bool_or(a.salesorderid = $4) salesorder, bool_or(a.servicecontractid = $5) contract
        FROM dbo.asset a WHERE a.stockcagestocklocationid = c.stocklocationid AND a.isinstock) m
    WHERE c.stocklocationtypeid = 3 AND coalesce(c.isactive, true) AND ($12 IS NULL OR c.locationid = $12)
      AND (nullif(btrim($13), '') IS NULL OR upper(c.stocklocationname) = upper(btrim($13))) AND (NOT coalesce($14, false) OR NOT coalesce(c.isinternal, false))
      AND (nullif(btrim($15), '') IS NULL OR upper(h.stocklocationname) = upper(btrim($15))) AND ($19 IS NULL OR p.stocklocationid = $19)
      AND (nullif(btrim($1), '') IS NULL OR m.serial) AND ($2 IS NULL OR m.client) AND ($3 IS NULL OR m.dispatch) AND ($4 IS NULL OR m.salesorder) AND ($5 IS NULL OR m.contract)
      AND (NOT coalesce($6, false) OR (m.models > 1 OR m.types > 1 OR m.statuses > 1 OR m.clients > 1 OR m.contracts > 1 OR m.failures > 1 OR m.foreign > 1 OR m.owners > 1 OR m.repats > 1)) AND (NOT coalesce($7, false) OR m.models > 1)
      AND (NOT coalesce($8, false) OR m.statuses > 1) AND (NOT coalesce($9, false) OR m.types > 1) AND (NOT coalesce($10, false) OR m.clients > 1)
      AND (NOT coalesce($11, false) OR m.contracts > 1) AND (NOT coalesce($17, false) OR m.failures > 1) AND (NOT coalesce($18, false) OR m.foreign > 1)
      AND (NOT coalesce($20, false) OR m.owners > 1) AND (NOT coalesce($21, false) OR m.repats > 1)
    ORDER BY c.stocklocationid
$$;
