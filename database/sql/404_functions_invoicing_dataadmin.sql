-- Invoicing and Data Admin by hand: Debit & Credit Line Types in their sort order with who last changed
-- them, and the seed model the Gas Regulator check-in gives. 210_functions_silos.sql leaves these procedures to this file.

-- The fixed model of the Gas Regulator check-in (Enums.AssetModel.DomesticRegulator, chosen with
-- Enums.AssetType.GasRegulator) is a model of that type, so the lists of a type's models hold it.
UPDATE dbo.assetmodel SET assettypeid = 2, isactive = true WHERE assetmodelid = 3000 AND assettypeid IS NULL;

-- Line types saved before they took a sort order are numbered after the others of their invoice type.
UPDATE dbo.debitcreditinvoicelinetype t SET sortorder = n.sortorder
FROM (SELECT x.debitcreditinvoicelinetypeid,
             (SELECT coalesce(max(y.sortorder), 0) FROM dbo.debitcreditinvoicelinetype y WHERE y.invoicetypeid IS NOT DISTINCT FROM x.invoicetypeid)
             + row_number() OVER (PARTITION BY x.invoicetypeid ORDER BY x.debitcreditinvoicelinetypeid) AS sortorder
      FROM dbo.debitcreditinvoicelinetype x WHERE x.sortorder IS NULL) n
WHERE t.debitcreditinvoicelinetypeid = n.debitcreditinvoicelinetypeid;

-- Silos/DebitCreditInvoiceLineType: a new line type goes last in its invoice type's order; each save records who
-- saved it and when.
CREATE FUNCTION dbo.usp_SaveDebitCreditInvoiceLineType(INOUT DebitCreditInvoiceLineTypeID integer DEFAULT NULL,
        InvoiceTypeID integer DEFAULT NULL, IsNCRRefReq boolean DEFAULT NULL, LineTypeName text DEFAULT NULL,
        NominalCodeID integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $1 IS NULL OR $1 = 0 THEN
        INSERT INTO dbo.debitcreditinvoicelinetype AS t (invoicetypeid, isncrrefreq, linetypename, nominalcodeid, sortorder)
        VALUES ($2, coalesce($3, false), $4, $5,
                (SELECT coalesce(max(x.sortorder), 0) + 1 FROM dbo.debitcreditinvoicelinetype x WHERE x.invoicetypeid IS NOT DISTINCT FROM $2))
        RETURNING t.debitcreditinvoicelinetypeid INTO usp_SaveDebitCreditInvoiceLineType.DebitCreditInvoiceLineTypeID;
    ELSE
        UPDATE dbo.debitcreditinvoicelinetype t SET invoicetypeid = $2, isncrrefreq = coalesce($3, false), linetypename = $4, nominalcodeid = $5
        WHERE t.debitcreditinvoicelinetypeid = $1;
    END IF;
    UPDATE dbo.debitcreditinvoicelinetype t SET lastupdateddatetime = localtimestamp,
        lastupdatedbyuserinitals = dbo.fn_CurrentUserInitials()
    WHERE t.debitcreditinvoicelinetypeid = $1;
END $$;

-- Silos/DebitCreditInvoiceLineType_SortOrder: the list's ^/V saves a line type's new place.
CREATE FUNCTION dbo.usp_SaveDebitCreditInvoiceLineType_SortOrder(INOUT DebitCreditInvoiceLineTypeID integer DEFAULT NULL,
        SortOrder integer DEFAULT NULL)
LANGUAGE sql AS $$
    UPDATE dbo.debitcreditinvoicelinetype t SET sortorder = $2, lastupdateddatetime = localtimestamp,
        lastupdatedbyuserinitals = dbo.fn_CurrentUserInitials()
    WHERE t.debitcreditinvoicelinetypeid = $1
    RETURNING t.debitcreditinvoicelinetypeid;
$$;

-- Silos/DebitCreditInvoiceLineType_List: an invoice type's line types in their sort order, with their nominal code.
CREATE TYPE dbo."usp_getdebitcreditinvoicelinetype_list_row" AS ("debitcreditinvoicelinetypeid" integer, "invoicetypeid" integer, "invoicetypename" text, "isncrrefreq" boolean, "lastupdatedbyuserinitals" text, "linetypename" text, "sortorder" integer, "nominalcode" text, "lastupdateddatetime" timestamp);
CREATE FUNCTION dbo.usp_GetDebitCreditInvoiceLineType_List(InvoiceTypeID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getdebitcreditinvoicelinetype_list_row" LANGUAGE sql STABLE AS $$
    SELECT t.debitcreditinvoicelinetypeid, t.invoicetypeid,
           (SELECT x.invoicetypename FROM dbo.invoicetype x WHERE x.invoicetypeid = t.invoicetypeid), t.isncrrefreq,
           t.lastupdatedbyuserinitals, t.linetypename, t.sortorder,
           coalesce((SELECT x.nominalcode FROM dbo.nominalcode x WHERE x.nominalcodeid = t.nominalcodeid), t.nominalcode),
           t.lastupdateddatetime
    FROM dbo.debitcreditinvoicelinetype t
    WHERE ($1 IS NULL OR t.invoicetypeid = $1)
    ORDER BY t.sortorder NULLS LAST, t.debitcreditinvoicelinetypeid
$$;

-- Silos/ClientAsset_TorviNo_ImportCount (Import TorviNo Limited Assets' commit asks first): what the commit would do with
-- the valid rows: the client's serial numbers it adds, those whose asset type it changes; it deletes none.
CREATE TYPE dbo."usp_getclientasset_torvino_importcount_row" AS ("addcount" integer, "deletecount" integer, "updatecount" integer);
CREATE FUNCTION dbo.usp_GetClientAsset_TorviNo_ImportCount()
RETURNS SETOF dbo."usp_getclientasset_torvino_importcount_row" LANGUAGE sql STABLE AS $$
    SELECT count(*) FILTER (WHERE a.clientassetid IS NULL)::int, 0,
           count(*) FILTER (WHERE a.clientassetid IS NOT NULL AND a.assettypeid IS DISTINCT FROM t.assettypeid)::int
    FROM dbo.clientassetimport_torvino i
    LEFT JOIN dbo.assettype t ON upper(t.assettypename) = upper(i."AssetType")
    LEFT JOIN dbo.clientasset a ON a.clientid = i."ClientID" AND upper(a.assetserialno) = upper(i."SerialNumber")
    WHERE i."IsValid"
$$;

-- Silos/ClientAsset_SummaryList (Asset Owner Summary): the clients' assets counted per client, asset type, model and
-- manufacturer, by the filters given.
CREATE TYPE dbo."usp_getclientasset_summarylist_row" AS ("assetmodelid" integer, "assetmodelname" text, "assettypeid" integer, "assettypename" text, "clientassetcount" integer, "clientid" integer, "clientname" text, "manufacturerid" integer, "manufacturername" text);
CREATE FUNCTION dbo.usp_GetClientAsset_SummaryList(AssetModelID integer DEFAULT NULL, AssetTypeID integer DEFAULT NULL,
        ClientID integer DEFAULT NULL, ManufacturerID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getclientasset_summarylist_row" LANGUAGE sql STABLE AS $$
    SELECT t.assetmodelid, (SELECT x.assetmodelname FROM dbo.assetmodel x WHERE x.assetmodelid = t.assetmodelid),
           t.assettypeid, (SELECT x.assettypename FROM dbo.assettype x WHERE x.assettypeid = t.assettypeid), count(*)::int,
           t.clientid, (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.clientid),
           t.manufacturerid, (SELECT x.manufacturername FROM dbo.manufacturer x WHERE x.manufacturerid = t.manufacturerid)
    FROM dbo.clientasset t
    WHERE ($1 IS NULL OR t.assetmodelid = $1) AND ($2 IS NULL OR t.assettypeid = $2) AND ($3 IS NULL OR t.clientid = $3)
      AND ($4 IS NULL OR t.manufacturerid = $4)
    GROUP BY t.clientid, t.assettypeid, t.assetmodelid, t.manufacturerid
    ORDER BY 7, 4, 2
$$;

-- Silos/ServiceItemFailureCategory (Service Step Failure Category): a step's failure category with its step's name, type
-- and contract and whether an asset's step of it was processed, as the step has them (usp_GetServiceItem, 341), and the
-- invoicing flags of its failure category (as the contract's list, 427).
CREATE TYPE dbo."usp_getserviceitemfailurecategory_row" AS ("failurecategoryid" integer, "failuretypeid" integer, "isrepairable" boolean, "iswarranty" boolean, "serviceitemfailurecategoryid" integer, "serviceitemid" integer, "warrantyyear" integer, "serviceitemtypeid" integer, "serviceitemfullname" text, "hasprocessedassetserviceitem" boolean, "isactive" boolean, "servicecontractid" integer, "isinvoiceasmajorrepair" boolean, "isinvoiceaspaintrepairboss" boolean, "isinvoiceaspaintrepaircannister" boolean, "isphotoreqonnonrepairablefailure" boolean);
CREATE FUNCTION dbo.usp_GetServiceItemFailureCategory(ServiceItemFailureCategoryID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getserviceitemfailurecategory_row" LANGUAGE sql STABLE AS $$
    SELECT t.failurecategoryid, t.failuretypeid, t.isrepairable, t.iswarranty, t.serviceitemfailurecategoryid, t.serviceitemid,
           t.warrantyyear, coalesce(i.serviceitemtypeid, t.serviceitemtypeid), coalesce(i.serviceitemname, t.serviceitemfullname),
           EXISTS (SELECT 1 FROM dbo.assetserviceitem s WHERE s.serviceitemid = t.serviceitemid AND s.processeddatetime IS NOT NULL),
           t.isactive, coalesce(i.servicecontractid, t.servicecontractid), coalesce(f.isinvoiceasmajorrepair, false),
           coalesce(f.isinvoiceaspaintrepairboss, false), coalesce(f.isinvoiceaspaintrepaircannister, false), t.isphotoreqonnonrepairablefailure
    FROM dbo.serviceitemfailurecategory t LEFT JOIN dbo.serviceitem i ON i.serviceitemid = t.serviceitemid
    LEFT JOIN dbo.failurecategory f ON f.failurecategoryid = t.failurecategoryid
    WHERE ($1 IS NULL OR t.serviceitemfailurecategoryid = $1)
    ORDER BY t.serviceitemfailurecategoryid
$$;
