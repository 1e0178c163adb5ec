-- Asset lists and lookups by hand: the asset status drop-downs keep the statuses their flags name; an
-- asset's and an order line's names, flags and requirements come from the rows that hold them (its asset, asset type,
-- service contract, places); Asset Details' storage, processing steps and years of manufacture. 210_functions_silos.sql
-- leaves these procedures to this file.

-- Silos/AssetStatus: a flag given True keeps the statuses that have it (365 sets them by the statuses' names).
CREATE TYPE dbo."usp_getassetstatus_row" AS ("assetstatusid" integer, "assetstatusname" text, "trafficlightid" integer, "canbeservicecontracttransfer" boolean, "isallcheckedinandnottransferred" boolean, "isallinstock" boolean, "isnotcomposite" boolean, "canbedispatchapproval" boolean, "compositecanbedestructionapproval" boolean, "isallcriticalfailwithwarranty" boolean, "ischeckedinservicecontractreq" boolean, "isallrepatasset" boolean);
CREATE FUNCTION dbo.usp_GetAssetStatus(AssetStatusID integer DEFAULT NULL, CanBeServiceContractTransfer boolean DEFAULT NULL,
        IsAllCheckedInAndNotTransferred boolean DEFAULT NULL, IsAllInStock boolean DEFAULT NULL, IsNotComposite boolean DEFAULT NULL,
        CanBeDispatchApproval boolean DEFAULT NULL, CompositeCanBeDestructionApproval boolean DEFAULT NULL, IsAllRepatAsset boolean DEFAULT NULL)
RETURNS SETOF dbo."usp_getassetstatus_row" LANGUAGE sql STABLE AS $$
    SELECT t.assetstatusid, t.assetstatusname, t.trafficlightid, t.canbeservicecontracttransfer, t.isallcheckedinandnottransferred,
           t.isallinstock, t.isnotcomposite, t.canbedispatchapproval, t.compositecanbedestructionapproval, t.isallcriticalfailwithwarranty,
           t.ischeckedinservicecontractreq, t.isallrepatasset
    FROM dbo.assetstatus t
    WHERE ($1 IS NULL OR t.assetstatusid = $1)
      AND (NOT coalesce($2, false) OR t.canbeservicecontracttransfer) AND (NOT coalesce($3, false) OR t.isallcheckedinandnottransferred)
      AND (NOT coalesce($4, false) OR t.isallinstock) AND (NOT coalesce($5, false) OR t.isnotcomposite)
      AND (NOT coalesce($6, false) OR t.canbedispatchapproval) AND (NOT coalesce($7, false) OR t.compositecanbedestructionapproval)
      AND (NOT coalesce($8, false) OR t.isallrepatasset)
    ORDER BY t.assetstatusid
$$;

-- Silos/Asset (Take Check In Photo): the status the photo gives (Checked In Photo Req becomes Checked In, as the photo's
-- save does), and whether it is a gas regulator (its asset type, Enums.AssetType.GasRegulator).
CREATE TYPE dbo."usp_getasset_row" AS ("assetid" integer, "consignmentclientname" text, "ownerclientname" text, "salesorderlineid" integer, "salesorderid" integer, "assetmodelname" text, "assettypename" text, "assetstatusid" integer, "servicecontractfullname" text, "provisionalstatusid" integer, "consignmentclientid" integer, "modelgroupname" text, "locationid" integer, "workflowtypename" text, "criticalfailurecategoryname" text, "workflowtypetrafficlightid" integer, "isgasregulator" boolean);
CREATE FUNCTION dbo.usp_GetAsset(AssetID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getasset_row" LANGUAGE sql STABLE AS $$
    SELECT t.assetid, (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.consignmentclientid),
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.ownerclientid), t.salesorderlineid, t.salesorderid,
           (SELECT x.assetmodelname FROM dbo.assetmodel x WHERE x.assetmodelid = t.assetmodelid),
           (SELECT x.assettypename FROM dbo.assettype x WHERE x.assettypeid = t.assettypeid), t.assetstatusid, t.servicecontractfullname,
           CASE WHEN t.assetstatusid = 24 THEN 9 ELSE t.assetstatusid END, t.consignmentclientid,
           (SELECT x.modelgroupname FROM dbo.modelgroup x WHERE x.modelgroupid = t.modelgroupid), t.locationid,
           (SELECT x.workflowtypename FROM dbo.workflowtype x WHERE x.workflowtypeid = t.workflowtypeid),
           (SELECT x.failurecategoryname FROM dbo.failurecategory x WHERE x.failurecategoryid = t.criticalfailurecategoryid),
           t.workflowtypetrafficlightid, coalesce(t.assettypeid = 2, false)
    FROM dbo.asset t
    WHERE ($1 IS NULL OR t.assetid = $1)
    ORDER BY t.assetid
$$;

-- Silos/SalesOrderLine (Dispatch Order Pick, Take Check In Photo): the line's owner (else the one its totals worked out),
-- the cage it stands in, whether its dispatch order is available to pick and the line still to pick (as
-- usp_GetAsset_DispatchOrderProcessing), and whether it is a gas regulator.
CREATE TYPE dbo."usp_getsalesorderline_row" AS ("assetserialno" text, "salesorderid" integer, "salesorderlineid" integer, "assetid" integer, "assetstatusname" text, "consignmentclientid" integer, "stockcagestocklocationname" text, "stocklayerstocklocationname" text, "originalassetmodelid" integer, "originalassettypeid" integer, "originalmanufacturerid" integer, "originalmanufactureyear" integer, "clientpalletref" text, "originalservicecontractid" integer, "suggestedownerclientid" integer, "assetmodelname" text, "assettypename" text, "consignmentclientname" text, "dispatchorderid" integer, "dispatchordernotext" text, "hascheckinphoto" boolean, "ownerclientname" text, "servicecontractfullname" text, "stockcagestocklocationid" integer, "trafficlightid" integer, "isassetdispatchorderavailabletoprocess" boolean, "isrepatriation" boolean, "criticalfailurecategoryname" text, "stocklayerstocklocationfullname" text, "modelgroupname" text, "returnreasonname" text, "locationid" integer, "parentstocklocationfullname" text, "stocklocationfullname" text, "isgasregulator" boolean);
CREATE FUNCTION dbo.usp_GetSalesOrderLine(SalesOrderLineID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_row" LANGUAGE sql STABLE AS $$
    SELECT t.assetserialno, t.salesorderid, t.salesorderlineid, t.assetid,
           (SELECT x.assetstatusname FROM dbo.assetstatus x WHERE x.assetstatusid = t.assetstatusid), t.consignmentclientid,
           t.stockcagestocklocationname, t.stocklayerstocklocationname, t.originalassetmodelid, t.originalassettypeid,
           t.originalmanufacturerid, t.originalmanufactureyear, t.clientpalletref, t.originalservicecontractid, t.suggestedownerclientid,
           t.assetmodelname, t.assettypename, (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.consignmentclientid),
           t.dispatchorderid, coalesce(t.dispatchordernotext, o.dispatchordernotext), t.hascheckinphoto,
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = dbo.SalesOrderLine_OwnerClientID(t)),
           t.servicecontractfullname, t.stockcagestocklocationid, t.trafficlightid,
           coalesce(o.isavailabletoprocess AND t.dispatchapprovedstatusid = 1, false), t.isrepatriation,
           (SELECT x.failurecategoryname FROM dbo.failurecategory x WHERE x.failurecategoryid = t.criticalfailurecategoryid),
           t.stocklayerstocklocationfullname, (SELECT x.modelgroupname FROM dbo.modelgroup x WHERE x.modelgroupid = t.modelgroupid),
           (SELECT x.returnreasonname FROM dbo.returnreason x WHERE x.returnreasonid = t.returnreasonid), t.locationid,
           dbo.stocklocation_fullname(t.stockcagestocklocationid), t.stocklocationfullname, coalesce(t.assettypeid = 2, false)
    FROM dbo.salesorderline t
    LEFT JOIN dbo.dispatchorder o ON o.dispatchorderid = t.dispatchorderid
    WHERE ($1 IS NULL OR t.salesorderlineid = $1)
    ORDER BY t.salesorderlineid
$$;

-- Silos/SalesOrderLine_CheckInEditor (a checked-in line opened in Asset Check In): what its service contract requires at
-- check-in (as usp_GetSalesOrderLine_ServiceContractID), the serials and SIM answer kept on its asset, its delivery
-- pallet's place and name, its asset type's reverse repair, and whether work was required at check-in.
CREATE TYPE dbo."usp_getsalesorderline_checkineditor_row" AS ("assetid" integer, "assetmodelid" integer, "assetserialno" text, "assettypeid" integer, "badgeclientid" integer, "consignmentclientid" integer, "deliverypalletlocationid" integer, "deliverypalletstocklocationid" integer, "deliverypalletstocklocationname" text, "ischeckinphotoreq" boolean, "labelclientid" integer, "manufacturerid" integer, "manufacturerserialno" text, "manufactureyear" integer, "moduleserialno" text, "noofcaps" integer, "salesorderid" integer, "salesorderlineid" integer, "servicecontractid" integer, "stockcagestocklocationname" text, "stocklayerstocklocationname" text, "assetmatchtypename" text, "isautodestructionapprovedoncheckin" boolean, "istriagerefurbishment" boolean, "assetmatchtypeid" integer, "servicecontractfullname" text, "isassetmodelreq" boolean, "isbadgeclientreq" boolean, "islabelclientreq" boolean, "ismanufacturerserialnoreq" boolean, "ismoduleserialnoreq" boolean, "ismanufacturerreq" boolean, "ismanufactureyearreq" boolean, "isnoofcapsreq" boolean, "assetmatchtypetrafficlightid" integer, "isrepatriation" boolean, "modelgroupname" text, "compositeownerclientid" integer, "compositeownerclientname" text, "suggestedownerclientid" integer, "returnreasonid" integer, "cleanatcheckinynanswerid" integer, "isreverserepair" boolean, "repairatcheckinynanswerid" integer, "reverserepairynanswerid" integer, "reverserepairparentassetinstanceid" integer, "assetinstanceid" integer, "consignmentclientname" text, "iscleanatcheckinreq" boolean, "isrepairatcheckinreq" boolean, "returnreasonname" text, "workreqatcheckinynanswerid_isyes" boolean, "duplicatetext" text, "issimrecoveryatdestruction" boolean, "simimeino" text, "simrecoveredynanswerid" integer, "isgasregulator" boolean);
CREATE FUNCTION dbo.usp_GetSalesOrderLine_CheckInEditor(SalesOrderLineID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_checkineditor_row" LANGUAGE sql STABLE AS $$
    SELECT t.assetid, t.assetmodelid, t.assetserialno, t.assettypeid, t.badgeclientid, t.consignmentclientid, p.locationid,
           t.deliverypalletstocklocationid, p.stocklocationname, t.ischeckinphotoreq, t.labelclientid, t.manufacturerid,
           coalesce(t.manufacturerserialno, a.manufacturerserialno), t.manufactureyear, coalesce(t.moduleserialno, a.moduleserialno),
           t.noofcaps, t.salesorderid, t.salesorderlineid, t.servicecontractid, t.stockcagestocklocationname, t.stocklayerstocklocationname,
           (SELECT x.assetmatchtypename FROM dbo.assetmatchtype x WHERE x.assetmatchtypeid = t.assetmatchtypeid),
           coalesce(c.isautodestructionapprovedoncheckin, false), coalesce(c.istriagerefurbishment, false), t.assetmatchtypeid,
           t.servicecontractfullname, coalesce(c.isassetmodelreq, false), coalesce(c.isbadgeclientreq, false),
           coalesce(c.islabelclientreq, false), coalesce(c.ismanufacturerserialnoreq, false), coalesce(c.ismoduleserialnoreq, false),
           coalesce(c.ismanufacturerreq, false), coalesce(c.ismanufactureyearreq, false), t.isnoofcapsreq,
           coalesce(t.assetmatchtypetrafficlightid, t.assetmatchtypeid), -- the match type's colour, as usp_GetSalesOrderLine_AssetMatchTypeID gives it
           t.isrepatriation, (SELECT x.modelgroupname FROM dbo.modelgroup x WHERE x.modelgroupid = t.modelgroupid),
           t.compositeownerclientid, (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.compositeownerclientid),
           t.suggestedownerclientid, t.returnreasonid, t.cleanatcheckinynanswerid,
           coalesce((SELECT y.isreverserepair FROM dbo.assettype y WHERE y.assettypeid = t.assettypeid), false),
           t.repairatcheckinynanswerid, t.reverserepairynanswerid, t.reverserepairparentassetinstanceid, t.assetinstanceid,
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.consignmentclientid), t.iscleanatcheckinreq, t.isrepairatcheckinreq,
           (SELECT x.returnreasonname FROM dbo.returnreason x WHERE x.returnreasonid = t.returnreasonid),
           coalesce(t.workreqatcheckinynanswerid = 4, false), t.duplicatetext, coalesce(c.issimrecoveryatdestruction, false),
           coalesce(t.simimeino, a.simimeino), coalesce(t.simrecoveredynanswerid, a.simrecoveredynanswerid), coalesce(t.assettypeid = 2, false)
    FROM dbo.salesorderline t
    LEFT JOIN dbo.asset a ON a.assetid = t.assetid
    LEFT JOIN dbo.servicecontract c ON c.servicecontractid = t.servicecontractid
    LEFT JOIN dbo.stocklocation p ON p.stocklocationid = t.deliverypalletstocklocationid
    WHERE ($1 IS NULL OR t.salesorderlineid = $1)
    ORDER BY t.salesorderlineid
$$;

-- Silos/AssetServiceItem_List (Asset Processing's steps, Asset Details): a line's steps of the step type chosen, with
-- the result's failure category and test results.
CREATE TYPE dbo."usp_getassetserviceitem_list_row" AS ("assetserviceitemid" integer, "trafficlightid" integer, "serviceitemtypeid" integer, "salesorderlineid" integer, "assetserviceitemstatusname" text, "serviceitemfullname" text, "compositefailurecode" text, "assetservicefilecount" integer, "canhaveassetservicefile" boolean, "processedtext" text, "resultstext" text);
CREATE FUNCTION dbo.usp_GetAssetServiceItem_List(ServiceItemTypeID integer DEFAULT NULL, SalesOrderLineID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getassetserviceitem_list_row" LANGUAGE sql STABLE AS $$
    SELECT t.assetserviceitemid, t.trafficlightid, t.serviceitemtypeid, t.salesorderlineid, t.assetserviceitemstatusname,
           t.serviceitemfullname, t.compositefailurecode,
           (SELECT count(*)::int FROM dbo.assetservicefile x WHERE x.assetserviceitemid = t.assetserviceitemid), t.canhaveassetservicefile,
           t.processedtext,
           nullif(concat_ws(' / ', (SELECT x.failurecategoryname FROM dbo.failurecategory x WHERE x.failurecategoryid = t.failurecategoryid),
                            nullif(t.pretestresulttext, ''), nullif(t.posttestresulttext, '')), '')
    FROM dbo.assetserviceitem t
    WHERE ($1 IS NULL OR t.serviceitemtypeid = $1) AND ($2 IS NULL OR t.salesorderlineid = $2)
    ORDER BY t.assetserviceitemid
$$;

-- Silos/AssetStorage (Asset Details' storage): who started and who last changed each storage (241 writes them).
CREATE TYPE dbo."usp_getassetstorage_row" AS ("assetstorageid" integer, "enddate" date, "salesorderlineid" integer, "startdate" date, "lastupdatedtext" text, "addedtext" text, "assetstoragedays" integer, "trafficlightid" integer);
CREATE FUNCTION dbo.usp_GetAssetStorage(SalesOrderLineID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getassetstorage_row" LANGUAGE sql STABLE AS $$
    SELECT t.assetstorageid, t.enddate, t.salesorderlineid, t.startdate, coalesce(t.lastupdatedtext, t.addedtext), t.addedtext,
           coalesce(t.assetstoragedays, current_date - t.startdate), t.trafficlightid
    FROM dbo.assetstorage t
    WHERE ($1 IS NULL OR t.salesorderlineid = $1)
    ORDER BY t.assetstorageid
$$;

-- Asset Details' storage grid: a storage typed in records who added it; every save who last changed it and its days.
CREATE FUNCTION dbo.usp_SaveAssetStorage(INOUT AssetStorageID integer DEFAULT NULL, EndDate date DEFAULT NULL, SalesOrderLineID integer DEFAULT NULL,
        StartDate date DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
    IF $1 IS NULL OR $1 = 0 THEN
        INSERT INTO dbo.assetstorage AS t (salesorderlineid, addedtext, assetid, locationid, stockcagestocklocationid, stockcagestocklocationname)
        SELECT $3, dbo.SavedByText(), x.assetid, x.locationid,
               x.stockcagestocklocationid, x.stockcagestocklocationname
        FROM (SELECT 1) one LEFT JOIN dbo.salesorderline x ON x.salesorderlineid = $3
        RETURNING t.assetstorageid INTO usp_SaveAssetStorage.AssetStorageID;
    END IF;
    UPDATE dbo.assetstorage AS t SET enddate = $2, salesorderlineid = $3, startdate = $4, assetstoragedays = $2 - $4,
        lastupdatedtext = dbo.SavedByText()
    WHERE t.assetstorageid = usp_SaveAssetStorage.AssetStorageID;
END $$;

-- The years of manufacture the Year of Manufacture drop-downs offer (no screen keeps them): 1980 to this year.
INSERT INTO dbo.manufactureyear (manufactureyear, manufactureyeartext, isnotunknown)
SELECT y, y::text, true FROM generate_series(1980, extract(year FROM current_date)::int) y
WHERE NOT EXISTS (SELECT 1 FROM dbo.manufactureyear m WHERE m.manufactureyear = y);

-- Silos/ManufactureYear (the Year of Manufacture drop-downs): each year as its text; IsNotUnknown keeps the known years.
CREATE TYPE dbo."usp_getmanufactureyear_row" AS ("manufactureyear" integer, "manufactureyeartext" text, "isnotunknown" boolean);
CREATE FUNCTION dbo.usp_GetManufactureYear(IsNotUnknown boolean DEFAULT NULL)
RETURNS SETOF dbo."usp_getmanufactureyear_row" LANGUAGE sql STABLE AS $$
    SELECT t.manufactureyear, coalesce(t.manufactureyeartext, t.manufactureyear::text), coalesce(t.isnotunknown, t.manufactureyear IS NOT NULL)
    FROM dbo.manufactureyear t
    WHERE NOT coalesce($1, false) OR coalesce(t.isnotunknown, t.manufactureyear IS NOT NULL)
    ORDER BY t.manufactureyearid
$$;

-- Silos/AssetModel (Data Admin → Asset Models): whether its asset type takes a module serial no and a smart meter group
-- (the rules of the model's own columns).
CREATE TYPE dbo."usp_getassetmodel_row" AS ("assetmodelid" integer, "assettypeid" integer, "assetmodelname" text, "hasmoduleserialno" boolean, "hasassettypemoduleserialno" boolean, "isactive" boolean, "assetmodeltext" text, "manufacturermodelcount" integer, "hazardgroupid" integer, "smartmetergroupid" integer, "hassmartmetergroup" boolean, "hazardgroupname" text, "smartmetergroupname" text, "assettypename" text);
CREATE FUNCTION dbo.usp_GetAssetModel(AssetTypeID integer DEFAULT NULL, AssetModelName text DEFAULT NULL, IsActive boolean DEFAULT NULL,
        HazardGroupID integer DEFAULT NULL, SmartMeterGroupID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getassetmodel_row" LANGUAGE sql STABLE AS $$
    SELECT t.assetmodelid, t.assettypeid, t.assetmodelname, t.hasmoduleserialno, coalesce(y.hasmoduleserialno, false), t.isactive,
           t.assetmodeltext, (SELECT count(*)::int FROM dbo.manufacturermodel x WHERE x.assetmodelid = t.assetmodelid),
           t.hazardgroupid, t.smartmetergroupid, coalesce(y.hassmartmetergroup, false),
           (SELECT x.hazardgroupname FROM dbo.hazardgroup x WHERE x.hazardgroupid = t.hazardgroupid),
           (SELECT x.smartmetergroupname FROM dbo.smartmetergroup x WHERE x.smartmetergroupid = t.smartmetergroupid), y.assettypename
    FROM dbo.assetmodel t LEFT JOIN dbo.assettype y ON y.assettypeid = t.assettypeid
    WHERE ($1 IS NULL OR t.assettypeid = $1) AND ($2 IS NULL OR upper(t.assetmodelname) = upper($2))
      AND (NOT coalesce($3, false) OR t.isactive) AND ($4 IS NULL OR t.hazardgroupid = $4) AND ($5 IS NULL OR t.smartmetergroupid = $5)
    ORDER BY t.assetmodelid
$$;

-- Silos/ClientAssetModel (Client Details' asset models): the model's asset type, and who saved the row last.
CREATE TYPE dbo."usp_getclientassetmodel_row" AS ("assetmodelid" integer, "clientassetmodelid" integer, "clientid" integer, "maxassetperstocklayer" integer, "assettypeid" integer, "lastupdatedtext" text);
CREATE FUNCTION dbo.usp_GetClientAssetModel(ClientID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getclientassetmodel_row" LANGUAGE sql STABLE AS $$
    SELECT t.assetmodelid, t.clientassetmodelid, t.clientid, t.maxassetperstocklayer,
           coalesce((SELECT m.assettypeid FROM dbo.assetmodel m WHERE m.assetmodelid = t.assetmodelid), t.assettypeid), t.lastupdatedtext
    FROM dbo.clientassetmodel t
    WHERE ($1 IS NULL OR t.clientid = $1)
    ORDER BY t.clientassetmodelid
$$;

CREATE FUNCTION dbo.usp_SaveClientAssetModel(AssetModelID integer DEFAULT NULL, INOUT ClientAssetModelID integer DEFAULT NULL,
        ClientID integer DEFAULT NULL, MaxAssetPerStockLayer integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
    IF $2 IS NULL OR $2 = 0 THEN
        INSERT INTO dbo.clientassetmodel AS t (assetmodelid, clientid, maxassetperstocklayer) VALUES ($1, $3, $4)
        RETURNING t.clientassetmodelid INTO usp_SaveClientAssetModel.ClientAssetModelID;
    ELSE
        UPDATE dbo.clientassetmodel AS t SET assetmodelid = $1, clientid = $3, maxassetperstocklayer = $4 WHERE t.clientassetmodelid = $2;
    END IF;
    UPDATE dbo.clientassetmodel AS t SET lastupdatedtext = dbo.SavedByText(),
        assettypeid = (SELECT m.assettypeid FROM dbo.assetmodel m WHERE m.assetmodelid = t.assetmodelid)
    WHERE t.clientassetmodelid = usp_SaveClientAssetModel.ClientAssetModelID;
END $$;

-- Silos/AssetCheckIn_ByUniqueIdentifier (the check-in photo file import): the check-in's client, else its line's or order's.
CREATE TYPE dbo."usp_getassetcheckin_byuniqueidentifier_row" AS ("assetcheckinid" integer, "consignmentclientid" integer, "uniqueidentifier" text, "iscomplete" boolean, "salesorderlineid" integer);
CREATE FUNCTION dbo.usp_GetAssetCheckIn_ByUniqueIdentifier(UniqueIdentifier text DEFAULT NULL)
RETURNS SETOF dbo."usp_getassetcheckin_byuniqueidentifier_row" LANGUAGE sql STABLE AS $$
    SELECT t.assetcheckinid,
           coalesce(t.consignmentclientid, (SELECT l.consignmentclientid FROM dbo.salesorderline l WHERE l.salesorderlineid = t.salesorderlineid),
                    (SELECT o.consignmentclientid FROM dbo.salesorder o WHERE o.salesorderid = t.salesorderid)),
           t.uniqueidentifier, t.iscomplete, t.salesorderlineid
    FROM dbo.assetcheckin t
    WHERE ($1 IS NULL OR upper(t.uniqueidentifier) = upper($1))
    ORDER BY t.assetcheckinid
$$;

-- Silos/SalesOrderLine_AssetSerialNoList (the lines of a serial no): whether the line has its asset, and the original
-- service contract's name.
CREATE TYPE dbo."usp_getsalesorderline_assetserialnolist_row" AS ("assetid" integer, "assetmatchtypename" text, "assetmodelname" text, "assetserialno" text, "assetstatusname" text, "assettypename" text, "consignmentclientname" text, "hasassetid" boolean, "manufacturername" text, "manufactureyear" integer, "originalassetmodelname" text, "originalassettypename" text, "originalmanufacturername" text, "originalmanufactureyear" integer, "ownerclientname" text, "salesorderid" integer, "salesorderno" integer, "salesorderlineid" integer, "originalservicecontractfullname" text, "servicecontractfullname" text, "checkedindate" date, "suggestedownerclientname" text);
CREATE FUNCTION dbo.usp_GetSalesOrderLine_AssetSerialNoList(AssetSerialNo text DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_assetserialnolist_row" LANGUAGE sql STABLE AS $$
    SELECT t.assetid, (SELECT x.assetmatchtypename FROM dbo.assetmatchtype x WHERE x.assetmatchtypeid = t.assetmatchtypeid),
           t.assetmodelname, t.assetserialno, (SELECT x.assetstatusname FROM dbo.assetstatus x WHERE x.assetstatusid = t.assetstatusid),
           t.assettypename, (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.consignmentclientid), t.assetid IS NOT NULL,
           t.manufacturername, t.manufactureyear, (SELECT x.assetmodelname FROM dbo.assetmodel x WHERE x.assetmodelid = t.originalassetmodelid),
           (SELECT x.assettypename FROM dbo.assettype x WHERE x.assettypeid = t.originalassettypeid),
           (SELECT x.manufacturername FROM dbo.manufacturer x WHERE x.manufacturerid = t.originalmanufacturerid), t.originalmanufactureyear,
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = dbo.SalesOrderLine_OwnerClientID(t)), t.salesorderid,
           t.salesorderno, t.salesorderlineid,
           (SELECT x.servicecontractfullname FROM dbo.servicecontract x WHERE x.servicecontractid = t.originalservicecontractid),
           t.servicecontractfullname, t.checkedindate, (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.suggestedownerclientid)
    FROM dbo.salesorderline t
    WHERE ($1 IS NULL OR upper(t.assetserialno) = upper(btrim($1)))
    ORDER BY t.salesorderlineid
$$;

-- Silos/ClientSIMIMEI (Client Details' SIM IMEI Nos and their Excel report): a client's imported SIM IMEI numbers; one is
-- used once an asset of the client carries it (recorded at processing, check-in or destruction), on the date that line
-- was processed (else destroyed, else checked in). The dates bound the used date; Is Used / Is Unused keep those; the
-- search text finds the SIM IMEI no or the serial.
CREATE TYPE dbo."usp_getclientsimimei_row" AS ("assetid" integer, "assetserialno" text, "clientid" integer, "clientsimimeiid" integer, "isused" boolean, "simimeino" text, "useddate" date, "trafficlightid" integer, "clientname" text, "isunused" boolean);
CREATE FUNCTION dbo.usp_GetClientSIMIMEI(UsedFromDate date DEFAULT NULL, UsedToDate date DEFAULT NULL, ClientID integer DEFAULT NULL,
        IsUsed boolean DEFAULT NULL, IsUnused boolean DEFAULT NULL, DBSearchText text DEFAULT NULL)
RETURNS SETOF dbo."usp_getclientsimimei_row" LANGUAGE sql STABLE AS $$
    SELECT * FROM (
        SELECT coalesce(u.assetid, t.assetid), coalesce(u.assetserialno, t.assetserialno), t.clientid, t.clientsimimeiid,
               u.assetid IS NOT NULL AS isused, t.simimeino, u.useddate, t.trafficlightid,
               (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.clientid), u.assetid IS NULL
        FROM dbo.clientsimimei t
        LEFT JOIN LATERAL (SELECT a.assetid, a.assetserialno, coalesce(l.processeddatetime::date, l.destroyeddate, l.checkedindate) AS useddate
                           FROM dbo.asset a LEFT JOIN dbo.salesorderline l ON l.salesorderlineid = a.salesorderlineid
                           WHERE upper(coalesce(l.simimeino, a.simimeino)) = upper(t.simimeino)
                             AND coalesce(l.consignmentclientid, a.consignmentclientid) = t.clientid
                           ORDER BY a.assetid DESC LIMIT 1) u ON true
        WHERE ($3 IS NULL OR t.clientid = $3)
          AND ($6 IS NULL OR upper(t.simimeino) LIKE '%' || upper(btrim($6)) || '%' OR upper(u.assetserialno) LIKE '%' || upper(btrim($6)) || '%')) r
    WHERE (NOT coalesce($4, false) OR r.isused) AND (NOT coalesce($5, false) OR NOT r.isused)
      AND ($1 IS NULL OR r.useddate >= $1) AND ($2 IS NULL OR r.useddate <= $2)
    ORDER BY r.clientsimimeiid
$$;

-- Silos/SIMIMEI_RecoveryList (SIM IMEI Recovery and its Excel report): the SIMs recovered at destruction, i.e. the
-- destroyed lines whose asset was recorded with SIM Recovered? Yes and its SIM IMEI no, on their destroyed date; the
-- dates bound it, the search text finds the SIM IMEI no or the serial.
CREATE TYPE dbo."usp_getsimimei_recoverylist_row" AS ("assetserialno" text, "consignmentclientid" integer, "consignmentclientname" text, "recoverydate" date, "salesorderlineid" integer, "simimeino" text);
CREATE FUNCTION dbo.usp_GetSIMIMEI_RecoveryList(DBSearchText text DEFAULT NULL, RecoveryFromDate date DEFAULT NULL, RecoveryToDate date DEFAULT NULL,
        ConsignmentClientID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsimimei_recoverylist_row" LANGUAGE sql STABLE AS $$
    SELECT l.assetserialno, l.consignmentclientid, (SELECT x.clientname FROM dbo.client x WHERE x.clientid = l.consignmentclientid),
           l.destroyeddate, l.salesorderlineid, a.simimeino
    FROM dbo.salesorderline l JOIN dbo.asset a ON a.assetid = l.assetid
    WHERE l.destroyeddate IS NOT NULL AND a.simrecoveredynanswerid = 4 AND nullif(a.simimeino, '') IS NOT NULL -- YNAnswer Yes
      AND ($1 IS NULL OR upper(a.simimeino) LIKE '%' || upper(btrim($1)) || '%' OR upper(l.assetserialno) LIKE '%' || upper(btrim($1)) || '%')
      AND ($2 IS NULL OR l.destroyeddate >= $2) AND ($3 IS NULL OR l.destroyeddate <= $3) AND ($4 IS NULL OR l.consignmentclientid = $4)
    ORDER BY l.destroyeddate, l.salesorderlineid
$$;

-- Silos/CalcInStockAsset (the In Stock Asset report): with its asset's line's pre-check-in tracking code and repat
-- status, and how many of its earlier lines were dispatched.
CREATE TYPE dbo."usp_getcalcinstockasset_row" AS ("assetmodelname" text, "assetserialno" text, "assettypename" text, "consignmentclientname" text, "handlingunitstocklocationname" text, "locationname" text, "stocklocationstocklocationname" text, "trackingcode" text, "returnreasonname" text, "stocklocationname" text, "thnreportmodelgroupname" text, "assetmatchtypename" text, "assetstatusname" text, "dispatchedsalesorderlinecount" integer, "repatassetstatusname" text, "badgeclientname" text, "compositeownerclientname" text, "manufacturerserialno" text);
CREATE FUNCTION dbo.usp_GetCalcInStockAsset()
RETURNS SETOF dbo."usp_getcalcinstockasset_row" LANGUAGE sql STABLE AS $$
    SELECT t.assetmodelname, t.assetserialno, t.assettypename, t.consignmentclientname, t.handlingunitstocklocationname, t.locationname,
           t.stocklocationstocklocationname, coalesce(t.trackingcode, l.trackingcode), t.returnreasonname, t.stocklocationname,
           t.thnreportmodelgroupname, t.assetmatchtypename, t.assetstatusname,
           coalesce(t.dispatchedsalesorderlinecount, (SELECT count(*)::int FROM dbo.salesorderline x WHERE x.assetid = a.assetid AND x.dispatcheddate IS NOT NULL)),
           coalesce(t.repatassetstatusname, (SELECT y.repatassetstatusname FROM dbo.repatassetstatus y WHERE y.repatassetstatusid = l.repatassetstatusid)),
           t.badgeclientname, t.compositeownerclientname, t.manufacturerserialno
    FROM dbo.calcinstockasset t
    LEFT JOIN LATERAL (SELECT x.* FROM dbo.asset x WHERE x.assetserialno = t.assetserialno ORDER BY x.assetid DESC LIMIT 1) a ON true
    LEFT JOIN dbo.salesorderline l ON l.salesorderlineid = a.salesorderlineid
    ORDER BY t.calcinstockassetid
$$;
