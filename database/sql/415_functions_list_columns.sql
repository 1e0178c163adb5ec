-- Lists whose columns read what the generated forms (210) left empty.
-- 210_functions_silos.sql leaves these procedures to this file.

-- Silos/Asset_Export (Assets' CSV): as the Assets list (244), the warehouse place and handling unit its cage stands in, its
-- cage as its Stock Item Ref, its order's receipt ref, the arrival dates asked; the service type of its service contract.
CREATE TYPE dbo."usp_getasset_export_row" AS ("assetmatchtypename" text, "assetmodelid" integer, "assetmodelname" text, "assetserialno" text, "assetstatusname" text, "assettypeid" integer, "assettypename" text, "badgeclientid" integer, "badgeclientname" text, "compositedeliverydate" date, "consignmentclientid" integer, "consignmentclientname" text, "criticalfailserviceitemnotes" text, "filterassetstatusid" integer, "filterservicetypeid" integer, "isinstorage" boolean, "isnotinstorage" boolean, "labelclientid" integer, "labelclientname" text, "manufacturerid" integer, "manufacturername" text, "manufacturerserialno" text, "manufactureyear" integer, "moduleserialno" text, "salesorderid" integer, "salesorderlinecount" integer, "salesorderno" integer, "servicecontractid" integer, "servicecontractname" text, "servicetypename" text, "weighbridgeticketname" text, "lastprocesseduserinitials" text, "lastprocesseddate" date, "hasnomanufactureyear" boolean, "criticalfailurecategoryid" integer, "criticalfailurecategoryname" text, "instockhandlingunitstocklocationname" text, "instockstocklocationstocklocationid" integer, "instockstocklocationstocklocationname" text, "locationid" integer, "locationname" text, "filterassetmatchtypeid" integer, "instockstocklocationname" text, "instockstocklocationno" integer, "compositeownerclientid" integer, "compositeownerclientname" text, "modelgroupname" text, "returnreasonname" text, "returnreasonid" integer, "modelgroupid" integer, "workflowtypeid" integer, "workflowtypename" text);
CREATE FUNCTION dbo."usp_getasset_export"("deliveryfromdate" date DEFAULT NULL, "deliverytodate" date DEFAULT NULL, "assetmodelid" integer DEFAULT NULL, "assetserialno" text DEFAULT NULL, "assettypeid" integer DEFAULT NULL, "badgeclientid" integer DEFAULT NULL, "consignmentclientid" integer DEFAULT NULL, "filterassetstatusid" integer DEFAULT NULL, "filterservicetypeid" integer DEFAULT NULL, "isinstorage" boolean DEFAULT NULL, "isnotinstorage" boolean DEFAULT NULL, "labelclientid" integer DEFAULT NULL, "manufacturerid" integer DEFAULT NULL, "manufactureyear" integer DEFAULT NULL, "salesorderid" integer DEFAULT NULL, "servicecontractid" integer DEFAULT NULL, "hasnomanufactureyear" boolean DEFAULT NULL, "criticalfailurecategoryid" integer DEFAULT NULL, "instockhandlingunitstocklocationname" text DEFAULT NULL, "instockstocklocationstocklocationid" integer DEFAULT NULL, "locationid" integer DEFAULT NULL, "filterassetmatchtypeid" integer DEFAULT NULL, "instockstocklocationname" text DEFAULT NULL, "instockstocklocationno" integer DEFAULT NULL, "compositeownerclientid" integer DEFAULT NULL, "returnreasonid" integer DEFAULT NULL, "modelgroupid" integer DEFAULT NULL, "workflowtypeid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getasset_export_row" LANGUAGE sql STABLE AS $$
    SELECT t."assetmatchtypename",
           t."assetmodelid",
           (SELECT x."assetmodelname" FROM dbo."assetmodel" x WHERE x."assetmodelid" = t."assetmodelid"),
           t."assetserialno",
           (SELECT x."assetstatusname" FROM dbo."assetstatus" x WHERE x."assetstatusid" = t."assetstatusid"),
           t."assettypeid",
           (SELECT x."assettypename" FROM dbo."assettype" x WHERE x."assettypeid" = t."assettypeid"),
           t."badgeclientid",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."badgeclientid"),
           t."compositedeliverydate",
           t."consignmentclientid",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."consignmentclientid"),
           t."criticalfailserviceitemnotes",
           t."filterassetstatusid",
           t."filterservicetypeid",
           t."isinstorage",
           t."isnotinstorage",
           t."labelclientid",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."labelclientid"),
           t."manufacturerid",
           (SELECT x."manufacturername" FROM dbo."manufacturer" x WHERE x."manufacturerid" = t."manufacturerid"),
           t."manufacturerserialno",
           t."manufactureyear",
           t."moduleserialno",
           t."salesorderid",
           (SELECT count(*)::int FROM dbo."salesorderline" x WHERE x."assetid" = t."assetid"),
           t."salesorderno",
           t."servicecontractid",
           (SELECT x."servicecontractname" FROM dbo."servicecontract" x WHERE x."servicecontractid" = t."servicecontractid"),
           (SELECT y."servicetypename" FROM dbo."servicecontract" x JOIN dbo."servicetype" y ON y."servicetypeid" = x."servicetypeid" WHERE x."servicecontractid" = t."servicecontractid"),
           (SELECT o.weighbridgeticketname FROM dbo.salesorder o WHERE o.salesorderid = t.salesorderid), -- its order's receipt ref
           t."lastprocesseduserinitials",
           t."lastprocesseddate",
           t.manufactureyear IS NULL,
           t."criticalfailurecategoryid",
           (SELECT x."failurecategoryname" FROM dbo."failurecategory" x WHERE x."failurecategoryid" = t."criticalfailurecategoryid"),
           coalesce(t."instockhandlingunitstocklocationname", CASE WHEN p.stocklocationtypeid = 7 THEN p.stocklocationname END),
           t."instockstocklocationstocklocationid",
           dbo.stocklocation_fullname(coalesce(t."instockstocklocationstocklocationid", CASE WHEN p.stocklocationtypeid = 7 THEN p.parentstocklocationid ELSE p.stocklocationid END)),
           t."locationid",
           (SELECT x."locationname" FROM dbo."location" x WHERE x."locationid" = t."locationid"),
           t."filterassetmatchtypeid",
           c.stocklocationname, -- the Stock Item Ref: its cage ("C4"), the layer in its own column
           t."instockstocklocationno",
           t."compositeownerclientid",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."compositeownerclientid"),
           (SELECT x."modelgroupname" FROM dbo."modelgroup" x WHERE x."modelgroupid" = t."modelgroupid"),
           (SELECT x."returnreasonname" FROM dbo."returnreason" x WHERE x."returnreasonid" = t."returnreasonid"),
           t."returnreasonid",
           t."modelgroupid",
           t."workflowtypeid",
           (SELECT x."workflowtypename" FROM dbo."workflowtype" x WHERE x."workflowtypeid" = t."workflowtypeid")
    FROM dbo."asset" t -- where its cage stands: a handling unit, or a place
    LEFT JOIN dbo.stocklocation c ON c.stocklocationid = t.stockcagestocklocationid AND t.isinstock
    LEFT JOIN dbo.stocklocation p ON p.stocklocationid = c.parentstocklocationid
    LEFT JOIN dbo.salesorderline l ON l.salesorderlineid = t.salesorderlineid -- its line
    WHERE ($3 IS NULL OR t."assetmodelid" = $3)
      AND ($4 IS NULL OR upper(t."assetserialno") = upper($4))
      AND ($5 IS NULL OR t."assettypeid" = $5)
      AND ($6 IS NULL OR t."badgeclientid" = $6)
      AND ($7 IS NULL OR t."consignmentclientid" = $7)
      AND ($12 IS NULL OR t."labelclientid" = $12)
      AND ($13 IS NULL OR t."manufacturerid" = $13)
      AND ($14 IS NULL OR t."manufactureyear" = $14)
      AND ($1 IS NULL OR t.compositedeliverydate >= $1) AND ($2 IS NULL OR t.compositedeliverydate <= $2) -- its arrival date
      AND ($8 IS NULL OR t.assetstatusid = $8) AND ($9 IS NULL OR EXISTS (SELECT 1 FROM dbo.servicecontract x
           WHERE x.servicecontractid = t.servicecontractid AND x.servicetypeid = $9)) -- the status and service type asked
      AND dbo.SalesOrderLine_IsMatchType(l, $22) -- its line's match type, or a composite value
    ORDER BY t."assetid"
$$;

-- Silos/TemplateFile: a template's file by the name of its uploaded file (FileRef).
CREATE TYPE dbo."usp_gettemplatefile_row" AS ("filerefid" integer, "lastupdatedtext" text, "templatedesc" text, "templatefileid" integer, "templatename" text, "filename" text, "filereffullname" text, "addedtext" text);
CREATE FUNCTION dbo."usp_gettemplatefile"("templatefileid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_gettemplatefile_row" LANGUAGE sql STABLE AS $$
    SELECT t."filerefid",
           t."lastupdatedtext",
           t."templatedesc",
           t."templatefileid",
           t."templatename",
           f.filename,
           f.filename || coalesce(f.fileextension, ''),
           t."addedtext"
    FROM dbo."templatefile" t LEFT JOIN dbo.fileref f ON f.filerefid = t.filerefid
    WHERE ($1 IS NULL OR t."templatefileid" = $1)
    ORDER BY t."templatefileid"
$$;

-- Silos/NominalCode: each save records who saved the code and when (Last Updated By).
CREATE FUNCTION dbo."usp_savenominalcode"("isactive" boolean DEFAULT NULL, "nominalcode" text DEFAULT NULL, INOUT "nominalcodeid" integer DEFAULT NULL, "nominalname" text DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $3 IS NULL OR $3 = 0 THEN
        INSERT INTO dbo."nominalcode" AS t ("isactive", "nominalcode", "nominalname") VALUES (coalesce($1, false), $2, $4) RETURNING t."nominalcodeid" INTO "usp_savenominalcode"."nominalcodeid";
    ELSE
        UPDATE dbo."nominalcode" AS t SET "isactive" = coalesce($1, false), "nominalcode" = $2, "nominalname" = $4 WHERE t."nominalcodeid" = $3;
    END IF;
    UPDATE dbo."nominalcode" AS t SET "lastupdatedtext" = dbo.SavedByText()
    WHERE t."nominalcodeid" = "usp_savenominalcode"."nominalcodeid";
END $$;

-- Silos/ServiceItem: a new service step goes last in its contract's steps (its Step No).
CREATE FUNCTION dbo."usp_saveserviceitem"("servicecontractid" integer DEFAULT NULL, INOUT "serviceitemid" integer DEFAULT NULL, "serviceitemname" text DEFAULT NULL, "serviceitemtypeid" integer DEFAULT NULL, "hassoftwarecode" boolean DEFAULT NULL, "isautodestructionapprovedoncriticalfail" boolean DEFAULT NULL, "istestresultdiff" boolean DEFAULT NULL, "maxtestresultdiff" numeric DEFAULT NULL, "mintestresultdiff" numeric DEFAULT NULL, "isactive" boolean DEFAULT NULL, "invoicelinetypeid" integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $2 IS NULL OR $2 = 0 THEN
        INSERT INTO dbo."serviceitem" AS t ("servicecontractid", "serviceitemname", "serviceitemtypeid", "hassoftwarecode", "isautodestructionapprovedoncriticalfail", "istestresultdiff", "maxtestresultdiff", "mintestresultdiff", "isactive", "invoicelinetypeid", "sortorder") VALUES ($1, $3, $4, coalesce($5, false), coalesce($6, false), coalesce($7, false), $8, $9, coalesce($10, false), $11,
                (SELECT coalesce(max(x."sortorder"), 0) + 1 FROM dbo."serviceitem" x WHERE x."servicecontractid" = $1)) RETURNING t."serviceitemid" INTO "usp_saveserviceitem"."serviceitemid";
    ELSE
        UPDATE dbo."serviceitem" AS t SET "servicecontractid" = $1, "serviceitemname" = $3, "serviceitemtypeid" = $4, "hassoftwarecode" = coalesce($5, false), "isautodestructionapprovedoncriticalfail" = coalesce($6, false), "istestresultdiff" = coalesce($7, false), "maxtestresultdiff" = $8, "mintestresultdiff" = $9, "isactive" = coalesce($10, false), "invoicelinetypeid" = $11 WHERE t."serviceitemid" = $2;
    END IF;
END $$;

