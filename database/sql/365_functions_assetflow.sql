-- The asset flow, written by hand: a service contract's save sets what its service type makes it
-- (Service Contract Details shows its Service Steps tab for a Triage Refurbishment contract; check-in, processing
-- and Add Stock Cage's contract list read the same flags, its client and its names). 210_functions_silos.sql leaves these procedures to this file.

CREATE FUNCTION dbo.usp_SaveServiceContract(assettypeid integer DEFAULT NULL, clientid integer DEFAULT NULL, isactive boolean DEFAULT NULL,
        notes text DEFAULT NULL, INOUT servicecontractid integer DEFAULT NULL, servicecontractname text DEFAULT NULL,
        servicetypeid integer DEFAULT NULL, isdefault boolean DEFAULT NULL, storeafterdays integer DEFAULT NULL, isallassetmodel boolean DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF coalesce($5, 0) = 0 THEN
        INSERT INTO dbo.servicecontract AS t (assettypeid, clientid, isactive, notes, servicecontractname, servicetypeid, isdefault, storeafterdays, isallassetmodel)
        VALUES ($1, $2, coalesce($3, false), $4, $6, $7, coalesce($8, false), $9, coalesce($10, false))
        RETURNING t.servicecontractid INTO usp_SaveServiceContract.servicecontractid;
    ELSE
        UPDATE dbo.servicecontract AS t SET assettypeid = $1, clientid = $2, isactive = coalesce($3, false), notes = $4, servicecontractname = $6,
            servicetypeid = $7, isdefault = coalesce($8, false), storeafterdays = $9, isallassetmodel = coalesce($10, false)
        WHERE t.servicecontractid = $5;
    END IF;
    UPDATE dbo.servicecontract AS t SET isdisposal = y.servicetypename = 'Disposal',
        isrepatriation = y.servicetypename = 'Repatriation', istriagerefurbishment = y.servicetypename = 'Triage Refurbishment',
        isquarantine = y.servicetypename = 'Quarantine' OR y.isquarantine, isstorage = y.servicetypename = 'Storage' OR y.isstorage,
        isnotquarantine = NOT (y.servicetypename = 'Quarantine' OR y.isquarantine), isnotrepatriation = y.servicetypename <> 'Repatriation',
        consignmentclientid = t.clientid, servicecontractfullname = t.servicecontractname,
        servicecontractnamewithdefault = t.servicecontractname || CASE WHEN t.isdefault THEN ' (Default)' ELSE '' END
    FROM dbo.servicetype y WHERE y.servicetypeid = t.servicetypeid AND t.servicecontractid = usp_SaveServiceContract.servicecontractid;
END $$;

-- What each asset status stands for (Add Stock Cage lists the statuses of assets in stock, and opens its failure
-- category for a critical fail with a warranty and its service contract unless the status is "service contract
-- required"; the asset lists' status filters offer the statuses their flags name); idempotent, by the statuses' names.
UPDATE dbo.assetstatus s SET
    isallinstock = s.assetstatusname IN ('Checked In', 'Critical Fail Out Of Warranty', 'Critical Fail In Warranty',
        'Critical Fail Unknown Warranty', 'Visual Test Complete', 'Functional Test Complete', 'Processing Complete', 'Destruction Approved',
        'Repat Asset', 'Load Test Complete', 'Cleaning Check Complete', 'Checked In Photo Req', 'Critical Fail Non Warranty',
        'Checked In Service Contract Req', 'Foreign Asset'),
    isnotcomposite = true,
    isallcriticalfailwithwarranty = s.assetstatusname IN ('Critical Fail Out Of Warranty', 'Critical Fail In Warranty', 'Critical Fail Unknown Warranty'),
    ischeckedinservicecontractreq = s.assetstatusname = 'Checked In Service Contract Req',
    isallrepatasset = s.assetstatusname = 'Repat Asset',
    -- every status of a checked-in asset but Transferred (not the order statuses nor Missing)
    isallcheckedinandnottransferred = s.assetstatusname NOT IN ('Order Cancelled', 'Order Open', 'Order Confirmed', 'Order Delivered',
        'Order Scheduled', 'Missing', 'Transferred'),
    -- what the transfer, dispatch approval and destruction approval lists take: assets in stock, the latter two
    -- not yet approved for destruction
    canbeservicecontracttransfer = s.assetstatusname IN ('Checked In', 'Critical Fail Out Of Warranty', 'Critical Fail In Warranty',
        'Critical Fail Unknown Warranty', 'Visual Test Complete', 'Functional Test Complete', 'Processing Complete', 'Destruction Approved',
        'Repat Asset', 'Load Test Complete', 'Cleaning Check Complete', 'Checked In Photo Req', 'Critical Fail Non Warranty',
        'Checked In Service Contract Req', 'Foreign Asset'),
    canbedispatchapproval = s.assetstatusname IN ('Checked In', 'Critical Fail Out Of Warranty', 'Critical Fail In Warranty',
        'Critical Fail Unknown Warranty', 'Visual Test Complete', 'Functional Test Complete', 'Processing Complete',
        'Repat Asset', 'Load Test Complete', 'Cleaning Check Complete', 'Checked In Photo Req', 'Critical Fail Non Warranty',
        'Checked In Service Contract Req', 'Foreign Asset'),
    compositecanbedestructionapproval = s.assetstatusname IN ('Checked In', 'Critical Fail Out Of Warranty', 'Critical Fail In Warranty',
        'Critical Fail Unknown Warranty', 'Visual Test Complete', 'Functional Test Complete', 'Processing Complete',
        'Repat Asset', 'Load Test Complete', 'Cleaning Check Complete', 'Checked In Photo Req', 'Critical Fail Non Warranty',
        'Checked In Service Contract Req', 'Foreign Asset');

-- Check In Photo Req (Silos/SalesOrderLine_MissingFileRefID): the checked-in lines in stock without the check-in
-- photo their service contract requires, checked in between the dates given, with the filters given; the photo
-- taken leaves the list. The owner is the line's owner, else the one its totals worked out (as the asset's).
CREATE TYPE dbo."usp_getsalesorderline_missingfilerefid_row" AS ("assetmatchtypename" text, "assetmodelid" integer, "assetmodelname" text, "assetserialno" text, "assetstatusid" integer, "assetstatusname" text, "assettypeid" integer, "assettypename" text, "badgeclientname" text, "consignmentclientid" integer, "consignmentclientname" text, "labelclientname" text, "manufacturerid" integer, "manufacturername" text, "ownerclientid" integer, "ownerclientname" text, "salesorderlineid" integer, "servicecontractname" text, "trafficlightid" integer, "weighbridgeticketname" text, "checkedindate" date, "stockcagestocklocationname" text, "stocklayerstocklocationname" text, "locationid" integer, "stocklayerstocklocationfullname" text);
CREATE FUNCTION dbo."usp_getsalesorderline_missingfilerefid"("assetmodelid" integer DEFAULT NULL, "assetserialno" text DEFAULT NULL, "assetstatusid" integer DEFAULT NULL, "assettypeid" integer DEFAULT NULL, "consignmentclientid" integer DEFAULT NULL, "manufacturerid" integer DEFAULT NULL, "ownerclientid" integer DEFAULT NULL, "checkedindatefrom" date DEFAULT NULL, "checkedindateto" date DEFAULT NULL, "stockcagestocklocationname" text DEFAULT NULL, "stocklayerstocklocationname" text DEFAULT NULL, "locationid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_missingfilerefid_row" LANGUAGE sql STABLE AS $$
    SELECT (SELECT x."assetmatchtypename" FROM dbo."assetmatchtype" x WHERE x."assetmatchtypeid" = t."assetmatchtypeid"),
           t."assetmodelid",
           t."assetmodelname",
           t."assetserialno",
           t."assetstatusid",
           (SELECT x."assetstatusname" FROM dbo."assetstatus" x WHERE x."assetstatusid" = t."assetstatusid"),
           t."assettypeid",
           t."assettypename",
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.badgeclientid),
           t."consignmentclientid",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."consignmentclientid"),
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.labelclientid),
           t."manufacturerid",
           t."manufacturername",
           coalesce(t."ownerclientid", t."compositeownerclientid"),
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = coalesce(t."ownerclientid", t."compositeownerclientid")),
           t."salesorderlineid",
           (SELECT x."servicecontractname" FROM dbo."servicecontract" x WHERE x."servicecontractid" = t."servicecontractid"),
           t."trafficlightid",
           dbo.SalesOrderLine_ReceiptRef(t),
           t."checkedindate",
           t."stockcagestocklocationname",
           t."stocklayerstocklocationname",
           t."locationid",
           t."stocklayerstocklocationfullname"
    FROM dbo."salesorderline" t
    WHERE ($1 IS NULL OR t."assetmodelid" = $1)
      AND ($2 IS NULL OR upper(t."assetserialno") = upper($2))
      AND ($3 IS NULL OR t."assetstatusid" = $3)
      AND ($4 IS NULL OR t."assettypeid" = $4)
      AND ($5 IS NULL OR t."consignmentclientid" = $5)
      AND ($6 IS NULL OR t."manufacturerid" = $6)
      AND ($7 IS NULL OR coalesce(t."ownerclientid", t."compositeownerclientid") = $7)
      AND ($10 IS NULL OR upper(t."stockcagestocklocationname") = upper($10))
      AND ($11 IS NULL OR upper(t."stocklayerstocklocationname") = upper($11))
      AND ($12 IS NULL OR t."locationid" = $12)
      AND t."checkedindate" IS NOT NULL AND t."filerefid" IS NULL AND t."ischeckinphotoreq" AND coalesce(t."isinstock", false)
      AND ($8 IS NULL OR t."checkedindate" >= $8) AND ($9 IS NULL OR t."checkedindate" <= $9)
    ORDER BY t."salesorderlineid"
$$;

-- Service Contract Req (Silos/SalesOrderLine_IsCheckedInServiceContractReq and its summary): the checked-in lines
-- without a service contract, by the filters given; the summary counts them by client and asset type.
CREATE TYPE dbo."usp_getsalesorderline_ischeckedinservicecontractreq_row" AS ("assetmatchtypename" text, "assetmodelid" integer, "assetmodelname" text, "assetserialno" text, "assetstatusname" text, "assettypeid" integer, "assettypename" text, "badgeclientid" integer, "badgeclientname" text, "checkedindate" date, "consignmentclientid" integer, "consignmentclientname" text, "isselected" boolean, "labelclientid" integer, "labelclientname" text, "locationid" integer, "manufacturerid" integer, "manufacturername" text, "manufactureyear" integer, "manufactureyearfrom" integer, "manufactureyearto" integer, "salesorderlineid" integer, "salesorderno" integer, "stockcagestocklocationname" text, "trafficlightid" integer, "stocklayerstocklocationfullname" text, "returnreasonid" integer, "returnreasonname" text);
CREATE FUNCTION dbo."usp_getsalesorderline_ischeckedinservicecontractreq"("checkedindatefrom" date DEFAULT NULL, "checkedindateto" date DEFAULT NULL, "assetmodelid" integer DEFAULT NULL, "assetserialno" text DEFAULT NULL, "assettypeid" integer DEFAULT NULL, "badgeclientid" integer DEFAULT NULL, "consignmentclientid" integer DEFAULT NULL, "labelclientid" integer DEFAULT NULL, "manufacturerid" integer DEFAULT NULL, "manufactureyearfrom" integer DEFAULT NULL, "manufactureyearto" integer DEFAULT NULL, "stockcagestocklocationname" text DEFAULT NULL, "returnreasonid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_ischeckedinservicecontractreq_row" LANGUAGE sql STABLE AS $$
    SELECT (SELECT x."assetmatchtypename" FROM dbo."assetmatchtype" x WHERE x."assetmatchtypeid" = t."assetmatchtypeid"),
           t."assetmodelid",
           t."assetmodelname",
           t."assetserialno",
           (SELECT x."assetstatusname" FROM dbo."assetstatus" x WHERE x."assetstatusid" = t."assetstatusid"),
           t."assettypeid",
           t."assettypename",
           t."badgeclientid",
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.badgeclientid),
           t."checkedindate",
           t."consignmentclientid",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."consignmentclientid"),
           t."isselected",
           t."labelclientid",
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.labelclientid),
           t."locationid",
           t."manufacturerid",
           t."manufacturername",
           t."manufactureyear",
           $10, $11, -- the years filtered on
           t."salesorderlineid",
           t."salesorderno",
           t."stockcagestocklocationname",
           t."trafficlightid",
           t."stocklayerstocklocationfullname",
           t."returnreasonid",
           (SELECT x."returnreasonname" FROM dbo."returnreason" x WHERE x."returnreasonid" = t."returnreasonid")
    FROM dbo."salesorderline" t
    WHERE t."checkedindate" IS NOT NULL AND t."servicecontractid" IS NULL AND NOT coalesce(t."isdestroyed", false)
      AND ($1 IS NULL OR t."checkedindate" >= $1) AND ($2 IS NULL OR t."checkedindate" <= $2)
      AND ($3 IS NULL OR t."assetmodelid" = $3)
      AND ($4 IS NULL OR upper(t."assetserialno") = upper($4))
      AND ($5 IS NULL OR t."assettypeid" = $5)
      AND ($6 IS NULL OR t."badgeclientid" = $6)
      AND ($7 IS NULL OR t."consignmentclientid" = $7)
      AND ($8 IS NULL OR t."labelclientid" = $8)
      AND ($9 IS NULL OR t."manufacturerid" = $9)
      AND ($10 IS NULL OR t."manufactureyear" >= $10) AND ($11 IS NULL OR t."manufactureyear" <= $11)
      AND ($12 IS NULL OR upper(t."stockcagestocklocationname") = upper($12))
      AND ($13 IS NULL OR t."returnreasonid" = $13)
    ORDER BY t."salesorderlineid"
$$;
CREATE TYPE dbo."usp_getsalesorderline_ischeckedinservicecontractreqsummary_row" AS ("assetcount" integer, "assettypeid" integer, "assettypename" text, "consignmentclientid" integer, "consignmentclientname" text);
CREATE FUNCTION dbo."usp_getsalesorderline_ischeckedinservicecontractreqsummary"("assettypeid" integer DEFAULT NULL, "consignmentclientid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_ischeckedinservicecontractreqsummary_row" LANGUAGE sql STABLE AS $$
    SELECT count(*)::int, t."assettypeid", max(t."assettypename"), t."consignmentclientid",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."consignmentclientid")
    FROM dbo."salesorderline" t
    WHERE t."checkedindate" IS NOT NULL AND t."servicecontractid" IS NULL AND NOT coalesce(t."isdestroyed", false)
      AND ($1 IS NULL OR t."assettypeid" = $1) AND ($2 IS NULL OR t."consignmentclientid" = $2)
    GROUP BY t."assettypeid", t."consignmentclientid"
    ORDER BY 5, 3
$$;

-- Invalid Transfer Req (Silos/SalesOrderLine_InvalidServiceContractList): per client, its checked-in lines whose service
-- contract is not one of its active ones (Re-validate Service marks them), those already on a transfer order, and its
-- open invalid-contract transfer order.
CREATE TYPE dbo."usp_getsalesorderline_invalidservicecontractlist_row" AS ("consignmentclientid" integer, "consignmentclientname" text, "hasinvalidservicecontractsalesorder" boolean, "hasnoinvalidservicecontractsalesorder" boolean, "invalidservicecontractcount" integer, "invalidservicecontractpendingtransfercount" integer, "invalidservicecontractsalesorderid" integer, "invalidservicecontractsalesorderno" text);
CREATE FUNCTION dbo."usp_getsalesorderline_invalidservicecontractlist"("consignmentclientid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_invalidservicecontractlist_row" LANGUAGE sql STABLE AS $$
    SELECT t.consignmentclientid, (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.consignmentclientid),
           o.salesorderid IS NOT NULL, o.salesorderid IS NULL, count(*)::int, count(t.pendingtransfersalesorderid)::int,
           o.salesorderid, o.salesorderno::text
    FROM dbo.salesorderline t
    LEFT JOIN LATERAL (SELECT so.salesorderid, so.salesorderno FROM dbo.salesorder so WHERE so.consignmentclientid = t.consignmentclientid
        AND so.salesordertypeid = 7 AND coalesce(so.isopentransfer, true) ORDER BY so.salesorderid DESC LIMIT 1) o ON true
    WHERE coalesce(t.isservicecontractdiff, false) AND t.checkedindate IS NOT NULL AND t.dispatcheddate IS NULL AND t.destroyeddate IS NULL
      AND ($1 IS NULL OR t.consignmentclientid = $1)
    GROUP BY t.consignmentclientid, o.salesorderid, o.salesorderno
    ORDER BY 2
$$;

-- Needs More Work (Silos/SalesOrderLine_MoreWorkReq): the checked-in lines still in the warehouse that more work
-- is required on (More Work Req? Yes), by the filters given.
CREATE TYPE dbo."usp_getsalesorderline_moreworkreq_row" AS ("assetid" integer, "assetmatchtypename" text, "assetmodelid" integer, "assetmodelname" text, "assetserialno" text, "assetstatusname" text, "assettypeid" integer, "assettypename" text, "checkedindate" date, "compositeownerclientid" integer, "compositeownerclientname" text, "consignmentclientid" integer, "consignmentclientname" text, "filterassetmatchtypeid" integer, "filterassetstatusid" integer, "instockhandlingunitstocklocationname" text, "instockstocklocationname" text, "instockstocklocationno" integer, "instockstocklocationstocklocationid" integer, "instockstocklocationstocklocationname" text, "locationid" integer, "locationname" text, "manufacturerid" integer, "manufacturername" text, "modelgroupname" text, "trafficlightid" integer, "salesorderlineid" integer, "returnreasonid" integer, "returnreasonname" text, "modelgroupid" integer, "workflowtypeid" integer, "workflowtypename" text, "servicecontractid" integer, "servicecontractname" text);
CREATE FUNCTION dbo."usp_getsalesorderline_moreworkreq"("assetmodelid" integer DEFAULT NULL, "assetserialno" text DEFAULT NULL, "assettypeid" integer DEFAULT NULL, "checkedindate" date DEFAULT NULL, "compositeownerclientid" integer DEFAULT NULL, "consignmentclientid" integer DEFAULT NULL, "filterassetmatchtypeid" integer DEFAULT NULL, "filterassetstatusid" integer DEFAULT NULL, "instockhandlingunitstocklocationname" text DEFAULT NULL, "instockstocklocationname" text DEFAULT NULL, "instockstocklocationno" integer DEFAULT NULL, "instockstocklocationstocklocationid" integer DEFAULT NULL, "locationid" integer DEFAULT NULL, "manufacturerid" integer DEFAULT NULL, "returnreasonid" integer DEFAULT NULL, "modelgroupid" integer DEFAULT NULL, "workflowtypeid" integer DEFAULT NULL, "servicecontractid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_moreworkreq_row" LANGUAGE sql STABLE AS $$
    SELECT t."assetid",
           (SELECT x."assetmatchtypename" FROM dbo."assetmatchtype" x WHERE x."assetmatchtypeid" = t."assetmatchtypeid"),
           t."assetmodelid",
           t."assetmodelname",
           t."assetserialno",
           (SELECT x."assetstatusname" FROM dbo."assetstatus" x WHERE x."assetstatusid" = t."assetstatusid"),
           t."assettypeid",
           t."assettypename",
           t."checkedindate",
           t."compositeownerclientid",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."compositeownerclientid"),
           t."consignmentclientid",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."consignmentclientid"),
           t."filterassetmatchtypeid",
           t."filterassetstatusid",
           coalesce(t."instockhandlingunitstocklocationname", CASE WHEN p.stocklocationtypeid = 7 THEN p.stocklocationname END),
           t."instockstocklocationname",
           coalesce(t."instockstocklocationno", (SELECT x."stocklocationno" FROM dbo."stocklocation" x WHERE x."stocklocationid" = t."stocklayerstocklocationid")),
           t."instockstocklocationstocklocationid",
           dbo.stocklocation_fullname(coalesce(t."instockstocklocationstocklocationid", CASE WHEN p.stocklocationtypeid = 7 THEN p.parentstocklocationid ELSE p.stocklocationid END)),
           t."locationid",
           (SELECT x."locationname" FROM dbo."location" x WHERE x."locationid" = t."locationid"),
           t."manufacturerid",
           t."manufacturername",
           (SELECT x."modelgroupname" FROM dbo."modelgroup" x WHERE x."modelgroupid" = t."modelgroupid"),
           t."trafficlightid",
           t."salesorderlineid",
           t."returnreasonid",
           (SELECT x."returnreasonname" FROM dbo."returnreason" x WHERE x."returnreasonid" = t."returnreasonid"),
           t."modelgroupid",
           t."workflowtypeid",
           (SELECT x."workflowtypename" FROM dbo."workflowtype" x WHERE x."workflowtypeid" = t."workflowtypeid"),
           t."servicecontractid",
           (SELECT x."servicecontractname" FROM dbo."servicecontract" x WHERE x."servicecontractid" = t."servicecontractid")
    FROM dbo."salesorderline" t -- where its cage stands: a handling unit, or a place (as the Assets list, 244)
    LEFT JOIN dbo.stocklocation c ON c.stocklocationid = t.stockcagestocklocationid AND t.isinstock
    LEFT JOIN dbo.stocklocation p ON p.stocklocationid = c.parentstocklocationid
    WHERE t."checkedindate" IS NOT NULL AND t."dispatcheddate" IS NULL AND t."destroyeddate" IS NULL
      AND t."moreworkreqynanswerid" = (SELECT y."ynanswerid" FROM dbo."ynanswer" y WHERE y."ynanswername" = 'Yes')
      AND ($1 IS NULL OR t."assetmodelid" = $1)
      AND ($2 IS NULL OR upper(t."assetserialno") = upper($2))
      AND ($3 IS NULL OR t."assettypeid" = $3)
      AND ($5 IS NULL OR t."compositeownerclientid" = $5)
      AND ($6 IS NULL OR t."consignmentclientid" = $6)
      AND ($7 IS NULL OR t."filterassetmatchtypeid" = $7)
      AND ($8 IS NULL OR t."filterassetstatusid" = $8)
      AND ($13 IS NULL OR t."locationid" = $13)
      AND ($14 IS NULL OR t."manufacturerid" = $14)
      AND ($15 IS NULL OR t."returnreasonid" = $15)
      AND ($16 IS NULL OR t."modelgroupid" = $16)
      AND ($17 IS NULL OR t."workflowtypeid" = $17)
      AND ($18 IS NULL OR t."servicecontractid" = $18)
    ORDER BY t."salesorderlineid"
$$;

-- Asset Details' Asset Movements tab (Silos/Movement_AssetList): the movements of the asset given, of its order line
-- when one is picked, with their dispatch orders' numbers.
CREATE TYPE dbo."usp_getmovement_assetlist_row" AS ("addedtext" text, "assetid" integer, "consignmentclientname" text, "fromstocklocationfullname" text, "movementid" integer, "movementtypename" text, "salesorderno" integer, "servicecontractname" text, "tostocklocationfullname" text, "salesorderlineid" integer, "hasstocktakeid" integer, "stocktakeid" integer, "stocktakeref" text, "chargeabledispatchorderid" integer, "chargeabledispatchorderno" text, "dispatchorderid" integer, "dispatchorderno" integer, "haschargeabledispatchorderid" integer, "hasdispatchorderid" integer, "hasdropdown" boolean);
CREATE FUNCTION dbo."usp_getmovement_assetlist"("assetid" integer DEFAULT NULL, "salesorderlineid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getmovement_assetlist_row" LANGUAGE sql STABLE AS $$
    SELECT t."addedtext",
           t."assetid",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."consignmentclientid"),
           t."fromstocklocationfullname",
           t."movementid",
           (SELECT x."movementtypename" FROM dbo."movementtype" x WHERE x."movementtypeid" = t."movementtypeid"),
           t."salesorderno",
           (SELECT x."servicecontractname" FROM dbo."servicecontract" x WHERE x."servicecontractid" = t."servicecontractid"),
           t."tostocklocationfullname",
           t."salesorderlineid",
           t."hasstocktakeid",
           t."stocktakeid",
           t."stocktakeref",
           t."chargeabledispatchorderid",
           (SELECT coalesce(x.dispatchorderno, x.dispatchorderid)::text FROM dbo.dispatchorder x WHERE x.dispatchorderid = t.chargeabledispatchorderid),
           t."dispatchorderid",
           (SELECT coalesce(x.dispatchorderno, x.dispatchorderid) FROM dbo.dispatchorder x WHERE x.dispatchorderid = t.dispatchorderid),
           t."haschargeabledispatchorderid",
           t."hasdispatchorderid",
           t.stocktakeid IS NOT NULL OR t.dispatchorderid IS NOT NULL OR t.chargeabledispatchorderid IS NOT NULL -- a related item to view
    FROM dbo."movement" t
    WHERE ($1 IS NULL OR t."assetid" = $1) AND ($2 IS NULL OR t."salesorderlineid" = $2)
    ORDER BY t."movementid"
$$;

-- Asset Details (Silos/Asset_Editor): the asset with the handling unit and warehouse place its cage stands in, by
-- their stock location names; locked for destruction while a line of it is on a certificate of destruction, and off the
-- conveyor unless its line is on it; its full name "serial - type", its line's lane, dispatch layer and suggested owner.
CREATE TYPE dbo."usp_getasset_editor_row" AS ("assetfullname" text, "assetid" integer, "assetmatchtypename" text, "assetmodelid" integer, "assetserialno" text, "assetstatusname" text, "assetstoragecount" integer, "badgeclientid" integer, "compositedeliverydate" date, "consignmentclientname" text, "labelclientid" integer, "locationname" text, "manufacturerid" integer, "manufacturerserialno" text, "manufactureyear" integer, "moduleserialno" text, "salesorderlinecount" integer, "salesorderlineid" integer, "salesorderno" integer, "servicecontractname" text, "stockcagestocklocationid" integer, "assetmatchtypetrafficlightid" integer, "movementcount" integer, "isdestructionapproved" boolean, "servicecontractid" integer, "handlingunitstocklocationid" integer, "handlingunitstocklocationname" text, "isinhandlingunit" boolean, "stocklocationstocklocationname" text, "isdestroyed" boolean, "isdestructionlocked" boolean, "ownerclientname" text, "assettypename" text, "assettypeid" integer, "hasmoduleserialno" boolean, "dispatchpalletstocklocationid" integer, "conveyorstocklocationname" text, "dispatchlayerstocklocationfullname" text, "stocklayerstocklocationfullname" text, "criticalfailurecategoryname" text, "isallinstock" boolean, "trafficlightid" integer, "hasdispatchedsalesorderline" boolean, "modelgroupname" text, "suggestedownerclientname" text, "workflowtypename" text, "workflowtypetrafficlightid" integer, "isconveyor" boolean, "isnotconveyor" boolean);
CREATE FUNCTION dbo."usp_getasset_editor"("assetid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getasset_editor_row" LANGUAGE sql STABLE AS $$
    SELECT t.assetserialno || coalesce(' - ' || (SELECT x.assettypename FROM dbo.assettype x WHERE x.assettypeid = t.assettypeid), ''), -- serial - type
           t."assetid",
           t."assetmatchtypename",
           t."assetmodelid",
           t."assetserialno",
           (SELECT x."assetstatusname" FROM dbo."assetstatus" x WHERE x."assetstatusid" = t."assetstatusid"),
           (SELECT count(*)::int FROM dbo."assetstorage" x WHERE x."assetid" = t."assetid"),
           t."badgeclientid",
           t."compositedeliverydate",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."consignmentclientid"),
           t."labelclientid",
           (SELECT x."locationname" FROM dbo."location" x WHERE x."locationid" = t."locationid"),
           t."manufacturerid",
           t."manufacturerserialno",
           t."manufactureyear",
           t."moduleserialno",
           (SELECT count(*)::int FROM dbo."salesorderline" x WHERE x."assetid" = t."assetid"),
           t."salesorderlineid",
           t."salesorderno",
           (SELECT x."servicecontractname" FROM dbo."servicecontract" x WHERE x."servicecontractid" = t."servicecontractid"),
           t."stockcagestocklocationid",
           t."assetmatchtypetrafficlightid",
           (SELECT count(*)::int FROM dbo."movement" x WHERE x."assetid" = t."assetid"),
           t."isdestructionapproved",
           t."servicecontractid",
           t."handlingunitstocklocationid",
           (SELECT h."stocklocationname" FROM dbo."stocklocation" k JOIN dbo."stocklocation" h ON h."stocklocationid" = k."parentstocklocationid"
            WHERE k."stocklocationid" = t."stockcagestocklocationid" AND h."stocklocationtypeid" = 7),
           t."isinhandlingunit",
           (SELECT w."stocklocationname" FROM dbo."stocklocation" k JOIN dbo."stocklocation" h ON h."stocklocationid" = k."parentstocklocationid"
            JOIN dbo."stocklocation" w ON w."stocklocationid" = CASE WHEN h."stocklocationtypeid" = 1 THEN h."stocklocationid" ELSE h."parentstocklocationid" END
            WHERE k."stocklocationid" = t."stockcagestocklocationid" AND w."stocklocationtypeid" = 1),
           t."isdestroyed",
           EXISTS (SELECT 1 FROM dbo."salesorderline" x WHERE x."assetid" = t."assetid" AND x."destructioncertificateid" IS NOT NULL),
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."ownerclientid"),
           (SELECT x."assettypename" FROM dbo."assettype" x WHERE x."assettypeid" = t."assettypeid"),
           t."assettypeid",
           coalesce((SELECT m.hasmoduleserialno FROM dbo.assetmodel m WHERE m.assetmodelid = t.assetmodelid), false), -- its model's, as the screen's model choice
           t."dispatchpalletstocklocationid",
           CASE WHEN l.isconveyor THEN l.conveyorstocklocationname END, -- its line's lane while on the conveyor
           CASE WHEN l.dispatcheddate IS NULL THEN l.dispatchlayerstocklocationfullname END, -- the dispatch pallet layer it is picked onto
           t."stocklayerstocklocationfullname",
           (SELECT x."failurecategoryname" FROM dbo."failurecategory" x WHERE x."failurecategoryid" = t."criticalfailurecategoryid"),
           t."isallinstock",
           t."trafficlightid",
           EXISTS (SELECT 1 FROM dbo.salesorderline x WHERE x.assetid = t.assetid AND x.dispatcheddate IS NOT NULL),
           (SELECT x."modelgroupname" FROM dbo."modelgroup" x WHERE x."modelgroupid" = t."modelgroupid"),
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = l.suggestedownerclientid),
           (SELECT x."workflowtypename" FROM dbo."workflowtype" x WHERE x."workflowtypeid" = t."workflowtypeid"),
           t."workflowtypetrafficlightid",
           coalesce(l.isconveyor, false),
           NOT coalesce(l.isconveyor, false) -- on the conveyor while its line is
    FROM dbo."asset" t LEFT JOIN dbo.salesorderline l ON l.salesorderlineid = t.salesorderlineid
    WHERE ($1 IS NULL OR t."assetid" = $1)
    ORDER BY t."assetid"
$$;
