-- Destruction certificates and dispatch approval, written by hand: the assets a certificate of
-- destruction names, its files saved by job 195 (DestructionCertificateFileGenerate), and the Undo Dispatch
-- Approval list. 210_functions_silos.sql leaves these procedures to this file.

-- Silos/DestructionCertificate_AssetList (the Assets Destroyed report): the destroyed lines on the certificate, one
-- asset each, with the date the asset was delivered (else checked in).
CREATE TYPE dbo."usp_getdestructioncertificate_assetlist_row" AS ("assetserialno" text, "compositedeliverydate" date, "destroyedqty" integer, "destructioncertificateid" integer);
CREATE FUNCTION dbo.usp_GetDestructionCertificate_AssetList(DestructionCertificateID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getdestructioncertificate_assetlist_row" LANGUAGE sql STABLE AS $$
    SELECT l.assetserialno,
           coalesce(l.compositedeliverydate, l.actualdeliverydate, o.actualdeliverydatetime::date, o.scheduleddeliverydate, l.checkedindate),
           1, l.destructioncertificateid
    FROM dbo.salesorderline l LEFT JOIN dbo.salesorder o ON o.salesorderid = l.salesorderid
    WHERE l.destructioncertificateid = $1
    ORDER BY l.assetserialno
$$;

-- Silos/DestructionCertificate_FileRef (job 195): the certificate keeps its two files and is Signed.
CREATE FUNCTION dbo.usp_SaveDestructionCertificate_FileRef(AssetFileRefID integer DEFAULT NULL, CertificateFileRefID integer DEFAULT NULL,
        INOUT DestructionCertificateID integer DEFAULT NULL)
LANGUAGE sql AS $$
    UPDATE dbo.destructioncertificate c SET assetfilerefid = $1, certificatefilerefid = $2, destructioncertificatestatusid = 3
    WHERE c.destructioncertificateid = $3
    RETURNING c.destructioncertificateid
$$;

-- (was generated) Silos/SalesOrderLine_UndoDispatchApprovalList: the Dispatch Approved lines (status 1, not yet picked), the
-- ones whose approval can be undone, so its Undo is true (the screen sends each ticked row's Undo to
-- usp_ProcessSalesOrderLine_ApproveDispatch, and Undo Dispatch (All) names their count); each with its handling unit and
-- stock item (cage, its Stock Item Ref).
CREATE TYPE dbo."usp_getsalesorderline_undodispatchapprovallist_row" AS ("assetid" integer, "assetmodelid" integer, "assetmodelname" text, "assetserialno" text, "assettypeid" integer, "assettypename" text, "dispatchapproveddate" date, "isinstorage" boolean, "isnotinstorage" boolean, "isselected" boolean, "locationid" integer, "locationname" text, "manufacturerid" integer, "manufacturername" text, "salesorderid" integer, "salesorderlineid" integer, "trafficlightid" integer, "dispatchorderid" integer, "dispatchapprovedbyuid" integer, "dispatchapproveddatetime" timestamp, "dispatchapproveduserinitials" text, "undo" boolean, "handlingunitstocklocationname" text, "repatassetdecisionid" integer, "repatassetdecisionname" text, "salesorderno" integer, "criticalfailurecategoryid" integer, "criticalfailurecategoryname" text, "consignmentclientid" integer, "consignmentclientname" text, "dispatchapprovedstatusname" text, "stocklocationfullname" text, "stocklocationname" text);
CREATE FUNCTION dbo."usp_getsalesorderline_undodispatchapprovallist"("assetmodelid" integer DEFAULT NULL, "assetserialno" text DEFAULT NULL, "assettypeid" integer DEFAULT NULL, "dispatchapproveddate" date DEFAULT NULL, "isinstorage" boolean DEFAULT NULL, "isnotinstorage" boolean DEFAULT NULL, "locationid" integer DEFAULT NULL, "manufacturerid" integer DEFAULT NULL, "salesorderid" integer DEFAULT NULL, "dispatchorderid" integer DEFAULT NULL, "dispatchapprovedbyuid" integer DEFAULT NULL, "handlingunitstocklocationname" text DEFAULT NULL, "repatassetdecisionid" integer DEFAULT NULL, "criticalfailurecategoryid" integer DEFAULT NULL, "consignmentclientid" integer DEFAULT NULL, "stocklocationname" text DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_undodispatchapprovallist_row" LANGUAGE sql STABLE AS $$
    SELECT t."assetid",
           t."assetmodelid",
           t."assetmodelname",
           t."assetserialno",
           t."assettypeid",
           t."assettypename",
           t."dispatchapproveddate",
           t."isinstorage",
           t."isnotinstorage",
           false,
           t."locationid",
           (SELECT x."locationname" FROM dbo."location" x WHERE x."locationid" = t."locationid"),
           t."manufacturerid",
           t."manufacturername",
           t."salesorderid",
           t."salesorderlineid",
           t."trafficlightid",
           t."dispatchorderid",
           t."dispatchapprovedbyuid",
           t."dispatchapproveddatetime",
           t."dispatchapproveduserinitials",
           true,
           dbo.SalesOrderLine_HandlingUnitName(t),
           t."repatassetdecisionid",
           (SELECT x."repatassetdecisionname" FROM dbo."repatassetdecision" x WHERE x."repatassetdecisionid" = t."repatassetdecisionid"),
           t."salesorderno",
           t."criticalfailurecategoryid",
           (SELECT x."failurecategoryname" FROM dbo."failurecategory" x WHERE x."failurecategoryid" = t."criticalfailurecategoryid"),
           t."consignmentclientid",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."consignmentclientid"),
           (SELECT x."dispatchapprovedstatusname" FROM dbo."dispatchapprovedstatus" x WHERE x."dispatchapprovedstatusid" = t."dispatchapprovedstatusid"),
           t."stocklocationfullname",
           dbo.SalesOrderLine_StockCageName(t)
    FROM dbo."salesorderline" t
    WHERE t."dispatchapprovedstatusid" = 1 AND ($1 IS NULL OR t."assetmodelid" = $1)
      AND ($2 IS NULL OR upper(t."assetserialno") = upper($2))
      AND ($3 IS NULL OR t."assettypeid" = $3)
      AND ($4 IS NULL OR t."dispatchapproveddate" = $4)
      AND (NOT coalesce($5, false) OR t."isinstorage")
      AND (NOT coalesce($6, false) OR t."isnotinstorage")
      AND ($7 IS NULL OR t."locationid" = $7)
      AND ($8 IS NULL OR t."manufacturerid" = $8)
      AND ($9 IS NULL OR t."salesorderid" = $9)
      AND ($10 IS NULL OR t."dispatchorderid" = $10)
      AND ($11 IS NULL OR t."dispatchapprovedbyuid" = $11)
      AND ($12 IS NULL OR upper(dbo.SalesOrderLine_HandlingUnitName(t)) = upper(btrim($12)))
      AND ($13 IS NULL OR t."repatassetdecisionid" = $13)
      AND ($14 IS NULL OR t."criticalfailurecategoryid" = $14)
      AND ($15 IS NULL OR t."consignmentclientid" = $15)
      AND ($16 IS NULL OR upper(dbo.SalesOrderLine_StockCageName(t)) = upper(btrim($16)))
    ORDER BY t."salesorderlineid"
$$;
