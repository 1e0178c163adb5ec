-- One function per stored procedure the screens and jobs call through their Silos (beyond the start-up
-- path), under the procedure's own name, in its plainest working form, written from what the Silo sends
-- (parameters, named as sent, all DEFAULT NULL) and reads (its Fields, in that order):
--   Get     the entity's rows, filtered by each parameter that names one of its columns (NULL = no filter;
--           a Bit parameter filters only when true; <Column>From/<Column>To give a date range); names
--           of related rows joined by their ID; what the tables do not hold comes back NULL (false, 0).
--   Save    insert when the entity's ID is NULL/0, else update the columns sent; the ID comes back
--           through the InputOutput parameter. A Save_X without the ID inserts a row.
--   Delete  delete the entity's row by its ID (or the rows matching every parameter given).
--   Process set the columns sent on the entity's row (by its ID) and record the run in dbo.ProcessLog;
--           a Process whose Silo reads rows returns them as a Get does.
-- Generated from 002 Silos/*/*.vb (parameters of ParameterHelper.CreateParameter with their SqlDbType and
-- direction, result columns of the Silo's Fields). Procedures already in 100_system.sql/110_permissions.sql
-- are not repeated, nor the other usp_Permissions_* ones (logins, roles, passwords: 110_permissions.sql's
-- area), nor those written by hand in 22x_*.sql files.

-- ----------------------------------------------------------------------------------------------------
-- Address
-- ----------------------------------------------------------------------------------------------------

-- Silos/Address

-- Silos/Address
CREATE FUNCTION dbo."usp_saveaddress"("address1" text DEFAULT NULL, "address2" text DEFAULT NULL, "address3" text DEFAULT NULL, INOUT "addressid" integer DEFAULT NULL, "county" text DEFAULT NULL, "postcode" text DEFAULT NULL, "town" text DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $4 IS NULL OR $4 = 0 THEN
        INSERT INTO dbo."address" AS t ("address1", "address2", "address3", "county", "postcode", "town") VALUES ($1, $2, $3, $5, $6, $7) RETURNING t."addressid" INTO "usp_saveaddress"."addressid";
    ELSE
        UPDATE dbo."address" AS t SET "address1" = $1, "address2" = $2, "address3" = $3, "county" = $5, "postcode" = $6, "town" = $7 WHERE t."addressid" = $4;
    END IF;
END $$;

-- Silos/Address
CREATE FUNCTION dbo."usp_deleteaddress"("addressid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    DELETE FROM dbo."address" t WHERE t."addressid" = $1;
END $$;

-- Silos/Address_BySalesOrderID

-- Silos/Address_Copy
CREATE FUNCTION dbo."usp_processaddress_copy"("addressid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    INSERT INTO dbo.ProcessLog (ProcName, KeyID, ParameterText) VALUES ('usp_ProcessAddress_Copy', "usp_processaddress_copy"."addressid", '@AddressID=' || coalesce($1::text, 'NULL'));
END $$;

-- ----------------------------------------------------------------------------------------------------
-- ApprovalMethod
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- Asset
-- ----------------------------------------------------------------------------------------------------

-- Silos/Asset
CREATE FUNCTION dbo."usp_deleteasset"("assetid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    DELETE FROM dbo."asset" t WHERE t."assetid" = $1;
END $$;

-- Silos/Asset_AssetSerialNoSearch
CREATE TYPE dbo."usp_getasset_assetserialnosearch_row" AS ("assetserialno" text);
CREATE FUNCTION dbo."usp_getasset_assetserialnosearch"("assetserialno" text DEFAULT NULL)
RETURNS SETOF dbo."usp_getasset_assetserialnosearch_row" LANGUAGE sql STABLE AS $$
    SELECT t."assetserialno"
    FROM dbo."asset" t
    WHERE ($1 IS NULL OR upper(t."assetserialno") = upper($1))
    ORDER BY t."assetid"
$$;

-- Silos/Asset_ChangeFailureCategory
CREATE FUNCTION dbo."usp_processasset_changefailurecategory"("assetserialno" text DEFAULT NULL, "failurecategoryid" integer DEFAULT NULL, "newfailurecategoryid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    INSERT INTO dbo.ProcessLog (ProcName, KeyID, ParameterText) VALUES ('usp_ProcessAsset_ChangeFailureCategory', NULL, '@AssetSerialNo=' || coalesce($1::text, 'NULL') || ', ' || '@FailureCategoryID=' || coalesce($2::text, 'NULL') || ', ' || '@NewFailureCategoryID=' || coalesce($3::text, 'NULL'));
END $$;

-- Silos/Asset_Destroy
CREATE FUNCTION dbo."usp_processasset_destroy"("assetserialno" text DEFAULT NULL, "consignmentclientid" integer DEFAULT NULL, "destructiondate" date DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    INSERT INTO dbo.ProcessLog (ProcName, KeyID, ParameterText) VALUES ('usp_ProcessAsset_Destroy', NULL, '@AssetSerialNo=' || coalesce($1::text, 'NULL') || ', ' || '@ConsignmentClientID=' || coalesce($2::text, 'NULL') || ', ' || '@DestructionDate=' || coalesce($3::text, 'NULL'));
END $$;

-- Silos/Asset_DestroyAll
CREATE FUNCTION dbo."usp_processasset_destroyall"("consignmentclientid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    INSERT INTO dbo.ProcessLog (ProcName, KeyID, ParameterText) VALUES ('usp_ProcessAsset_DestroyAll', NULL, '@ConsignmentClientID=' || coalesce($1::text, 'NULL'));
END $$;


-- Silos/Asset_FindAndReplace
CREATE FUNCTION dbo."usp_processasset_findandreplace"("assetmodelid" integer DEFAULT NULL, "assettypeid" integer DEFAULT NULL, "badgeclientid" integer DEFAULT NULL, "manufacturerid" integer DEFAULT NULL, "newassetmodelid" integer DEFAULT NULL, "newassettypeid" integer DEFAULT NULL, "newbadgeclientid" integer DEFAULT NULL, "newmanufacturerid" integer DEFAULT NULL, "assetserialno" text DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    INSERT INTO dbo.ProcessLog (ProcName, KeyID, ParameterText) VALUES ('usp_ProcessAsset_FindAndReplace', NULL, '@AssetModelID=' || coalesce($1::text, 'NULL') || ', ' || '@AssetTypeID=' || coalesce($2::text, 'NULL') || ', ' || '@BadgeClientID=' || coalesce($3::text, 'NULL') || ', ' || '@ManufacturerID=' || coalesce($4::text, 'NULL') || ', ' || '@NewAssetModelID=' || coalesce($5::text, 'NULL') || ', ' || '@NewAssetTypeID=' || coalesce($6::text, 'NULL') || ', ' || '@NewBadgeClientID=' || coalesce($7::text, 'NULL') || ', ' || '@NewManufacturerID=' || coalesce($8::text, 'NULL') || ', ' || '@AssetSerialNo=' || coalesce($9::text, 'NULL'));
END $$;

-- Silos/Asset_MergeDuplicate
CREATE FUNCTION dbo."usp_processasset_mergeduplicate"(INOUT "assetid" integer DEFAULT NULL, "newassetid" integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $1 IS NULL OR $1 = 0 THEN
        INSERT INTO dbo."asset" AS t ("newassetid") VALUES ($2) RETURNING t."assetid" INTO "usp_processasset_mergeduplicate"."assetid";
    ELSE
        UPDATE dbo."asset" AS t SET "newassetid" = coalesce($2, t."newassetid") WHERE t."assetid" = $1;
    END IF;
    INSERT INTO dbo.ProcessLog (ProcName, KeyID, ParameterText) VALUES ('usp_ProcessAsset_MergeDuplicate', "usp_processasset_mergeduplicate"."assetid", '@AssetID=' || coalesce($1::text, 'NULL') || ', ' || '@NewAssetID=' || coalesce($2::text, 'NULL'));
END $$;

-- Silos/Asset_MergeDuplicateAll
CREATE FUNCTION dbo."usp_processasset_mergeduplicateall"()
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    INSERT INTO dbo.ProcessLog (ProcName, KeyID, ParameterText) VALUES ('usp_ProcessAsset_MergeDuplicateAll', NULL, NULL);
END $$;

-- Silos/Asset_Web
CREATE TYPE dbo."usp_getasset_web_row" AS ("assetfullname" text, "assetid" integer, "assetmatchtypename" text, "assetmatchtypetrafficlightid" integer, "assetmodelname" text, "assetserialno" text, "assetstatusname" text, "assettypename" text, "badgeclientname" text, "labelclientname" text, "manufacturername" text, "manufacturerserialno" text, "manufactureyear" integer, "moduleserialno" text, "servicecontractname" text, "ownerclientname" text, "salesorderno" integer, "webuid" integer, "issalesorderlinevisible" boolean, "dispatchorderno" integer, "trafficlightid" integer);
CREATE FUNCTION dbo."usp_getasset_web"("assetid" integer DEFAULT NULL, "webuid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getasset_web_row" LANGUAGE sql STABLE AS $$
    SELECT t."assetfullname",
           t."assetid",
           t."assetmatchtypename",
           t."assetmatchtypetrafficlightid",
           (SELECT x."assetmodelname" FROM dbo."assetmodel" x WHERE x."assetmodelid" = t."assetmodelid"),
           t."assetserialno",
           (SELECT x."assetstatusname" FROM dbo."assetstatus" x WHERE x."assetstatusid" = t."assetstatusid"),
           (SELECT x."assettypename" FROM dbo."assettype" x WHERE x."assettypeid" = t."assettypeid"),
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."badgeclientid"),
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."labelclientid"),
           (SELECT x."manufacturername" FROM dbo."manufacturer" x WHERE x."manufacturerid" = t."manufacturerid"),
           t."manufacturerserialno",
           t."manufactureyear",
           t."moduleserialno",
           (SELECT x."servicecontractname" FROM dbo."servicecontract" x WHERE x."servicecontractid" = t."servicecontractid"),
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."ownerclientid"),
           t."salesorderno",
           t."webuid",
           t."issalesorderlinevisible",
           t."dispatchorderno",
           t."trafficlightid"
    FROM dbo."asset" t
    WHERE ($1 IS NULL OR t."assetid" = $1)
    ORDER BY t."assetid"
$$;

-- Silos/Asset_WebList
CREATE TYPE dbo."usp_getasset_weblist_row" AS ("assetid" integer, "assetmodelname" text, "assetserialno" text, "assettypename" text, "badgeclientname" text, "labelclientname" text, "manufacturername" text, "manufacturerserialno" text, "manufactureyear" integer, "moduleserialno" text, "ownerclientname" text, "webuid" integer);
CREATE FUNCTION dbo."usp_getasset_weblist"("assetserialno" text DEFAULT NULL, "webuid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getasset_weblist_row" LANGUAGE sql STABLE AS $$
    SELECT t."assetid",
           (SELECT x."assetmodelname" FROM dbo."assetmodel" x WHERE x."assetmodelid" = t."assetmodelid"),
           t."assetserialno",
           (SELECT x."assettypename" FROM dbo."assettype" x WHERE x."assettypeid" = t."assettypeid"),
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."badgeclientid"),
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."labelclientid"),
           (SELECT x."manufacturername" FROM dbo."manufacturer" x WHERE x."manufacturerid" = t."manufacturerid"),
           t."manufacturerserialno",
           t."manufactureyear",
           t."moduleserialno",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."ownerclientid"),
           t."webuid"
    FROM dbo."asset" t
    WHERE ($1 IS NULL OR upper(t."assetserialno") = upper($1))
    ORDER BY t."assetid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- AssetCheckIn
-- ----------------------------------------------------------------------------------------------------

-- Silos/AssetCheckIn
CREATE TYPE dbo."usp_getassetcheckin_row" AS ("assetcheckinid" integer, "errormessage" text, "laneno" text, "warningmessage" text);
CREATE FUNCTION dbo."usp_getassetcheckin"("assetcheckinid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getassetcheckin_row" LANGUAGE sql STABLE AS $$
    SELECT t."assetcheckinid",
           t."errormessage",
           t."laneno",
           t."warningmessage"
    FROM dbo."assetcheckin" t
    WHERE ($1 IS NULL OR t."assetcheckinid" = $1)
    ORDER BY t."assetcheckinid"
$$;

-- Silos/AssetCheckIn
CREATE FUNCTION dbo."usp_saveassetcheckin"(INOUT "assetcheckinid" integer DEFAULT NULL, "assetmodel" text DEFAULT NULL, "assetserialno" text DEFAULT NULL, "badge" text DEFAULT NULL, "label" text DEFAULT NULL, "manufacturer" text DEFAULT NULL, "manufacturerserialno" text DEFAULT NULL, "manufactureyear" integer DEFAULT NULL, "moduleserialno" text DEFAULT NULL, "uniqueidentifier" text DEFAULT NULL, "webuid" integer DEFAULT NULL, "hasattachedasset" boolean DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $1 IS NULL OR $1 = 0 THEN
        INSERT INTO dbo."assetcheckin" AS t ("assetmodel", "assetserialno", "badge", "label", "manufacturer", "manufacturerserialno", "manufactureyear", "moduleserialno", "uniqueidentifier", "webuid", "hasattachedasset") VALUES ($2, $3, $4, $5, $6, $7, $8, $9, $10, $11, coalesce($12, false)) RETURNING t."assetcheckinid" INTO "usp_saveassetcheckin"."assetcheckinid";
    ELSE
        UPDATE dbo."assetcheckin" AS t SET "assetmodel" = $2, "assetserialno" = $3, "badge" = $4, "label" = $5, "manufacturer" = $6, "manufacturerserialno" = $7, "manufactureyear" = $8, "moduleserialno" = $9, "uniqueidentifier" = $10, "webuid" = $11, "hasattachedasset" = coalesce($12, false) WHERE t."assetcheckinid" = $1;
    END IF;
END $$;

-- ----------------------------------------------------------------------------------------------------
-- AssetCheckInFile
-- ----------------------------------------------------------------------------------------------------

-- Silos/AssetCheckInFile
CREATE FUNCTION dbo."usp_saveassetcheckinfile"(INOUT "assetcheckinfileid" integer DEFAULT NULL, "assetcheckinid" integer DEFAULT NULL, "filerefid" integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $1 IS NULL OR $1 = 0 THEN
        INSERT INTO dbo."assetcheckinfile" AS t ("assetcheckinid", "filerefid") VALUES ($2, $3) RETURNING t."assetcheckinfileid" INTO "usp_saveassetcheckinfile"."assetcheckinfileid";
    ELSE
        UPDATE dbo."assetcheckinfile" AS t SET "assetcheckinid" = $2, "filerefid" = $3 WHERE t."assetcheckinfileid" = $1;
    END IF;
END $$;

-- ----------------------------------------------------------------------------------------------------
-- AssetEvent
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- AssetInstance
-- ----------------------------------------------------------------------------------------------------

-- Silos/AssetInstance
CREATE TYPE dbo."usp_getassetinstance_row" AS ("assetinstanceid" integer, "assetserialno" text, "assettypename" text, "reverserepairchildassettype" text);
CREATE FUNCTION dbo."usp_getassetinstance"("assetinstanceid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getassetinstance_row" LANGUAGE sql STABLE AS $$
    SELECT t."assetinstanceid",
           t."assetserialno",
           t."assettypename",
           t."reverserepairchildassettype"
    FROM dbo."assetinstance" t
    WHERE ($1 IS NULL OR t."assetinstanceid" = $1)
    ORDER BY t."assetinstanceid"
$$;

-- Silos/AssetInstance
CREATE FUNCTION dbo."usp_deleteassetinstance"("assetinstanceid" integer DEFAULT NULL, "issystem" boolean DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    DELETE FROM dbo."assetinstance" t WHERE t."assetinstanceid" = $1;
END $$;

-- ----------------------------------------------------------------------------------------------------
-- AssetMatchType
-- ----------------------------------------------------------------------------------------------------


-- ----------------------------------------------------------------------------------------------------
-- AssetModel
-- ----------------------------------------------------------------------------------------------------

-- Silos/AssetModel
CREATE FUNCTION dbo."usp_saveassetmodel"(INOUT "assetmodelid" integer DEFAULT NULL, "assetmodelname" text DEFAULT NULL, "assettypeid" integer DEFAULT NULL, "hasmoduleserialno" boolean DEFAULT NULL, "isactive" boolean DEFAULT NULL, "assetmodeltext" text DEFAULT NULL, "hazardgroupid" integer DEFAULT NULL, "smartmetergroupid" integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $1 IS NULL OR $1 = 0 THEN
        INSERT INTO dbo."assetmodel" AS t ("assetmodelname", "assettypeid", "hasmoduleserialno", "isactive", "assetmodeltext", "hazardgroupid", "smartmetergroupid") VALUES ($2, $3, coalesce($4, false), coalesce($5, false), $6, $7, $8) RETURNING t."assetmodelid" INTO "usp_saveassetmodel"."assetmodelid";
    ELSE
        UPDATE dbo."assetmodel" AS t SET "assetmodelname" = $2, "assettypeid" = $3, "hasmoduleserialno" = coalesce($4, false), "isactive" = coalesce($5, false), "assetmodeltext" = $6, "hazardgroupid" = $7, "smartmetergroupid" = $8 WHERE t."assetmodelid" = $1;
    END IF;
END $$;

-- Silos/AssetModel
CREATE FUNCTION dbo."usp_deleteassetmodel"("assetmodelid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    DELETE FROM dbo."assetmodel" t WHERE t."assetmodelid" = $1;
END $$;

-- Silos/AssetModel_ForeignAssetDecisionInProgress

-- Silos/AssetModel_InclAllModels
CREATE TYPE dbo."usp_getassetmodel_inclallmodels_row" AS ("assetmodelid" integer, "assetmodelname" text, "assettypeid" integer, "isactive" boolean);
CREATE FUNCTION dbo."usp_getassetmodel_inclallmodels"("assettypeid" integer DEFAULT NULL, "isactive" boolean DEFAULT NULL)
RETURNS SETOF dbo."usp_getassetmodel_inclallmodels_row" LANGUAGE sql STABLE AS $$
    SELECT t."assetmodelid",
           t."assetmodelname",
           t."assettypeid",
           t."isactive"
    FROM dbo."assetmodel" t
    WHERE ($1 IS NULL OR t."assettypeid" = $1)
      AND (NOT coalesce($2, false) OR t."isactive")
    ORDER BY t."assetmodelid"
$$;

-- Silos/AssetModel_InclUnknown
CREATE TYPE dbo."usp_getassetmodel_inclunknown_row" AS ("assetmodelid" integer, "assetmodelname" text, "assettypeid" integer, "hasmoduleserialno" boolean, "isactive" boolean);
CREATE FUNCTION dbo."usp_getassetmodel_inclunknown"("assettypeid" integer DEFAULT NULL, "isactive" boolean DEFAULT NULL)
RETURNS SETOF dbo."usp_getassetmodel_inclunknown_row" LANGUAGE sql STABLE AS $$
    SELECT t."assetmodelid",
           t."assetmodelname",
           t."assettypeid",
           t."hasmoduleserialno",
           t."isactive"
    FROM dbo."assetmodel" t
    WHERE ($1 IS NULL OR t."assettypeid" = $1)
      AND (NOT coalesce($2, false) OR t."isactive")
    ORDER BY t."assetmodelid"
$$;

-- Silos/AssetModel_MergeDuplicate
CREATE FUNCTION dbo."usp_processassetmodel_mergeduplicate"(INOUT "assetmodelid" integer DEFAULT NULL, "newassetmodelid" integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $1 IS NULL OR $1 = 0 THEN
        INSERT INTO dbo."assetmodel" AS t ("newassetmodelid") VALUES ($2) RETURNING t."assetmodelid" INTO "usp_processassetmodel_mergeduplicate"."assetmodelid";
    ELSE
        UPDATE dbo."assetmodel" AS t SET "newassetmodelid" = coalesce($2, t."newassetmodelid") WHERE t."assetmodelid" = $1;
    END IF;
    INSERT INTO dbo.ProcessLog (ProcName, KeyID, ParameterText) VALUES ('usp_ProcessAssetModel_MergeDuplicate', "usp_processassetmodel_mergeduplicate"."assetmodelid", '@AssetModelID=' || coalesce($1::text, 'NULL') || ', ' || '@NewAssetModelID=' || coalesce($2::text, 'NULL'));
END $$;

-- Silos/AssetModel_RepatAssetDecisionInProgress

-- Silos/AssetModel_SimpleList
CREATE TYPE dbo."usp_getassetmodel_simplelist_row" AS ("assetmodelid" integer, "assettypeid" integer, "hasmoduleserialno" boolean, "assetmodelname" text, "isactive" boolean);
CREATE FUNCTION dbo."usp_getassetmodel_simplelist"("assetmodelid" integer DEFAULT NULL, "assettypeid" integer DEFAULT NULL, "isactive" boolean DEFAULT NULL)
RETURNS SETOF dbo."usp_getassetmodel_simplelist_row" LANGUAGE sql STABLE AS $$
    SELECT t."assetmodelid",
           t."assettypeid",
           t."hasmoduleserialno",
           t."assetmodelname",
           t."isactive"
    FROM dbo."assetmodel" t
    WHERE ($1 IS NULL OR t."assetmodelid" = $1)
      AND ($2 IS NULL OR t."assettypeid" = $2)
      AND (NOT coalesce($3, false) OR t."isactive")
    ORDER BY t."assetmodelid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- AssetPreCheckIn
-- ----------------------------------------------------------------------------------------------------

-- Silos/AssetPreCheckIn
CREATE TYPE dbo."usp_getassetprecheckin_row" AS ("assetprecheckinid" integer, "returnreasonid" integer, "trackingcode" text, "consignmentclientid" integer, "consignmentclientname" text);
CREATE FUNCTION dbo."usp_getassetprecheckin"("assetprecheckinid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getassetprecheckin_row" LANGUAGE sql STABLE AS $$
    SELECT t."assetprecheckinid",
           t."returnreasonid",
           t."trackingcode",
           t."consignmentclientid",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."consignmentclientid")
    FROM dbo."assetprecheckin" t
    WHERE ($1 IS NULL OR t."assetprecheckinid" = $1)
    ORDER BY t."assetprecheckinid"
$$;

-- Silos/AssetPreCheckIn
CREATE FUNCTION dbo."usp_saveassetprecheckin"(INOUT "assetprecheckinid" integer DEFAULT NULL, "returnreasonid" integer DEFAULT NULL, "trackingcode" text DEFAULT NULL, "consignmentclientid" integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $1 IS NULL OR $1 = 0 THEN
        INSERT INTO dbo."assetprecheckin" AS t ("returnreasonid", "trackingcode", "consignmentclientid") VALUES ($2, $3, $4) RETURNING t."assetprecheckinid" INTO "usp_saveassetprecheckin"."assetprecheckinid";
    ELSE
        UPDATE dbo."assetprecheckin" AS t SET "returnreasonid" = $2, "trackingcode" = $3, "consignmentclientid" = $4 WHERE t."assetprecheckinid" = $1;
    END IF;
END $$;

-- Silos/AssetPreCheckIn
CREATE FUNCTION dbo."usp_deleteassetprecheckin"("assetprecheckinid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    DELETE FROM dbo."assetprecheckin" t WHERE t."assetprecheckinid" = $1;
END $$;

-- ----------------------------------------------------------------------------------------------------
-- AssetPreCheckInItem
-- ----------------------------------------------------------------------------------------------------

-- Silos/AssetPreCheckInItem
CREATE FUNCTION dbo."usp_deleteassetprecheckinitem"("assetprecheckinitemid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    DELETE FROM dbo."assetprecheckinitem" t WHERE t."assetprecheckinitemid" = $1;
END $$;

-- Silos/AssetPreCheckInItem_ByAssetSerialNo
CREATE TYPE dbo."usp_getassetprecheckinitem_byassetserialno_row" AS ("assetserialno" text, "returnreasonid" integer, "returnreasonname" text, "hasunusedprecheckinitem" boolean, "consignmentclientid" integer, "workreqatcheckinynanswerisyes" boolean);
CREATE FUNCTION dbo."usp_getassetprecheckinitem_byassetserialno"("assetserialno" text DEFAULT NULL, "consignmentclientid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getassetprecheckinitem_byassetserialno_row" LANGUAGE sql STABLE AS $$
    SELECT t."assetserialno",
           t."returnreasonid",
           (SELECT x."returnreasonname" FROM dbo."returnreason" x WHERE x."returnreasonid" = t."returnreasonid"),
           t."hasunusedprecheckinitem",
           t."consignmentclientid",
           t."workreqatcheckinynanswerisyes"
    FROM dbo."assetprecheckinitem" t
    WHERE ($1 IS NULL OR upper(t."assetserialno") = upper($1))
    ORDER BY t."assetprecheckinitemid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- AssetPreCheckInStatus
-- ----------------------------------------------------------------------------------------------------

-- Silos/AssetPreCheckInStatus
CREATE TYPE dbo."usp_getassetprecheckinstatus_row" AS ("assetprecheckinstatusid" integer, "assetprecheckinstatusname" text);
CREATE FUNCTION dbo."usp_getassetprecheckinstatus"()
RETURNS SETOF dbo."usp_getassetprecheckinstatus_row" LANGUAGE sql STABLE AS $$
    SELECT t."assetprecheckinstatusid",
           t."assetprecheckinstatusname"
    FROM dbo."assetprecheckinstatus" t
    ORDER BY t."assetprecheckinstatusid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- AssetServiceFile
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- AssetServiceItem
-- ----------------------------------------------------------------------------------------------------


-- ----------------------------------------------------------------------------------------------------
-- AssetServiceItemStatus
-- ----------------------------------------------------------------------------------------------------

-- Silos/AssetServiceItemStatus
CREATE TYPE dbo."usp_getassetserviceitemstatus_row" AS ("assetserviceitemstatusid" integer, "assetserviceitemstatusname" text);
CREATE FUNCTION dbo."usp_getassetserviceitemstatus"()
RETURNS SETOF dbo."usp_getassetserviceitemstatus_row" LANGUAGE sql STABLE AS $$
    SELECT t."assetserviceitemstatusid",
           t."assetserviceitemstatusname"
    FROM dbo."assetserviceitemstatus" t
    ORDER BY t."assetserviceitemstatusid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- AssetStatus
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- AssetStatusHistory
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- AssetStorage
-- ----------------------------------------------------------------------------------------------------

-- Silos/AssetStorage
CREATE FUNCTION dbo."usp_deleteassetstorage"("assetstorageid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    DELETE FROM dbo."assetstorage" t WHERE t."assetstorageid" = $1;
END $$;

-- ----------------------------------------------------------------------------------------------------
-- AssetType
-- ----------------------------------------------------------------------------------------------------

-- Silos/AssetType
CREATE FUNCTION dbo."usp_deleteassettype"("assettypeid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    DELETE FROM dbo."assettype" t WHERE t."assettypeid" = $1;
END $$;

-- Silos/AssetType_ForeignAssetDecisionInProgress

-- Silos/AssetType_MergeDuplicate
CREATE FUNCTION dbo."usp_processassettype_mergeduplicate"(INOUT "assettypeid" integer DEFAULT NULL, "newassettypeid" integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $1 IS NULL OR $1 = 0 THEN
        INSERT INTO dbo."assettype" AS t ("newassettypeid") VALUES ($2) RETURNING t."assettypeid" INTO "usp_processassettype_mergeduplicate"."assettypeid";
    ELSE
        UPDATE dbo."assettype" AS t SET "newassettypeid" = coalesce($2, t."newassettypeid") WHERE t."assettypeid" = $1;
    END IF;
    INSERT INTO dbo.ProcessLog (ProcName, KeyID, ParameterText) VALUES ('usp_ProcessAssetType_MergeDuplicate', "usp_processassettype_mergeduplicate"."assettypeid", '@AssetTypeID=' || coalesce($1::text, 'NULL') || ', ' || '@NewAssetTypeID=' || coalesce($2::text, 'NULL'));
END $$;

-- Silos/AssetType_RepatAssetDecisionInProgress

-- Silos/AssetType_SimpleList
CREATE TYPE dbo."usp_getassettype_simplelist_row" AS ("assettypeid" integer, "assettypename" text);
CREATE FUNCTION dbo."usp_getassettype_simplelist"("assettypeid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getassettype_simplelist_row" LANGUAGE sql STABLE AS $$
    SELECT t."assettypeid",
           t."assettypename"
    FROM dbo."assettype" t
    WHERE ($1 IS NULL OR t."assettypeid" = $1)
    ORDER BY t."assettypeid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- CalcInStockAsset
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- CalcStockLocation
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- Client
-- ----------------------------------------------------------------------------------------------------

-- Silos/Client
CREATE FUNCTION dbo."usp_saveclient"(INOUT "clientid" integer DEFAULT NULL, "clientname" text DEFAULT NULL, "isactive" boolean DEFAULT NULL, "mainaddressid" integer DEFAULT NULL, "clientref" text DEFAULT NULL, "isforeignassetcheckinphotoreq" boolean DEFAULT NULL, "clienttext" text DEFAULT NULL, "accountmanageruid" integer DEFAULT NULL, "creditdays" integer DEFAULT NULL, "invoicefootertext" text DEFAULT NULL, "invoicefrequencyid" integer DEFAULT NULL, "statementapprovalfinallimitdays" integer DEFAULT NULL, "statementapprovalwarningdays" integer DEFAULT NULL, "isinvoicebyinvoicetype" boolean DEFAULT NULL, "ismixedrepatstockcage" boolean DEFAULT NULL, "trackingcodeprefix" text DEFAULT NULL, "isporefreq" boolean DEFAULT NULL, "defaultclientinvoicegrouptypeid" integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $1 IS NULL OR $1 = 0 THEN
        INSERT INTO dbo."client" AS t ("clientname", "isactive", "mainaddressid", "clientref", "isforeignassetcheckinphotoreq", "clienttext", "accountmanageruid", "creditdays", "invoicefootertext", "invoicefrequencyid", "statementapprovalfinallimitdays", "statementapprovalwarningdays", "isinvoicebyinvoicetype", "ismixedrepatstockcage", "trackingcodeprefix", "isporefreq", "defaultclientinvoicegrouptypeid") VALUES ($2, coalesce($3, false), $4, $5, coalesce($6, false), $7, $8, $9, $10, $11, $12, $13, coalesce($14, false), coalesce($15, false), $16, coalesce($17, false), $18) RETURNING t."clientid" INTO "usp_saveclient"."clientid";
    ELSE
        UPDATE dbo."client" AS t SET "clientname" = $2, "isactive" = coalesce($3, false), "mainaddressid" = $4, "clientref" = $5, "isforeignassetcheckinphotoreq" = coalesce($6, false), "clienttext" = $7, "accountmanageruid" = $8, "creditdays" = $9, "invoicefootertext" = $10, "invoicefrequencyid" = $11, "statementapprovalfinallimitdays" = $12, "statementapprovalwarningdays" = $13, "isinvoicebyinvoicetype" = coalesce($14, false), "ismixedrepatstockcage" = coalesce($15, false), "trackingcodeprefix" = $16, "isporefreq" = coalesce($17, false), "defaultclientinvoicegrouptypeid" = $18 WHERE t."clientid" = $1;
    END IF;
END $$;

-- Silos/Client
CREATE FUNCTION dbo."usp_deleteclient"("clientid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    DELETE FROM dbo."client" t WHERE t."clientid" = $1;
END $$;

-- Silos/Client_MergeDuplicate
CREATE FUNCTION dbo."usp_processclient_mergeduplicate"(INOUT "clientid" integer DEFAULT NULL, "newclientid" integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $1 IS NULL OR $1 = 0 THEN
        INSERT INTO dbo."client" AS t ("newclientid") VALUES ($2) RETURNING t."clientid" INTO "usp_processclient_mergeduplicate"."clientid";
    ELSE
        UPDATE dbo."client" AS t SET "newclientid" = coalesce($2, t."newclientid") WHERE t."clientid" = $1;
    END IF;
    INSERT INTO dbo.ProcessLog (ProcName, KeyID, ParameterText) VALUES ('usp_ProcessClient_MergeDuplicate', "usp_processclient_mergeduplicate"."clientid", '@ClientID=' || coalesce($1::text, 'NULL') || ', ' || '@NewClientID=' || coalesce($2::text, 'NULL'));
END $$;

-- Silos/Client_OwnerInclIndustryList
CREATE TYPE dbo."usp_getclient_ownerinclindustrylist_row" AS ("clientid" integer, "clientname" text, "isactive" boolean);
CREATE FUNCTION dbo."usp_getclient_ownerinclindustrylist"("isactive" boolean DEFAULT NULL)
RETURNS SETOF dbo."usp_getclient_ownerinclindustrylist_row" LANGUAGE sql STABLE AS $$
    SELECT t."clientid",
           t."clientname",
           t."isactive"
    FROM dbo."client" t
    WHERE (NOT coalesce($1, false) OR t."isactive")
    ORDER BY t."clientid"
$$;

-- Silos/Client_Simple
CREATE TYPE dbo."usp_getclient_simple_row" AS ("clientid" integer, "clientname" text);
CREATE FUNCTION dbo."usp_getclient_simple"("clientid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getclient_simple_row" LANGUAGE sql STABLE AS $$
    SELECT t."clientid",
           t."clientname"
    FROM dbo."client" t
    WHERE ($1 IS NULL OR t."clientid" = $1)
    ORDER BY t."clientid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- ClientAsset
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- ClientAssetImport
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- ClientAssetModel
-- ----------------------------------------------------------------------------------------------------

-- Silos/ClientAssetModel
CREATE FUNCTION dbo."usp_deleteclientassetmodel"("clientassetmodelid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    DELETE FROM dbo."clientassetmodel" t WHERE t."clientassetmodelid" = $1;
END $$;

-- ----------------------------------------------------------------------------------------------------
-- ClientAssetType
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- ClientBadgeLabel
-- ----------------------------------------------------------------------------------------------------

-- Silos/ClientBadgeLabel
CREATE TYPE dbo."usp_getclientbadgelabel_row" AS ("badgelabelclientid" integer, "clientbadgelabelid" integer, "clientid" integer);
CREATE FUNCTION dbo."usp_getclientbadgelabel"("clientid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getclientbadgelabel_row" LANGUAGE sql STABLE AS $$
    SELECT t."badgelabelclientid",
           t."clientbadgelabelid",
           t."clientid"
    FROM dbo."clientbadgelabel" t
    WHERE ($1 IS NULL OR t."clientid" = $1)
    ORDER BY t."clientbadgelabelid"
$$;

-- Silos/ClientBadgeLabel
CREATE FUNCTION dbo."usp_saveclientbadgelabel"("badgelabelclientid" integer DEFAULT NULL, INOUT "clientbadgelabelid" integer DEFAULT NULL, "clientid" integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $2 IS NULL OR $2 = 0 THEN
        INSERT INTO dbo."clientbadgelabel" AS t ("badgelabelclientid", "clientid") VALUES ($1, $3) RETURNING t."clientbadgelabelid" INTO "usp_saveclientbadgelabel"."clientbadgelabelid";
    ELSE
        UPDATE dbo."clientbadgelabel" AS t SET "badgelabelclientid" = $1, "clientid" = $3 WHERE t."clientbadgelabelid" = $2;
    END IF;
END $$;

-- Silos/ClientBadgeLabel
CREATE FUNCTION dbo."usp_deleteclientbadgelabel"("clientbadgelabelid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    DELETE FROM dbo."clientbadgelabel" t WHERE t."clientbadgelabelid" = $1;
END $$;

-- ----------------------------------------------------------------------------------------------------
-- ClientInvoice
-- ----------------------------------------------------------------------------------------------------

-- Silos/ClientInvoice
CREATE FUNCTION dbo."usp_saveclientinvoice"(INOUT "clientinvoiceid" integer DEFAULT NULL, "clientporef" text DEFAULT NULL, "sageinvoiceno" text DEFAULT NULL, "isaccruetoactivitydates" boolean DEFAULT NULL, "clientid" integer DEFAULT NULL, "webuid" integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $1 IS NULL OR $1 = 0 THEN
        INSERT INTO dbo."clientinvoice" AS t ("clientporef", "sageinvoiceno", "isaccruetoactivitydates", "clientid", "webuid") VALUES ($2, $3, coalesce($4, false), $5, $6) RETURNING t."clientinvoiceid" INTO "usp_saveclientinvoice"."clientinvoiceid";
    ELSE
        UPDATE dbo."clientinvoice" AS t SET "clientporef" = $2, "sageinvoiceno" = $3, "isaccruetoactivitydates" = coalesce($4, false), "clientid" = $5, "webuid" = $6 WHERE t."clientinvoiceid" = $1;
    END IF;
END $$;

-- Silos/ClientInvoice
CREATE FUNCTION dbo."usp_deleteclientinvoice"("clientinvoiceid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    DELETE FROM dbo."clientinvoice" t WHERE t."clientinvoiceid" = $1;
END $$;

-- Silos/ClientInvoice_InvoiceCancelled
CREATE FUNCTION dbo."usp_processclientinvoice_invoicecancelled"("clientinvoiceid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    INSERT INTO dbo.ProcessLog (ProcName, KeyID, ParameterText) VALUES ('usp_ProcessClientInvoice_InvoiceCancelled', "usp_processclientinvoice_invoicecancelled"."clientinvoiceid", '@ClientInvoiceID=' || coalesce($1::text, 'NULL'));
END $$;

-- Silos/ClientInvoice_InvoiceConfirmed
CREATE FUNCTION dbo."usp_processclientinvoice_invoiceconfirmed"("clientinvoiceid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    INSERT INTO dbo.ProcessLog (ProcName, KeyID, ParameterText) VALUES ('usp_ProcessClientInvoice_InvoiceConfirmed', "usp_processclientinvoice_invoiceconfirmed"."clientinvoiceid", '@ClientInvoiceID=' || coalesce($1::text, 'NULL'));
END $$;

-- Silos/ClientInvoice_InvoiceWebList
CREATE TYPE dbo."usp_getclientinvoice_invoiceweblist_row" AS ("clientid" integer, "clientinvoiceid" integer, "clientname" text, "invoicedate" date, "invoicefrequencyname" text, "invoiceref" text, "invoicetypeid" integer, "invoicetypename" text, "trafficlightid" integer);
CREATE FUNCTION dbo."usp_getclientinvoice_invoiceweblist"("invoicedatefrom" date DEFAULT NULL, "invoicedateto" date DEFAULT NULL, "clientid" integer DEFAULT NULL, "invoicetypeid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getclientinvoice_invoiceweblist_row" LANGUAGE sql STABLE AS $$
    SELECT t."clientid",
           t."clientinvoiceid",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."clientid"),
           t."invoicedate",
           t."invoicefrequencyname",
           t."invoiceref",
           t."invoicetypeid",
           (SELECT x."invoicetypename" FROM dbo."invoicetype" x WHERE x."invoicetypeid" = t."invoicetypeid"),
           t."trafficlightid"
    FROM dbo."clientinvoice" t
    WHERE ($3 IS NULL OR t."clientid" = $3)
    ORDER BY t."clientinvoiceid"
$$;

-- Silos/ClientInvoice_StatementWebList
CREATE TYPE dbo."usp_getclientinvoice_statementweblist_row" AS ("clientid" integer, "clientinvoiceid" integer, "clientname" text, "fromdate" date, "invoicefrequencyname" text, "invoiceref" text, "invoicestatusid" integer, "invoicestatusname" text, "invoicetypeid" integer, "invoicetypename" text, "statementdate" date, "statementversionno" integer, "todate" date, "trafficlightid" integer);
CREATE FUNCTION dbo."usp_getclientinvoice_statementweblist"("statementdatefrom" date DEFAULT NULL, "statementdateto" date DEFAULT NULL, "clientid" integer DEFAULT NULL, "invoicestatusid" integer DEFAULT NULL, "invoicetypeid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getclientinvoice_statementweblist_row" LANGUAGE sql STABLE AS $$
    SELECT t."clientid",
           t."clientinvoiceid",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."clientid"),
           t."fromdate",
           t."invoicefrequencyname",
           t."invoiceref",
           t."invoicestatusid",
           t."invoicestatusname",
           t."invoicetypeid",
           (SELECT x."invoicetypename" FROM dbo."invoicetype" x WHERE x."invoicetypeid" = t."invoicetypeid"),
           t."statementdate",
           t."statementversionno",
           t."todate",
           t."trafficlightid"
    FROM dbo."clientinvoice" t
    WHERE ($3 IS NULL OR t."clientid" = $3)
    ORDER BY t."clientinvoiceid"
$$;

-- Silos/ClientInvoice_Web
CREATE TYPE dbo."usp_getclientinvoice_web_row" AS ("approvalmethodname" text, "approvalnotes" text, "clientid" integer, "clientinvoicegroupname" text, "clientinvoicegrouptypename" text, "clientinvoiceid" integer, "clientinvoicequerycount" integer, "clientname" text, "clientporef" text, "clientvisibleclientinvoicefilecount" integer, "fromdate" date, "fulladdress" text, "invoicedate" date, "invoiceduedate" date, "invoicefrequencyname" text, "invoiceref" text, "invoicesenttext" text, "invoicestatusname" text, "invoicetypename" text, "isaccruetoactivitydates" boolean, "iscomplete" boolean, "isinvoiceconfirmed" boolean, "isstatementconfirmedpendingfile" boolean, "isstatementopenquery" boolean, "isstatementpending" boolean, "isstatementpendingmissingprices" boolean, "sageinvoiceno" text, "salesorderno" integer, "statementapprovedcontactname" text, "statementapprovedtext" text, "statementconfirmedtext" text, "statementdate" date, "statementversionno" integer, "todate" date, "totalpriceexcvat" numeric, "totalpriceincvat" numeric, "totalpricevat" numeric, "trafficlightid" integer, "vatrate" numeric);
CREATE FUNCTION dbo."usp_getclientinvoice_web"("clientinvoiceid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getclientinvoice_web_row" LANGUAGE sql STABLE AS $$
    SELECT (SELECT x."approvalmethodname" FROM dbo."approvalmethod" x WHERE x."approvalmethodid" = t."approvalmethodid"),
           t."approvalnotes",
           t."clientid",
           (SELECT x."clientinvoicegroupname" FROM dbo."clientinvoicegroup" x WHERE x."clientinvoicegroupid" = t."clientinvoicegroupid"),
           (SELECT x."clientinvoicegrouptypename" FROM dbo."clientinvoicegrouptype" x WHERE x."clientinvoicegrouptypeid" = t."clientinvoicegrouptypeid"),
           t."clientinvoiceid",
           (SELECT count(*)::int FROM dbo."clientinvoicequery" x WHERE x."clientinvoiceid" = t."clientinvoiceid"),
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."clientid"),
           t."clientporef",
           t."clientvisibleclientinvoicefilecount",
           t."fromdate",
           t."fulladdress",
           t."invoicedate",
           t."invoiceduedate",
           t."invoicefrequencyname",
           t."invoiceref",
           t."invoicesenttext",
           t."invoicestatusname",
           (SELECT x."invoicetypename" FROM dbo."invoicetype" x WHERE x."invoicetypeid" = t."invoicetypeid"),
           t."isaccruetoactivitydates",
           t."iscomplete",
           t."isinvoiceconfirmed",
           t."isstatementconfirmedpendingfile",
           t."isstatementopenquery",
           t."isstatementpending",
           t."isstatementpendingmissingprices",
           t."sageinvoiceno",
           t."salesorderno",
           t."statementapprovedcontactname",
           t."statementapprovedtext",
           t."statementconfirmedtext",
           t."statementdate",
           t."statementversionno",
           t."todate",
           t."totalpriceexcvat",
           t."totalpriceincvat",
           t."totalpricevat",
           t."trafficlightid",
           t."vatrate"
    FROM dbo."clientinvoice" t
    WHERE ($1 IS NULL OR t."clientinvoiceid" = $1)
    ORDER BY t."clientinvoiceid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- ClientInvoiceCreditLine
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- ClientInvoiceDebitLine
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- ClientInvoiceEmail
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- ClientInvoiceFile
-- ----------------------------------------------------------------------------------------------------

-- Silos/ClientInvoiceFile
CREATE FUNCTION dbo."usp_deleteclientinvoicefile"("clientinvoicefileid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    DELETE FROM dbo."clientinvoicefile" t WHERE t."clientinvoicefileid" = $1;
END $$;

-- Silos/ClientInvoiceFile_List
CREATE TYPE dbo."usp_getclientinvoicefile_list_row" AS ("clientid" integer, "clientinvoicefileid" integer, "clientinvoiceid" integer, "filerefid" integer, "filerefname" text, "lastupdatedtext" text);
CREATE FUNCTION dbo."usp_getclientinvoicefile_list"("clientinvoiceid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getclientinvoicefile_list_row" LANGUAGE sql STABLE AS $$
    SELECT t."clientid",
           t."clientinvoicefileid",
           t."clientinvoiceid",
           t."filerefid",
           t."filerefname",
           t."lastupdatedtext"
    FROM dbo."clientinvoicefile" t
    WHERE ($1 IS NULL OR t."clientinvoiceid" = $1)
    ORDER BY t."clientinvoicefileid"
$$;

-- Silos/ClientInvoiceFile_WebList
CREATE TYPE dbo."usp_getclientinvoicefile_weblist_row" AS ("clientid" integer, "clientinvoicefileid" integer, "clientinvoiceid" integer, "filerefid" integer, "lastupdatedtext" text, "filesubtypename" text, "filereffullname" text);
CREATE FUNCTION dbo."usp_getclientinvoicefile_weblist"("clientinvoiceid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getclientinvoicefile_weblist_row" LANGUAGE sql STABLE AS $$
    SELECT t."clientid",
           t."clientinvoicefileid",
           t."clientinvoiceid",
           t."filerefid",
           t."lastupdatedtext",
           t."filesubtypename",
           t."filereffullname"
    FROM dbo."clientinvoicefile" t
    WHERE ($1 IS NULL OR t."clientinvoiceid" = $1)
    ORDER BY t."clientinvoicefileid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- ClientInvoiceGroup
-- ----------------------------------------------------------------------------------------------------

-- Silos/ClientInvoiceGroup
CREATE TYPE dbo."usp_getclientinvoicegroup_row" AS ("clientid" integer, "clientinvoicegroupid" integer, "clientinvoicegroupname" text, "description" text, "isactive" boolean, "lastupdatedtext" text, "salesordercount" integer, "clientname" text);
CREATE FUNCTION dbo."usp_getclientinvoicegroup"("clientid" integer DEFAULT NULL, "isactive" boolean DEFAULT NULL)
RETURNS SETOF dbo."usp_getclientinvoicegroup_row" LANGUAGE sql STABLE AS $$
    SELECT t."clientid",
           t."clientinvoicegroupid",
           t."clientinvoicegroupname",
           t."description",
           t."isactive",
           t."lastupdatedtext",
           (SELECT count(*)::int FROM dbo."salesorder" x WHERE x."clientinvoicegroupid" = t."clientinvoicegroupid"),
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."clientid")
    FROM dbo."clientinvoicegroup" t
    WHERE ($1 IS NULL OR t."clientid" = $1)
      AND (NOT coalesce($2, false) OR t."isactive")
    ORDER BY t."clientinvoicegroupid"
$$;

-- Silos/ClientInvoiceGroup
CREATE FUNCTION dbo."usp_deleteclientinvoicegroup"("clientinvoicegroupid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    DELETE FROM dbo."clientinvoicegroup" t WHERE t."clientinvoicegroupid" = $1;
END $$;

-- ----------------------------------------------------------------------------------------------------
-- ClientInvoiceGroupType
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- ClientInvoiceJournal
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- ClientInvoiceLine
-- ----------------------------------------------------------------------------------------------------

-- Silos/ClientInvoiceLine_CalcAssetStorageWeekRefresh
CREATE FUNCTION dbo."usp_processclientinvoiceline_calcassetstorageweekrefresh"()
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    INSERT INTO dbo.ProcessLog (ProcName, KeyID, ParameterText) VALUES ('usp_ProcessClientInvoiceLine_CalcAssetStorageWeekRefresh', NULL, NULL);
END $$;

-- Silos/ClientInvoiceLine_ClientInvoiceSummary
CREATE TYPE dbo."usp_getclientinvoiceline_clientinvoicesummary_row" AS ("assettypeid" integer, "assettypename" text, "clientid" integer, "invoicelinetypeid" integer, "invoicelinetypename" text, "itemqty" integer, "trafficlightid" integer, "clientinvoiceid" integer, "totalpriceexcvat" numeric, "totalpriceincvat" numeric, "totalpricevat" numeric, "hazardousbatteryconsignmentclientid" integer, "hazardousbatteryconsignmentclientname" text);
CREATE FUNCTION dbo."usp_getclientinvoiceline_clientinvoicesummary"("clientinvoiceid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getclientinvoiceline_clientinvoicesummary_row" LANGUAGE sql STABLE AS $$
    SELECT t."assettypeid",
           (SELECT x."assettypename" FROM dbo."assettype" x WHERE x."assettypeid" = t."assettypeid"),
           t."clientid",
           t."invoicelinetypeid",
           (SELECT x."invoicelinetypename" FROM dbo."invoicelinetype" x WHERE x."invoicelinetypeid" = t."invoicelinetypeid"),
           t."itemqty",
           t."trafficlightid",
           t."clientinvoiceid",
           t."totalpriceexcvat",
           t."totalpriceincvat",
           t."totalpricevat",
           t."hazardousbatteryconsignmentclientid",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."hazardousbatteryconsignmentclientid")
    FROM dbo."clientinvoiceline" t
    WHERE ($1 IS NULL OR t."clientinvoiceid" = $1)
    ORDER BY t."clientinvoicelineid"
$$;

-- Silos/ClientInvoiceLine_KGDestroyed
CREATE TYPE dbo."usp_getclientinvoiceline_kgdestroyed_row" AS ("certificatenotext" text, "clientinvoiceid" integer, "invoicelinetypename" text, "itemqty" integer, "linepriceexcvat" numeric, "processeddate" date, "clientprice" numeric);
CREATE FUNCTION dbo."usp_getclientinvoiceline_kgdestroyed"("clientinvoiceid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getclientinvoiceline_kgdestroyed_row" LANGUAGE sql STABLE AS $$
    SELECT t."certificatenotext",
           t."clientinvoiceid",
           (SELECT x."invoicelinetypename" FROM dbo."invoicelinetype" x WHERE x."invoicelinetypeid" = t."invoicelinetypeid"),
           t."itemqty",
           t."linepriceexcvat",
           t."processeddate",
           t."clientprice"
    FROM dbo."clientinvoiceline" t
    WHERE ($1 IS NULL OR t."clientinvoiceid" = $1)
    ORDER BY t."clientinvoicelineid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- ClientInvoiceLineType
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- ClientInvoiceNominalBreakdown
-- ----------------------------------------------------------------------------------------------------

-- Silos/ClientInvoiceNominalBreakdown
CREATE TYPE dbo."usp_getclientinvoicenominalbreakdown_row" AS ("clientinvoiceid" integer, "totalexcvat" numeric, "clientinvoicenominalbreakdownid" integer, "nominalfullname" text);
CREATE FUNCTION dbo."usp_getclientinvoicenominalbreakdown"("clientinvoiceid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getclientinvoicenominalbreakdown_row" LANGUAGE sql STABLE AS $$
    SELECT t."clientinvoiceid",
           t."totalexcvat",
           t."clientinvoicenominalbreakdownid",
           t."nominalfullname"
    FROM dbo."clientinvoicenominalbreakdown" t
    WHERE ($1 IS NULL OR t."clientinvoiceid" = $1)
    ORDER BY t."clientinvoicenominalbreakdownid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- ClientInvoiceQuery
-- ----------------------------------------------------------------------------------------------------

-- Silos/ClientInvoiceQuery
CREATE FUNCTION dbo."usp_deleteclientinvoicequery"("clientinvoicequeryid" integer DEFAULT NULL, "clientid" integer DEFAULT NULL, "webuid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    DELETE FROM dbo."clientinvoicequery" t WHERE t."clientinvoicequeryid" = $1;
END $$;

-- ----------------------------------------------------------------------------------------------------
-- ClientInvoiceQueryFile
-- ----------------------------------------------------------------------------------------------------

-- Silos/ClientInvoiceQueryFile
CREATE FUNCTION dbo."usp_deleteclientinvoicequeryfile"("clientinvoicequeryfileid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    DELETE FROM dbo."clientinvoicequeryfile" t WHERE t."clientinvoicequeryfileid" = $1;
END $$;

-- ----------------------------------------------------------------------------------------------------
-- ClientInvoiceStatus
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- ClientInvoiceSummaryLine
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- ClientPrice
-- ----------------------------------------------------------------------------------------------------

-- Silos/ClientPrice
CREATE TYPE dbo."usp_getclientprice_row" AS ("assetmodelid" integer, "assettypeid" integer, "clientid" integer, "clientpriceid" integer, "hazardgroupid" integer, "invoicelinetypeid" integer, "smartmetergroupid" integer, "clientpriceref" text, "hassmartmetergroup" boolean, "iscostplus" boolean, "isnotcostplus" boolean);
CREATE FUNCTION dbo."usp_getclientprice"("clientpriceid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getclientprice_row" LANGUAGE sql STABLE AS $$
    SELECT t."assetmodelid",
           t."assettypeid",
           t."clientid",
           t."clientpriceid",
           t."hazardgroupid",
           t."invoicelinetypeid",
           t."smartmetergroupid",
           t."clientpriceref",
           t."hassmartmetergroup",
           t."iscostplus",
           t."isnotcostplus"
    FROM dbo."clientprice" t
    WHERE ($1 IS NULL OR t."clientpriceid" = $1)
    ORDER BY t."clientpriceid"
$$;

-- Silos/ClientPrice
CREATE FUNCTION dbo."usp_deleteclientprice"("clientpriceid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    DELETE FROM dbo."clientprice" t WHERE t."clientpriceid" = $1;
END $$;

-- Silos/ClientPrice_SimpleList
CREATE TYPE dbo."usp_getclientprice_simplelist_row" AS ("assetmodelid" integer, "assettypeid" integer, "clientid" integer, "clientpriceid" integer, "clientpriceref" text, "hazardgroupid" integer, "invoicelinetypeid" integer, "smartmetergroupid" integer);
CREATE FUNCTION dbo."usp_getclientprice_simplelist"("assetmodelid" integer DEFAULT NULL, "assettypeid" integer DEFAULT NULL, "clientid" integer DEFAULT NULL, "hazardgroupid" integer DEFAULT NULL, "invoicelinetypeid" integer DEFAULT NULL, "smartmetergroupid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getclientprice_simplelist_row" LANGUAGE sql STABLE AS $$
    SELECT t."assetmodelid",
           t."assettypeid",
           t."clientid",
           t."clientpriceid",
           t."clientpriceref",
           t."hazardgroupid",
           t."invoicelinetypeid",
           t."smartmetergroupid"
    FROM dbo."clientprice" t
    WHERE ($1 IS NULL OR t."assetmodelid" = $1)
      AND ($2 IS NULL OR t."assettypeid" = $2)
      AND ($3 IS NULL OR t."clientid" = $3)
      AND ($4 IS NULL OR t."hazardgroupid" = $4)
      AND ($5 IS NULL OR t."invoicelinetypeid" = $5)
      AND ($6 IS NULL OR t."smartmetergroupid" = $6)
    ORDER BY t."clientpriceid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- ClientPriceItem
-- ----------------------------------------------------------------------------------------------------

-- Silos/ClientPriceItem
CREATE FUNCTION dbo."usp_deleteclientpriceitem"("clientpriceitemid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    DELETE FROM dbo."clientpriceitem" t WHERE t."clientpriceitemid" = $1;
END $$;

-- ----------------------------------------------------------------------------------------------------
-- ClientPriceReview
-- ----------------------------------------------------------------------------------------------------

-- Silos/ClientPriceReview
CREATE TYPE dbo."usp_getclientpricereview_row" AS ("clientid" integer, "clientpricereviewid" integer, "nextpricereviewduedate" date, "notes" text, "pricereviewcompletedbyuid" integer, "pricereviewdate" date);
CREATE FUNCTION dbo."usp_getclientpricereview"("clientpricereviewid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getclientpricereview_row" LANGUAGE sql STABLE AS $$
    SELECT t."clientid",
           t."clientpricereviewid",
           t."nextpricereviewduedate",
           t."notes",
           t."pricereviewcompletedbyuid",
           t."pricereviewdate"
    FROM dbo."clientpricereview" t
    WHERE ($1 IS NULL OR t."clientpricereviewid" = $1)
    ORDER BY t."clientpricereviewid"
$$;

-- Silos/ClientPriceReview
CREATE FUNCTION dbo."usp_saveclientpricereview"("clientid" integer DEFAULT NULL, INOUT "clientpricereviewid" integer DEFAULT NULL, "nextpricereviewduedate" date DEFAULT NULL, "notes" text DEFAULT NULL, "pricereviewcompletedbyuid" integer DEFAULT NULL, "pricereviewdate" date DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $2 IS NULL OR $2 = 0 THEN
        INSERT INTO dbo."clientpricereview" AS t ("clientid", "nextpricereviewduedate", "notes", "pricereviewcompletedbyuid", "pricereviewdate") VALUES ($1, $3, $4, $5, $6) RETURNING t."clientpricereviewid" INTO "usp_saveclientpricereview"."clientpricereviewid";
    ELSE
        UPDATE dbo."clientpricereview" AS t SET "clientid" = $1, "nextpricereviewduedate" = $3, "notes" = $4, "pricereviewcompletedbyuid" = $5, "pricereviewdate" = $6 WHERE t."clientpricereviewid" = $2;
    END IF;
END $$;

-- Silos/ClientPriceReview
CREATE FUNCTION dbo."usp_deleteclientpricereview"("clientpricereviewid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    DELETE FROM dbo."clientpricereview" t WHERE t."clientpricereviewid" = $1;
END $$;

-- ----------------------------------------------------------------------------------------------------
-- ClientPriceReviewStatus
-- ----------------------------------------------------------------------------------------------------

-- Silos/ClientPriceReviewStatus
CREATE TYPE dbo."usp_getclientpricereviewstatus_row" AS ("clientpricereviewstatusid" integer, "clientpricereviewstatusname" text);
CREATE FUNCTION dbo."usp_getclientpricereviewstatus"()
RETURNS SETOF dbo."usp_getclientpricereviewstatus_row" LANGUAGE sql STABLE AS $$
    SELECT t."clientpricereviewstatusid",
           t."clientpricereviewstatusname"
    FROM dbo."clientpricereviewstatus" t
    ORDER BY t."clientpricereviewstatusid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- ClientSIMIMEI
-- ----------------------------------------------------------------------------------------------------

-- Silos/ClientSIMIMEI
CREATE FUNCTION dbo."usp_deleteclientsimimei"("clientsimimeiid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    DELETE FROM dbo."clientsimimei" t WHERE t."clientsimimeiid" = $1;
END $$;

-- ----------------------------------------------------------------------------------------------------
-- ClientSIMIMEIImport
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- ClientType
-- ----------------------------------------------------------------------------------------------------

-- Silos/ClientType
CREATE TYPE dbo."usp_getclienttype_row" AS ("clienttypeid" integer, "clienttypename" text);
CREATE FUNCTION dbo."usp_getclienttype"()
RETURNS SETOF dbo."usp_getclienttype_row" LANGUAGE sql STABLE AS $$
    SELECT t."clienttypeid",
           t."clienttypename"
    FROM dbo."clienttype" t
    ORDER BY t."clienttypeid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- ClientTypeItem
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- Config
-- ----------------------------------------------------------------------------------------------------

-- Silos/Config_AzureLevelElevatedDateTime
CREATE FUNCTION dbo."usp_system_processconfig_azurelevelelevateddatetime"()
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    INSERT INTO dbo.ProcessLog (ProcName, KeyID, ParameterText) VALUES ('usp_System_ProcessConfig_AzureLevelElevatedDateTime', NULL, NULL);
END $$;

-- Silos/Config_Deployment
CREATE TYPE dbo."usp_system_getconfig_deployment_row" AS ("databaseid" integer, "deploymentdatetime" timestamp, "isdeploymentinprogress" boolean, "iswebcacheexpiry" boolean, "iswebsiteoffline" boolean);
CREATE FUNCTION dbo."usp_system_getconfig_deployment"()
RETURNS SETOF dbo."usp_system_getconfig_deployment_row" LANGUAGE sql STABLE AS $$
    SELECT t."databaseid",
           t."deploymentdatetime",
           t."isdeploymentinprogress",
           t."iswebcacheexpiry",
           t."iswebsiteoffline"
    FROM dbo."config" t
    ORDER BY t."configid"
$$;

-- Silos/Config_IsSecurityRefresh
CREATE FUNCTION dbo."usp_processconfig_issecurityrefresh"()
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    INSERT INTO dbo.ProcessLog (ProcName, KeyID, ParameterText) VALUES ('usp_ProcessConfig_IsSecurityRefresh', NULL, NULL);
END $$;

-- Silos/Config_MainStatus
CREATE TYPE dbo."usp_system_getconfig_mainstatus_row" AS ("buildversion" integer, "dbuserid" integer, "deploymentdatetime" timestamp, "forcedlogoutdatetime" timestamp, "iscompositeactive" boolean, "isdeploymentinprogress" boolean, "logoutnotes" text, "majorversion" integer, "minorversion" integer);
CREATE FUNCTION dbo."usp_system_getconfig_mainstatus"("dbuserid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_system_getconfig_mainstatus_row" LANGUAGE sql STABLE AS $$
    SELECT t."buildversion",
           t."dbuserid",
           t."deploymentdatetime",
           t."forcedlogoutdatetime",
           t."iscompositeactive",
           t."isdeploymentinprogress",
           t."logoutnotes",
           t."majorversion",
           t."minorversion"
    FROM dbo."config" t
    ORDER BY t."configid"
$$;

-- Silos/Config_ReSetIsDeploymentInProgress
CREATE FUNCTION dbo."usp_system_processconfig_resetisdeploymentinprogress"()
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    INSERT INTO dbo.ProcessLog (ProcName, KeyID, ParameterText) VALUES ('usp_System_ProcessConfig_ReSetIsDeploymentInProgress', NULL, NULL);
END $$;

-- Silos/Config_ReportText
CREATE FUNCTION dbo."usp_saveconfig_reporttext"(INOUT "configid" integer DEFAULT NULL, "disposal_summaryemailtext" text DEFAULT NULL, "disposal_summaryintrotext" text DEFAULT NULL, "foreignasset_consignmentclientemailtext" text DEFAULT NULL, "foreignasset_originatorclientemailtext" text DEFAULT NULL, "repatriation_consignmentclientemailtext" text DEFAULT NULL, "repatriation_consignmentclientintrotext" text DEFAULT NULL, "triage_consignmentclientemailtext" text DEFAULT NULL, "triage_consignmentclientintrotext" text DEFAULT NULL, "triage_originatorclientemailtext" text DEFAULT NULL, "triage_originatorclientintrotext" text DEFAULT NULL, "reportaddresstext" text DEFAULT NULL, "reportcontacttext" text DEFAULT NULL, "reportnonconformancetext" text DEFAULT NULL, "repatriation_ownernotificationemailtext" text DEFAULT NULL, "repatriation_unknownownernotificationemailtext" text DEFAULT NULL, "clientreportccemailaddress" text DEFAULT NULL, "destructioncertificateaddresstext" text DEFAULT NULL, "destructioncertificatedocumentcontroltext" text DEFAULT NULL, "foreignassetccemailaddress" text DEFAULT NULL, "repatassetccemailaddress" text DEFAULT NULL, "invoicefootertext" text DEFAULT NULL, "statementfootertext" text DEFAULT NULL, "instockassetreporterroremailaddress" text DEFAULT NULL, "reporterroremailtext" text DEFAULT NULL, "clientinvoiceccemailaddress" text DEFAULT NULL, "clientinvoiceapprovalexceededemailtext" text DEFAULT NULL, "clientinvoiceapprovalwarningemailtext" text DEFAULT NULL, "clientinvoiceemailtext" text DEFAULT NULL, "clientinvoicedefaultcreditdays" integer DEFAULT NULL, "clientstatementemailtext" text DEFAULT NULL, "asseteventreporterroremailaddress" text DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $1 IS NULL OR $1 = 0 THEN
        "usp_saveconfig_reporttext"."configid" := (SELECT min(c."configid") FROM dbo."config" c);
    END IF;
    IF $1 IS NULL OR $1 = 0 THEN
        INSERT INTO dbo."config" AS t ("disposal_summaryemailtext", "disposal_summaryintrotext", "foreignasset_consignmentclientemailtext", "foreignasset_originatorclientemailtext", "repatriation_consignmentclientemailtext", "repatriation_consignmentclientintrotext", "triage_consignmentclientemailtext", "triage_consignmentclientintrotext", "triage_originatorclientemailtext", "triage_originatorclientintrotext", "reportaddresstext", "reportcontacttext", "reportnonconformancetext", "repatriation_ownernotificationemailtext", "repatriation_unknownownernotificationemailtext", "clientreportccemailaddress", "destructioncertificateaddresstext", "destructioncertificatedocumentcontroltext", "foreignassetccemailaddress", "repatassetccemailaddress", "invoicefootertext", "statementfootertext", "instockassetreporterroremailaddress", "reporterroremailtext", "clientinvoiceccemailaddress", "clientinvoiceapprovalexceededemailtext", "clientinvoiceapprovalwarningemailtext", "clientinvoiceemailtext", "clientinvoicedefaultcreditdays", "clientstatementemailtext", "asseteventreporterroremailaddress") VALUES ($2, $3, $4, $5, $6, $7, $8, $9, $10, $11, $12, $13, $14, $15, $16, $17, $18, $19, $20, $21, $22, $23, $24, $25, $26, $27, $28, $29, $30, $31, $32) RETURNING t."configid" INTO "usp_saveconfig_reporttext"."configid";
    ELSE
        UPDATE dbo."config" AS t SET "disposal_summaryemailtext" = $2, "disposal_summaryintrotext" = $3, "foreignasset_consignmentclientemailtext" = $4, "foreignasset_originatorclientemailtext" = $5, "repatriation_consignmentclientemailtext" = $6, "repatriation_consignmentclientintrotext" = $7, "triage_consignmentclientemailtext" = $8, "triage_consignmentclientintrotext" = $9, "triage_originatorclientemailtext" = $10, "triage_originatorclientintrotext" = $11, "reportaddresstext" = $12, "reportcontacttext" = $13, "reportnonconformancetext" = $14, "repatriation_ownernotificationemailtext" = $15, "repatriation_unknownownernotificationemailtext" = $16, "clientreportccemailaddress" = $17, "destructioncertificateaddresstext" = $18, "destructioncertificatedocumentcontroltext" = $19, "foreignassetccemailaddress" = $20, "repatassetccemailaddress" = $21, "invoicefootertext" = $22, "statementfootertext" = $23, "instockassetreporterroremailaddress" = $24, "reporterroremailtext" = $25, "clientinvoiceccemailaddress" = $26, "clientinvoiceapprovalexceededemailtext" = $27, "clientinvoiceapprovalwarningemailtext" = $28, "clientinvoiceemailtext" = $29, "clientinvoicedefaultcreditdays" = $30, "clientstatementemailtext" = $31, "asseteventreporterroremailaddress" = $32 WHERE t."configid" = $1;
    END IF;
END $$;

-- Silos/Config_SMSAlertRecipientList
CREATE TYPE dbo."usp_system_getconfig_smsalertrecipientlist_row" AS ("displayname" text, "emailaddress" text);
CREATE FUNCTION dbo."usp_system_getconfig_smsalertrecipientlist"()
RETURNS SETOF dbo."usp_system_getconfig_smsalertrecipientlist_row" LANGUAGE sql STABLE AS $$
    SELECT t."displayname",
           t."emailaddress"
    FROM dbo."config" t
    ORDER BY t."configid"
$$;

-- Silos/Config_SetIsDeploymentInProgress
CREATE FUNCTION dbo."usp_system_processconfig_setisdeploymentinprogress"()
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    INSERT INTO dbo.ProcessLog (ProcName, KeyID, ParameterText) VALUES ('usp_System_ProcessConfig_SetIsDeploymentInProgress', NULL, NULL);
END $$;

-- Silos/Config_UpdateScript
CREATE TYPE dbo."usp_system_getconfig_updatescript_row" AS ("updatescript" text);
CREATE FUNCTION dbo."usp_system_getconfig_updatescript"()
RETURNS SETOF dbo."usp_system_getconfig_updatescript_row" LANGUAGE sql STABLE AS $$
    SELECT t."updatescript"
    FROM dbo."config" t
    ORDER BY t."configid"
$$;

-- Silos/Config_WebStatus
CREATE TYPE dbo."usp_system_getconfig_webstatus_row" AS ("databaseid" integer, "dbuserid" integer, "deploymentdatetime" timestamp, "forcedlogoutdatetime" timestamp, "isdeploymentinprogress" boolean, "iswebcacheexpiry" boolean, "iswebsiteoffline" boolean, "logoutnotes" text, "webuid" integer, "iscompositeactive" boolean);
CREATE FUNCTION dbo."usp_system_getconfig_webstatus"("webuid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_system_getconfig_webstatus_row" LANGUAGE sql STABLE AS $$
    SELECT t."databaseid",
           t."dbuserid",
           t."deploymentdatetime",
           t."forcedlogoutdatetime",
           t."isdeploymentinprogress",
           t."iswebcacheexpiry",
           t."iswebsiteoffline",
           t."logoutnotes",
           t."webuid",
           t."iscompositeactive"
    FROM dbo."config" t
    ORDER BY t."configid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- ConsignmentClient
-- ----------------------------------------------------------------------------------------------------

-- Silos/ConsignmentClient_RepatAssetDecisionInProgress

-- ----------------------------------------------------------------------------------------------------
-- Contact
-- ----------------------------------------------------------------------------------------------------

-- Silos/Contact

-- Silos/Contact
CREATE FUNCTION dbo."usp_savecontact"("addressid" integer DEFAULT NULL, "clientid" integer DEFAULT NULL, INOUT "contactid" integer DEFAULT NULL, "department" text DEFAULT NULL, "emailaddress" text DEFAULT NULL, "faxno" text DEFAULT NULL, "firstname" text DEFAULT NULL, "isactive" boolean DEFAULT NULL, "iskeycontact" boolean DEFAULT NULL, "lastname" text DEFAULT NULL, "mobilephone" text DEFAULT NULL, "notes" text DEFAULT NULL, "officephone" text DEFAULT NULL, "position" text DEFAULT NULL, "titleid" integer DEFAULT NULL, "isweee" boolean DEFAULT NULL, "isrepatassetallownerrecipient" boolean DEFAULT NULL, "isconsignmentsummaryrecipient" boolean DEFAULT NULL, "isforeignassetrecipient" boolean DEFAULT NULL, "isrepatassetsuggestedownerrecipient" boolean DEFAULT NULL, "isinvoicerecipient" boolean DEFAULT NULL, "isstatementapprovalrecipient" boolean DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $3 IS NULL OR $3 = 0 THEN
        INSERT INTO dbo."contact" AS t ("addressid", "clientid", "department", "emailaddress", "faxno", "firstname", "isactive", "iskeycontact", "lastname", "mobilephone", "notes", "officephone", "position", "titleid", "isweee", "isrepatassetallownerrecipient", "isconsignmentsummaryrecipient", "isforeignassetrecipient", "isrepatassetsuggestedownerrecipient", "isinvoicerecipient", "isstatementapprovalrecipient") VALUES ($1, $2, $4, $5, $6, $7, coalesce($8, false), coalesce($9, false), $10, $11, $12, $13, $14, $15, coalesce($16, false), coalesce($17, false), coalesce($18, false), coalesce($19, false), coalesce($20, false), coalesce($21, false), coalesce($22, false)) RETURNING t."contactid" INTO "usp_savecontact"."contactid";
    ELSE
        UPDATE dbo."contact" AS t SET "addressid" = $1, "clientid" = $2, "department" = $4, "emailaddress" = $5, "faxno" = $6, "firstname" = $7, "isactive" = coalesce($8, false), "iskeycontact" = coalesce($9, false), "lastname" = $10, "mobilephone" = $11, "notes" = $12, "officephone" = $13, "position" = $14, "titleid" = $15, "isweee" = coalesce($16, false), "isrepatassetallownerrecipient" = coalesce($17, false), "isconsignmentsummaryrecipient" = coalesce($18, false), "isforeignassetrecipient" = coalesce($19, false), "isrepatassetsuggestedownerrecipient" = coalesce($20, false), "isinvoicerecipient" = coalesce($21, false), "isstatementapprovalrecipient" = coalesce($22, false) WHERE t."contactid" = $3;
    END IF;
END $$;

-- Silos/Contact
CREATE FUNCTION dbo."usp_deletecontact"("contactid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    DELETE FROM dbo."contact" t WHERE t."contactid" = $1;
END $$;


-- Silos/Contact_RepatAssetAllOwnerRecipientList

-- ----------------------------------------------------------------------------------------------------
-- ConveyorAsset
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- ConveyorLane
-- ----------------------------------------------------------------------------------------------------

-- Silos/ConveyorLane
CREATE FUNCTION dbo."usp_saveconveyorlane"(INOUT "conveyorlaneid" integer DEFAULT NULL, "iserror" boolean DEFAULT NULL, "isotheroutput" boolean DEFAULT NULL, "isotherowner" boolean DEFAULT NULL, "isworkreqatcheckin" boolean DEFAULT NULL, "isunknownowner" boolean DEFAULT NULL, "isdisposal" boolean DEFAULT NULL, "isforeignassetorunknown" boolean DEFAULT NULL, "isquarantineorstorage" boolean DEFAULT NULL, "istriagerefubishment" boolean DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $1 IS NULL OR $1 = 0 THEN
        INSERT INTO dbo."conveyorlane" AS t ("iserror", "isotheroutput", "isotherowner", "isworkreqatcheckin", "isunknownowner", "isdisposal", "isforeignassetorunknown", "isquarantineorstorage", "istriagerefubishment") VALUES (coalesce($2, false), coalesce($3, false), coalesce($4, false), coalesce($5, false), coalesce($6, false), coalesce($7, false), coalesce($8, false), coalesce($9, false), coalesce($10, false)) RETURNING t."conveyorlaneid" INTO "usp_saveconveyorlane"."conveyorlaneid";
    ELSE
        UPDATE dbo."conveyorlane" AS t SET "iserror" = coalesce($2, false), "isotheroutput" = coalesce($3, false), "isotherowner" = coalesce($4, false), "isworkreqatcheckin" = coalesce($5, false), "isunknownowner" = coalesce($6, false), "isdisposal" = coalesce($7, false), "isforeignassetorunknown" = coalesce($8, false), "isquarantineorstorage" = coalesce($9, false), "istriagerefubishment" = coalesce($10, false) WHERE t."conveyorlaneid" = $1;
    END IF;
END $$;

-- Silos/ConveyorLane_List
CREATE TYPE dbo."usp_getconveyorlane_list_row" AS ("conveyorlaneid" integer, "iserror" boolean, "isotheroutput" boolean, "isotherowner" boolean, "isworkreqatcheckin" boolean, "laneno" text, "isunknownowner" boolean, "isdisposal" boolean, "isforeignassetorunknown" boolean, "isquarantineorstorage" boolean, "istriagerefubishment" boolean);
CREATE FUNCTION dbo."usp_getconveyorlane_list"("iserror" boolean DEFAULT NULL)
RETURNS SETOF dbo."usp_getconveyorlane_list_row" LANGUAGE sql STABLE AS $$
    SELECT t."conveyorlaneid",
           t."iserror",
           t."isotheroutput",
           t."isotherowner",
           t."isworkreqatcheckin",
           t."laneno",
           t."isunknownowner",
           t."isdisposal",
           t."isforeignassetorunknown",
           t."isquarantineorstorage",
           t."istriagerefubishment"
    FROM dbo."conveyorlane" t
    WHERE (NOT coalesce($1, false) OR t."iserror")
    ORDER BY t."conveyorlaneid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- ConveyorLaneOwnerClient
-- ----------------------------------------------------------------------------------------------------

-- Silos/ConveyorLaneOwnerClient
CREATE TYPE dbo."usp_getconveyorlaneownerclient_row" AS ("addedtext" text, "conveyorlaneid" integer, "conveyorlaneownerclientid" integer, "ownerclientid" integer);
CREATE FUNCTION dbo."usp_getconveyorlaneownerclient"()
RETURNS SETOF dbo."usp_getconveyorlaneownerclient_row" LANGUAGE sql STABLE AS $$
    SELECT t."addedtext",
           t."conveyorlaneid",
           t."conveyorlaneownerclientid",
           t."ownerclientid"
    FROM dbo."conveyorlaneownerclient" t
    ORDER BY t."conveyorlaneownerclientid"
$$;

-- Silos/ConveyorLaneOwnerClient
CREATE FUNCTION dbo."usp_deleteconveyorlaneownerclient"("conveyorlaneownerclientid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    DELETE FROM dbo."conveyorlaneownerclient" t WHERE t."conveyorlaneownerclientid" = $1;
END $$;

-- ----------------------------------------------------------------------------------------------------
-- ConveyorMode
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- ConveyorOutput
-- ----------------------------------------------------------------------------------------------------

-- Silos/ConveyorOutput

-- Silos/ConveyorOutput

-- Silos/ConveyorOutput_Refresh

-- Silos/ConveyorOutput_StockCageStockLocationName

-- ----------------------------------------------------------------------------------------------------
-- ConveyorStatus
-- ----------------------------------------------------------------------------------------------------

-- Silos/ConveyorStatus
CREATE TYPE dbo."usp_getconveyorstatus_row" AS ("conveyorstatusid" integer, "conveyorstatusname" text);
CREATE FUNCTION dbo."usp_getconveyorstatus"()
RETURNS SETOF dbo."usp_getconveyorstatus_row" LANGUAGE sql STABLE AS $$
    SELECT t."conveyorstatusid",
           t."conveyorstatusname"
    FROM dbo."conveyorstatus" t
    ORDER BY t."conveyorstatusid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- DBSchedule
-- ----------------------------------------------------------------------------------------------------

-- Silos/DBSchedule
CREATE TYPE dbo."usp_system_getdbschedule_row" AS ("iscancelonerror" boolean, "masterscheduleid" integer, "scheduleid" integer, "schedulename" text, "schedulerid" integer);
CREATE FUNCTION dbo."usp_system_getdbschedule"("scheduleid" integer DEFAULT NULL, "schedulerid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_system_getdbschedule_row" LANGUAGE sql STABLE AS $$
    SELECT t."iscancelonerror",
           t."masterscheduleid",
           t."scheduleid",
           t."schedulename",
           t."schedulerid"
    FROM dbo."dbschedule" t
    WHERE ($1 IS NULL OR t."scheduleid" = $1)
    ORDER BY t."dbscheduleid"
$$;

-- Silos/DBSchedule_Cancel
CREATE FUNCTION dbo."usp_system_processdbschedule_cancel"("scheduledatetime" timestamp DEFAULT NULL, "scheduleid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    INSERT INTO dbo.ProcessLog (ProcName, KeyID, ParameterText) VALUES ('usp_System_ProcessDBSchedule_Cancel', NULL, '@ScheduleDateTime=' || coalesce($1::text, 'NULL') || ', ' || '@ScheduleID=' || coalesce($2::text, 'NULL'));
END $$;

-- ----------------------------------------------------------------------------------------------------
-- DBScheduleJob
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- DBScheduleJobTable
-- ----------------------------------------------------------------------------------------------------

-- Silos/DBScheduleJobTable
CREATE FUNCTION dbo."usp_system_getdbschedulejobtable"()
RETURNS SETOF dbo."dbschedulejobtable" LANGUAGE sql STABLE AS $$
    SELECT t.* FROM dbo."dbschedulejobtable" t
    ORDER BY t."dbschedulejobtableid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- DBScheduler
-- ----------------------------------------------------------------------------------------------------

-- Silos/DBScheduler
CREATE TYPE dbo."usp_system_getdbscheduler_row" AS ("databaseid" integer, "databasename" text, "databaseservername" text, "schedulerid" integer, "schedulerservername" text, "schedulername" text);
CREATE FUNCTION dbo."usp_system_getdbscheduler"("schedulername" text DEFAULT NULL)
RETURNS SETOF dbo."usp_system_getdbscheduler_row" LANGUAGE sql STABLE AS $$
    SELECT t."databaseid",
           t."databasename",
           t."databaseservername",
           t."schedulerid",
           t."schedulerservername",
           t."schedulername"
    FROM dbo."dbscheduler" t
    ORDER BY t."dbschedulerid"
$$;

-- Silos/DBScheduler_List
CREATE TYPE dbo."usp_system_getdbscheduler_list_row" AS ("databaseid" integer, "databasename" text, "databaseservername" text, "schedulerid" integer, "schedulerservername" text, "schedulername" text);
CREATE FUNCTION dbo."usp_system_getdbscheduler_list"()
RETURNS SETOF dbo."usp_system_getdbscheduler_list_row" LANGUAGE sql STABLE AS $$
    SELECT t."databaseid",
           t."databasename",
           t."databaseservername",
           t."schedulerid",
           t."schedulerservername",
           t."schedulername"
    FROM dbo."dbscheduler" t
    ORDER BY t."dbschedulerid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- DBUser
-- ----------------------------------------------------------------------------------------------------

-- Silos/DBUser_ClearPasswordReset
CREATE FUNCTION dbo."usp_system_processdbuser_clearpasswordreset"()
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    INSERT INTO dbo.ProcessLog (ProcName, KeyID, ParameterText) VALUES ('usp_System_ProcessDBUser_ClearPasswordReset', NULL, NULL);
END $$;

-- Silos/DBUser_StatementLimitExceededList
CREATE TYPE dbo."usp_getdbuser_statementlimitexceededlist_row" AS ("displayname" text, "emailaddress" text);
CREATE FUNCTION dbo."usp_getdbuser_statementlimitexceededlist"()
RETURNS SETOF dbo."usp_getdbuser_statementlimitexceededlist_row" LANGUAGE sql STABLE AS $$
    SELECT t."displayname",
           t."emailaddress"
    FROM dbo."dbuser" t
    ORDER BY t."dbuserid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- DBUserPassword
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- DBUserRoleSecurity
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- DBUserRole
-- ----------------------------------------------------------------------------------------------------

-- Silos/DBUserRole_SimpleList
CREATE TYPE dbo."usp_getdbuserrole_simplelist_row" AS ("isautocollapsefilterpanel" boolean, "isautocollapseleftmenu" boolean, "iswindowsuser" boolean, "userroleid" integer);
CREATE FUNCTION dbo."usp_getdbuserrole_simplelist"("userroleid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getdbuserrole_simplelist_row" LANGUAGE sql STABLE AS $$
    SELECT t."isautocollapsefilterpanel",
           t."isautocollapseleftmenu",
           t."iswindowsuser",
           t."userroleid"
    FROM dbo."dbuserrole" t
    WHERE ($1 IS NULL OR t."userroleid" = $1)
    ORDER BY t."userroleid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- DatabaseBackup
-- ----------------------------------------------------------------------------------------------------

-- Silos/DatabaseBackup
CREATE FUNCTION dbo."usp_admin_processdatabasebackup"("databasebackupfilename" text DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    INSERT INTO dbo.ProcessLog (ProcName, KeyID, ParameterText) VALUES ('usp_Admin_ProcessDatabaseBackup', NULL, '@DatabaseBackupFileName=' || coalesce($1::text, 'NULL'));
END $$;

-- ----------------------------------------------------------------------------------------------------
-- DayOfWeek
-- ----------------------------------------------------------------------------------------------------

-- Silos/DayOfWeek
CREATE TYPE dbo."usp_system_getdayofweek_row" AS ("dayofweekid" integer, "dayofweekname" text, "sortorder" integer);
CREATE FUNCTION dbo."usp_system_getdayofweek"()
RETURNS SETOF dbo."usp_system_getdayofweek_row" LANGUAGE sql STABLE AS $$
    SELECT t."dayofweekid",
           t."dayofweekname",
           t."sortorder"
    FROM dbo."dayofweek" t
    ORDER BY t."dayofweekid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- DebitCreditInvoiceLineType
-- ----------------------------------------------------------------------------------------------------

-- Silos/DebitCreditInvoiceLineType
CREATE TYPE dbo."usp_getdebitcreditinvoicelinetype_row" AS ("debitcreditinvoicelinetypeid" integer, "invoicetypeid" integer, "isncrrefreq" boolean, "linetypename" text, "nominalcodeid" integer);
CREATE FUNCTION dbo."usp_getdebitcreditinvoicelinetype"("debitcreditinvoicelinetypeid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getdebitcreditinvoicelinetype_row" LANGUAGE sql STABLE AS $$
    SELECT t."debitcreditinvoicelinetypeid",
           t."invoicetypeid",
           t."isncrrefreq",
           t."linetypename",
           t."nominalcodeid"
    FROM dbo."debitcreditinvoicelinetype" t
    WHERE ($1 IS NULL OR t."debitcreditinvoicelinetypeid" = $1)
    ORDER BY t."debitcreditinvoicelinetypeid"
$$;

-- Silos/DebitCreditInvoiceLineType
CREATE FUNCTION dbo."usp_deletedebitcreditinvoicelinetype"("debitcreditinvoicelinetypeid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    DELETE FROM dbo."debitcreditinvoicelinetype" t WHERE t."debitcreditinvoicelinetypeid" = $1;
END $$;

-- ----------------------------------------------------------------------------------------------------
-- DestructionApprovalImport
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- DestructionApproval
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- DestructionCertificate
-- ----------------------------------------------------------------------------------------------------

-- Silos/DestructionCertificate
CREATE FUNCTION dbo."usp_savedestructioncertificate"(INOUT "destructioncertificateid" integer DEFAULT NULL, "weight" numeric DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $1 IS NULL OR $1 = 0 THEN
        INSERT INTO dbo."destructioncertificate" AS t ("weight") VALUES ($2) RETURNING t."destructioncertificateid" INTO "usp_savedestructioncertificate"."destructioncertificateid";
    ELSE
        UPDATE dbo."destructioncertificate" AS t SET "weight" = $2 WHERE t."destructioncertificateid" = $1;
    END IF;
END $$;

-- Silos/DestructionCertificate_WebList
CREATE TYPE dbo."usp_getdestructioncertificate_weblist_row" AS ("assetfilerefid" integer, "assetqty" integer, "assettypeid" integer, "assettypename" text, "certificatefilerefid" integer, "certificatenotext" text, "clientid" integer, "consignmentclientid" integer, "consignmentclientname" text, "destroyeddate" date, "destructioncertificateid" integer, "signedtext" text, "trafficlightid" integer, "weight" numeric, "salesorderno" integer);
CREATE FUNCTION dbo."usp_getdestructioncertificate_weblist"("dbsearchtext" text DEFAULT NULL, "destroyeddatefrom" date DEFAULT NULL, "destroyeddateto" date DEFAULT NULL, "assettypeid" integer DEFAULT NULL, "consignmentclientid" integer DEFAULT NULL, "salesorderno" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getdestructioncertificate_weblist_row" LANGUAGE sql STABLE AS $$
    SELECT t."assetfilerefid",
           t."assetqty",
           t."assettypeid",
           (SELECT x."assettypename" FROM dbo."assettype" x WHERE x."assettypeid" = t."assettypeid"),
           t."certificatefilerefid",
           t."certificatenotext",
           t."clientid",
           t."consignmentclientid",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."consignmentclientid"),
           t."destroyeddate",
           t."destructioncertificateid",
           t."signedtext",
           t."trafficlightid",
           t."weight",
           t."salesorderno"
    FROM dbo."destructioncertificate" t
    WHERE ($4 IS NULL OR t."assettypeid" = $4)
      AND ($5 IS NULL OR t."consignmentclientid" = $5)
    ORDER BY t."destructioncertificateid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- DestructionCertificateStatus
-- ----------------------------------------------------------------------------------------------------

-- Silos/DestructionCertificateStatus
CREATE TYPE dbo."usp_getdestructioncertificatestatus_row" AS ("destructioncertificatestatusid" integer, "destructioncertificatestatusname" text);
CREATE FUNCTION dbo."usp_getdestructioncertificatestatus"()
RETURNS SETOF dbo."usp_getdestructioncertificatestatus_row" LANGUAGE sql STABLE AS $$
    SELECT t."destructioncertificatestatusid",
           t."destructioncertificatestatusname"
    FROM dbo."destructioncertificatestatus" t
    ORDER BY t."destructioncertificatestatusid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- DestructionPermit
-- ----------------------------------------------------------------------------------------------------

-- Silos/DestructionPermit
CREATE TYPE dbo."usp_getdestructionpermit_row" AS ("destructionpermitid" integer, "fromdate" date, "isweee" boolean, "permitno" text, "todate" date);
CREATE FUNCTION dbo."usp_getdestructionpermit"()
RETURNS SETOF dbo."usp_getdestructionpermit_row" LANGUAGE sql STABLE AS $$
    SELECT t."destructionpermitid",
           t."fromdate",
           t."isweee",
           t."permitno",
           t."todate"
    FROM dbo."destructionpermit" t
    ORDER BY t."destructionpermitid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- DispatchApprovedStatus
-- ----------------------------------------------------------------------------------------------------

-- Silos/DispatchApprovedStatus
CREATE TYPE dbo."usp_getdispatchapprovedstatus_row" AS ("dispatchapprovedstatusid" integer, "dispatchapprovedstatusname" text);
CREATE FUNCTION dbo."usp_getdispatchapprovedstatus"()
RETURNS SETOF dbo."usp_getdispatchapprovedstatus_row" LANGUAGE sql STABLE AS $$
    SELECT t."dispatchapprovedstatusid",
           t."dispatchapprovedstatusname"
    FROM dbo."dispatchapprovedstatus" t
    ORDER BY t."dispatchapprovedstatusid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- DispatchLoad
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- DispatchLoadOrder
-- ----------------------------------------------------------------------------------------------------

-- Silos/DispatchLoadOrder
CREATE FUNCTION dbo."usp_deletedispatchloadorder"("dispatchloadorderid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    DELETE FROM dbo."dispatchloadorder" t WHERE t."dispatchloadorderid" = $1;
END $$;

-- ----------------------------------------------------------------------------------------------------
-- DispatchLoadStatus
-- ----------------------------------------------------------------------------------------------------

-- Silos/DispatchLoadStatus
CREATE TYPE dbo."usp_getdispatchloadstatus_row" AS ("dispatchloadstatusid" integer, "dispatchloadstatusname" text);
CREATE FUNCTION dbo."usp_getdispatchloadstatus"()
RETURNS SETOF dbo."usp_getdispatchloadstatus_row" LANGUAGE sql STABLE AS $$
    SELECT t."dispatchloadstatusid",
           t."dispatchloadstatusname"
    FROM dbo."dispatchloadstatus" t
    ORDER BY t."dispatchloadstatusid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- DispatchOrder
-- ----------------------------------------------------------------------------------------------------

-- Silos/DispatchOrder
CREATE FUNCTION dbo."usp_savedispatchorder"("clientporef" text DEFAULT NULL, "consignmentclientid" integer DEFAULT NULL, INOUT "dispatchorderid" integer DEFAULT NULL, "dispatchordertypeid" integer DEFAULT NULL, "dispatchtoclientid" integer DEFAULT NULL, "notes" text DEFAULT NULL, "dispatchtoaddressid" integer DEFAULT NULL, "isspecifiedserialno" boolean DEFAULT NULL, "dispatchorderpriorityid" integer DEFAULT NULL, "isrepatriation" boolean DEFAULT NULL, "ownerclientid" integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $3 IS NULL OR $3 = 0 THEN
        INSERT INTO dbo."dispatchorder" AS t ("clientporef", "consignmentclientid", "dispatchordertypeid", "dispatchtoclientid", "notes", "dispatchtoaddressid", "isspecifiedserialno", "dispatchorderpriorityid", "isrepatriation", "ownerclientid") VALUES ($1, $2, $4, $5, $6, $7, coalesce($8, false), $9, coalesce($10, false), $11) RETURNING t."dispatchorderid" INTO "usp_savedispatchorder"."dispatchorderid";
    ELSE
        UPDATE dbo."dispatchorder" AS t SET "clientporef" = $1, "consignmentclientid" = $2, "dispatchordertypeid" = $4, "dispatchtoclientid" = $5, "notes" = $6, "dispatchtoaddressid" = $7, "isspecifiedserialno" = coalesce($8, false), "dispatchorderpriorityid" = $9, "isrepatriation" = coalesce($10, false), "ownerclientid" = $11 WHERE t."dispatchorderid" = $3;
    END IF;
END $$;

-- ----------------------------------------------------------------------------------------------------
-- DispatchOrderAssetType
-- ----------------------------------------------------------------------------------------------------

-- Silos/DispatchOrderAssetType
CREATE FUNCTION dbo."usp_deletedispatchorderassettype"("dispatchorderassettypeid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    DELETE FROM dbo."dispatchorderassettype" t WHERE t."dispatchorderassettypeid" = $1;
END $$;

-- ----------------------------------------------------------------------------------------------------
-- DispatchOrderFile
-- ----------------------------------------------------------------------------------------------------

-- Silos/DispatchOrderFile
CREATE FUNCTION dbo."usp_deletedispatchorderfile"("dispatchorderfileid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    DELETE FROM dbo."dispatchorderfile" t WHERE t."dispatchorderfileid" = $1;
END $$;

-- ----------------------------------------------------------------------------------------------------
-- DispatchOrderImport
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- DispatchOrderPriority
-- ----------------------------------------------------------------------------------------------------

-- Silos/DispatchOrderPriority
CREATE TYPE dbo."usp_getdispatchorderpriority_row" AS ("dispatchorderpriorityid" integer, "priorityname" text);
CREATE FUNCTION dbo."usp_getdispatchorderpriority"()
RETURNS SETOF dbo."usp_getdispatchorderpriority_row" LANGUAGE sql STABLE AS $$
    SELECT t."dispatchorderpriorityid",
           t."priorityname"
    FROM dbo."dispatchorderpriority" t
    ORDER BY t."dispatchorderpriorityid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- DispatchOrderStatus
-- ----------------------------------------------------------------------------------------------------

-- Silos/DispatchOrderStatus
CREATE TYPE dbo."usp_getdispatchorderstatus_row" AS ("dispatchorderstatusid" integer, "dispatchorderstatusname" text);
CREATE FUNCTION dbo."usp_getdispatchorderstatus"()
RETURNS SETOF dbo."usp_getdispatchorderstatus_row" LANGUAGE sql STABLE AS $$
    SELECT t."dispatchorderstatusid",
           t."dispatchorderstatusname"
    FROM dbo."dispatchorderstatus" t
    ORDER BY t."dispatchorderstatusid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- DispatchOrderStockLocation
-- ----------------------------------------------------------------------------------------------------

-- Silos/DispatchOrderStockLocation_StockCageFullList

-- ----------------------------------------------------------------------------------------------------
-- DispatchOrderType
-- ----------------------------------------------------------------------------------------------------

-- Silos/DispatchOrderType
CREATE TYPE dbo."usp_getdispatchordertype_row" AS ("dispatchordertypeid" integer, "dispatchordertypename" text);
CREATE FUNCTION dbo."usp_getdispatchordertype"()
RETURNS SETOF dbo."usp_getdispatchordertype_row" LANGUAGE sql STABLE AS $$
    SELECT t."dispatchordertypeid",
           t."dispatchordertypename"
    FROM dbo."dispatchordertype" t
    ORDER BY t."dispatchordertypeid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- DropAllFunctions
-- ----------------------------------------------------------------------------------------------------

-- Silos/DropAllFunctions
CREATE FUNCTION dbo."usp_admin_processdropallfunctions"()
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    INSERT INTO dbo.ProcessLog (ProcName, KeyID, ParameterText) VALUES ('usp_Admin_ProcessDropAllFunctions', NULL, NULL);
END $$;

-- ----------------------------------------------------------------------------------------------------
-- ErrorLog
-- ----------------------------------------------------------------------------------------------------

-- Silos/ErrorLog_Retry

-- Silos/ErrorLog_SQLTimeoutList
CREATE TYPE dbo."usp_system_geterrorlog_sqltimeoutlist_row" AS ("eventname" text, "fromdatetime" timestamp, "querytimeout" integer, "timeoutcount" integer, "todatetime" timestamp);
CREATE FUNCTION dbo."usp_system_geterrorlog_sqltimeoutlist"()
RETURNS SETOF dbo."usp_system_geterrorlog_sqltimeoutlist_row" LANGUAGE sql STABLE AS $$
    SELECT t."eventname",
           t."fromdatetime",
           t."querytimeout",
           t."timeoutcount",
           t."todatetime"
    FROM dbo."errorlog" t
    ORDER BY t."errorlogid"
$$;

-- Silos/ErrorLog_Summary
CREATE TYPE dbo."usp_system_geterrorlog_summary_row" AS ("errorcount" integer, "errordate" date, "errortypeid" integer, "errortypename" text, "iserror" boolean);
CREATE FUNCTION dbo."usp_system_geterrorlog_summary"()
RETURNS SETOF dbo."usp_system_geterrorlog_summary_row" LANGUAGE sql STABLE AS $$
    SELECT t."errorcount",
           t."errordate",
           t."errortypeid",
           t."errortypename",
           t."iserror"
    FROM dbo."errorlog" t
    ORDER BY t."errorlogid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- EventLog
-- ----------------------------------------------------------------------------------------------------

-- Silos/EventLog_AutoComplete
CREATE FUNCTION dbo."usp_system_processeventlog_autocomplete"("schedulerid" integer DEFAULT NULL, "eventlogid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    UPDATE dbo."eventlog" AS t SET "schedulerid" = coalesce($1, t."schedulerid") WHERE t."eventlogid" = $2;
    INSERT INTO dbo.ProcessLog (ProcName, KeyID, ParameterText) VALUES ('usp_System_ProcessEventLog_AutoComplete', "usp_system_processeventlog_autocomplete"."eventlogid", '@SchedulerID=' || coalesce($1::text, 'NULL') || ', ' || '@EventLogID=' || coalesce($2::text, 'NULL'));
END $$;

-- Silos/EventLog_DeploymentList
CREATE TYPE dbo."usp_system_geteventlog_deploymentlist_row" AS ("schedulerid" integer);
CREATE FUNCTION dbo."usp_system_geteventlog_deploymentlist"("schedulerid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_system_geteventlog_deploymentlist_row" LANGUAGE sql STABLE AS $$
    SELECT t."schedulerid"
    FROM dbo."eventlog" t
    WHERE ($1 IS NULL OR t."schedulerid" = $1)
    ORDER BY t."eventlogid"
$$;

-- Silos/EventLog_InProgressList
CREATE TYPE dbo."usp_system_geteventlog_inprogresslist_row" AS ("jobdisplayname" text, "startlocaldatetime" timestamp, "schedulerid" integer);
CREATE FUNCTION dbo."usp_system_geteventlog_inprogresslist"("schedulerid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_system_geteventlog_inprogresslist_row" LANGUAGE sql STABLE AS $$
    SELECT t."jobdisplayname",
           t."startlocaldatetime",
           t."schedulerid"
    FROM dbo."eventlog" t
    WHERE ($1 IS NULL OR t."schedulerid" = $1)
    ORDER BY t."eventlogid"
$$;

-- Silos/EventLog_List
CREATE FUNCTION dbo."usp_system_geteventlog_list"()
RETURNS SETOF dbo."eventlog" LANGUAGE sql STABLE AS $$
    SELECT t.* FROM dbo."eventlog" t
    ORDER BY t."eventlogid"
$$;

-- Silos/EventLog_Notes
CREATE FUNCTION dbo."usp_system_saveeventlog_notes"("eventlogid" integer DEFAULT NULL, "notes" text DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    UPDATE dbo."eventlog" AS t SET "notes" = $2 WHERE t."eventlogid" = $1;
END $$;

-- ----------------------------------------------------------------------------------------------------
-- FailureCategory
-- ----------------------------------------------------------------------------------------------------

-- Silos/FailureCategory
CREATE FUNCTION dbo."usp_savefailurecategory"("failurecategorydesc" text DEFAULT NULL, INOUT "failurecategoryid" integer DEFAULT NULL, "failurecategoryname" text DEFAULT NULL, "failurecode" text DEFAULT NULL, "isactive" boolean DEFAULT NULL, "serviceitemtypeid" integer DEFAULT NULL, "isinvoiceasmajorrepair" boolean DEFAULT NULL, "isinvoiceaspaintrepairboss" boolean DEFAULT NULL, "isinvoiceaspaintrepaircannister" boolean DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $2 IS NULL OR $2 = 0 THEN
        INSERT INTO dbo."failurecategory" AS t ("failurecategorydesc", "failurecategoryname", "failurecode", "isactive", "serviceitemtypeid", "isinvoiceasmajorrepair", "isinvoiceaspaintrepairboss", "isinvoiceaspaintrepaircannister") VALUES ($1, $3, $4, coalesce($5, false), $6, coalesce($7, false), coalesce($8, false), coalesce($9, false)) RETURNING t."failurecategoryid" INTO "usp_savefailurecategory"."failurecategoryid";
    ELSE
        UPDATE dbo."failurecategory" AS t SET "failurecategorydesc" = $1, "failurecategoryname" = $3, "failurecode" = $4, "isactive" = coalesce($5, false), "serviceitemtypeid" = $6, "isinvoiceasmajorrepair" = coalesce($7, false), "isinvoiceaspaintrepairboss" = coalesce($8, false), "isinvoiceaspaintrepaircannister" = coalesce($9, false) WHERE t."failurecategoryid" = $2;
    END IF;
END $$;

-- Silos/FailureCategory
CREATE FUNCTION dbo."usp_deletefailurecategory"("failurecategoryid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    DELETE FROM dbo."failurecategory" t WHERE t."failurecategoryid" = $1;
END $$;

-- ----------------------------------------------------------------------------------------------------
-- FailureType
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- FileRef
-- ----------------------------------------------------------------------------------------------------

-- Silos/FileRef
CREATE FUNCTION dbo."usp_deletefileref"("filerefid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    DELETE FROM dbo."fileref" t WHERE t."filerefid" = $1;
END $$;

-- Silos/FileRef_BlobList
CREATE TYPE dbo."usp_getfileref_bloblist_row" AS ("blobname" text, "filerefid" integer);
CREATE FUNCTION dbo."usp_getfileref_bloblist"()
RETURNS SETOF dbo."usp_getfileref_bloblist_row" LANGUAGE sql STABLE AS $$
    SELECT t."blobname",
           t."filerefid"
    FROM dbo."fileref" t
    ORDER BY t."filerefid"
$$;

-- Silos/FileRef_FileStorageList
CREATE TYPE dbo."usp_getfileref_filestoragelist_row" AS ("filerefid" integer, "filestoragename" text);
CREATE FUNCTION dbo."usp_getfileref_filestoragelist"()
RETURNS SETOF dbo."usp_getfileref_filestoragelist_row" LANGUAGE sql STABLE AS $$
    SELECT t."filerefid",
           t."filestoragename"
    FROM dbo."fileref" t
    ORDER BY t."filerefid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- FileSubType
-- ----------------------------------------------------------------------------------------------------

-- Silos/FileSubType
CREATE TYPE dbo."usp_getfilesubtype_row" AS ("filesubtypeid" integer, "hasfilename" boolean);
CREATE FUNCTION dbo."usp_getfilesubtype"("filesubtypeid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getfilesubtype_row" LANGUAGE sql STABLE AS $$
    SELECT t."filesubtypeid",
           t."hasfilename"
    FROM dbo."filesubtype" t
    WHERE ($1 IS NULL OR t."filesubtypeid" = $1)
    ORDER BY t."filesubtypeid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- ForeignAssetActionImport
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- ForeignAssetAction
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- ForeignAssetDecision
-- ----------------------------------------------------------------------------------------------------

-- Silos/ForeignAssetDecision
CREATE TYPE dbo."usp_getforeignassetdecision_row" AS ("foreignassetdecisionid" integer, "foreignassetdecisionname" text, "isownedbyconsignmentclient" boolean, "isrepatriation" boolean);
CREATE FUNCTION dbo."usp_getforeignassetdecision"()
RETURNS SETOF dbo."usp_getforeignassetdecision_row" LANGUAGE sql STABLE AS $$
    SELECT t."foreignassetdecisionid",
           t."foreignassetdecisionname",
           t."isownedbyconsignmentclient",
           t."isrepatriation"
    FROM dbo."foreignassetdecision" t
    ORDER BY t."foreignassetdecisionid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- ForeignAssetStatus
-- ----------------------------------------------------------------------------------------------------

-- Silos/ForeignAssetStatus

-- ----------------------------------------------------------------------------------------------------
-- ForeignAsset
-- ----------------------------------------------------------------------------------------------------

-- Silos/ForeignAsset_ConsignmentRecipientList

-- Silos/ForeignAsset_OriginatorRecipientList

-- ----------------------------------------------------------------------------------------------------
-- Haulier
-- ----------------------------------------------------------------------------------------------------

-- Silos/Haulier
CREATE FUNCTION dbo."usp_deletehaulier"("haulierid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    DELETE FROM dbo."haulier" t WHERE t."haulierid" = $1;
END $$;

-- Silos/Haulier_BySalesOrderLoadTypeID

-- ----------------------------------------------------------------------------------------------------
-- HaulierType
-- ----------------------------------------------------------------------------------------------------

-- Silos/HaulierType
CREATE TYPE dbo."usp_gethauliertype_row" AS ("hauliertypeid" integer, "hauliertypename" text);
CREATE FUNCTION dbo."usp_gethauliertype"()
RETURNS SETOF dbo."usp_gethauliertype_row" LANGUAGE sql STABLE AS $$
    SELECT t."hauliertypeid",
           t."hauliertypename"
    FROM dbo."hauliertype" t
    ORDER BY t."hauliertypeid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- HazardGroup
-- ----------------------------------------------------------------------------------------------------

-- Silos/HazardGroup
CREATE TYPE dbo."usp_gethazardgroup_row" AS ("hazardgroupid" integer, "hazardgroupname" text);
CREATE FUNCTION dbo."usp_gethazardgroup"()
RETURNS SETOF dbo."usp_gethazardgroup_row" LANGUAGE sql STABLE AS $$
    SELECT t."hazardgroupid",
           t."hazardgroupname"
    FROM dbo."hazardgroup" t
    ORDER BY t."hazardgroupid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- HourOfDay
-- ----------------------------------------------------------------------------------------------------

-- Silos/HourOfDay
CREATE TYPE dbo."usp_system_gethourofday_row" AS ("hourofday" text);
CREATE FUNCTION dbo."usp_system_gethourofday"()
RETURNS SETOF dbo."usp_system_gethourofday_row" LANGUAGE sql STABLE AS $$
    SELECT t."hourofday"
    FROM dbo."hourofday" t
    ORDER BY t."hourofdayid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- ImportStatus
-- ----------------------------------------------------------------------------------------------------

-- Silos/ImportStatus
CREATE TYPE dbo."usp_getimportstatus_row" AS ("importstatusid" integer, "importstatusname" text);
CREATE FUNCTION dbo."usp_getimportstatus"()
RETURNS SETOF dbo."usp_getimportstatus_row" LANGUAGE sql STABLE AS $$
    SELECT t."importstatusid",
           t."importstatusname"
    FROM dbo."importstatus" t
    ORDER BY t."importstatusid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- InvoiceFrequency
-- ----------------------------------------------------------------------------------------------------

-- Silos/InvoiceFrequency
CREATE TYPE dbo."usp_getinvoicefrequency_row" AS ("invoicefrequencyid" integer, "invoicefrequencyname" text);
CREATE FUNCTION dbo."usp_getinvoicefrequency"()
RETURNS SETOF dbo."usp_getinvoicefrequency_row" LANGUAGE sql STABLE AS $$
    SELECT t."invoicefrequencyid",
           t."invoicefrequencyname"
    FROM dbo."invoicefrequency" t
    ORDER BY t."invoicefrequencyid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- InvoiceLineType
-- ----------------------------------------------------------------------------------------------------

-- Silos/InvoiceLineType
CREATE TYPE dbo."usp_getinvoicelinetype_row" AS ("internaldesc" text, "invoicelinetypeid" integer, "invoicelinetypename" text, "isallownegativeprice" boolean, "isinvoicetomanufacturerclient" boolean, "ispricebyassettype" boolean, "pricedesc" text, "invoicelineformatname" text, "invoicepricebasisname" text, "invoicetypename" text, "nominalcode" text);
CREATE FUNCTION dbo."usp_getinvoicelinetype"("invoicelinetypeid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getinvoicelinetype_row" LANGUAGE sql STABLE AS $$
    SELECT t."internaldesc",
           t."invoicelinetypeid",
           t."invoicelinetypename",
           t."isallownegativeprice",
           t."isinvoicetomanufacturerclient",
           t."ispricebyassettype",
           t."pricedesc",
           t."invoicelineformatname",
           t."invoicepricebasisname",
           t."invoicetypename",
           t."nominalcode"
    FROM dbo."invoicelinetype" t
    WHERE ($1 IS NULL OR t."invoicelinetypeid" = $1)
    ORDER BY t."invoicelinetypeid"
$$;

-- Silos/InvoiceLineType_List
CREATE TYPE dbo."usp_getinvoicelinetype_list_row" AS ("invoicelineformatname" text, "invoicelinetypeid" integer, "invoicelinetypename" text, "invoicepricebasisname" text, "invoicetypename" text, "isallownegativeprice" boolean, "isinvoicetomanufacturerclient" boolean, "ispricebyassettype" boolean, "nominalcode" text, "pricedesc" text, "shortinternaldesc" text, "internaldesc" text);
CREATE FUNCTION dbo."usp_getinvoicelinetype_list"()
RETURNS SETOF dbo."usp_getinvoicelinetype_list_row" LANGUAGE sql STABLE AS $$
    SELECT t."invoicelineformatname",
           t."invoicelinetypeid",
           t."invoicelinetypename",
           t."invoicepricebasisname",
           t."invoicetypename",
           t."isallownegativeprice",
           t."isinvoicetomanufacturerclient",
           t."ispricebyassettype",
           t."nominalcode",
           t."pricedesc",
           t."shortinternaldesc",
           t."internaldesc"
    FROM dbo."invoicelinetype" t
    ORDER BY t."invoicelinetypeid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- InvoiceType
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- LoadType
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- Location
-- ----------------------------------------------------------------------------------------------------

-- Silos/Location
CREATE TYPE dbo."usp_getlocation_row" AS ("locationid" integer, "locationname" text);
CREATE FUNCTION dbo."usp_getlocation"("locationid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getlocation_row" LANGUAGE sql STABLE AS $$
    SELECT t."locationid",
           t."locationname"
    FROM dbo."location" t
    WHERE ($1 IS NULL OR t."locationid" = $1)
    ORDER BY t."locationid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- LoginSession
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- ManufactureYear
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- Manufacturer
-- ----------------------------------------------------------------------------------------------------

-- Silos/Manufacturer
CREATE TYPE dbo."usp_getmanufacturer_row" AS ("manufacturerid" integer, "manufacturername" text, "manufacturertext" text, "manufacturerclientid" integer, "manufacturerclientfromdate" date);
CREATE FUNCTION dbo."usp_getmanufacturer"()
RETURNS SETOF dbo."usp_getmanufacturer_row" LANGUAGE sql STABLE AS $$
    SELECT t."manufacturerid",
           t."manufacturername",
           t."manufacturertext",
           t."manufacturerclientid",
           t."manufacturerclientfromdate"
    FROM dbo."manufacturer" t
    ORDER BY t."manufacturerid"
$$;

-- Silos/Manufacturer
CREATE FUNCTION dbo."usp_savemanufacturer"(INOUT "manufacturerid" integer DEFAULT NULL, "manufacturername" text DEFAULT NULL, "manufacturertext" text DEFAULT NULL, "manufacturerclientid" integer DEFAULT NULL, "manufacturerclientfromdate" date DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $1 IS NULL OR $1 = 0 THEN
        INSERT INTO dbo."manufacturer" AS t ("manufacturername", "manufacturertext", "manufacturerclientid", "manufacturerclientfromdate") VALUES ($2, $3, $4, $5) RETURNING t."manufacturerid" INTO "usp_savemanufacturer"."manufacturerid";
    ELSE
        UPDATE dbo."manufacturer" AS t SET "manufacturername" = $2, "manufacturertext" = $3, "manufacturerclientid" = $4, "manufacturerclientfromdate" = $5 WHERE t."manufacturerid" = $1;
    END IF;
END $$;

-- Silos/Manufacturer
CREATE FUNCTION dbo."usp_deletemanufacturer"("manufacturerid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    DELETE FROM dbo."manufacturer" t WHERE t."manufacturerid" = $1;
END $$;

-- Silos/Manufacturer_InclUnknown
CREATE TYPE dbo."usp_getmanufacturer_inclunknown_row" AS ("manufacturerid" integer, "manufacturername" text);
CREATE FUNCTION dbo."usp_getmanufacturer_inclunknown"()
RETURNS SETOF dbo."usp_getmanufacturer_inclunknown_row" LANGUAGE sql STABLE AS $$
    SELECT t."manufacturerid",
           t."manufacturername"
    FROM dbo."manufacturer" t
    ORDER BY t."manufacturerid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- ManufacturerModel
-- ----------------------------------------------------------------------------------------------------

-- Silos/ManufacturerModel
CREATE FUNCTION dbo."usp_savemanufacturermodel"("assetmodelid" integer DEFAULT NULL, "manufacturerid" integer DEFAULT NULL, INOUT "manufacturermodelid" integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $3 IS NULL OR $3 = 0 THEN
        INSERT INTO dbo."manufacturermodel" AS t ("assetmodelid", "manufacturerid") VALUES ($1, $2) RETURNING t."manufacturermodelid" INTO "usp_savemanufacturermodel"."manufacturermodelid";
    ELSE
        UPDATE dbo."manufacturermodel" AS t SET "assetmodelid" = $1, "manufacturerid" = $2 WHERE t."manufacturermodelid" = $3;
    END IF;
END $$;

-- Silos/ManufacturerModel
CREATE FUNCTION dbo."usp_deletemanufacturermodel"("manufacturermodelid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    DELETE FROM dbo."manufacturermodel" t WHERE t."manufacturermodelid" = $1;
END $$;

-- ----------------------------------------------------------------------------------------------------
-- ModelGroup
-- ----------------------------------------------------------------------------------------------------

-- Silos/ModelGroup
CREATE FUNCTION dbo."usp_savemodelgroup"("assettypeid" integer DEFAULT NULL, "clientid" integer DEFAULT NULL, INOUT "modelgroupid" integer DEFAULT NULL, "modelgroupname" text DEFAULT NULL, "servicecontractid" integer DEFAULT NULL, "isforeignassetmodelgroup" boolean DEFAULT NULL, "isrepatassetmodelgroup" boolean DEFAULT NULL, "isactive" boolean DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $3 IS NULL OR $3 = 0 THEN
        INSERT INTO dbo."modelgroup" AS t ("assettypeid", "clientid", "modelgroupname", "servicecontractid", "isforeignassetmodelgroup", "isrepatassetmodelgroup", "isactive") VALUES ($1, $2, $4, $5, coalesce($6, false), coalesce($7, false), coalesce($8, false)) RETURNING t."modelgroupid" INTO "usp_savemodelgroup"."modelgroupid";
    ELSE
        UPDATE dbo."modelgroup" AS t SET "assettypeid" = $1, "clientid" = $2, "modelgroupname" = $4, "servicecontractid" = $5, "isforeignassetmodelgroup" = coalesce($6, false), "isrepatassetmodelgroup" = coalesce($7, false), "isactive" = coalesce($8, false) WHERE t."modelgroupid" = $3;
    END IF;
END $$;

-- Silos/ModelGroup
CREATE FUNCTION dbo."usp_deletemodelgroup"("assettypeid" integer DEFAULT NULL, "clientid" integer DEFAULT NULL, INOUT "modelgroupid" integer DEFAULT NULL, "modelgroupname" text DEFAULT NULL, "servicecontractid" integer DEFAULT NULL, "isforeignassetmodelgroup" boolean DEFAULT NULL, "isrepatassetmodelgroup" boolean DEFAULT NULL, "isactive" boolean DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    DELETE FROM dbo."modelgroup" t WHERE t."modelgroupid" = $3;
END $$;

-- ----------------------------------------------------------------------------------------------------
-- ModelGroupItem
-- ----------------------------------------------------------------------------------------------------

-- Silos/ModelGroupItem
CREATE FUNCTION dbo."usp_savemodelgroupitem"("assetmodelid" integer DEFAULT NULL, "modelgroupid" integer DEFAULT NULL, INOUT "modelgroupitemid" integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $3 IS NULL OR $3 = 0 THEN
        INSERT INTO dbo."modelgroupitem" AS t ("assetmodelid", "modelgroupid") VALUES ($1, $2) RETURNING t."modelgroupitemid" INTO "usp_savemodelgroupitem"."modelgroupitemid";
    ELSE
        UPDATE dbo."modelgroupitem" AS t SET "assetmodelid" = $1, "modelgroupid" = $2 WHERE t."modelgroupitemid" = $3;
    END IF;
END $$;

-- Silos/ModelGroupItem
CREATE FUNCTION dbo."usp_deletemodelgroupitem"("modelgroupitemid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    DELETE FROM dbo."modelgroupitem" t WHERE t."modelgroupitemid" = $1;
END $$;

-- ----------------------------------------------------------------------------------------------------
-- MovementType
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- Movement
-- ----------------------------------------------------------------------------------------------------


-- Silos/Movement_CheckInMovedFromConveyorWebList
CREATE TYPE dbo."usp_getmovement_checkinmovedfromconveyorweblist_row" AS ("assetserialno" text, "movementid" integer, "clientid" integer, "webuid" integer);
CREATE FUNCTION dbo."usp_getmovement_checkinmovedfromconveyorweblist"("webuid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getmovement_checkinmovedfromconveyorweblist_row" LANGUAGE sql STABLE AS $$
    SELECT t."assetserialno",
           t."movementid",
           t."clientid",
           t."webuid"
    FROM dbo."movement" t
    ORDER BY t."movementid"
$$;

-- Silos/Movement_ConveyorList
CREATE TYPE dbo."usp_getmovement_conveyorlist_row" AS ("addedtext" text, "assetid" integer, "assetmodelname" text, "assetserialno" text, "assettypename" text, "consignmentclientname" text, "deliverypalletstocklocationname" text, "iscurrentuser" boolean, "isrecent" boolean, "manufacturername" text, "modelgroupname" text, "movementid" integer, "salesorderid" integer, "servicecontractname" text, "tostocklocationfullname" text, "compositeownerclientname" text);
CREATE FUNCTION dbo."usp_getmovement_conveyorlist"("iscurrentuser" boolean DEFAULT NULL, "isrecent" boolean DEFAULT NULL, "salesorderid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getmovement_conveyorlist_row" LANGUAGE sql STABLE AS $$
    SELECT t."addedtext",
           t."assetid",
           (SELECT x."assetmodelname" FROM dbo."assetmodel" x WHERE x."assetmodelid" = t."assetmodelid"),
           t."assetserialno",
           (SELECT x."assettypename" FROM dbo."assettype" x WHERE x."assettypeid" = t."assettypeid"),
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."consignmentclientid"),
           t."deliverypalletstocklocationname",
           t."iscurrentuser",
           t."isrecent",
           (SELECT x."manufacturername" FROM dbo."manufacturer" x WHERE x."manufacturerid" = t."manufacturerid"),
           (SELECT x."modelgroupname" FROM dbo."modelgroup" x WHERE x."modelgroupid" = t."modelgroupid"),
           t."movementid",
           t."salesorderid",
           (SELECT x."servicecontractname" FROM dbo."servicecontract" x WHERE x."servicecontractid" = t."servicecontractid"),
           t."tostocklocationfullname",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."compositeownerclientid")
    FROM dbo."movement" t
    ORDER BY t."movementid"
$$;

-- Silos/Movement_DispatchOrderProcessedWebList
CREATE TYPE dbo."usp_getmovement_dispatchorderprocessedweblist_row" AS ("assetserialno" text, "movementid" integer, "webuid" integer);
CREATE FUNCTION dbo."usp_getmovement_dispatchorderprocessedweblist"("webuid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getmovement_dispatchorderprocessedweblist_row" LANGUAGE sql STABLE AS $$
    SELECT t."assetserialno",
           t."movementid",
           t."webuid"
    FROM dbo."movement" t
    ORDER BY t."movementid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- NominalCode
-- ----------------------------------------------------------------------------------------------------

-- Silos/NominalCode
CREATE TYPE dbo."usp_getnominalcode_row" AS ("isactive" boolean, "lastupdatedtext" text, "nominalcode" text, "nominalcodeid" integer, "nominalname" text, "nominalfullname" text);

-- Silos/NominalCode
CREATE FUNCTION dbo."usp_deletenominalcode"("nominalcodeid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    DELETE FROM dbo."nominalcode" t WHERE t."nominalcodeid" = $1;
END $$;

-- ----------------------------------------------------------------------------------------------------
-- Overnight
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- Permissions
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- PickList
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- PickListItem
-- ----------------------------------------------------------------------------------------------------

-- Silos/PickListItem
CREATE TYPE dbo."usp_getpicklistitem_row" AS ("picklistid" integer, "picklistitemid" integer, "itemstocklocationname" text, "isunexpected" boolean);
CREATE FUNCTION dbo."usp_getpicklistitem"("picklistitemid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getpicklistitem_row" LANGUAGE sql STABLE AS $$
    SELECT t."picklistid",
           t."picklistitemid",
           t."itemstocklocationname",
           t."isunexpected"
    FROM dbo."picklistitem" t
    WHERE ($1 IS NULL OR t."picklistitemid" = $1)
    ORDER BY t."picklistitemid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- PickListItemStatus
-- ----------------------------------------------------------------------------------------------------

-- Silos/PickListItemStatus
CREATE TYPE dbo."usp_getpicklistitemstatus_row" AS ("picklistitemstatusid" integer, "picklistitemstatusname" text);
CREATE FUNCTION dbo."usp_getpicklistitemstatus"()
RETURNS SETOF dbo."usp_getpicklistitemstatus_row" LANGUAGE sql STABLE AS $$
    SELECT t."picklistitemstatusid",
           t."picklistitemstatusname"
    FROM dbo."picklistitemstatus" t
    ORDER BY t."picklistitemstatusid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- PickListStatus
-- ----------------------------------------------------------------------------------------------------

-- Silos/PickListStatus
CREATE TYPE dbo."usp_getpickliststatus_row" AS ("pickliststatusid" integer, "pickliststatusname" text);
CREATE FUNCTION dbo."usp_getpickliststatus"()
RETURNS SETOF dbo."usp_getpickliststatus_row" LANGUAGE sql STABLE AS $$
    SELECT t."pickliststatusid",
           t."pickliststatusname"
    FROM dbo."pickliststatus" t
    ORDER BY t."pickliststatusid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- RefreshIndexes
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- RefreshViews
-- ----------------------------------------------------------------------------------------------------

-- Silos/RefreshViews
CREATE FUNCTION dbo."usp_admin_processrefreshviews"()
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    INSERT INTO dbo.ProcessLog (ProcName, KeyID, ParameterText) VALUES ('usp_Admin_ProcessRefreshViews', NULL, NULL);
END $$;

-- ----------------------------------------------------------------------------------------------------
-- RemoteServer
-- ----------------------------------------------------------------------------------------------------

-- Silos/RemoteServer
CREATE FUNCTION dbo."usp_system_saveremoteserver"("adminname" text DEFAULT NULL, "displayname" text DEFAULT NULL, "emailsignature" text DEFAULT NULL, "issecure" boolean DEFAULT NULL, "loginpassword" text DEFAULT NULL, "port" integer DEFAULT NULL, INOUT "remoteserverid" integer DEFAULT NULL, "rootfolder" text DEFAULT NULL, "servername" text DEFAULT NULL, "servertypeid" integer DEFAULT NULL, "uncfolder" text DEFAULT NULL, "username" text DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $7 IS NULL OR $7 = 0 THEN
        INSERT INTO dbo."remoteserver" AS t ("remoteserverid", "adminname", "displayname", "emailsignature", "issecure", "loginpassword", "port", "rootfolder", "servername", "servertypeid", "uncfolder", "username") VALUES ((SELECT coalesce(max(x."remoteserverid"), 0) + 1 FROM dbo."remoteserver" x), $1, $2, $3, coalesce($4, false), $5, $6, $8, $9, $10, $11, $12) RETURNING t."remoteserverid" INTO "usp_system_saveremoteserver"."remoteserverid";
    ELSE
        UPDATE dbo."remoteserver" AS t SET "adminname" = $1, "displayname" = $2, "emailsignature" = $3, "issecure" = coalesce($4, false), "loginpassword" = $5, "port" = $6, "rootfolder" = $8, "servername" = $9, "servertypeid" = $10, "uncfolder" = $11, "username" = $12 WHERE t."remoteserverid" = $7;
    END IF;
END $$;

-- Silos/RemoteServer
CREATE FUNCTION dbo."usp_system_deleteremoteserver"("remoteserverid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    DELETE FROM dbo."remoteserver" t WHERE t."remoteserverid" = $1;
END $$;

-- Silos/RemoteServer_UpdateScript
CREATE TYPE dbo."usp_system_getremoteserver_updatescript_row" AS ("updatescript" text);
CREATE FUNCTION dbo."usp_system_getremoteserver_updatescript"()
RETURNS SETOF dbo."usp_system_getremoteserver_updatescript_row" LANGUAGE sql STABLE AS $$
    SELECT t."updatescript"
    FROM dbo."remoteserver" t
    ORDER BY t."remoteserverid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- RemoteServerType
-- ----------------------------------------------------------------------------------------------------

-- Silos/RemoteServerType
CREATE TYPE dbo."usp_system_getremoteservertype_row" AS ("adminname" text, "isblob" boolean, "isemail" boolean, "isfileserver" boolean, "isftp" boolean, "ismailserver" boolean, "separatorchar" text, "servertypeid" integer, "servertypename" text, "issftp" boolean);
CREATE FUNCTION dbo."usp_system_getremoteservertype"()
RETURNS SETOF dbo."usp_system_getremoteservertype_row" LANGUAGE sql STABLE AS $$
    SELECT t."adminname",
           t."isblob",
           t."isemail",
           t."isfileserver",
           t."isftp",
           t."ismailserver",
           t."separatorchar",
           t."servertypeid",
           t."servertypename",
           t."issftp"
    FROM dbo."remoteservertype" t
    ORDER BY t."servertypeid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- RepatAssetAction
-- ----------------------------------------------------------------------------------------------------

-- Silos/RepatAssetAction
CREATE FUNCTION dbo."usp_deleterepatassetaction"("repatassetactionid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    DELETE FROM dbo."repatassetaction" t WHERE t."repatassetactionid" = $1;
END $$;

-- ----------------------------------------------------------------------------------------------------
-- RepatAssetActionFile
-- ----------------------------------------------------------------------------------------------------

-- Silos/RepatAssetActionFile

-- Silos/RepatAssetActionFile

-- ----------------------------------------------------------------------------------------------------
-- RepatAssetStatus
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- RepatAsset
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- ReportFile
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- ReportType
-- ----------------------------------------------------------------------------------------------------

-- Silos/RepatAssetStatus
CREATE TYPE dbo."usp_getrepatassetstatus_row" AS ("repatassetstatusid" integer, "repatassetstatusname" text);
CREATE FUNCTION dbo."usp_getrepatassetstatus"()
RETURNS SETOF dbo."usp_getrepatassetstatus_row" LANGUAGE sql STABLE AS $$
    SELECT t."repatassetstatusid",
           (SELECT x."assetstatusname" FROM dbo."assetstatus" x WHERE x."assetstatusid" = t."repatassetstatusid")
    FROM dbo."repatassetstatus" t
    ORDER BY t."repatassetstatusid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- ReturnReason
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- RevokeAndGrant
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- RowSecurity
-- ----------------------------------------------------------------------------------------------------

-- Silos/ReportType
CREATE TYPE dbo."usp_getreporttype_row" AS ("reporttypeid" integer, "reporttypename" text);
CREATE FUNCTION dbo."usp_getreporttype"()
RETURNS SETOF dbo."usp_getreporttype_row" LANGUAGE sql STABLE AS $$
    SELECT t."reporttypeid",
           t."reporttypename"
    FROM dbo."reporttype" t
    ORDER BY t."reporttypeid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- SIMIMEI
-- ----------------------------------------------------------------------------------------------------

-- Silos/ReturnReason
CREATE FUNCTION dbo."usp_deletereturnreason"("returnreasonid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    DELETE FROM dbo."returnreason" t WHERE t."returnreasonid" = $1;
END $$;

-- ----------------------------------------------------------------------------------------------------
-- SQLRoleMember
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- SQLUser
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- SalesOrder
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- SalesOrderAssetType
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- SalesOrderFile
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- SalesOrderLineFile
-- ----------------------------------------------------------------------------------------------------

-- Silos/SalesOrder

-- Silos/SalesOrder_Add

-- Silos/SalesOrder_ConsignmentRecipientList

-- Silos/SalesOrder_OriginatorRecipientList

-- Silos/SalesOrder_Report

-- Silos/SalesOrder_SalesOrderLoadID
CREATE FUNCTION dbo."usp_savesalesorder_salesorderloadid"(INOUT "salesorderid" integer DEFAULT NULL, "salesorderloadid" integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $1 IS NULL OR $1 = 0 THEN
        INSERT INTO dbo."salesorder" AS t ("salesorderloadid") VALUES ($2) RETURNING t."salesorderid" INTO "usp_savesalesorder_salesorderloadid"."salesorderid";
    ELSE
        UPDATE dbo."salesorder" AS t SET "salesorderloadid" = $2 WHERE t."salesorderid" = $1;
    END IF;
END $$;

-- Silos/SalesOrder_SalesOrderLoadList

-- ----------------------------------------------------------------------------------------------------
-- SalesOrderLineImport
-- ----------------------------------------------------------------------------------------------------

-- Silos/SalesOrderAssetType

-- ----------------------------------------------------------------------------------------------------
-- SalesOrderLoad
-- ----------------------------------------------------------------------------------------------------

-- Silos/SalesOrderFile

-- Silos/SalesOrderFile

-- ----------------------------------------------------------------------------------------------------
-- SalesOrderLoadStatus
-- ----------------------------------------------------------------------------------------------------

-- Silos/SalesOrderLine_AdditionalAsset_ReportList

-- Silos/SalesOrderLine_CheckInDuplicate
CREATE FUNCTION dbo."usp_processsalesorderline_checkinduplicate"("assetmodelname" text DEFAULT NULL, "assetserialno" text DEFAULT NULL, "assettypename" text DEFAULT NULL, "badgeclientname" text DEFAULT NULL, "duplicatetext" text DEFAULT NULL, "labelclientname" text DEFAULT NULL, "manufacturername" text DEFAULT NULL, "manufactureyear" integer DEFAULT NULL, "salesorderno" integer DEFAULT NULL, "checkedindatetime" timestamp DEFAULT NULL, "noofcaps" integer DEFAULT NULL, "assetid" integer DEFAULT NULL, "manufacturerserialno" text DEFAULT NULL, "moduleserialno" text DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    INSERT INTO dbo.ProcessLog (ProcName, KeyID, ParameterText) VALUES ('usp_ProcessSalesOrderLine_CheckInDuplicate', NULL, '@AssetModelName=' || coalesce($1::text, 'NULL') || ', ' || '@AssetSerialNo=' || coalesce($2::text, 'NULL') || ', ' || '@AssetTypeName=' || coalesce($3::text, 'NULL') || ', ' || '@BadgeClientName=' || coalesce($4::text, 'NULL') || ', ' || '@DuplicateText=' || coalesce($5::text, 'NULL') || ', ' || '@LabelClientName=' || coalesce($6::text, 'NULL') || ', ' || '@ManufacturerName=' || coalesce($7::text, 'NULL') || ', ' || '@ManufactureYear=' || coalesce($8::text, 'NULL') || ', ' || '@SalesOrderNo=' || coalesce($9::text, 'NULL') || ', ' || '@CheckedInDateTime=' || coalesce($10::text, 'NULL') || ', ' || '@NoOfCaps=' || coalesce($11::text, 'NULL') || ', ' || '@AssetID=' || coalesce($12::text, 'NULL') || ', ' || '@ManufacturerSerialNo=' || coalesce($13::text, 'NULL') || ', ' || '@ModuleSerialNo=' || coalesce($14::text, 'NULL'));
END $$;

-- Silos/SalesOrderLine_CheckedInWebList
CREATE TYPE dbo."usp_getsalesorderline_checkedinweblist_row" AS ("assetserialno" text, "deliverypalletstocklocationname" text, "salesorderlineid" integer, "trafficlightid" integer, "webuid" integer);
CREATE FUNCTION dbo."usp_getsalesorderline_checkedinweblist"("deliverypalletstocklocationname" text DEFAULT NULL, "webuid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_checkedinweblist_row" LANGUAGE sql STABLE AS $$
    SELECT t."assetserialno",
           (SELECT x."locationname" FROM dbo."location" x WHERE x."locationid" = t."deliverypalletstocklocationid"),
           t."salesorderlineid",
           t."trafficlightid",
           t."webuid"
    FROM dbo."salesorderline" t
    WHERE ($2 IS NULL OR t."webuid" = $2)
    ORDER BY t."salesorderlineid"
$$;

-- Silos/SalesOrderLine_DeleteIncorrectCheckIn
CREATE FUNCTION dbo."usp_processsalesorderline_deleteincorrectcheckin"("assetserialno" text DEFAULT NULL, "isdeleteasset" boolean DEFAULT NULL, "isdeleteprocessedassetserviceitem" boolean DEFAULT NULL, "salesorderno" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    INSERT INTO dbo.ProcessLog (ProcName, KeyID, ParameterText) VALUES ('usp_ProcessSalesOrderLine_DeleteIncorrectCheckIn', NULL, '@AssetSerialNo=' || coalesce($1::text, 'NULL') || ', ' || '@IsDeleteAsset=' || coalesce($2::text, 'NULL') || ', ' || '@IsDeleteProcessedAssetServiceItem=' || coalesce($3::text, 'NULL') || ', ' || '@SalesOrderNo=' || coalesce($4::text, 'NULL'));
END $$;

-- Silos/SalesOrderLine_Destroyed_ReportList

-- Silos/SalesOrderLine_DestructionApproved_ReportList

-- Silos/SalesOrderLine_DispatchApproved_ReportList

-- Silos/SalesOrderLine_Dispatched_ReportList

-- Silos/SalesOrderLine_ExpectedAsset_ReportList

-- Silos/SalesOrderLine_FailedInWarranty_ReportList

-- Silos/SalesOrderLine_FailedNonWarranty_ReportList

-- Silos/SalesOrderLine_FailedOutWarranty_ReportList

-- Silos/SalesOrderLine_FailedUnknownWarranty_ReportList

-- Silos/SalesOrderLine_ForeignAssetActionText

-- Silos/SalesOrderLine_ForeignAssetConfirmedList

-- Silos/SalesOrderLine_ForeignAssetConfirmedSummaryList

-- Silos/SalesOrderLine_ForeignAssetConsignmentClientEmailSent

-- Silos/SalesOrderLine_ForeignAssetDecisionInProgressList

-- Silos/SalesOrderLine_ForeignAssetDecisionReviewList

-- Silos/SalesOrderLine_ForeignAssetOriginatorClientEmailSent

-- Silos/SalesOrderLine_ForeignAssetPendingList

-- Silos/SalesOrderLine_ForeignAssetPendingSummaryList







-- Silos/SalesOrderLine_OperativeProcessingCalc

-- Silos/SalesOrderLine_OperativeProcessingRefresh

-- Silos/SalesOrderLine_OriginalServiceContractList

-- Silos/SalesOrderLine_ProcessingComplete_ReportList

-- Silos/SalesOrderLine_ReceivedAsset_ReportList

-- Silos/SalesOrderLine_RepatAssetActionList

-- Silos/SalesOrderLine_RepatAssetActionText

-- Silos/SalesOrderLine_RepatAssetDecisionInProgressList

-- Silos/SalesOrderLine_RepatAssetDecisionReviewList

-- Silos/SalesOrderLine_RepatAssetDispatchDestructionList

-- Silos/SalesOrderLine_SalesOrderLineInvoiceStatusID

-- Silos/SalesOrderLine_ServiceContractTransferList

-- Silos/SalesOrderLine_SimpleList
CREATE TYPE dbo."usp_getsalesorderline_simplelist_row" AS ("assetid" integer, "salesorderlineid" integer, "salesorderno" integer, "clientid" integer, "salesorderid" integer, "salesorderlinetext" text, "isinstock" boolean);
CREATE FUNCTION dbo."usp_getsalesorderline_simplelist"("assetid" integer DEFAULT NULL, "salesorderlineid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_simplelist_row" LANGUAGE sql STABLE AS $$
    SELECT t."assetid",
           t."salesorderlineid",
           t."salesorderno",
           t."clientid",
           t."salesorderid",
           t."salesorderlinetext",
           t."isinstock"
    FROM dbo."salesorderline" t
    WHERE ($1 IS NULL OR t."assetid" = $1)
      AND ($2 IS NULL OR t."salesorderlineid" = $2)
    ORDER BY t."salesorderlineid"
$$;

-- Silos/SalesOrderLine_Stored_ReportList

-- Silos/SalesOrderLine_TriageAsset_ReportList

-- Silos/SalesOrderLine_UndoForeignAssetDecision
CREATE FUNCTION dbo."usp_processsalesorderline_undoforeignassetdecision"("salesorderlineid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    INSERT INTO dbo.ProcessLog (ProcName, KeyID, ParameterText) VALUES ('usp_ProcessSalesOrderLine_UndoForeignAssetDecision', "usp_processsalesorderline_undoforeignassetdecision"."salesorderlineid", '@SalesOrderLineID=' || coalesce($1::text, 'NULL'));
END $$;

-- Silos/SalesOrderLine_UndoIncorrectlyDestroyedAsset
CREATE FUNCTION dbo."usp_processsalesorderline_undoincorrectlydestroyedasset"("salesorderlineid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    INSERT INTO dbo.ProcessLog (ProcName, KeyID, ParameterText) VALUES ('usp_ProcessSalesOrderLine_UndoIncorrectlyDestroyedAsset', "usp_processsalesorderline_undoincorrectlydestroyedasset"."salesorderlineid", '@SalesOrderLineID=' || coalesce($1::text, 'NULL'));
END $$;

-- Silos/SalesOrderLine_UndoRepatAssetDecision
CREATE FUNCTION dbo."usp_processsalesorderline_undorepatassetdecision"("salesorderlineid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    INSERT INTO dbo.ProcessLog (ProcName, KeyID, ParameterText) VALUES ('usp_ProcessSalesOrderLine_UndoRepatAssetDecision', "usp_processsalesorderline_undorepatassetdecision"."salesorderlineid", '@SalesOrderLineID=' || coalesce($1::text, 'NULL'));
END $$;

-- Silos/SalesOrderLine_UpdateServiceContract
CREATE FUNCTION dbo."usp_processsalesorderline_updateservicecontract"("assettypeid" integer DEFAULT NULL, "newservicecontractid" integer DEFAULT NULL, "newservicecontractisactive" boolean DEFAULT NULL, "newservicecontractname" text DEFAULT NULL, "servicecontractid" integer DEFAULT NULL, "iscopyallserviceitem" boolean DEFAULT NULL, "isignorecopyallserviceitemvalidation" boolean DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    INSERT INTO dbo.ProcessLog (ProcName, KeyID, ParameterText) VALUES ('usp_ProcessSalesOrderLine_UpdateServiceContract', NULL, '@AssetTypeID=' || coalesce($1::text, 'NULL') || ', ' || '@NewServiceContractID=' || coalesce($2::text, 'NULL') || ', ' || '@NewServiceContractIsActive=' || coalesce($3::text, 'NULL') || ', ' || '@NewServiceContractName=' || coalesce($4::text, 'NULL') || ', ' || '@ServiceContractID=' || coalesce($5::text, 'NULL') || ', ' || '@IsCopyAllServiceItem=' || coalesce($6::text, 'NULL') || ', ' || '@IsIgnoreCopyAllServiceItemValidation=' || coalesce($7::text, 'NULL'));
END $$;

-- Silos/SalesOrderLine_WebAuditTrail
CREATE TYPE dbo."usp_getsalesorderline_webaudittrail_row" AS ("assetid" integer, "auditdatetime" timestamp, "auditname" text, "clientid" integer, "destroyeddate" date, "destructioncertificatenotext" text, "filereffullname" text, "filerefid" integer, "hasdestructioncertificateid" integer, "hasfile" boolean, "notes" text, "salesorderlinefileid" integer, "salesorderlineid" integer, "salesorderno" integer);
CREATE FUNCTION dbo."usp_getsalesorderline_webaudittrail"("assetid" integer DEFAULT NULL, "salesorderlineid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_webaudittrail_row" LANGUAGE sql STABLE AS $$
    SELECT t."assetid",
           t."auditdatetime",
           t."auditname",
           t."clientid",
           t."destroyeddate",
           t."destructioncertificatenotext",
           t."filereffullname",
           t."filerefid",
           t."hasdestructioncertificateid",
           t."hasfile",
           t."notes",
           t."salesorderlinefileid",
           t."salesorderlineid",
           t."salesorderno"
    FROM dbo."salesorderline" t
    WHERE ($1 IS NULL OR t."assetid" = $1)
      AND ($2 IS NULL OR t."salesorderlineid" = $2)
    ORDER BY t."salesorderlineid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- SalesOrderMode
-- ----------------------------------------------------------------------------------------------------

-- Silos/SalesOrderLineFile
CREATE TYPE dbo."usp_getsalesorderlinefile_row" AS ("clientid" integer, "fileextension" text, "filename" text, "iswebaccessible" boolean, "salesorderlinefileid" integer, "contenttype" text, "filefullname" text, "filestoragename" text);
CREATE FUNCTION dbo."usp_getsalesorderlinefile"("salesorderlinefileid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderlinefile_row" LANGUAGE sql STABLE AS $$
    SELECT t."clientid",
           t."fileextension",
           t."filename",
           t."iswebaccessible",
           t."salesorderlinefileid",
           t."contenttype",
           t."filefullname",
           t."filestoragename"
    FROM dbo."salesorderlinefile" t
    WHERE ($1 IS NULL OR t."salesorderlinefileid" = $1)
    ORDER BY t."salesorderlinefileid"
$$;

-- Silos/SalesOrderLineFile_Import

-- ----------------------------------------------------------------------------------------------------
-- SalesOrderStatus
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- SalesOrderTransferLine
-- ----------------------------------------------------------------------------------------------------

-- Silos/SalesOrderLoad_List

-- Silos/SalesOrderLoad_Search

-- ----------------------------------------------------------------------------------------------------
-- SalesOrderTransferLineImport
-- ----------------------------------------------------------------------------------------------------

-- Silos/SalesOrderLoadStatus
CREATE TYPE dbo."usp_getsalesorderloadstatus_row" AS ("salesorderloadstatusid" integer, "salesorderloadstatusname" text);
CREATE FUNCTION dbo."usp_getsalesorderloadstatus"()
RETURNS SETOF dbo."usp_getsalesorderloadstatus_row" LANGUAGE sql STABLE AS $$
    SELECT t."salesorderloadstatusid",
           t."salesorderloadstatusname"
    FROM dbo."salesorderloadstatus" t
    ORDER BY t."salesorderloadstatusid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- SalesOrderType
-- ----------------------------------------------------------------------------------------------------

-- Silos/SalesOrderMode_Overnight

-- ----------------------------------------------------------------------------------------------------
-- ServerEdition
-- ----------------------------------------------------------------------------------------------------

-- Silos/SalesOrderStatus
CREATE TYPE dbo."usp_getsalesorderstatus_row" AS ("salesorderstatusid" integer, "salesorderstatusname" text);
CREATE FUNCTION dbo."usp_getsalesorderstatus"()
RETURNS SETOF dbo."usp_getsalesorderstatus_row" LANGUAGE sql STABLE AS $$
    SELECT t."salesorderstatusid",
           t."salesorderstatusname"
    FROM dbo."salesorderstatus" t
    ORDER BY t."salesorderstatusid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- ServiceContract
-- ----------------------------------------------------------------------------------------------------

-- Silos/SalesOrderTransferLine
CREATE FUNCTION dbo."usp_savesalesordertransferline"(INOUT "salesordertransferlineid" integer DEFAULT NULL, "servicecontractid" integer DEFAULT NULL, "suggestedownerclientid" integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $1 IS NULL OR $1 = 0 THEN
        INSERT INTO dbo."salesordertransferline" AS t ("servicecontractid", "suggestedownerclientid") VALUES ($2, $3) RETURNING t."salesordertransferlineid" INTO "usp_savesalesordertransferline"."salesordertransferlineid";
    ELSE
        UPDATE dbo."salesordertransferline" AS t SET "servicecontractid" = $2, "suggestedownerclientid" = $3 WHERE t."salesordertransferlineid" = $1;
    END IF;
END $$;

-- Silos/SalesOrderTransferLine
CREATE FUNCTION dbo."usp_deletesalesordertransferline"("salesordertransferlineid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    DELETE FROM dbo."salesordertransferline" t WHERE t."salesordertransferlineid" = $1;
END $$;

-- ----------------------------------------------------------------------------------------------------
-- ServiceContractAssignment
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- ServiceContractFile
-- ----------------------------------------------------------------------------------------------------

-- Silos/SalesOrderType

-- ----------------------------------------------------------------------------------------------------
-- ServiceContractItemImport
-- ----------------------------------------------------------------------------------------------------

-- Silos/ServerEdition
CREATE TYPE dbo."usp_system_getserveredition_row" AS ("serveredition" text);
CREATE FUNCTION dbo."usp_system_getserveredition"()
RETURNS SETOF dbo."usp_system_getserveredition_row" LANGUAGE sql STABLE AS $$
    SELECT t."serveredition"
    FROM dbo."serveredition" t
    ORDER BY t."servereditionid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- ServiceContractItem
-- ----------------------------------------------------------------------------------------------------

-- Silos/ServiceContract
CREATE TYPE dbo."usp_getservicecontract_row" AS ("assettypeid" integer, "assettypename" text, "clientid" integer, "isactive" boolean, "notes" text, "servicecontractid" integer, "servicecontractname" text, "servicetypeid" integer, "servicetypename" text, "serviceitemcount" integer, "servicecontractfullname" text, "clientname" text, "istriagerefurbishment" boolean, "ismoduleserialnoreq" boolean, "hasmoduleserialno" boolean, "isconfirmed" boolean, "confirmedtext" text, "servicecontractstatusname" text, "trafficlightid" integer, "ispending" boolean, "salesorderlinecount" integer, "hassalesorderline" boolean, "isdefault" boolean, "isdisposal" boolean, "isautodestructionapprovedoncheckin" boolean, "storeafterdays" integer, "ismanufacturerserialnoreq" boolean, "servicecontractref" text, "isassetmodelreq" boolean, "hasprocessedassetserviceitem" boolean, "hasservicecontractassignment" boolean, "ischeckinphotoreq" boolean, "isassettypecheckinphotoreq" boolean, "isbadgeclientreq" boolean, "islabelclientreq" boolean, "isquarantine" boolean, "isstorage" boolean, "hasservicecontractitemimport" boolean, "servicecontractitemimport_invalidcount" integer, "servicecontractitemimport_validcount" integer, "hasinvalidimport" boolean, "hasnoservicecontractitemimport" boolean, "hasvalidimport" boolean, "servicecontractfilecount" integer, "hasservicecontractitemimport_remove" boolean, "servicecontractassignmentcount" integer, "ismanufacturerreq" boolean, "ismanufactureyearreq" boolean, "hasservicecontractitem" boolean, "servicecontractitemactivecount" integer, "servicecontractmodelcount" integer, "servicecontractmodelgroupcount" integer, "isallassetmodel" boolean, "isdestructionapprovalduringprocessing" boolean, "isrepatriation" boolean, "isautodestructionapprovedonrepatallownerexpired" boolean, "iscannibaliseparts" boolean, "isinservicetesting" boolean, "issimrecoveryatdestruction" boolean, "isrhd" boolean, "hassim" boolean, "isusecase4" boolean, "isgasregulator" boolean);

-- Silos/ServiceContract
CREATE FUNCTION dbo."usp_deleteservicecontract"("servicecontractid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    DELETE FROM dbo."servicecontract" t WHERE t."servicecontractid" = $1;
END $$;

-- Silos/ServiceContract_CheckIn
CREATE FUNCTION dbo."usp_saveservicecontract_checkin"(INOUT "servicecontractid" integer DEFAULT NULL, "isassetmodelreq" boolean DEFAULT NULL, "isbadgeclientreq" boolean DEFAULT NULL, "islabelclientreq" boolean DEFAULT NULL, "ismanufacturerserialnoreq" boolean DEFAULT NULL, "ismoduleserialnoreq" boolean DEFAULT NULL, "isautodestructionapprovedoncheckin" boolean DEFAULT NULL, "ischeckinphotoreq" boolean DEFAULT NULL, "ismanufacturerreq" boolean DEFAULT NULL, "ismanufactureyearreq" boolean DEFAULT NULL, "isdestructionapprovalduringprocessing" boolean DEFAULT NULL, "isautodestructionapprovedonrepatallownerexpired" boolean DEFAULT NULL, "iscannibaliseparts" boolean DEFAULT NULL, "isinservicetesting" boolean DEFAULT NULL, "isrhd" boolean DEFAULT NULL, "issimrecoveryatdestruction" boolean DEFAULT NULL, "isusecase4" boolean DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $1 IS NULL OR $1 = 0 THEN
        INSERT INTO dbo."servicecontract" AS t ("isassetmodelreq", "isbadgeclientreq", "islabelclientreq", "ismanufacturerserialnoreq", "ismoduleserialnoreq", "isautodestructionapprovedoncheckin", "ischeckinphotoreq", "ismanufacturerreq", "ismanufactureyearreq", "isdestructionapprovalduringprocessing", "isautodestructionapprovedonrepatallownerexpired", "iscannibaliseparts", "isinservicetesting", "isrhd", "issimrecoveryatdestruction", "isusecase4") VALUES (coalesce($2, false), coalesce($3, false), coalesce($4, false), coalesce($5, false), coalesce($6, false), coalesce($7, false), coalesce($8, false), coalesce($9, false), coalesce($10, false), coalesce($11, false), coalesce($12, false), coalesce($13, false), coalesce($14, false), coalesce($15, false), coalesce($16, false), coalesce($17, false)) RETURNING t."servicecontractid" INTO "usp_saveservicecontract_checkin"."servicecontractid";
    ELSE
        UPDATE dbo."servicecontract" AS t SET "isassetmodelreq" = coalesce($2, false), "isbadgeclientreq" = coalesce($3, false), "islabelclientreq" = coalesce($4, false), "ismanufacturerserialnoreq" = coalesce($5, false), "ismoduleserialnoreq" = coalesce($6, false), "isautodestructionapprovedoncheckin" = coalesce($7, false), "ischeckinphotoreq" = coalesce($8, false), "ismanufacturerreq" = coalesce($9, false), "ismanufactureyearreq" = coalesce($10, false), "isdestructionapprovalduringprocessing" = coalesce($11, false), "isautodestructionapprovedonrepatallownerexpired" = coalesce($12, false), "iscannibaliseparts" = coalesce($13, false), "isinservicetesting" = coalesce($14, false), "isrhd" = coalesce($15, false), "issimrecoveryatdestruction" = coalesce($16, false), "isusecase4" = coalesce($17, false) WHERE t."servicecontractid" = $1;
    END IF;
END $$;

-- Silos/ServiceContract_UpdateAssetType
CREATE FUNCTION dbo."usp_processservicecontract_updateassettype"()
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    INSERT INTO dbo.ProcessLog (ProcName, KeyID, ParameterText) VALUES ('usp_ProcessServiceContract_UpdateAssetType', NULL, NULL);
END $$;

-- ----------------------------------------------------------------------------------------------------
-- ServiceContractModel
-- ----------------------------------------------------------------------------------------------------

-- Silos/ServiceContractAssignment
CREATE FUNCTION dbo."usp_saveservicecontractassignment"("manufacturerid" integer DEFAULT NULL, INOUT "servicecontractassignmentid" integer DEFAULT NULL, "manufactureyearfrom" integer DEFAULT NULL, "manufactureyearto" integer DEFAULT NULL, "modelgroupid" integer DEFAULT NULL, "servicecontractid" integer DEFAULT NULL, "isinclunknownmanufactureyear" boolean DEFAULT NULL, "assetmodelid" integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $2 IS NULL OR $2 = 0 THEN
        INSERT INTO dbo."servicecontractassignment" AS t ("manufacturerid", "manufactureyearfrom", "manufactureyearto", "modelgroupid", "servicecontractid", "isinclunknownmanufactureyear", "assetmodelid") VALUES ($1, $3, $4, $5, $6, coalesce($7, false), $8) RETURNING t."servicecontractassignmentid" INTO "usp_saveservicecontractassignment"."servicecontractassignmentid";
    ELSE
        UPDATE dbo."servicecontractassignment" AS t SET "manufacturerid" = $1, "manufactureyearfrom" = $3, "manufactureyearto" = $4, "modelgroupid" = $5, "servicecontractid" = $6, "isinclunknownmanufactureyear" = coalesce($7, false), "assetmodelid" = $8 WHERE t."servicecontractassignmentid" = $2;
    END IF;
END $$;

-- Silos/ServiceContractAssignment
CREATE FUNCTION dbo."usp_deleteservicecontractassignment"("servicecontractassignmentid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    DELETE FROM dbo."servicecontractassignment" t WHERE t."servicecontractassignmentid" = $1;
END $$;

-- ----------------------------------------------------------------------------------------------------
-- ServiceItem
-- ----------------------------------------------------------------------------------------------------

-- Silos/ServiceContractFile
CREATE FUNCTION dbo."usp_deleteservicecontractfile"("servicecontractfileid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    DELETE FROM dbo."servicecontractfile" t WHERE t."servicecontractfileid" = $1;
END $$;

-- ----------------------------------------------------------------------------------------------------
-- ServiceItemFailureCategory
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- ServiceItemType
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- ServiceType
-- ----------------------------------------------------------------------------------------------------

-- Silos/ServiceContractModel
CREATE TYPE dbo."usp_getservicecontractmodel_row" AS ("assetmodelid" integer, "assetmodelname" text, "servicecontractid" integer, "servicecontractmodelid" integer);
CREATE FUNCTION dbo."usp_getservicecontractmodel"("servicecontractid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getservicecontractmodel_row" LANGUAGE sql STABLE AS $$
    SELECT t."assetmodelid",
           (SELECT x."assetmodelname" FROM dbo."assetmodel" x WHERE x."assetmodelid" = t."assetmodelid"),
           t."servicecontractid",
           t."servicecontractmodelid"
    FROM dbo."servicecontractmodel" t
    WHERE ($1 IS NULL OR t."servicecontractid" = $1)
    ORDER BY t."servicecontractmodelid"
$$;

-- Silos/ServiceContractModel
CREATE FUNCTION dbo."usp_saveservicecontractmodel"("assetmodelid" integer DEFAULT NULL, "servicecontractid" integer DEFAULT NULL, INOUT "servicecontractmodelid" integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $3 IS NULL OR $3 = 0 THEN
        INSERT INTO dbo."servicecontractmodel" AS t ("assetmodelid", "servicecontractid") VALUES ($1, $2) RETURNING t."servicecontractmodelid" INTO "usp_saveservicecontractmodel"."servicecontractmodelid";
    ELSE
        UPDATE dbo."servicecontractmodel" AS t SET "assetmodelid" = $1, "servicecontractid" = $2 WHERE t."servicecontractmodelid" = $3;
    END IF;
END $$;

-- Silos/ServiceContractModel
CREATE FUNCTION dbo."usp_deleteservicecontractmodel"("servicecontractmodelid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    DELETE FROM dbo."servicecontractmodel" t WHERE t."servicecontractmodelid" = $1;
END $$;

-- ----------------------------------------------------------------------------------------------------
-- SmartMeterGroup
-- ----------------------------------------------------------------------------------------------------

-- Silos/ServiceItem
CREATE FUNCTION dbo."usp_deleteserviceitem"("serviceitemid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    DELETE FROM dbo."serviceitem" t WHERE t."serviceitemid" = $1;
END $$;

-- Silos/ServiceItem_SortOrder
CREATE FUNCTION dbo."usp_saveserviceitem_sortorder"(INOUT "serviceitemid" integer DEFAULT NULL, "sortorder" integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $1 IS NULL OR $1 = 0 THEN
        INSERT INTO dbo."serviceitem" AS t ("sortorder") VALUES ($2) RETURNING t."serviceitemid" INTO "usp_saveserviceitem_sortorder"."serviceitemid";
    ELSE
        UPDATE dbo."serviceitem" AS t SET "sortorder" = $2 WHERE t."serviceitemid" = $1;
    END IF;
END $$;

-- ----------------------------------------------------------------------------------------------------
-- StockLocation
-- ----------------------------------------------------------------------------------------------------

-- Silos/ServiceItemFailureCategory
CREATE FUNCTION dbo."usp_saveserviceitemfailurecategory"("failurecategoryid" integer DEFAULT NULL, "failuretypeid" integer DEFAULT NULL, "isrepairable" boolean DEFAULT NULL, "iswarranty" boolean DEFAULT NULL, INOUT "serviceitemfailurecategoryid" integer DEFAULT NULL, "serviceitemid" integer DEFAULT NULL, "warrantyyear" integer DEFAULT NULL, "isactive" boolean DEFAULT NULL, "isphotoreqonnonrepairablefailure" boolean DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $5 IS NULL OR $5 = 0 THEN
        INSERT INTO dbo."serviceitemfailurecategory" AS t ("failurecategoryid", "failuretypeid", "isrepairable", "iswarranty", "serviceitemid", "warrantyyear", "isactive", "isphotoreqonnonrepairablefailure") VALUES ($1, $2, coalesce($3, false), coalesce($4, false), $6, $7, coalesce($8, false), coalesce($9, false)) RETURNING t."serviceitemfailurecategoryid" INTO "usp_saveserviceitemfailurecategory"."serviceitemfailurecategoryid";
    ELSE
        UPDATE dbo."serviceitemfailurecategory" AS t SET "failurecategoryid" = $1, "failuretypeid" = $2, "isrepairable" = coalesce($3, false), "iswarranty" = coalesce($4, false), "serviceitemid" = $6, "warrantyyear" = $7, "isactive" = coalesce($8, false), "isphotoreqonnonrepairablefailure" = coalesce($9, false) WHERE t."serviceitemfailurecategoryid" = $5;
    END IF;
END $$;

-- Silos/ServiceItemFailureCategory
CREATE FUNCTION dbo."usp_deleteserviceitemfailurecategory"("serviceitemfailurecategoryid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    DELETE FROM dbo."serviceitemfailurecategory" t WHERE t."serviceitemfailurecategoryid" = $1;
END $$;

-- ----------------------------------------------------------------------------------------------------
-- StockLocationMovement
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- StockLocationStatus
-- ----------------------------------------------------------------------------------------------------

-- Silos/ServiceType_All
CREATE TYPE dbo."usp_getservicetype_all_row" AS ("servicetypefullname" text, "servicetypeid" integer, "servicetypename" text);

-- ----------------------------------------------------------------------------------------------------
-- StockLocationType
-- ----------------------------------------------------------------------------------------------------

-- Silos/SmartMeterGroup
CREATE TYPE dbo."usp_getsmartmetergroup_row" AS ("smartmetergroupid" integer, "smartmetergroupname" text);
CREATE FUNCTION dbo."usp_getsmartmetergroup"()
RETURNS SETOF dbo."usp_getsmartmetergroup_row" LANGUAGE sql STABLE AS $$
    SELECT t."smartmetergroupid",
           t."smartmetergroupname"
    FROM dbo."smartmetergroup" t
    ORDER BY t."smartmetergroupid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- StockTake
-- ----------------------------------------------------------------------------------------------------

-- Silos/StockLocation
CREATE FUNCTION dbo."usp_deletestocklocation"("stocklocationid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    DELETE FROM dbo."stocklocation" t WHERE t."stocklocationid" = $1;
END $$;

-- Silos/StockLocation_CheckInArea
CREATE TYPE dbo."usp_getstocklocation_checkinarea_row" AS ("stockcagedefaultlayercount" integer, "stocklocationstocklocationname" text, "locationid" integer);
CREATE FUNCTION dbo."usp_getstocklocation_checkinarea"("locationid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getstocklocation_checkinarea_row" LANGUAGE sql STABLE AS $$
    SELECT t."stockcagedefaultlayercount",
           (SELECT x."locationname" FROM dbo."location" x WHERE x."locationid" = t."stocklocationstocklocationid"),
           t."locationid"
    FROM dbo."stocklocation" t
    WHERE ($1 IS NULL OR t."locationid" = $1)
    ORDER BY t."stocklocationid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- StocktakeAsset
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- StocktakeAssetAudit
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- StocktakeAssetAuditImport
-- ----------------------------------------------------------------------------------------------------

-- Silos/StockLocationType_SimpleList
CREATE TYPE dbo."usp_getstocklocationtype_simplelist_row" AS ("stocklocationtypeid" integer, "stocklocationtypename" text);
CREATE FUNCTION dbo."usp_getstocklocationtype_simplelist"()
RETURNS SETOF dbo."usp_getstocklocationtype_simplelist_row" LANGUAGE sql STABLE AS $$
    SELECT t."stocklocationtypeid",
           t."stocklocationtypename"
    FROM dbo."stocklocationtype" t
    ORDER BY t."stocklocationtypeid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- StocktakeItem
-- ----------------------------------------------------------------------------------------------------

-- Silos/StockTake_Simple
CREATE TYPE dbo."usp_getstocktake_simple_row" AS ("stocktakeid" integer, "stocktakefullname" text, "isstockcageassetwithoutresort" boolean, "isdispatchpalletassetwithresort" boolean);
CREATE FUNCTION dbo."usp_getstocktake_simple"("stocktakeid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getstocktake_simple_row" LANGUAGE sql STABLE AS $$
    SELECT t."stocktakeid",
           t."stocktakefullname",
           t."isstockcageassetwithoutresort",
           t."isdispatchpalletassetwithresort"
    FROM dbo."stocktake" t
    WHERE ($1 IS NULL OR t."stocktakeid" = $1)
    ORDER BY t."stocktakeid"
$$;

-- Silos/Stocktake_SimpleList
CREATE TYPE dbo."usp_getstocktake_simplelist_row" AS ("stocktakeid" integer, "locationid" integer, "stocktakefullref" text, "stocktaketypeid" integer);
CREATE FUNCTION dbo."usp_getstocktake_simplelist"("locationid" integer DEFAULT NULL, "stocktaketypeid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getstocktake_simplelist_row" LANGUAGE sql STABLE AS $$
    SELECT t."stocktakeid",
           t."locationid",
           t."stocktakefullref",
           t."stocktaketypeid"
    FROM dbo."stocktake" t
    WHERE ($1 IS NULL OR t."locationid" = $1)
      AND ($2 IS NULL OR t."stocktaketypeid" = $2)
    ORDER BY t."stocktakeid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- StocktakeItemStatus
-- ----------------------------------------------------------------------------------------------------

-- Silos/StocktakeAsset_WebList
CREATE TYPE dbo."usp_getstocktakeasset_weblist_row" AS ("assetserialno" text, "stocktakeassetid" integer, "webuid" integer);
CREATE FUNCTION dbo."usp_getstocktakeasset_weblist"("webuid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getstocktakeasset_weblist_row" LANGUAGE sql STABLE AS $$
    SELECT t."assetserialno",
           t."stocktakeassetid",
           t."webuid"
    FROM dbo."stocktakeasset" t
    ORDER BY t."stocktakeassetid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- StocktakeStatus
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- StocktakeStockLocation
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- StocktakeType
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- TemplateFile
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- Title
-- ----------------------------------------------------------------------------------------------------

-- Silos/StocktakeStatus
CREATE TYPE dbo."usp_getstocktakestatus_row" AS ("stocktakestatusid" integer, "stocktakestatusname" text);
CREATE FUNCTION dbo."usp_getstocktakestatus"()
RETURNS SETOF dbo."usp_getstocktakestatus_row" LANGUAGE sql STABLE AS $$
    SELECT t."stocktakestatusid",
           t."stocktakestatusname"
    FROM dbo."stocktakestatus" t
    ORDER BY t."stocktakestatusid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- TrafficLight
-- ----------------------------------------------------------------------------------------------------

-- Silos/StocktakeStockLocation
CREATE FUNCTION dbo."usp_deletestocktakestocklocation"("stocktakestocklocationid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    DELETE FROM dbo."stocktakestocklocation" t WHERE t."stocktakestocklocationid" = $1;
END $$;

-- ----------------------------------------------------------------------------------------------------
-- TwoFactorDevice
-- ----------------------------------------------------------------------------------------------------

-- Silos/StocktakeType
CREATE TYPE dbo."usp_getstocktaketype_row" AS ("stocktaketypeid" integer, "stocktaketypename" text, "isstocklocation" boolean, "isnotassetaudit" boolean, "isassetaudit" boolean);
CREATE FUNCTION dbo."usp_getstocktaketype"("stocktaketypeid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getstocktaketype_row" LANGUAGE sql STABLE AS $$
    SELECT t."stocktaketypeid",
           t."stocktaketypename",
           t."isstocklocation",
           t."isnotassetaudit",
           t."isassetaudit"
    FROM dbo."stocktaketype" t
    WHERE ($1 IS NULL OR t."stocktaketypeid" = $1)
    ORDER BY t."stocktaketypeid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- UndoDispatchApprovalImport
-- ----------------------------------------------------------------------------------------------------

-- Silos/TemplateFile
CREATE FUNCTION dbo."usp_deletetemplatefile"("templatefileid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    DELETE FROM dbo."templatefile" t WHERE t."templatefileid" = $1;
END $$;

-- ----------------------------------------------------------------------------------------------------
-- UndoDispatchApproval
-- ----------------------------------------------------------------------------------------------------

-- Silos/Title
CREATE TYPE dbo."usp_gettitle_row" AS ("titleid" integer, "titlename" text);
CREATE FUNCTION dbo."usp_gettitle"()
RETURNS SETOF dbo."usp_gettitle_row" LANGUAGE sql STABLE AS $$
    SELECT t."titleid",
           t."titlename"
    FROM dbo."title" t
    ORDER BY t."titleid"
$$;

-- Silos/Title
CREATE FUNCTION dbo."usp_savetitle"(INOUT "titleid" integer DEFAULT NULL, "titlename" text DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $1 IS NULL OR $1 = 0 THEN
        INSERT INTO dbo."title" AS t ("titlename") VALUES ($2) RETURNING t."titleid" INTO "usp_savetitle"."titleid";
    ELSE
        UPDATE dbo."title" AS t SET "titlename" = $2 WHERE t."titleid" = $1;
    END IF;
END $$;

-- ----------------------------------------------------------------------------------------------------
-- UndoRepatAssetActionImport
-- ----------------------------------------------------------------------------------------------------

-- Silos/TrafficLight
CREATE TYPE dbo."usp_system_gettrafficlight_row" AS ("adminname" text, "backcolorhex" text, "forecolorhex" text, "isamber" boolean, "isblack" boolean, "isblue" boolean, "isbrown" boolean, "iscyan" boolean, "isdarkblue" boolean, "isdarkgrey" boolean, "isgreen" boolean, "isgrey" boolean, "isgreyedout" boolean, "islightpurple" boolean, "ispurple" boolean, "isred" boolean, "iswhite" boolean, "isyellow" boolean, "trafficlightid" integer, "trafficlightname" text, "isdarkbrown" boolean, "isdarkgreen" boolean, "isdarkpurple" boolean, "islightblue" boolean, "islightbrown" boolean, "islightcyan" boolean, "islightgreen" boolean, "islightturqouise" boolean, "ismagenta" boolean, "isorange" boolean, "ispaleblue" boolean, "ispink" boolean, "isroyalblue" boolean, "issalmon" boolean, "isteal" boolean, "isturquoise" boolean);
CREATE FUNCTION dbo."usp_system_gettrafficlight"("trafficlightid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_system_gettrafficlight_row" LANGUAGE sql STABLE AS $$
    SELECT t."adminname",
           t."backcolorhex",
           t."forecolorhex",
           t."isamber",
           t."isblack",
           t."isblue",
           t."isbrown",
           t."iscyan",
           t."isdarkblue",
           t."isdarkgrey",
           t."isgreen",
           t."isgrey",
           t."isgreyedout",
           t."islightpurple",
           t."ispurple",
           t."isred",
           t."iswhite",
           t."isyellow",
           t."trafficlightid",
           t."trafficlightname",
           t."isdarkbrown",
           t."isdarkgreen",
           t."isdarkpurple",
           t."islightblue",
           t."islightbrown",
           t."islightcyan",
           t."islightgreen",
           t."islightturqouise",
           t."ismagenta",
           t."isorange",
           t."ispaleblue",
           t."ispink",
           t."isroyalblue",
           t."issalmon",
           t."isteal",
           t."isturquoise"
    FROM dbo."trafficlight" t
    WHERE ($1 IS NULL OR t."trafficlightid" = $1)
    ORDER BY t."trafficlightid"
$$;

-- ----------------------------------------------------------------------------------------------------
-- UndoRepatAssetAction
-- ----------------------------------------------------------------------------------------------------

-- Silos/TwoFactorDevice_Overnight
CREATE FUNCTION dbo."usp_system_processtwofactordevice_overnight"()
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    INSERT INTO dbo.ProcessLog (ProcName, KeyID, ParameterText) VALUES ('usp_System_ProcessTwoFactorDevice_Overnight', NULL, NULL);
END $$;

-- ----------------------------------------------------------------------------------------------------
-- VATRate
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- VATType
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- WebsiteAction
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- WorkflowType
-- ----------------------------------------------------------------------------------------------------

-- ----------------------------------------------------------------------------------------------------
-- YNAnswer
-- ----------------------------------------------------------------------------------------------------

-- Silos/VATRate
CREATE FUNCTION dbo."usp_deletevatrate"("vatrateid" integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    DELETE FROM dbo."vatrate" t WHERE t."vatrateid" = $1;
END $$;

-- Silos/VATType
CREATE TYPE dbo."usp_getvattype_row" AS ("vattypeid" integer, "vattypename" text);
CREATE FUNCTION dbo."usp_getvattype"()
RETURNS SETOF dbo."usp_getvattype_row" LANGUAGE sql STABLE AS $$
    SELECT t."vattypeid",
           t."vattypename"
    FROM dbo."vattype" t
    ORDER BY t."vattypeid"
$$;

-- Silos/WebsiteAction
CREATE TYPE dbo."usp_system_getwebsiteaction_row" AS ("addedbyuserdisplayname" text, "addeddatetime" timestamp, "iswebsiteoffline" boolean);
CREATE FUNCTION dbo."usp_system_getwebsiteaction"()
RETURNS SETOF dbo."usp_system_getwebsiteaction_row" LANGUAGE sql STABLE AS $$
    SELECT t."addedbyuserdisplayname",
           t."addeddatetime",
           t."iswebsiteoffline"
    FROM dbo."websiteaction" t
    ORDER BY t."websiteactionid"
$$;

-- Silos/YNAnswer_PassFail
CREATE TYPE dbo."usp_getynanswer_passfail_row" AS ("ynanswerid" integer, "ynanswername" text);
CREATE FUNCTION dbo."usp_getynanswer_passfail"()
RETURNS SETOF dbo."usp_getynanswer_passfail_row" LANGUAGE sql STABLE AS $$
    SELECT t."ynanswerid",
           t."ynanswername"
    FROM dbo."ynanswer" t
    ORDER BY t."ynanswerid"
$$;
