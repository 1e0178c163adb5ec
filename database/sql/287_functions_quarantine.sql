-- Quarantine Req (screen SalesOrderLine_Quarantine.List), written by hand. A line in stock goes into
-- quarantine when its suggested service contract (SalesOrderLine_CalcSuggestedServiceContractID) is a
-- quarantine contract and its own is not, and comes out in the reverse case. A Quarantine Transfer (Add 5 /
-- Remove 6) order of the client, while open, takes those lines as transfer lines to the suggested contract.
-- 210_functions_silos.sql leaves these procedures to this file.

-- 'A' to quarantine, 'R' out of quarantine, NULL neither.
CREATE FUNCTION dbo.Quarantine_Direction(l dbo.salesorderline)
RETURNS text LANGUAGE sql STABLE AS $$
    SELECT CASE WHEN l.checkedindate IS NULL OR l.dispatcheddate IS NOT NULL OR l.destroyeddate IS NOT NULL
                     OR coalesce(l.isdestroyed, false) OR l.suggestedservicecontractid IS NULL
                     OR l.suggestedservicecontractid IS NOT DISTINCT FROM l.servicecontractid THEN NULL
                WHEN s.isquarantine AND NOT coalesce(c.isquarantine, false) THEN 'A'
                WHEN c.isquarantine AND NOT coalesce(s.isquarantine, false) THEN 'R' END
    FROM dbo.servicecontract s LEFT JOIN dbo.servicecontract c ON c.servicecontractid = l.servicecontractid
    WHERE s.servicecontractid = l.suggestedservicecontractid
$$;

-- The client's open transfer order of that type (5 add, 6 remove).
CREATE FUNCTION dbo.Quarantine_OpenOrderID(clientid integer, salesordertypeid integer)
RETURNS integer LANGUAGE sql STABLE AS $$
    SELECT max(o.salesorderid) FROM dbo.salesorder o
    WHERE o.consignmentclientid = $1 AND o.salesordertypeid = $2 AND coalesce(o.salesorderstatusid, 1) IN (1, 2)
$$;

CREATE TYPE dbo."usp_getsalesorderline_quarantinelist_row" AS ("consignmentclientid" integer, "consignmentclientname" text, "quarantineaddcount" integer, "quarantineremovecount" integer, "quarantineaddpendingtransfercount" integer, "quarantineremovependingtransfercount" integer, "hasnoquarantineaddsalesorder" boolean, "hasnoquarantineremovesalesorder" boolean, "hasquarantineaddsalesorder" boolean, "hasquarantineremovesalesorder" boolean, "quarantineaddsalesorderid" integer, "quarantineaddsalesorderno" text, "quarantineremovesalesorderid" integer, "quarantineremovesalesorderno" text);
CREATE FUNCTION dbo.usp_GetSalesOrderLine_QuarantineList(ConsignmentClientID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_quarantinelist_row" LANGUAGE sql STABLE AS $$
    SELECT g.clientid, (SELECT c.clientname FROM dbo.client c WHERE c.clientid = g.clientid), g.addn, g.removen, g.addpending, g.removepending,
           g.addorder IS NULL, g.removeorder IS NULL, g.addorder IS NOT NULL, g.removeorder IS NOT NULL,
           g.addorder, (SELECT o.salesorderno::text FROM dbo.salesorder o WHERE o.salesorderid = g.addorder),
           g.removeorder, (SELECT o.salesorderno::text FROM dbo.salesorder o WHERE o.salesorderid = g.removeorder)
    FROM (SELECT l.consignmentclientid AS clientid,
                 count(*) FILTER (WHERE dbo.Quarantine_Direction(l) = 'A')::int AS addn,
                 count(*) FILTER (WHERE dbo.Quarantine_Direction(l) = 'R')::int AS removen,
                 count(*) FILTER (WHERE dbo.Quarantine_Direction(l) = 'A' AND l.pendingtransfersalesorderid IS NOT NULL
                                  AND l.pendingtransfersalesorderid = dbo.Quarantine_OpenOrderID(l.consignmentclientid, 5))::int AS addpending,
                 count(*) FILTER (WHERE dbo.Quarantine_Direction(l) = 'R' AND l.pendingtransfersalesorderid IS NOT NULL
                                  AND l.pendingtransfersalesorderid = dbo.Quarantine_OpenOrderID(l.consignmentclientid, 6))::int AS removepending,
                 dbo.Quarantine_OpenOrderID(l.consignmentclientid, 5) AS addorder, dbo.Quarantine_OpenOrderID(l.consignmentclientid, 6) AS removeorder
          FROM dbo.salesorderline l
          WHERE dbo.Quarantine_Direction(l) IS NOT NULL AND ($1 IS NULL OR l.consignmentclientid = $1)
          GROUP BY l.consignmentclientid) g
    ORDER BY 2
$$;

-- A quarantine transfer order takes the client's lines of its direction that no transfer holds yet, each to
-- its suggested contract (an Invalid Service Contract Transfer, type 7, the lines whose contract is not valid
-- for the client: Invalid Transfer Req); returns the order's transfer line count.
CREATE FUNCTION dbo.usp_ProcessSalesOrderTransferLine_ServiceContractID(SalesOrderID integer DEFAULT NULL,
        INOUT SalesOrderTransferLineCount integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
DECLARE v_client integer; v_dir text;
BEGIN
    SELECT o.consignmentclientid, CASE o.salesordertypeid WHEN 5 THEN 'A' WHEN 6 THEN 'R' WHEN 7 THEN 'I' END INTO v_client, v_dir
    FROM dbo.salesorder o WHERE o.salesorderid = $1;
    IF NOT FOUND THEN
        RAISE EXCEPTION '*The consignment order % does not exist', $1;
    END IF;
    IF v_dir IS NOT NULL THEN
        INSERT INTO dbo.salesordertransferline (salesorderid, salesorderlineid, transferfromsalesorderlineid, assetid, assetserialno,
                assettypeid, assetmodelid, consignmentclientid, ownerclientid, currentsalesorderid, currentservicecontractid, servicecontractid, locationid)
        SELECT $1, l.salesorderlineid, l.salesorderlineid, l.assetid, l.assetserialno, l.assettypeid, l.assetmodelid, l.consignmentclientid,
               l.ownerclientid, l.salesorderid, l.servicecontractid, l.suggestedservicecontractid, l.locationid
        FROM dbo.salesorderline l
        WHERE l.consignmentclientid = v_client AND l.pendingtransfersalesorderid IS NULL
          AND CASE WHEN v_dir = 'I' THEN coalesce(l.isservicecontractdiff, false) AND l.checkedindate IS NOT NULL
                        AND l.dispatcheddate IS NULL AND l.destroyeddate IS NULL AND l.suggestedservicecontractid IS NOT NULL
                        AND l.suggestedservicecontractid IS DISTINCT FROM l.servicecontractid
                   ELSE dbo.Quarantine_Direction(l) = v_dir END;
        UPDATE dbo.salesorderline l SET pendingtransfersalesorderid = $1, ispendingtransfer = true, isnotpendingtransfer = false
        WHERE l.salesorderlineid IN (SELECT t.salesorderlineid FROM dbo.salesordertransferline t WHERE t.salesorderid = $1);
        UPDATE dbo.salesorder o SET istransfer = true, isopentransfer = true, hassalesordertransferline = true,
            isquarantinetransferadd = v_dir = 'A', isquarantinetransferremove = v_dir = 'R'
        WHERE o.salesorderid = $1;
    END IF;
    SELECT count(*)::int INTO SalesOrderTransferLineCount FROM dbo.salesordertransferline t WHERE t.salesorderid = $1;
END $$;
