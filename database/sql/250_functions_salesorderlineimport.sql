-- Consignment order lines import (ExcelImport_SalesOrderLine.Editor, SalesOrderLineImport.Details), written by
-- hand. The editor bulk-copies the workbook's rows into SalesOrderLineImport (columns named, in their case, as
-- the import's DataTable: RowNo, AssetSerialNo ... IsValid, ErrorMessage, SalesOrderID), then Validate marks
-- each row valid or invalid with its reasons, ValidImport/InvalidImport list them, Commit adds the valid rows
-- to the order as its lines and Delete/DeleteInvalid clear the rows. The order's import counts and flags
-- (SalesOrder.Details' buttons) are kept with the rows. 210_functions_silos.sql leaves these procedures here.

ALTER TABLE dbo.salesorderlineimport
    ADD COLUMN IF NOT EXISTS "RowNo" integer,
    ADD COLUMN IF NOT EXISTS "AssetSerialNo" varchar(25),
    ADD COLUMN IF NOT EXISTS "SuggestedOwnerClientName" varchar(50),
    ADD COLUMN IF NOT EXISTS "AssetTypeName" varchar(25),
    ADD COLUMN IF NOT EXISTS "AssetModelName" varchar(50),
    ADD COLUMN IF NOT EXISTS "ManufacturerName" varchar(50),
    ADD COLUMN IF NOT EXISTS "ManufactureYear" integer,
    ADD COLUMN IF NOT EXISTS "ServiceContractName" varchar(50),
    ADD COLUMN IF NOT EXISTS "ClientPalletRef" varchar(25),
    ADD COLUMN IF NOT EXISTS "IsValid" boolean,
    ADD COLUMN IF NOT EXISTS "ErrorMessage" varchar(1000),
    ADD COLUMN IF NOT EXISTS "SalesOrderID" integer;
ALTER TABLE dbo.salesorder ALTER COLUMN hasnosalesorderlineimport SET DEFAULT true;

-- The order's import counts and flags, from its import rows and lines.
CREATE FUNCTION dbo.SalesOrderLineImport_SetCounts(SalesOrderID integer)
RETURNS void LANGUAGE sql AS $$
    UPDATE dbo.salesorder o SET
        salesorderlineimport_validcount = c.valid, salesorderlineimport_invalidcount = c.invalid,
        hasvalidimport = c.valid > 0, hasinvalidimport = c.invalid > 0,
        hassalesorderlineimport = c.valid + c.invalid > 0, hasnosalesorderlineimport = c.valid + c.invalid = 0,
        hassalesorderline = EXISTS (SELECT 1 FROM dbo.salesorderline l WHERE l.salesorderid = o.salesorderid)
    FROM (SELECT count(*) FILTER (WHERE i."IsValid")::int AS valid, count(*) FILTER (WHERE NOT i."IsValid")::int AS invalid
          FROM dbo.salesorderlineimport i WHERE i."SalesOrderID" = $1) c
    WHERE o.salesorderid = $1;
$$;

CREATE FUNCTION dbo.usp_ProcessSalesOrderLineImport_Delete(SalesOrderID integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    DELETE FROM dbo.salesorderlineimport i WHERE i."SalesOrderID" = $1;
    PERFORM dbo.SalesOrderLineImport_SetCounts($1);
END $$;

CREATE FUNCTION dbo.usp_ProcessSalesOrderLineImport_DeleteInvalid(SalesOrderID integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    DELETE FROM dbo.salesorderlineimport i WHERE i."SalesOrderID" = $1 AND NOT coalesce(i."IsValid", false);
    PERFORM dbo.SalesOrderLineImport_SetCounts($1);
END $$;

-- Each row's reasons, one a line: a serial number is required, once in the file and once on the order; the
-- names given must be those of an asset type, model (of that type), manufacturer, service contract (of the
-- order's client) and client.
CREATE FUNCTION dbo.usp_ProcessSalesOrderLineImport_Validate(SalesOrderID integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE
    v_clientid integer;
BEGIN
    SELECT o.consignmentclientid INTO v_clientid FROM dbo.salesorder o WHERE o.salesorderid = $1;
    IF NOT FOUND THEN
        RAISE EXCEPTION '*The consignment order % does not exist', $1;
    END IF;
    UPDATE dbo.salesorderlineimport i SET "AssetSerialNo" = nullif(btrim(i."AssetSerialNo"), '')
    WHERE i."SalesOrderID" = $1;
    UPDATE dbo.salesorderlineimport i SET "ErrorMessage" = nullif(concat_ws(E'\n',
        CASE WHEN i."AssetSerialNo" IS NULL THEN 'The serial number is required' END,
        CASE WHEN (SELECT count(*) FROM dbo.salesorderlineimport d WHERE d."SalesOrderID" = $1
                   AND upper(d."AssetSerialNo") = upper(i."AssetSerialNo")) > 1
             THEN 'The serial number is in the file more than once' END,
        CASE WHEN EXISTS (SELECT 1 FROM dbo.salesorderline l WHERE l.salesorderid = $1
                          AND upper(l.assetserialno) = upper(i."AssetSerialNo"))
             THEN 'The serial number is already on this consignment order' END,
        CASE WHEN i."AssetTypeName" IS NOT NULL AND NOT EXISTS (SELECT 1 FROM dbo.assettype t
                  WHERE upper(t.assettypename) = upper(btrim(i."AssetTypeName")))
             THEN 'Asset type ''' || i."AssetTypeName" || ''' does not exist' END,
        CASE WHEN i."AssetModelName" IS NOT NULL AND NOT EXISTS (SELECT 1 FROM dbo.assetmodel m
                  WHERE upper(m.assetmodelname) = upper(btrim(i."AssetModelName"))
                    AND (i."AssetTypeName" IS NULL OR m.assettypeid IS NULL OR m.assettypeid IN
                         (SELECT t.assettypeid FROM dbo.assettype t WHERE upper(t.assettypename) = upper(btrim(i."AssetTypeName")))))
             THEN 'Model ''' || i."AssetModelName" || ''' does not exist for this asset type' END,
        CASE WHEN i."ManufacturerName" IS NOT NULL AND NOT EXISTS (SELECT 1 FROM dbo.manufacturer m
                  WHERE upper(m.manufacturername) = upper(btrim(i."ManufacturerName")))
             THEN 'Manufacturer ''' || i."ManufacturerName" || ''' does not exist' END,
        CASE WHEN i."ManufactureYear" IS NOT NULL AND (i."ManufactureYear" < 1900 OR i."ManufactureYear" > extract(year FROM current_date))
             THEN 'The year of manufacture ' || i."ManufactureYear" || ' is not valid' END,
        CASE WHEN i."ServiceContractName" IS NOT NULL AND NOT EXISTS (SELECT 1 FROM dbo.servicecontract s
                  WHERE upper(s.servicecontractname) = upper(btrim(i."ServiceContractName"))
                    AND (s.clientid IS NULL OR s.clientid = v_clientid))
             THEN 'Service contract ''' || i."ServiceContractName" || ''' does not exist for the consignment client' END,
        CASE WHEN i."SuggestedOwnerClientName" IS NOT NULL AND NOT EXISTS (SELECT 1 FROM dbo.client c
                  WHERE upper(c.clientname) = upper(btrim(i."SuggestedOwnerClientName")))
             THEN 'Client ''' || i."SuggestedOwnerClientName" || ''' does not exist' END), '')
    WHERE i."SalesOrderID" = $1;
    UPDATE dbo.salesorderlineimport i SET "IsValid" = i."ErrorMessage" IS NULL WHERE i."SalesOrderID" = $1;
    PERFORM dbo.SalesOrderLineImport_SetCounts($1);
END $$;

CREATE TYPE dbo."usp_getsalesorderline_invalidimport_row" AS ("assetmodelname" text, "assetserialno" text, "assettypename" text, "importorderlineid" integer, "manufacturername" text, "manufactureyear" integer, "rowno" integer, "salesorderid" integer, "errormessage" text, "servicecontractname" text, "shorterrormessage" text, "clientpalletref" text, "suggestedownerclientname" text);
CREATE FUNCTION dbo.usp_GetSalesOrderLine_InvalidImport(SalesOrderID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_invalidimport_row" LANGUAGE sql STABLE AS $$
    SELECT i."AssetModelName", i."AssetSerialNo", i."AssetTypeName", i.salesorderlineimportid, i."ManufacturerName",
           i."ManufactureYear", i."RowNo", i."SalesOrderID", i."ErrorMessage", i."ServiceContractName",
           split_part(i."ErrorMessage", E'\n', 1) || CASE WHEN i."ErrorMessage" LIKE E'%\n%' THEN ' ...' ELSE '' END,
           i."ClientPalletRef", i."SuggestedOwnerClientName"
    FROM dbo.salesorderlineimport i
    WHERE i."SalesOrderID" = $1 AND NOT i."IsValid"
    ORDER BY i."RowNo"
$$;

CREATE TYPE dbo."usp_getsalesorderline_validimport_row" AS ("assetmodelname" text, "assetserialno" text, "assettypename" text, "importorderlineid" integer, "manufacturername" text, "manufactureyear" integer, "rowno" integer, "salesorderid" integer, "servicecontractname" text, "clientpalletref" text, "suggestedownerclientname" text);
CREATE FUNCTION dbo.usp_GetSalesOrderLine_ValidImport(SalesOrderID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_validimport_row" LANGUAGE sql STABLE AS $$
    SELECT i."AssetModelName", i."AssetSerialNo", i."AssetTypeName", i.salesorderlineimportid, i."ManufacturerName",
           i."ManufactureYear", i."RowNo", i."SalesOrderID", i."ServiceContractName", i."ClientPalletRef",
           i."SuggestedOwnerClientName"
    FROM dbo.salesorderlineimport i
    WHERE i."SalesOrderID" = $1 AND i."IsValid"
    ORDER BY i."RowNo"
$$;

-- The valid rows become the order's lines, expected assets of the open order at its delivery location (the
-- asset of that serial number where there is one); invalid rows must be resolved or discarded first.
CREATE FUNCTION dbo.usp_ProcessSalesOrderLine_Commit(SalesOrderID integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    IF EXISTS (SELECT 1 FROM dbo.salesorderlineimport i WHERE i."SalesOrderID" = $1 AND NOT coalesce(i."IsValid", false)) THEN
        RAISE EXCEPTION '*All invalid rows must be resolved or discarded before Assets can be added to the Consignment Order';
    END IF;
    INSERT INTO dbo.salesorderline (salesorderid, assetserialno, assetid, consignmentclientid, assettypeid, assettypename,
            originalassettypeid, assetmodelid, assetmodelname, originalassetmodelid, manufacturerid, manufacturername,
            originalmanufacturerid, manufactureyear, originalmanufactureyear, servicecontractid, originalservicecontractid,
            suggestedownerclientid, clientpalletref, salesorderno, assetmatchtypeid, filterassetmatchtypeid, assetstatusid, locationid)
    SELECT $1, i."AssetSerialNo", a.assetid, o.consignmentclientid, t.assettypeid, t.assettypename, t.assettypeid,
           m.assetmodelid, m.assetmodelname, m.assetmodelid, f.manufacturerid, f.manufacturername, f.manufacturerid,
           i."ManufactureYear", i."ManufactureYear", coalesce(s.servicecontractid, d.servicecontractid),
           coalesce(s.servicecontractid, d.servicecontractid), c.clientid, i."ClientPalletRef", o.salesorderno, 1, 1, 2, o.locationid
    FROM dbo.salesorderlineimport i
    JOIN dbo.salesorder o ON o.salesorderid = i."SalesOrderID"
    LEFT JOIN LATERAL (SELECT x.assetid FROM dbo.asset x WHERE upper(x.assetserialno) = upper(i."AssetSerialNo")
                       ORDER BY x.assetid DESC LIMIT 1) a ON true
    LEFT JOIN LATERAL (SELECT x.* FROM dbo.assettype x WHERE upper(x.assettypename) = upper(btrim(i."AssetTypeName")) LIMIT 1) t ON true
    LEFT JOIN LATERAL (SELECT x.* FROM dbo.assetmodel x WHERE upper(x.assetmodelname) = upper(btrim(i."AssetModelName"))
                       ORDER BY (x.assettypeid = t.assettypeid) DESC NULLS LAST LIMIT 1) m ON true
    LEFT JOIN LATERAL (SELECT x.* FROM dbo.manufacturer x WHERE upper(x.manufacturername) = upper(btrim(i."ManufacturerName")) LIMIT 1) f ON true
    LEFT JOIN LATERAL (SELECT x.* FROM dbo.servicecontract x WHERE upper(x.servicecontractname) = upper(btrim(i."ServiceContractName"))
                       ORDER BY (x.clientid = o.consignmentclientid) DESC NULLS LAST LIMIT 1) s ON true
    LEFT JOIN LATERAL (SELECT x.* FROM dbo.client x WHERE upper(x.clientname) = upper(btrim(i."SuggestedOwnerClientName")) LIMIT 1) c ON true
    -- no contract named: the client's default one for the asset type
    LEFT JOIN LATERAL (SELECT x.servicecontractid FROM dbo.servicecontract x WHERE x.clientid = o.consignmentclientid
                       AND x.assettypeid = t.assettypeid AND x.isdefault AND x.isactive ORDER BY x.servicecontractid LIMIT 1) d ON true
    WHERE i."SalesOrderID" = $1 AND i."IsValid"
    ORDER BY i."RowNo";
    PERFORM dbo.SalesOrderLineImport_SetCounts($1);
END $$;
