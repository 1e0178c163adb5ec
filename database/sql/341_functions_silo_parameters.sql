-- Procedures the reports and screens read with the parameters their Silo sends (CacheItem.SQLParameters),
-- which the generated forms did not take: each takes them all and filters on those that name a column of
-- its rows (an id, a name); flags the Silo sends for its own cache (Is..., Filter...) are taken as they
-- are. 210_functions_silos.sql leaves these procedures to this file.

-- Silos/AssetPreCheckInItem
CREATE TYPE dbo."usp_getassetprecheckinitem_row" AS ("assetprecheckinid" integer, "assetprecheckinitemid" integer, "assetserialno" text, "trackingcode" text, "workreqatcheckinynanswerid" integer, "consignmentclientid" integer);
CREATE FUNCTION dbo."usp_getassetprecheckinitem"("assetprecheckinitemid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getassetprecheckinitem_row" LANGUAGE sql STABLE AS $$
    SELECT t."assetprecheckinid",
           t."assetprecheckinitemid",
           t."assetserialno",
           t."trackingcode",
           t."workreqatcheckinynanswerid",
           t."consignmentclientid"
    FROM dbo."assetprecheckinitem" t
    WHERE ($1 IS NULL OR t."assetprecheckinitemid" = $1)
    ORDER BY t."assetprecheckinitemid"
$$;

-- Silos/AssetPreCheckIn_List
CREATE TYPE dbo."usp_getassetprecheckin_list_row" AS ("assetprecheckinid" integer, "returnreasonname" text, "trackingcode" text, "clientid" integer, "assetprecheckinitemcount" integer, "consignmentclientid" integer, "consignmentclientname" text);
CREATE FUNCTION dbo."usp_getassetprecheckin_list"("consignmentclientid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getassetprecheckin_list_row" LANGUAGE sql STABLE AS $$
    SELECT t."assetprecheckinid",
           (SELECT x."returnreasonname" FROM dbo."returnreason" x WHERE x."returnreasonid" = t."returnreasonid"),
           t."trackingcode",
           t."clientid",
           (SELECT count(*)::int FROM dbo."assetprecheckinitem" x WHERE x."assetprecheckinid" = t."assetprecheckinid"),
           t."consignmentclientid",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."consignmentclientid")
    FROM dbo."assetprecheckin" t
    WHERE ($1 IS NULL OR t."consignmentclientid" = $1)
    ORDER BY t."assetprecheckinid"
$$;

-- Silos/ClientInvoiceLine_MonthlyFee: the statement's monthly lines (45 Monthly Fees, 61 Monthly Credit, 62 Monthly Insurance
-- Premium; as usp_GetClientInvoice_List's HasMonthlyFee).
CREATE TYPE dbo."usp_getclientinvoiceline_monthlyfee_row" AS ("clientinvoiceid" integer, "invoicelinetypename" text, "itemqty" integer, "linepriceexcvat" numeric, "processeddate" date, "clientprice" numeric);
CREATE FUNCTION dbo."usp_getclientinvoiceline_monthlyfee"("clientinvoiceid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getclientinvoiceline_monthlyfee_row" LANGUAGE sql STABLE AS $$
    SELECT t."clientinvoiceid",
           (SELECT x."invoicelinetypename" FROM dbo."invoicelinetype" x WHERE x."invoicelinetypeid" = t."invoicelinetypeid"),
           t."itemqty",
           t."linepriceexcvat",
           t."processeddate",
           t."clientprice"
    FROM dbo."clientinvoiceline" t
    WHERE ($1 IS NULL OR t."clientinvoiceid" = $1) AND t."invoicelinetypeid" IN (45, 61, 62)
    ORDER BY t."clientinvoicelineid"
$$;

-- Silos/ClientInvoiceQueryFile
CREATE TYPE dbo."usp_getclientinvoicequeryfile_row" AS ("clientinvoicequeryfileid" integer, "clientinvoicequeryid" integer, "filerefid" integer, "lastupdatedtext" text, "filereffullname" text);
CREATE FUNCTION dbo."usp_getclientinvoicequeryfile"("clientinvoicequeryid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getclientinvoicequeryfile_row" LANGUAGE sql STABLE AS $$
    SELECT t."clientinvoicequeryfileid",
           t."clientinvoicequeryid",
           t."filerefid",
           t."lastupdatedtext",
           t."filereffullname"
    FROM dbo."clientinvoicequeryfile" t
    WHERE ($1 IS NULL OR t."clientinvoicequeryid" = $1)
    ORDER BY t."clientinvoicequeryfileid"
$$;

-- Silos/FailureCategory: a Cleaning Check category is one of the Cleaning Check step type (as usp_GetServiceItemType, 427).
CREATE TYPE dbo."usp_getfailurecategory_row" AS ("failurecategorydesc" text, "failurecategoryid" integer, "failurecategoryname" text, "failurecode" text, "isactive" boolean, "serviceitemtypeid" integer, "iscleaningcheck" boolean, "isinvoiceasmajorrepair" boolean, "isinvoiceaspaintrepairboss" boolean, "isinvoiceaspaintrepaircannister" boolean);
CREATE FUNCTION dbo."usp_getfailurecategory"("failurecategoryid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getfailurecategory_row" LANGUAGE sql STABLE AS $$
    SELECT t."failurecategorydesc",
           t."failurecategoryid",
           t."failurecategoryname",
           t."failurecode",
           t."isactive",
           t."serviceitemtypeid",
           coalesce((SELECT y."iscleaningcheck" OR y."serviceitemtypename" = 'Cleaning Check' FROM dbo."serviceitemtype" y
                     WHERE y."serviceitemtypeid" = t."serviceitemtypeid"), false),
           t."isinvoiceasmajorrepair",
           t."isinvoiceaspaintrepairboss",
           t."isinvoiceaspaintrepaircannister"
    FROM dbo."failurecategory" t
    WHERE ($1 IS NULL OR t."failurecategoryid" = $1)
    ORDER BY t."failurecategoryid"
$$;

-- Silos/FailureCategory_ByServiceItem: the failure category of that code among the service item's type; it is critical
-- where the step links it with a Critical failure type (Service Contract Details: the step's Add Failure Category, 427).
CREATE TYPE dbo."usp_getfailurecategory_byserviceitem_row" AS ("compositefailurecode" text, "serviceitemid" integer, "salesorderlineid" integer, "iscritical" boolean, "ispass" boolean);
CREATE FUNCTION dbo."usp_getfailurecategory_byserviceitem"("compositefailurecode" text DEFAULT NULL, "serviceitemid" integer DEFAULT NULL, "salesorderlineid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getfailurecategory_byserviceitem_row" LANGUAGE sql STABLE AS $$
    SELECT coalesce(t."compositefailurecode", t."failurecode"), $2, $3,
           coalesce((SELECT bool_or(y."iscritical" OR y."failuretypename" = 'Critical') FROM dbo."serviceitemfailurecategory" k -- as usp_GetFailureType (427)
                     JOIN dbo."failuretype" y ON y."failuretypeid" = k."failuretypeid" WHERE k."serviceitemid" = $2 AND k."failurecategoryid" = t."failurecategoryid"), false),
           t."ispass"
    FROM dbo."failurecategory" t
    WHERE ($1 IS NULL OR upper(btrim($1)) IN (upper(t."compositefailurecode"), upper(t."failurecode")))
      AND ($2 IS NULL OR t."serviceitemtypeid" = (SELECT s."serviceitemtypeid" FROM dbo."serviceitem" s WHERE s."serviceitemid" = $2))
    ORDER BY t."failurecategoryid"
$$;

-- Silos/Manufacturer_ByAssetModel
CREATE TYPE dbo."usp_getmanufacturer_byassetmodel_row" AS ("assetmodelid" integer, "manufacturerid" integer, "manufacturername" text);
CREATE FUNCTION dbo."usp_getmanufacturer_byassetmodel"("assetmodelid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getmanufacturer_byassetmodel_row" LANGUAGE sql STABLE AS $$
    SELECT t."assetmodelid",
           t."manufacturerid",
           t."manufacturername"
    FROM dbo."manufacturer" t
    WHERE ($1 IS NULL OR t."assetmodelid" = $1)
    ORDER BY t."manufacturerid"
$$;

-- Silos/Manufacturer_ByModelGroupOrAssetModel
CREATE TYPE dbo."usp_getmanufacturer_bymodelgrouporassetmodel_row" AS ("assetmodelid" integer, "manufacturerid" integer, "manufacturername" text, "modelgroupid" integer);
CREATE FUNCTION dbo."usp_getmanufacturer_bymodelgrouporassetmodel"("assetmodelid" integer DEFAULT NULL, "modelgroupid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getmanufacturer_bymodelgrouporassetmodel_row" LANGUAGE sql STABLE AS $$
    SELECT t."assetmodelid",
           t."manufacturerid",
           t."manufacturername",
           t."modelgroupid"
    FROM dbo."manufacturer" t
    WHERE ($1 IS NULL OR t."assetmodelid" = $1) AND ($2 IS NULL OR t."modelgroupid" = $2)
    ORDER BY t."manufacturerid"
$$;

-- Silos/RepatAssetAction_InvalidImport
CREATE TYPE dbo."usp_getrepatassetaction_invalidimport_row" AS ("assetserialno" text, "errormessage" text, "rowno" integer, "shorterrormessage" text, "repatassetactionid" integer, "repatassetactionimportid" integer);
CREATE FUNCTION dbo."usp_getrepatassetaction_invalidimport"("repatassetactionid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getrepatassetaction_invalidimport_row" LANGUAGE sql STABLE AS $$
    SELECT i."AssetSerialNo", i."ErrorMessage", i."RowNo", i."ErrorMessage", i."RepatAssetActionID", i.repatassetactionimportid
    FROM dbo.repatassetactionimport i WHERE i."RepatAssetActionID" = $1 AND NOT i."IsValid" ORDER BY i."RowNo"
$$;

-- Silos/SalesOrderLine_ByAssetID
CREATE TYPE dbo."usp_getsalesorderline_byassetid_row" AS ("assetid" integer, "assetmatchtypename" text, "assetstatusname" text, "consignmentclientname" text, "salesorderid" integer, "salesorderlineid" integer, "servicecontractname" text, "trafficlightid" integer, "weighbridgeticketname" text, "compositedeliverydate" date, "dispatchorderid" integer, "hasdispatchorderid" integer, "dispatchordernotext" text, "noofcaps" integer, "salesordertypename" text, "salesorderno" integer, "isinstock" boolean, "hastransferfromsalesorderid" integer, "islast" boolean, "assetinstanceid" integer, "returnreasonname" text, "trackingcode" text);
CREATE FUNCTION dbo."usp_getsalesorderline_byassetid"("assetid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_byassetid_row" LANGUAGE sql STABLE AS $$
    SELECT t."assetid",
           (SELECT x."assetmatchtypename" FROM dbo."assetmatchtype" x WHERE x."assetmatchtypeid" = t."assetmatchtypeid"),
           (SELECT x."assetstatusname" FROM dbo."assetstatus" x WHERE x."assetstatusid" = t."assetstatusid"),
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."consignmentclientid"),
           t."salesorderid",
           t."salesorderlineid",
           (SELECT x."servicecontractname" FROM dbo."servicecontract" x WHERE x."servicecontractid" = t."servicecontractid"),
           t."trafficlightid",
           coalesce(t.weighbridgeticketname, o.weighbridgeticketname), -- its order's receipt ref
           t."compositedeliverydate",
           t."dispatchorderid",
           t."hasdispatchorderid",
           t."dispatchordernotext",
           t."noofcaps",
           (SELECT x.salesordertypename FROM dbo.salesordertype x WHERE x.salesordertypeid = o.salesordertypeid),
           t."salesorderno",
           t."isinstock",
           t."hastransferfromsalesorderid",
           NOT EXISTS (SELECT 1 FROM dbo.salesorderline x WHERE x.assetid = t.assetid AND x.salesorderlineid > t.salesorderlineid), -- the asset's last line
           t."assetinstanceid",
           (SELECT x."returnreasonname" FROM dbo."returnreason" x WHERE x."returnreasonid" = t."returnreasonid"),
           t."trackingcode"
    FROM dbo."salesorderline" t LEFT JOIN dbo.salesorder o ON o.salesorderid = t.salesorderid
    WHERE ($1 IS NULL OR t."assetid" = $1)
    ORDER BY t."salesorderlineid"
$$;

-- Silos/SalesOrderLine_DispatchApprovalList: the lines Approve All for Dispatch takes (in stock, on no dispatch order, not
-- approved for destruction), by the screen's filters; each with its owner (the line's, else its composite owner, 251: the
-- data layer filters a reused result on it too), badge and label clients, its handling unit and stock item (cage, its
-- Stock Item Ref), its order's receipt reference and whether its status is a critical fail.
CREATE TYPE dbo."usp_getsalesorderline_dispatchapprovallist_row" AS ("assetid" integer, "assetmodelid" integer, "assetserialno" text, "assetstatusname" text, "assettypeid" integer, "assettypename" text, "consignmentclientid" integer, "isselected" boolean, "ownerclientid" integer, "salesorderid" integer, "salesorderlineid" integer, "trafficlightid" integer, "weighbridgeticketname" text, "assetmodelname" text, "manufacturername" text, "manufacturerid" integer, "locationid" integer, "isallcriticalfail" boolean, "badgeclientname" text, "labelclientname" text, "filterassetmatchtypeid" integer, "assetmatchtypename" text, "isinstorage" boolean, "isnotinstorage" boolean, "failurecategoryid" integer, "failurecategoryname" text, "filterassetstatusid" integer, "locationname" text, "dispatchorderid" integer, "handlingunitstocklocationname" text, "repatassetdecisionid" integer, "repatassetdecisionname" text, "isrepatriation" boolean, "consignmentclientname" text, "stocklocationfullname" text, "stocklocationname" text, "returnreasonid" integer, "returnreasonname" text, "modelgroupid" integer, "modelgroupname" text, "workflowtypeid" integer, "workflowtypename" text, "servicecontractid" integer, "servicecontractname" text);
CREATE FUNCTION dbo."usp_getsalesorderline_dispatchapprovallist"("assetmodelid" integer DEFAULT NULL, "assetserialno" text DEFAULT NULL, "assettypeid" integer DEFAULT NULL, "consignmentclientid" integer DEFAULT NULL, "ownerclientid" integer DEFAULT NULL, "salesorderid" integer DEFAULT NULL, "manufacturerid" integer DEFAULT NULL, "locationid" integer DEFAULT NULL, "filterassetmatchtypeid" integer DEFAULT NULL, "isinstorage" boolean DEFAULT NULL, "isnotinstorage" boolean DEFAULT NULL, "failurecategoryid" integer DEFAULT NULL, "filterassetstatusid" integer DEFAULT NULL, "dispatchorderid" integer DEFAULT NULL, "handlingunitstocklocationname" text DEFAULT NULL, "repatassetdecisionid" integer DEFAULT NULL, "isrepatriation" boolean DEFAULT NULL, "stocklocationname" text DEFAULT NULL, "returnreasonid" integer DEFAULT NULL, "modelgroupid" integer DEFAULT NULL, "workflowtypeid" integer DEFAULT NULL, "servicecontractid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_dispatchapprovallist_row" LANGUAGE sql STABLE AS $$
    SELECT t."assetid",
           t."assetmodelid",
           t."assetserialno",
           (SELECT x."assetstatusname" FROM dbo."assetstatus" x WHERE x."assetstatusid" = t."assetstatusid"),
           t."assettypeid",
           t."assettypename",
           t."consignmentclientid",
           false,
           dbo.SalesOrderLine_OwnerClientID(t),
           t."salesorderid",
           t."salesorderlineid",
           t."trafficlightid",
           dbo.SalesOrderLine_ReceiptRef(t),
           t."assetmodelname",
           t."manufacturername",
           t."manufacturerid",
           t."locationid",
           coalesce((SELECT x."assetstatusname" LIKE 'Critical Fail%' FROM dbo."assetstatus" x WHERE x."assetstatusid" = t."assetstatusid"), false),
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."badgeclientid"),
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."labelclientid"),
           t."filterassetmatchtypeid",
           (SELECT x."assetmatchtypename" FROM dbo."assetmatchtype" x WHERE x."assetmatchtypeid" = t."assetmatchtypeid"),
           t."isinstorage",
           t."isnotinstorage",
           t."failurecategoryid",
           (SELECT x."failurecategoryname" FROM dbo."failurecategory" x WHERE x."failurecategoryid" = t."failurecategoryid"),
           t."filterassetstatusid",
           (SELECT x."locationname" FROM dbo."location" x WHERE x."locationid" = t."locationid"),
           t."dispatchorderid",
           dbo.SalesOrderLine_HandlingUnitName(t),
           t."repatassetdecisionid",
           (SELECT x."repatassetdecisionname" FROM dbo."repatassetdecision" x WHERE x."repatassetdecisionid" = t."repatassetdecisionid"),
           t."isrepatriation",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."consignmentclientid"),
           t."stocklocationfullname",
           dbo.SalesOrderLine_StockCageName(t),
           t."returnreasonid",
           (SELECT x."returnreasonname" FROM dbo."returnreason" x WHERE x."returnreasonid" = t."returnreasonid"),
           t."modelgroupid",
           (SELECT x."modelgroupname" FROM dbo."modelgroup" x WHERE x."modelgroupid" = t."modelgroupid"),
           t."workflowtypeid",
           (SELECT x."workflowtypename" FROM dbo."workflowtype" x WHERE x."workflowtypeid" = t."workflowtypeid"),
           t."servicecontractid",
           (SELECT x."servicecontractname" FROM dbo."servicecontract" x WHERE x."servicecontractid" = t."servicecontractid")
    FROM dbo."salesorderline" t
    WHERE ($1 IS NULL OR t."assetmodelid" = $1) AND ($2 IS NULL OR t."assetserialno" = $2) AND ($3 IS NULL OR t."assettypeid" = $3) AND ($4 IS NULL OR t."consignmentclientid" = $4) AND ($5 IS NULL OR dbo.SalesOrderLine_OwnerClientID(t) = $5) AND ($6 IS NULL OR t."salesorderid" = $6) AND ($7 IS NULL OR t."manufacturerid" = $7) AND ($8 IS NULL OR t."locationid" = $8) AND ($12 IS NULL OR t."failurecategoryid" = $12) AND t."dispatchorderid" IS NULL AND NOT t."isdestructionapproved" AND dbo.SalesOrderLine_IsInStock(t) AND ($9 IS NULL OR t."filterassetmatchtypeid" = $9) AND ($13 IS NULL OR t."assetstatusid" = $13) AND (NOT coalesce($10, false) OR t."isinstorage") AND (NOT coalesce($11, false) OR NOT t."isinstorage") AND (NOT coalesce($17, false) OR t."isrepatriation") AND ($15 IS NULL OR upper(dbo.SalesOrderLine_HandlingUnitName(t)) = upper(btrim($15))) AND ($16 IS NULL OR t."repatassetdecisionid" = $16) AND ($18 IS NULL OR upper(dbo.SalesOrderLine_StockCageName(t)) = upper(btrim($18))) AND ($19 IS NULL OR t."returnreasonid" = $19) AND ($20 IS NULL OR t."modelgroupid" = $20) AND ($21 IS NULL OR t."workflowtypeid" = $21) AND ($22 IS NULL OR t."servicecontractid" = $22)
    ORDER BY t."salesorderlineid"
$$;

-- Silos/ServiceItem: the step with the Fields its editors read (its full name is the step's name, as its processing
-- steps take it; what its step type allows; whether an asset's step of it was processed).
CREATE TYPE dbo."usp_getserviceitem_row" AS ("serviceitemid" integer, "servicecontractid" integer, "serviceitemname" text, "serviceitemtypeid" integer, "hassoftwarecode" boolean, "isautodestructionapprovedoncriticalfail" boolean, "istestresultdiff" boolean, "maxtestresultdiff" numeric, "mintestresultdiff" numeric, "isactive" boolean, "invoicelinetypeid" integer, "fromservicecontractid" integer, "sortorder" integer, "serviceitemfullname" text, "canhavesoftwarecode" boolean, "canhavetestresultdiff" boolean, "hasprocessedassetserviceitem" boolean);
CREATE FUNCTION dbo."usp_getserviceitem"("serviceitemid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getserviceitem_row" LANGUAGE sql STABLE AS $$
    SELECT t.serviceitemid, t.servicecontractid, t.serviceitemname, t.serviceitemtypeid, t.hassoftwarecode, t.isautodestructionapprovedoncriticalfail,
           t.istestresultdiff, t.maxtestresultdiff, t.mintestresultdiff, t.isactive, t.invoicelinetypeid, t.fromservicecontractid, t.sortorder,
           t.serviceitemname, coalesce(y.canhavesoftwarecode, false), coalesce(y.canhavetestresultdiff, false),
           EXISTS (SELECT 1 FROM dbo.assetserviceitem s WHERE s.serviceitemid = t.serviceitemid AND s.processeddatetime IS NOT NULL)
    FROM dbo."serviceitem" t LEFT JOIN dbo.serviceitemtype y ON y.serviceitemtypeid = t.serviceitemtypeid
    WHERE ($1 IS NULL OR t."serviceitemid" = $1)
    ORDER BY t."serviceitemid"
$$;

-- Silos/StockLocation_DispatchLayerList
CREATE TYPE dbo."usp_getstocklocation_dispatchlayerlist_row" AS ("assetcount" integer, "dispatchlayercompletedtext" text, "dispatchpalletstocklocationid" integer, "isactive" boolean, "isdispatchlayercomplete" boolean, "isnotdispatchlayercomplete" boolean, "stocklocationid" integer, "stocklocationname" text, "stocklocationstatusname" text, "trafficlightid" integer, "stocklocationno" integer, "assettypename" text);
CREATE FUNCTION dbo."usp_getstocklocation_dispatchlayerlist"("dispatchpalletstocklocationid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getstocklocation_dispatchlayerlist_row" LANGUAGE sql STABLE AS $$
    SELECT (SELECT count(*)::int FROM dbo.salesorderline l JOIN dbo.stocklocation p ON p.stocklocationid = t.dispatchpalletstocklocationid
            WHERE upper(l.dispatchpalletstocklocationname) = upper(coalesce(p.stockcagestocklocationname, 'P' || p.stocklocationid))
              AND l.dispatchlayerstocklocationname = t.stocklocationname
              AND l.dispatchapprovedstatusid IN (2, 3)),
           t."dispatchlayercompletedtext",
           t."dispatchpalletstocklocationid",
           t."isactive",
           t."isdispatchlayercomplete",
           t."isnotdispatchlayercomplete",
           t."stocklocationid",
           t."stocklocationname",
           (SELECT x."stocklocationstatusname" FROM dbo."stocklocationstatus" x WHERE x."stocklocationstatusid" = t."stocklocationstatusid"),
           t."trafficlightid",
           t."stocklocationno",
           (SELECT x."assettypename" FROM dbo."assettype" x WHERE x."assettypeid" = t."assettypeid")
    FROM dbo."stocklocation" t
    WHERE ($1 IS NULL OR t."dispatchpalletstocklocationid" = $1)
    ORDER BY t."stocklocationid"
$$;

-- Silos/StockLocation_DispatchLayerSimpleList
CREATE TYPE dbo."usp_getstocklocation_dispatchlayersimplelist_row" AS ("dispatchpalletstocklocationid" integer, "isactive" boolean, "stocklocationid" integer, "stocklocationname" text);
CREATE FUNCTION dbo."usp_getstocklocation_dispatchlayersimplelist"("dispatchpalletstocklocationid" integer DEFAULT NULL, "isactive" boolean DEFAULT NULL)
RETURNS SETOF dbo."usp_getstocklocation_dispatchlayersimplelist_row" LANGUAGE sql STABLE AS $$
    SELECT t."dispatchpalletstocklocationid",
           t."isactive",
           t."stocklocationid",
           (SELECT x."locationname" FROM dbo."location" x WHERE x."locationid" = t."stocklocationid")
    FROM dbo."stocklocation" t
    WHERE ($1 IS NULL OR t."dispatchpalletstocklocationid" = $1) AND ($2 IS NULL OR t."isactive" = $2)
    ORDER BY t."stocklocationid"
$$;

-- Silos/StocktakeItem_FullList
CREATE TYPE dbo."usp_getstocktakeitem_fulllist_row" AS ("addeddatetime" timestamp, "compositestocktakeitemid" integer, "dispatchpalletstocklocationid" integer, "handlingunitstocklocationid" integer, "iscurrentuser" boolean, "isrecent" boolean, "stockcagestocklocationid" integer, "stocklocationname" text, "stocktakeitemid" integer, "stocktakeitemstatusname" text, "stocktakestocklocationid" integer, "trafficlightid" integer, "addedbyuserinitials" text, "parenthandlingunitstocklocationname" text, "stocklocationtypename" text, "expectedstocklocationstocklocationfullname" text, "ishandlingunit" boolean, "isnotdeliverypallet" boolean, "isstockcage" boolean, "isdispatchpallet" boolean, "canbedeleted" boolean, "stocktakeitemstatusid" integer, "stocktakeid" integer, "stocklocationstocklocationname" text, "isallnotpending" boolean, "isallpending" boolean);
CREATE FUNCTION dbo."usp_getstocktakeitem_fulllist"("iscurrentuser" boolean DEFAULT NULL, "isrecent" boolean DEFAULT NULL, "stocktakestocklocationid" integer DEFAULT NULL, "parenthandlingunitstocklocationname" text DEFAULT NULL, "stocktakeitemstatusid" integer DEFAULT NULL, "stocktakeid" integer DEFAULT NULL, "isallnotpending" boolean DEFAULT NULL, "isallpending" boolean DEFAULT NULL)
RETURNS SETOF dbo."usp_getstocktakeitem_fulllist_row" LANGUAGE sql STABLE AS $$
    SELECT t."addeddatetime",
           t."stocktakeitemid", -- the grid's key
           t."dispatchpalletstocklocationid",
           t."handlingunitstocklocationid",
           coalesce(t."addedbyuserinitials" = dbo.fn_CurrentUserInitials(), false), -- scanned by the user, and among the ten last scanned
           t."stocktakeitemid" IN (SELECT r."stocktakeitemid" FROM dbo."stocktakeitem" r WHERE r."stocktakeid" = t."stocktakeid"
                                   AND r."addeddatetime" IS NOT NULL ORDER BY r."addeddatetime" DESC LIMIT 10),
           t."stockcagestocklocationid",
           t."stocklocationname",
           t."stocktakeitemid",
           (SELECT x."stocktakeitemstatusname" FROM dbo."stocktakeitemstatus" x WHERE x."stocktakeitemstatusid" = t."stocktakeitemstatusid"),
           t."stocktakestocklocationid",
           t."trafficlightid",
           t."addedbyuserinitials",
           t."parenthandlingunitstocklocationname",
           t."stocklocationtypename",
           t."expectedstocklocationstocklocationfullname",
           t."ishandlingunit",
           t."isnotdeliverypallet",
           t."isstockcage",
           t."isdispatchpallet",
           t."canbedeleted",
           t."stocktakeitemstatusid",
           t."stocktakeid",
           dbo.stocklocation_fullname(coalesce(s."stocklocationstocklocationid", s."parentstocklocationid")), -- the place the item stands in
           NOT coalesce(p.pending, false), -- any of the Pending statuses, or none of them
           coalesce(p.pending, false)
    FROM dbo."stocktakeitem" t
    LEFT JOIN dbo."stocklocation" s ON s."stocklocationid" = coalesce(t."handlingunitstocklocationid", t."stockcagestocklocationid", t."dispatchpalletstocklocationid",
        (SELECT x."stocklocationid" FROM dbo."stocklocation" x WHERE upper(x."stocklocationname") = upper(t."stocklocationname")
         AND x."stocklocationtypeid" IN (2, 3, 7, 8) ORDER BY x."stocklocationid" DESC LIMIT 1)) -- the item, else by its name
    LEFT JOIN LATERAL (SELECT x."stocktakeitemstatusname" LIKE 'Pending%' AS pending FROM dbo."stocktakeitemstatus" x
                       WHERE x."stocktakeitemstatusid" = t."stocktakeitemstatusid") p ON true
    WHERE ($3 IS NULL OR t."stocktakestocklocationid" = $3)
      AND (NOT coalesce($1, false) OR t."addedbyuserinitials" = dbo.fn_CurrentUserInitials()) -- the pending flags: the Silo filters them
      AND ($4 IS NULL OR t."parenthandlingunitstocklocationname" = $4) AND ($5 IS NULL OR t."stocktakeitemstatusid" = $5) AND ($6 IS NULL OR t."stocktakeid" = $6)
    ORDER BY CASE WHEN $2 THEN t."addeddatetime" END DESC NULLS LAST, t."stocktakeitemid" LIMIT CASE WHEN $2 THEN 10 END
$$;

-- Silos/YNAnswer_YesNo
CREATE TYPE dbo."usp_getynanswer_yesno_row" AS ("ynanswerid" integer, "ynanswername" text, "isno" boolean, "isyes" boolean);
CREATE FUNCTION dbo."usp_getynanswer_yesno"("ynanswerid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getynanswer_yesno_row" LANGUAGE sql STABLE AS $$
    SELECT t."ynanswerid",
           t."ynanswername",
           t."isno",
           t."isyes"
    FROM dbo."ynanswer" t
    WHERE ($1 IS NULL OR t."ynanswerid" = $1) AND (t."isyes" OR t."isno")
    ORDER BY t."ynanswerid"
$$;
