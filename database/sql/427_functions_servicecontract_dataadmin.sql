-- Service contracts, their service steps and model groups, and the data-admin lookups, written by hand:
-- each applies every parameter its Silo sends and works out the columns the screens read that no save writes.
-- 210_functions_silos.sql leaves these procedures to this file.

-- ----------------------------------------------------------------------------------------------------
-- Service steps (Service Contract Details' Service Steps, ServiceItem.Editor, ServiceItem_Copy.Editor)
-- ----------------------------------------------------------------------------------------------------

-- Silos/ServiceItem_List: a contract's steps in their order (Step No), so a reordered and saved list keeps its order.
CREATE TYPE dbo."usp_getserviceitem_list_row" AS ("servicecontractid" integer, "serviceitemid" integer, "serviceitemname" text, "serviceitemtypeid" integer, "serviceitemtypename" text, "sortorder" integer, "hassoftwarecode" boolean, "isautodestructionapprovedoncriticalfail" boolean, "istestresultdiff" boolean, "maxtestresultdiff" numeric, "mintestresultdiff" numeric, "isactive" boolean, "invoicelinetypename" text);
CREATE FUNCTION dbo."usp_getserviceitem_list"("servicecontractid" integer DEFAULT NULL, "serviceitemtypeid" integer DEFAULT NULL, "isactive" boolean DEFAULT NULL)
RETURNS SETOF dbo."usp_getserviceitem_list_row" LANGUAGE sql STABLE AS $$
    SELECT t."servicecontractid", t."serviceitemid", t."serviceitemname", t."serviceitemtypeid",
           (SELECT x."serviceitemtypename" FROM dbo."serviceitemtype" x WHERE x."serviceitemtypeid" = t."serviceitemtypeid"),
           t."sortorder", t."hassoftwarecode", t."isautodestructionapprovedoncriticalfail", t."istestresultdiff",
           t."maxtestresultdiff", t."mintestresultdiff", t."isactive",
           (SELECT x."invoicelinetypename" FROM dbo."invoicelinetype" x WHERE x."invoicelinetypeid" = t."invoicelinetypeid")
    FROM dbo."serviceitem" t
    WHERE ($1 IS NULL OR t."servicecontractid" = $1)
      AND ($2 IS NULL OR t."serviceitemtypeid" = $2)
      AND (NOT coalesce($3, false) OR t."isactive")
    ORDER BY t."servicecontractid", t."sortorder" NULLS LAST, t."serviceitemid"
$$;

-- Silos/ServiceItem_SortOrder: after steps were moved, added or deleted, a contract's steps are numbered 1, 2, 3 ...
-- in their order, closing the gaps.
CREATE FUNCTION dbo."usp_processserviceitem_sortorder"("servicecontractid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    UPDATE dbo.serviceitem t SET sortorder = n.rn
    FROM (SELECT s.serviceitemid, row_number() OVER (ORDER BY s.sortorder NULLS LAST, s.serviceitemid)::int AS rn
          FROM dbo.serviceitem s WHERE s.servicecontractid = $1) n
    WHERE t.serviceitemid = n.serviceitemid AND t.sortorder IS DISTINCT FROM n.rn;
END $$;

-- Silos/AssetServiceItem_Refresh: a contract's changed steps reach the steps of its assets. For the line given, else
-- every checked-in line of the contract (or of the step's contract), while its processing is not locked (dispatch or
-- destruction approved): its steps not yet processed are laid out again from the contract's active steps in their
-- order (a removed or deactivated step goes, a new one comes, a moved one takes its place); processed steps stay.
CREATE FUNCTION dbo."usp_processassetserviceitem_refresh"("servicecontractid" integer DEFAULT NULL, "serviceitemid" integer DEFAULT NULL, "salesorderlineid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE v_contract integer := coalesce($1, (SELECT i.servicecontractid FROM dbo.serviceitem i WHERE i.serviceitemid = $2),
            (SELECT s.servicecontractid FROM dbo.assetserviceitem s WHERE s.serviceitemid = $2 LIMIT 1));
        v_line integer;
BEGIN
    FOR v_line IN SELECT x.salesorderlineid FROM dbo.salesorderline x
                  WHERE (x.salesorderlineid = $3 OR ($3 IS NULL AND x.servicecontractid = v_contract)) AND x.checkedindate IS NOT NULL
                    AND NOT coalesce(x.isdispatchapproved, false) AND NOT coalesce(x.isdestructionapproved, false)
    LOOP
        DELETE FROM dbo.assetserviceitem s WHERE s.salesorderlineid = v_line AND s.processeddatetime IS NULL;
        PERFORM dbo.usp_ProcessSalesOrderLine_AssetServiceItemCalcTotals(NULL, v_line);
    END LOOP;
END $$;

-- Silos/ServiceItem_Copy (Copy Service Steps): the steps of FromServiceContractID, each with its failure categories,
-- are added after the contract's own steps in their order; they then reach the contract's assets. The contract
-- comes back.
CREATE FUNCTION dbo."usp_processserviceitem_copy"(INOUT "servicecontractid" integer DEFAULT NULL, "fromservicecontractid" integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
DECLARE v_sort integer := (SELECT coalesce(max(s.sortorder), 0) FROM dbo.serviceitem s WHERE s.servicecontractid = $1);
        r record;
        v_new integer;
BEGIN
    IF $2 IS NULL THEN
        RAISE EXCEPTION '*Please select the Service Contract to copy from';
    END IF;
    FOR r IN SELECT * FROM dbo.serviceitem s WHERE s.servicecontractid = $2 ORDER BY s.sortorder NULLS LAST, s.serviceitemid LOOP
        v_sort := v_sort + 1;
        INSERT INTO dbo.serviceitem (servicecontractid, serviceitemname, serviceitemtypeid, hassoftwarecode, isautodestructionapprovedoncriticalfail,
                istestresultdiff, maxtestresultdiff, mintestresultdiff, isactive, invoicelinetypeid, fromservicecontractid, sortorder)
        VALUES ($1, r.serviceitemname, r.serviceitemtypeid, r.hassoftwarecode, r.isautodestructionapprovedoncriticalfail, r.istestresultdiff,
                r.maxtestresultdiff, r.mintestresultdiff, r.isactive, r.invoicelinetypeid, $2, v_sort)
        RETURNING serviceitemid INTO v_new;
        INSERT INTO dbo.serviceitemfailurecategory (failurecategoryid, failuretypeid, isrepairable, iswarranty, serviceitemid, warrantyyear,
                isactive, isphotoreqonnonrepairablefailure)
        SELECT c.failurecategoryid, c.failuretypeid, c.isrepairable, c.iswarranty, v_new, c.warrantyyear, c.isactive, c.isphotoreqonnonrepairablefailure
        FROM dbo.serviceitemfailurecategory c WHERE c.serviceitemid = r.serviceitemid ORDER BY c.serviceitemfailurecategoryid;
    END LOOP;
    PERFORM dbo.usp_ProcessAssetServiceItem_Refresh($1, NULL, NULL);
END $$;

-- Silos/ServiceItemFailureCategory_List: the failure categories of a contract's steps, with the category's code and
-- invoicing flags and the step's test limits and report texts (the service contract report's step title and its
-- "Requires Report Code?" / "Approve Destruction on Critical Fail?" answers).
CREATE TYPE dbo."usp_getserviceitemfailurecategory_list_row" AS ("autodestructionapprovedoncriticalfailreporttext" text, "failurecategoryname" text, "failurecode" text, "failuretypename" text, "isactive" boolean, "isinvoiceasmajorrepair" boolean, "isinvoiceaspaintrepairboss" boolean, "isinvoiceaspaintrepaircannister" boolean, "isphotoreqonnonrepairablefailure" boolean, "isrepairable" boolean, "iswarranty" boolean, "maxtestresultdiff" numeric, "mintestresultdiff" numeric, "servicecontractid" integer, "serviceitemfailurecategoryid" integer, "serviceitemid" integer, "serviceitemreporttext" text, "softwarecodereporttext" text, "trafficlightid" integer, "warrantyyear" integer);
CREATE FUNCTION dbo."usp_getserviceitemfailurecategory_list"("servicecontractid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getserviceitemfailurecategory_list_row" LANGUAGE sql STABLE AS $$
    SELECT CASE WHEN i."isautodestructionapprovedoncriticalfail" THEN 'Yes' ELSE 'No' END,
           f."failurecategoryname", f."failurecode",
           (SELECT x."failuretypename" FROM dbo."failuretype" x WHERE x."failuretypeid" = t."failuretypeid"),
           t."isactive", coalesce(f."isinvoiceasmajorrepair", false), coalesce(f."isinvoiceaspaintrepairboss", false),
           coalesce(f."isinvoiceaspaintrepaircannister", false), t."isphotoreqonnonrepairablefailure", t."isrepairable", t."iswarranty",
           i."maxtestresultdiff", i."mintestresultdiff", i."servicecontractid", t."serviceitemfailurecategoryid", t."serviceitemid",
           concat_ws(' ', i."sortorder" || '.', i."serviceitemname"), CASE WHEN i."hassoftwarecode" THEN 'Yes' ELSE 'No' END,
           t."trafficlightid", t."warrantyyear"
    FROM dbo."serviceitemfailurecategory" t
    LEFT JOIN dbo."serviceitem" i ON i."serviceitemid" = t."serviceitemid"
    LEFT JOIN dbo."failurecategory" f ON f."failurecategoryid" = t."failurecategoryid"
    WHERE ($1 IS NULL OR i."servicecontractid" = $1)
    ORDER BY i."sortorder" NULLS LAST, t."serviceitemid", t."serviceitemfailurecategoryid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- Service contracts
-- ----------------------------------------------------------------------------------------------------

-- Silos/ServiceContract_List: the search text finds a contract by its name, reference (as usp_GetServiceContract, 406) or
-- client; each contract counts its active items (serial numbers imported to it).
CREATE TYPE dbo."usp_getservicecontract_list_row" AS ("assettypeid" integer, "assettypename" text, "clientid" integer, "isactive" boolean, "servicecontractid" integer, "servicecontractname" text, "servicetypeid" integer, "servicetypename" text, "clientname" text, "trafficlightid" integer, "serviceitemcount" integer, "servicecontractstatusname" text, "isdefault" boolean, "servicecontractref" text, "storeafterdays" integer, "servicecontractassignmentcount" integer, "servicecontractitemactivecount" integer);
CREATE FUNCTION dbo."usp_getservicecontract_list"("assettypeid" integer DEFAULT NULL, "clientid" integer DEFAULT NULL, "isactive" boolean DEFAULT NULL, "servicetypeid" integer DEFAULT NULL, "isdefault" boolean DEFAULT NULL, "dbsearchtext" text DEFAULT NULL)
RETURNS SETOF dbo."usp_getservicecontract_list_row" LANGUAGE sql STABLE AS $$
    SELECT t."assettypeid",
           (SELECT x."assettypename" FROM dbo."assettype" x WHERE x."assettypeid" = t."assettypeid"),
           t."clientid", t."isactive", t."servicecontractid", t."servicecontractname", t."servicetypeid",
           (SELECT x."servicetypename" FROM dbo."servicetype" x WHERE x."servicetypeid" = t."servicetypeid"),
           c."clientname", t."trafficlightid",
           (SELECT count(*)::int FROM dbo."serviceitem" x WHERE x."servicecontractid" = t."servicecontractid"),
           t."servicecontractstatusname", t."isdefault", coalesce(t."servicecontractref", 'SC' || to_char(t."servicecontractid", 'FM9999999000')), t."storeafterdays",
           (SELECT count(*)::int FROM dbo."servicecontractassignment" x WHERE x."servicecontractid" = t."servicecontractid"),
           (SELECT count(*)::int FROM dbo."servicecontractitem" x WHERE x."servicecontractid" = t."servicecontractid" AND x."isactive")
    FROM dbo."servicecontract" t
    LEFT JOIN dbo."client" c ON c."clientid" = t."clientid"
    WHERE ($1 IS NULL OR t."assettypeid" = $1)
      AND ($2 IS NULL OR t."clientid" = $2)
      AND (NOT coalesce($3, false) OR t."isactive")
      AND ($4 IS NULL OR t."servicetypeid" = $4)
      AND (NOT coalesce($5, false) OR t."isdefault")
      AND (coalesce(trim($6), '') = '' OR concat_ws(' ', t."servicecontractname", coalesce(t."servicecontractref", 'SC' || to_char(t."servicecontractid", 'FM9999999000')), c."clientname") ILIKE '%' || trim($6) || '%')
    ORDER BY t."servicecontractid"
$$;

-- Silos/ServiceContract_BySalesOrderID (an order line's Original Service Contract): the active contracts of the order's
-- client for the line's asset type whose valid models take the line's model (all models, or the model listed).
CREATE TYPE dbo."usp_getservicecontract_bysalesorderid_row" AS ("assettypeid" integer, "salesorderid" integer, "servicecontractid" integer, "servicecontractname" text, "assetmodelid" integer);
CREATE FUNCTION dbo."usp_getservicecontract_bysalesorderid"("assettypeid" integer DEFAULT NULL, "salesorderid" integer DEFAULT NULL, "assetmodelid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getservicecontract_bysalesorderid_row" LANGUAGE sql STABLE AS $$
    SELECT t."assettypeid", $2, t."servicecontractid", t."servicecontractname", $3
    FROM dbo."servicecontract" t
    WHERE t."isactive"
      AND ($1 IS NULL OR t."assettypeid" = $1)
      AND ($2 IS NULL OR t."clientid" = (SELECT o."consignmentclientid" FROM dbo."salesorder" o WHERE o."salesorderid" = $2))
      AND ($3 IS NULL OR t."isallassetmodel"
           OR EXISTS (SELECT 1 FROM dbo."servicecontractmodel" m WHERE m."servicecontractid" = t."servicecontractid" AND m."assetmodelid" = $3))
    ORDER BY t."servicecontractname", t."servicecontractid"
$$;

-- Silos/AssetModel_ByServiceContract (Service Contract Assignment's Model): the contract's valid models, every model of
-- its asset type when it takes all models.
CREATE TYPE dbo."usp_getassetmodel_byservicecontract_row" AS ("assetmodelid" integer, "assetmodelname" text, "servicecontractid" integer);
CREATE FUNCTION dbo."usp_getassetmodel_byservicecontract"("servicecontractid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getassetmodel_byservicecontract_row" LANGUAGE sql STABLE AS $$
    SELECT a."assetmodelid", a."assetmodelname", c."servicecontractid"
    FROM dbo."servicecontract" c
    JOIN dbo."assetmodel" a ON (c."isallassetmodel" AND a."assettypeid" = c."assettypeid")
        OR EXISTS (SELECT 1 FROM dbo."servicecontractmodel" m WHERE m."servicecontractid" = c."servicecontractid" AND m."assetmodelid" = a."assetmodelid")
    WHERE c."servicecontractid" = $1
    ORDER BY a."assetmodelname", a."assetmodelid"
$$;

-- Silos/ServiceContractAssignment: an assignment takes its contract's asset type and client.
CREATE TYPE dbo."usp_getservicecontractassignment_row" AS ("assetmodelid" integer, "assettypeid" integer, "clientid" integer, "isinclunknownmanufactureyear" boolean, "manufacturerid" integer, "manufactureyearfrom" integer, "manufactureyearto" integer, "modelgroupid" integer, "servicecontractassignmentid" integer, "servicecontractid" integer, "servicecontractname" text);
CREATE FUNCTION dbo."usp_getservicecontractassignment"("servicecontractassignmentid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getservicecontractassignment_row" LANGUAGE sql STABLE AS $$
    SELECT t."assetmodelid", c."assettypeid", c."clientid", t."isinclunknownmanufactureyear", t."manufacturerid", t."manufactureyearfrom",
           t."manufactureyearto", t."modelgroupid", t."servicecontractassignmentid", t."servicecontractid", c."servicecontractname"
    FROM dbo."servicecontractassignment" t
    LEFT JOIN dbo."servicecontract" c ON c."servicecontractid" = t."servicecontractid"
    WHERE ($1 IS NULL OR t."servicecontractassignmentid" = $1)
    ORDER BY t."servicecontractassignmentid"
$$;

-- Silos/ServiceContractAssignment_List: the asset type and client filters are those of the assignment's contract.
CREATE TYPE dbo."usp_getservicecontractassignment_list_row" AS ("servicecontractid" integer, "assettypeid" integer, "clientid" integer, "manufacturerid" integer, "servicecontractassignmentid" integer, "manufactureyearfrom" integer, "manufactureyearto" integer, "modelgroupid" integer, "isinclunknownmanufactureyear" boolean, "assetmodelid" integer, "assetmodelname" text, "modelgroupname" text, "servicecontractname" text, "manufacturername" text);
CREATE FUNCTION dbo."usp_getservicecontractassignment_list"("servicecontractid" integer DEFAULT NULL, "assettypeid" integer DEFAULT NULL, "clientid" integer DEFAULT NULL, "manufacturerid" integer DEFAULT NULL, "modelgroupid" integer DEFAULT NULL, "assetmodelid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getservicecontractassignment_list_row" LANGUAGE sql STABLE AS $$
    SELECT t."servicecontractid", c."assettypeid", c."clientid", t."manufacturerid", t."servicecontractassignmentid", t."manufactureyearfrom",
           t."manufactureyearto", t."modelgroupid", t."isinclunknownmanufactureyear", t."assetmodelid",
           (SELECT x."assetmodelname" FROM dbo."assetmodel" x WHERE x."assetmodelid" = t."assetmodelid"),
           (SELECT x."modelgroupname" FROM dbo."modelgroup" x WHERE x."modelgroupid" = t."modelgroupid"),
           c."servicecontractname",
           (SELECT x."manufacturername" FROM dbo."manufacturer" x WHERE x."manufacturerid" = t."manufacturerid")
    FROM dbo."servicecontractassignment" t
    LEFT JOIN dbo."servicecontract" c ON c."servicecontractid" = t."servicecontractid"
    WHERE ($1 IS NULL OR t."servicecontractid" = $1)
      AND ($2 IS NULL OR c."assettypeid" = $2)
      AND ($3 IS NULL OR c."clientid" = $3)
      AND ($4 IS NULL OR t."manufacturerid" = $4)
      AND ($5 IS NULL OR t."modelgroupid" = $5)
      AND ($6 IS NULL OR t."assetmodelid" = $6)
    ORDER BY t."servicecontractassignmentid"
$$;

-- Silos/ServiceContractItem_List: Active ticked keeps the active items, Not Active the removed ones (both: all).
CREATE TYPE dbo."usp_getservicecontractitem_list_row" AS ("assetserialno" text, "servicecontractid" integer, "servicecontractitemid" integer, "addedtext" text, "removedtext" text, "isactive" boolean, "isnotactive" boolean, "assettypename" text);
CREATE FUNCTION dbo."usp_getservicecontractitem_list"("servicecontractid" integer DEFAULT NULL, "isactive" boolean DEFAULT NULL, "isnotactive" boolean DEFAULT NULL)
RETURNS SETOF dbo."usp_getservicecontractitem_list_row" LANGUAGE sql STABLE AS $$
    SELECT t."assetserialno", t."servicecontractid", t."servicecontractitemid", t."addedtext", t."removedtext", t."isactive", t."isnotactive",
           t."assettypename"
    FROM dbo."servicecontractitem" t
    WHERE ($1 IS NULL OR t."servicecontractid" = $1)
      AND (coalesce($2, false) = coalesce($3, false) OR (coalesce($2, false) AND t."isactive") OR (coalesce($3, false) AND NOT t."isactive"))
    ORDER BY t."servicecontractitemid"
$$;

-- Silos/ServiceContractFile: a file is named by its uploaded file; a save records who saved it and when.
CREATE TYPE dbo."usp_getservicecontractfile_row" AS ("filerefid" integer, "lastupdatedtext" text, "servicecontractfileid" integer, "servicecontractid" integer, "filereffullname" text);
CREATE FUNCTION dbo."usp_getservicecontractfile"("servicecontractid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getservicecontractfile_row" LANGUAGE sql STABLE AS $$
    SELECT t."filerefid", t."lastupdatedtext", t."servicecontractfileid", t."servicecontractid", f."filename" || coalesce(f."fileextension", '')
    FROM dbo."servicecontractfile" t LEFT JOIN dbo."fileref" f ON f."filerefid" = t."filerefid"
    WHERE ($1 IS NULL OR t."servicecontractid" = $1)
    ORDER BY t."servicecontractfileid"
$$;

CREATE FUNCTION dbo."usp_saveservicecontractfile"("filerefid" integer DEFAULT NULL, INOUT "servicecontractfileid" integer DEFAULT NULL, "servicecontractid" integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $2 IS NULL OR $2 = 0 THEN
        INSERT INTO dbo."servicecontractfile" AS t ("filerefid", "servicecontractid") VALUES ($1, $3) RETURNING t."servicecontractfileid" INTO "usp_saveservicecontractfile"."servicecontractfileid";
    ELSE
        UPDATE dbo."servicecontractfile" AS t SET "filerefid" = $1, "servicecontractid" = $3 WHERE t."servicecontractfileid" = $2;
    END IF;
    UPDATE dbo."servicecontractfile" AS t SET "lastupdatedtext" = dbo.SavedByText()
    WHERE t."servicecontractfileid" = "usp_saveservicecontractfile"."servicecontractfileid";
END $$;

-- ----------------------------------------------------------------------------------------------------
-- Model groups
-- ----------------------------------------------------------------------------------------------------

-- Silos/ModelGroup: a group is a service contract's when it belongs to a contract; AssetModelID keeps the groups
-- holding that model, IsServiceContractModelGroup the contracts' groups.
CREATE TYPE dbo."usp_getmodelgroup_row" AS ("assetmodelid" integer, "modelgroupid" integer, "modelgroupname" text, "servicecontractid" integer, "assettypeid" integer, "clientid" integer, "isforeignassetmodelgroup" boolean, "isservicecontractmodelgroup" boolean, "isrepatassetmodelgroup" boolean, "isdefault" boolean, "isactive" boolean);
CREATE FUNCTION dbo."usp_getmodelgroup"("assettypeid" integer DEFAULT NULL, "clientid" integer DEFAULT NULL, "modelgroupid" integer DEFAULT NULL, "modelgroupname" text DEFAULT NULL, "servicecontractid" integer DEFAULT NULL, "isforeignassetmodelgroup" boolean DEFAULT NULL, "isrepatassetmodelgroup" boolean DEFAULT NULL, "isactive" boolean DEFAULT NULL, "assetmodelid" integer DEFAULT NULL, "isservicecontractmodelgroup" boolean DEFAULT NULL)
RETURNS SETOF dbo."usp_getmodelgroup_row" LANGUAGE sql STABLE AS $$
    SELECT t."assetmodelid", t."modelgroupid", t."modelgroupname", t."servicecontractid", t."assettypeid", t."clientid", t."isforeignassetmodelgroup",
           t."servicecontractid" IS NOT NULL, t."isrepatassetmodelgroup", t."isdefault", t."isactive"
    FROM dbo."modelgroup" t
    WHERE ($1 IS NULL OR t."assettypeid" = $1)
      AND ($2 IS NULL OR t."clientid" = $2)
      AND ($3 IS NULL OR t."modelgroupid" = $3)
      AND ($4 IS NULL OR upper(t."modelgroupname") = upper($4))
      AND ($5 IS NULL OR t."servicecontractid" = $5)
      AND (NOT coalesce($6, false) OR t."isforeignassetmodelgroup")
      AND (NOT coalesce($7, false) OR t."isrepatassetmodelgroup")
      AND (NOT coalesce($8, false) OR t."isactive")
      AND ($9 IS NULL OR EXISTS (SELECT 1 FROM dbo."modelgroupitem" i WHERE i."modelgroupid" = t."modelgroupid" AND i."assetmodelid" = $9))
      AND (NOT coalesce($10, false) OR t."servicecontractid" IS NOT NULL)
    ORDER BY t."modelgroupid"
$$;

-- Silos/ModelGroup_SimpleList (the asset lists' Model Group filter): a group's workflow is Repat Asset for a repat group,
-- Foreign Asset for a foreign one, Consignment Asset for a service contract's; its client is the owner client of a
-- repat group and the consignment client of the others. Each filter given keeps the groups that match it, the model
-- the groups holding it.
CREATE TYPE dbo."usp_getmodelgroup_simplelist_row" AS ("assetmodelid" integer, "assettypeid" integer, "clientid" integer, "consignmentclientid" integer, "isactive" boolean, "modelgroupid" integer, "modelgroupname" text, "ownerclientid" integer, "servicecontractid" integer, "workflowtypeid" integer);
CREATE FUNCTION dbo."usp_getmodelgroup_simplelist"("assetmodelid" integer DEFAULT NULL, "assettypeid" integer DEFAULT NULL, "consignmentclientid" integer DEFAULT NULL, "isactive" boolean DEFAULT NULL, "ownerclientid" integer DEFAULT NULL, "servicecontractid" integer DEFAULT NULL, "workflowtypeid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getmodelgroup_simplelist_row" LANGUAGE sql STABLE AS $$
    SELECT * FROM (
        SELECT t."assetmodelid", t."assettypeid", t."clientid",
               CASE WHEN NOT t."isrepatassetmodelgroup" THEN t."clientid" END AS consignmentclientid, t."isactive", t."modelgroupid",
               t."modelgroupname", CASE WHEN t."isrepatassetmodelgroup" THEN t."clientid" END AS ownerclientid, t."servicecontractid",
               (SELECT w."workflowtypeid" FROM dbo."workflowtype" w WHERE w."workflowtypename" = CASE WHEN t."isrepatassetmodelgroup" THEN 'Repat Asset'
                    WHEN t."isforeignassetmodelgroup" THEN 'Foreign Asset' WHEN t."servicecontractid" IS NOT NULL THEN 'Consignment Asset' END) AS workflowtypeid
        FROM dbo."modelgroup" t
        WHERE ($1 IS NULL OR EXISTS (SELECT 1 FROM dbo."modelgroupitem" i WHERE i."modelgroupid" = t."modelgroupid" AND i."assetmodelid" = $1))
          AND ($2 IS NULL OR t."assettypeid" = $2)
          AND (NOT coalesce($4, false) OR t."isactive")
          AND ($6 IS NULL OR t."servicecontractid" = $6)) g
    WHERE ($3 IS NULL OR g.consignmentclientid = $3)
      AND ($5 IS NULL OR g.ownerclientid = $5)
      AND ($7 IS NULL OR g.workflowtypeid = $7)
    ORDER BY g.modelgroupname, g.modelgroupid
$$;

-- ----------------------------------------------------------------------------------------------------
-- Data admin lookups
-- ----------------------------------------------------------------------------------------------------

-- Silos/AssetType: Gas Regulator is the gas regulator type; a save records who added the type and who saved it last.
CREATE TYPE dbo."usp_getassettype_row" AS ("assettypeid" integer, "assettypename" text, "hasmoduleserialno" boolean, "addedtext" text, "lastupdatedtext" text, "isnotsystem" boolean, "assettyperef" text, "ewccode" text, "ischeckinphotoreq" boolean, "hassim" boolean, "hassmartmetergroup" boolean, "isreverserepair" boolean, "isgasregulator" boolean);
CREATE FUNCTION dbo."usp_getassettype"("assettypeid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getassettype_row" LANGUAGE sql STABLE AS $$
    SELECT t."assettypeid", t."assettypename", t."hasmoduleserialno", t."addedtext", t."lastupdatedtext", t."isnotsystem", t."assettyperef",
           t."ewccode", t."ischeckinphotoreq", t."hassim", t."hassmartmetergroup", t."isreverserepair",
           t."isgasregulator" OR t."assettypename" = 'Gas Regulator'
    FROM dbo."assettype" t
    WHERE ($1 IS NULL OR t."assettypeid" = $1)
    ORDER BY t."assettypeid"
$$;

CREATE FUNCTION dbo."usp_saveassettype"(INOUT "assettypeid" integer DEFAULT NULL, "assettypename" text DEFAULT NULL, "hasmoduleserialno" boolean DEFAULT NULL, "assettyperef" text DEFAULT NULL, "ewccode" text DEFAULT NULL, "ischeckinphotoreq" boolean DEFAULT NULL, "hassim" boolean DEFAULT NULL, "hassmartmetergroup" boolean DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $1 IS NULL OR $1 = 0 THEN
        INSERT INTO dbo."assettype" AS t ("assettypename", "hasmoduleserialno", "assettyperef", "ewccode", "ischeckinphotoreq", "hassim", "hassmartmetergroup", "addedtext") VALUES ($2, coalesce($3, false), $4, $5, coalesce($6, false), coalesce($7, false), coalesce($8, false), dbo.SavedByText()) RETURNING t."assettypeid" INTO "usp_saveassettype"."assettypeid";
    ELSE
        UPDATE dbo."assettype" AS t SET "assettypename" = $2, "hasmoduleserialno" = coalesce($3, false), "assettyperef" = $4, "ewccode" = $5, "ischeckinphotoreq" = coalesce($6, false), "hassim" = coalesce($7, false), "hassmartmetergroup" = coalesce($8, false) WHERE t."assettypeid" = $1;
    END IF;
    UPDATE dbo."assettype" AS t SET "lastupdatedtext" = dbo.SavedByText() WHERE t."assettypeid" = "usp_saveassettype"."assettypeid";
END $$;

-- Silos/Haulier: a save records who saved the haulier and when (Last Updated By).
CREATE TYPE dbo."usp_gethaulier_row" AS ("haulierid" integer, "hauliername" text, "hauliertypeid" integer, "isactive" boolean, "lastupdatedtext" text);
CREATE FUNCTION dbo."usp_gethaulier"("hauliertypeid" integer DEFAULT NULL, "isactive" boolean DEFAULT NULL)
RETURNS SETOF dbo."usp_gethaulier_row" LANGUAGE sql STABLE AS $$
    SELECT t."haulierid", t."hauliername", t."hauliertypeid", t."isactive", t."lastupdatedtext"
    FROM dbo."haulier" t
    WHERE ($1 IS NULL OR t."hauliertypeid" = $1)
      AND (NOT coalesce($2, false) OR t."isactive")
    ORDER BY t."haulierid"
$$;

CREATE FUNCTION dbo."usp_savehaulier"(INOUT "haulierid" integer DEFAULT NULL, "hauliername" text DEFAULT NULL, "hauliertypeid" integer DEFAULT NULL, "isactive" boolean DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $1 IS NULL OR $1 = 0 THEN
        INSERT INTO dbo."haulier" AS t ("hauliername", "hauliertypeid", "isactive") VALUES ($2, $3, coalesce($4, false)) RETURNING t."haulierid" INTO "usp_savehaulier"."haulierid";
    ELSE
        UPDATE dbo."haulier" AS t SET "hauliername" = $2, "hauliertypeid" = $3, "isactive" = coalesce($4, false) WHERE t."haulierid" = $1;
    END IF;
    UPDATE dbo."haulier" AS t SET "lastupdatedtext" = dbo.SavedByText() WHERE t."haulierid" = "usp_savehaulier"."haulierid";
END $$;

-- Silos/ReturnReason: every reason but Unknown is a known one; a save records who saved it and when.
CREATE TYPE dbo."usp_getreturnreason_row" AS ("isactive" boolean, "lastupdatedtext" text, "returnreasonid" integer, "returnreasonname" text, "isnotunknown" boolean);
CREATE FUNCTION dbo."usp_getreturnreason"()
RETURNS SETOF dbo."usp_getreturnreason_row" LANGUAGE sql STABLE AS $$
    SELECT t."isactive", t."lastupdatedtext", t."returnreasonid", t."returnreasonname", t."returnreasonname" IS DISTINCT FROM 'Unknown'
    FROM dbo."returnreason" t
    ORDER BY t."returnreasonid"
$$;

CREATE FUNCTION dbo."usp_savereturnreason"("isactive" boolean DEFAULT NULL, INOUT "returnreasonid" integer DEFAULT NULL, "returnreasonname" text DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $2 IS NULL OR $2 = 0 THEN
        INSERT INTO dbo."returnreason" AS t ("isactive", "returnreasonname") VALUES (coalesce($1, false), $3) RETURNING t."returnreasonid" INTO "usp_savereturnreason"."returnreasonid";
    ELSE
        UPDATE dbo."returnreason" AS t SET "isactive" = coalesce($1, false), "returnreasonname" = $3 WHERE t."returnreasonid" = $2;
    END IF;
    UPDATE dbo."returnreason" AS t SET "lastupdatedtext" = dbo.SavedByText() WHERE t."returnreasonid" = "usp_savereturnreason"."returnreasonid";
END $$;

-- Silos/FailureType: the Critical type is the critical one.
CREATE TYPE dbo."usp_getfailuretype_row" AS ("failuretypeid" integer, "failuretypename" text, "iscritical" boolean);
CREATE FUNCTION dbo."usp_getfailuretype"("failuretypeid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getfailuretype_row" LANGUAGE sql STABLE AS $$
    SELECT t."failuretypeid", t."failuretypename", t."iscritical" OR t."failuretypename" = 'Critical'
    FROM dbo."failuretype" t
    WHERE ($1 IS NULL OR t."failuretypeid" = $1)
    ORDER BY t."failuretypeid"
$$;

-- Silos/FileRef: a file's size as the file editor writes it ("1.25 MB") and its sub type's name (Constants.Enums.FileSubType).
CREATE TYPE dbo."usp_getfileref_row" AS ("filechecksum" text, "fileextension" text, "filename" text, "filerefid" integer, "filesizetext" text, "filesubtypeadminname" text, "filesubtypeid" integer, "contenttype" text, "filesizemb" numeric, "clientid" integer, "iswebaccessible" boolean, "iswebserviceaccessible" boolean, "filestoragename" text);
CREATE FUNCTION dbo."usp_getfileref"("filerefid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getfileref_row" LANGUAGE sql STABLE AS $$
    SELECT t."filechecksum", t."fileextension", t."filename", t."filerefid",
           coalesce(t."filesizetext", to_char(nullif(t."filesizemb", 0), 'FM999,999,990.00') || ' MB'),
           coalesce(t."filesubtypeadminname", (ARRAY['AssetServiceFile', 'ReportFile', 'CertificateFile', 'CheckInPhoto', 'TemplateFile',
               'DispatchOrderFile', 'SalesOrderFile', 'ServiceContractFile', 'RepatAssetAction', 'StocktakeAssetPhoto', 'ClientInvoice',
               'ClientInvoiceBreakdown', 'ClientInvoiceApproval', 'ClientInvoiceDocument', 'ClientInvoiceQueryFile',
               'ClientInvoiceStatement'])[t."filesubtypeid"]),
           t."filesubtypeid", t."contenttype", t."filesizemb", t."clientid", t."iswebaccessible", t."iswebserviceaccessible", t."filestoragename"
    FROM dbo."fileref" t
    WHERE ($1 IS NULL OR t."filerefid" = $1)
    ORDER BY t."filerefid"
$$;

-- Silos/ServiceItemType: Cleaning Check and Functional Test are what their names say.
CREATE TYPE dbo."usp_getserviceitemtype_row" AS ("canhavesoftwarecode" boolean, "canhavetestresultdiff" boolean, "iscleaningcheck" boolean, "isfunctionaltest" boolean, "serviceitemtypeid" integer, "serviceitemtypename" text);
CREATE FUNCTION dbo."usp_getserviceitemtype"("serviceitemtypeid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getserviceitemtype_row" LANGUAGE sql STABLE AS $$
    SELECT t."canhavesoftwarecode", t."canhavetestresultdiff", t."iscleaningcheck" OR t."serviceitemtypename" = 'Cleaning Check',
           t."isfunctionaltest" OR t."serviceitemtypename" = 'Functional Test', t."serviceitemtypeid", t."serviceitemtypename"
    FROM dbo."serviceitemtype" t
    WHERE ($1 IS NULL OR t."serviceitemtypeid" = $1)
    ORDER BY t."serviceitemtypeid"
$$;

-- Silos/ServiceType: Storage and Quarantine are what their names say (as a contract's save reads them, 365).
CREATE TYPE dbo."usp_getservicetype_row" AS ("servicetypeid" integer, "servicetypename" text, "isstorage" boolean, "isquarantine" boolean);
CREATE FUNCTION dbo."usp_getservicetype"("servicetypeid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getservicetype_row" LANGUAGE sql STABLE AS $$
    SELECT t."servicetypeid", t."servicetypename", t."isstorage" OR t."servicetypename" = 'Storage',
           t."isquarantine" OR t."servicetypename" = 'Quarantine'
    FROM dbo."servicetype" t
    WHERE ($1 IS NULL OR t."servicetypeid" = $1)
    ORDER BY t."servicetypeid"
$$;

-- Silos/WorkflowType: Consignment Asset, Foreign Asset and Repat Asset are what their names say.
CREATE TYPE dbo."usp_getworkflowtype_row" AS ("workflowtypeid" integer, "workflowtypename" text, "isconsignmentasset" boolean, "isforeignasset" boolean, "isrepatasset" boolean);
CREATE FUNCTION dbo."usp_getworkflowtype"()
RETURNS SETOF dbo."usp_getworkflowtype_row" LANGUAGE sql STABLE AS $$
    SELECT t."workflowtypeid", t."workflowtypename", t."isconsignmentasset" OR t."workflowtypename" = 'Consignment Asset',
           t."isforeignasset" OR t."workflowtypename" = 'Foreign Asset', t."isrepatasset" OR t."workflowtypename" = 'Repat Asset'
    FROM dbo."workflowtype" t
    ORDER BY t."workflowtypeid"
$$;
