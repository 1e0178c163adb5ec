-- Stocktake asset audit import (screens ExcelImport_StocktakeAssetAudit.Editor and
-- StocktakeAssetAudit.Details): the sheet's serial numbers are bulk-copied into StocktakeAssetAuditImport
-- (its DataTable's columns, in their case), validated (a known asset, once in the sheet), and the valid
-- ones committed as the stocktake's asset audit: each becomes a StocktakeAssetAudit row, and the
-- stocktake's assets found there are marked found in the audit. Messages starting with '*' are shown
-- to the user. 210_functions_silos.sql leaves these procedures to this file.

ALTER TABLE dbo.stocktakeassetauditimport
    ADD COLUMN IF NOT EXISTS "RowNo" integer,
    ADD COLUMN IF NOT EXISTS "AssetSerialNo" varchar(20),
    ADD COLUMN IF NOT EXISTS "IsValid" boolean,
    ADD COLUMN IF NOT EXISTS "ErrorMessage" varchar(1000),
    ADD COLUMN IF NOT EXISTS "StocktakeID" integer;

-- The stocktake's import counts and flags.
CREATE FUNCTION dbo.stocktakeassetauditimport_calctotals(stocktakeid integer) RETURNS void LANGUAGE sql AS $$
    UPDATE dbo.stocktake t SET
        stocktakeassetauditimport_validcount = (SELECT count(*)::int FROM dbo.stocktakeassetauditimport i WHERE i."StocktakeID" = $1 AND i."IsValid"),
        stocktakeassetauditimport_invalidcount = (SELECT count(*)::int FROM dbo.stocktakeassetauditimport i WHERE i."StocktakeID" = $1 AND NOT i."IsValid")
    WHERE t.stocktakeid = $1;
    UPDATE dbo.stocktake t SET hasstocktakeassetauditimport_validimport = t.stocktakeassetauditimport_validcount > 0,
        hasstocktakeassetauditimport_invalidimport = t.stocktakeassetauditimport_invalidcount > 0,
        hasstocktakeassetauditimport = t.stocktakeassetauditimport_validcount + t.stocktakeassetauditimport_invalidcount > 0,
        hasnostocktakeassetauditimport = t.stocktakeassetauditimport_validcount + t.stocktakeassetauditimport_invalidcount = 0,
        hasstocktakeassetaudit = EXISTS (SELECT 1 FROM dbo.stocktakeassetaudit a WHERE a.stocktakeid = t.stocktakeid),
        hasnostocktakeassetaudit = NOT EXISTS (SELECT 1 FROM dbo.stocktakeassetaudit a WHERE a.stocktakeid = t.stocktakeid)
    WHERE t.stocktakeid = $1;
$$;

CREATE FUNCTION dbo.usp_ProcessStocktakeAssetAuditImport_Delete(stocktakeid integer DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$
    DELETE FROM dbo.stocktakeassetauditimport i WHERE i."StocktakeID" = $1;
    SELECT dbo.stocktakeassetauditimport_calctotals($1);
$$;

CREATE FUNCTION dbo.usp_ProcessStocktakeAssetAuditImport_DeleteInvalid(stocktakeid integer DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$
    DELETE FROM dbo.stocktakeassetauditimport i WHERE i."StocktakeID" = $1 AND NOT i."IsValid";
    SELECT dbo.stocktakeassetauditimport_calctotals($1);
$$;

CREATE FUNCTION dbo.usp_ProcessStocktakeAssetAuditImport_Validate(stocktakeid integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    PERFORM dbo.stocktake_open($1);
    UPDATE dbo.stocktakeassetauditimport i SET "IsValid" = true, "ErrorMessage" = NULL, stocktakeid = i."StocktakeID"
    WHERE i."StocktakeID" = $1;
    UPDATE dbo.stocktakeassetauditimport i SET "IsValid" = false, "ErrorMessage" = CASE
            WHEN nullif(btrim(i."AssetSerialNo"), '') IS NULL THEN 'Serial No is required'
            WHEN NOT EXISTS (SELECT 1 FROM dbo.asset a WHERE upper(a.assetserialno) = upper(btrim(i."AssetSerialNo"))) THEN 'Asset does not exist'
            ELSE 'Serial No is in the sheet more than once' END
    WHERE i."StocktakeID" = $1 AND (nullif(btrim(i."AssetSerialNo"), '') IS NULL
        OR NOT EXISTS (SELECT 1 FROM dbo.asset a WHERE upper(a.assetserialno) = upper(btrim(i."AssetSerialNo")))
        OR EXISTS (SELECT 1 FROM dbo.stocktakeassetauditimport d WHERE d."StocktakeID" = $1
                   AND upper(btrim(d."AssetSerialNo")) = upper(btrim(i."AssetSerialNo")) AND d."RowNo" < i."RowNo"));
    PERFORM dbo.stocktakeassetauditimport_calctotals($1);
END $$;

CREATE TYPE dbo.usp_getstocktakeassetaudit_validimport_row AS (assetserialno text, rowno integer, stocktakeassetauditimportid integer,
    stocktakeid integer);
CREATE FUNCTION dbo.usp_GetStocktakeAssetAudit_ValidImport(stocktakeid integer DEFAULT NULL)
RETURNS SETOF dbo.usp_getstocktakeassetaudit_validimport_row
LANGUAGE sql STABLE AS $$
    SELECT i."AssetSerialNo"::text, i."RowNo", i.stocktakeassetauditimportid, i."StocktakeID" FROM dbo.stocktakeassetauditimport i
    WHERE i."StocktakeID" = $1 AND i."IsValid" ORDER BY i."RowNo"
$$;

CREATE TYPE dbo.usp_getstocktakeassetaudit_invalidimport_row AS (assetserialno text, errormessage text, rowno integer,
    shorterrormessage text, stocktakeassetauditimportid integer, stocktakeid integer);
CREATE FUNCTION dbo.usp_GetStocktakeAssetAudit_InvalidImport(stocktakeid integer DEFAULT NULL)
RETURNS SETOF dbo.usp_getstocktakeassetaudit_invalidimport_row
LANGUAGE sql STABLE AS $$
    SELECT i."AssetSerialNo"::text, i."ErrorMessage"::text, i."RowNo", left(i."ErrorMessage", 50), i.stocktakeassetauditimportid, i."StocktakeID"
    FROM dbo.stocktakeassetauditimport i WHERE i."StocktakeID" = $1 AND NOT i."IsValid" ORDER BY i."RowNo"
$$;

-- The valid serial numbers become the stocktake's asset audit; the stocktake's assets among them are found.
CREATE FUNCTION dbo.usp_ProcessStocktakeAssetAudit_Commit(stocktakeid integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    PERFORM dbo.stocktake_open($1);
    IF NOT EXISTS (SELECT 1 FROM dbo.stocktakeassetauditimport i WHERE i."StocktakeID" = $1 AND i."IsValid") THEN
        RAISE EXCEPTION '*There are no valid rows to confirm';
    END IF;
    INSERT INTO dbo.stocktakeassetaudit (stocktakeid, assetid, assetserialno, assetmodelname, assettypename, consignmentclientname,
            expectedstocklayerstocklocationfullname, expectedstocklocationid, stocktakeitemstatusname, rowno)
    SELECT $1, a.assetid, a.assetserialno, (SELECT m.assetmodelname FROM dbo.assetmodel m WHERE m.assetmodelid = a.assetmodelid),
           (SELECT y.assettypename FROM dbo.assettype y WHERE y.assettypeid = a.assettypeid),
           (SELECT c.clientname FROM dbo.client c WHERE c.clientid = a.consignmentclientid),
           a.instockstocklocationname, a.stocklayerstocklocationid,
           CASE WHEN EXISTS (SELECT 1 FROM dbo.stocktakeasset s WHERE s.stocktakeid = $1 AND s.assetid = a.assetid)
                THEN 'Expected In Asset Audit' ELSE 'Unexpected In Asset Audit' END, i."RowNo"
    FROM dbo.stocktakeassetauditimport i
    JOIN LATERAL (SELECT x.* FROM dbo.asset x WHERE upper(x.assetserialno) = upper(btrim(i."AssetSerialNo")) ORDER BY x.assetid DESC LIMIT 1) a ON true
    WHERE i."StocktakeID" = $1 AND i."IsValid"
      AND NOT EXISTS (SELECT 1 FROM dbo.stocktakeassetaudit d WHERE d.stocktakeid = $1 AND d.assetid = a.assetid);
    UPDATE dbo.stocktakeasset s SET isallfoundinassetaudit = true
    WHERE s.stocktakeid = $1 AND s.assetid IN (SELECT d.assetid FROM dbo.stocktakeassetaudit d WHERE d.stocktakeid = $1);
    UPDATE dbo.stocktake t SET isassetaudit = true, isnotassetaudit = false WHERE t.stocktakeid = $1;
    PERFORM dbo.stocktakeassetauditimport_calctotals($1);
END $$;
