-- The e-mail jobs' lists and "sent" marks (GALROREN/Common/Jobs *Emailer): each list selects what its
-- name says, and a sent mark moves the line on, so a job sends each mail once.

-- ForeignAssetStatus names (the enum ForeignAssetStatus), which the foreign-asset lists show.
ALTER TABLE dbo.ForeignAssetStatus ADD COLUMN IF NOT EXISTS ForeignAssetStatusName text;
INSERT INTO dbo.ForeignAssetStatus (ForeignAssetStatusID, ForeignAssetStatusName, IsAllConsignment, IsAllOriginator)
SELECT v.id, v.name, v.id <= 4, v.id >= 5
FROM (VALUES (1, 'Consignment Email Not Sent'), (2, 'Consignment Email Sent'), (3, 'Consignment Import In Progress'),
             (4, 'Consignment Decision In Progress'), (5, 'Originator Email Not Sent'), (6, 'Originator Email Sent'),
             (7, 'Originator Notification Expired'), (8, 'Approved For Destruction'), (9, 'Approved For Dispatch')) AS v(id, name)
WHERE NOT EXISTS (SELECT 1 FROM dbo.ForeignAssetStatus s WHERE s.ForeignAssetStatusID = v.id);

-- The Config texts and dates the jobs read, where still empty.
UPDATE dbo.Config SET
    ForeignAsset_ConsignmentClientEmailText = coalesce(ForeignAsset_ConsignmentClientEmailText, 'Please find attached the foreign assets received on your consignment, awaiting your decision.'),
    ForeignAsset_OriginatorClientEmailText = coalesce(ForeignAsset_OriginatorClientEmailText, 'Please find attached the foreign assets of yours that were received on another consignment.'),
    Repatriation_OwnerNotificationEmailText = coalesce(Repatriation_OwnerNotificationEmailText, 'Please find attached the assets we believe are yours.'),
    Repatriation_UnknownOwnerNotificationEmailText = coalesce(Repatriation_UnknownOwnerNotificationEmailText, 'Please find attached the assets whose owner is not known. Please tell us of any that are yours.'),
    ClientInvoiceEmailText = coalesce(ClientInvoiceEmailText, 'Please find attached your invoice.'),
    ClientStatementEmailText = coalesce(ClientStatementEmailText, 'Please find attached your statement.'),
    ClientInvoiceApprovalWarningEmailText = coalesce(ClientInvoiceApprovalWarningEmailText, 'The statement attached is awaiting your approval.'),
    ClientInvoiceApprovalExceededEmailText = coalesce(ClientInvoiceApprovalExceededEmailText, 'The statement attached has passed its approval date.'),
    ReportErrorEmailText = coalesce(ReportErrorEmailText, 'The report could not be created.'),
    ForeignAssetOriginatorMaxDays = coalesce(ForeignAssetOriginatorMaxDays, 14),
    RepatAssetSuggestedOwnerMaxDays = coalesce(RepatAssetSuggestedOwnerMaxDays, 14),
    RepatAssetAllOwnersMaxDays = coalesce(RepatAssetAllOwnersMaxDays, 14),
    AssetEventFromDateTime = coalesce(AssetEventFromDateTime, date_trunc('day', localtimestamp) - interval '1 day'),
    AssetEventToDateTime = coalesce(AssetEventToDateTime, date_trunc('day', localtimestamp));

-- Silos/SalesOrderLine_ForeignAssetPendingSummaryList: per consignment client, its lines at the consignment
-- stage counted by status; HasConsignmentEmailNotSent / HasActiveForeignAssetRecipient select.

-- Silos/SalesOrderLine_ForeignAssetConsignmentClientEmailSent: the consignment client has been e-mailed the line.

-- Silos/SalesOrderLine_ForeignAssetConfirmedSummaryList: per originator client, its lines at the originator
-- stage counted by status (expired: e-mailed longer than Config.ForeignAssetOriginatorMaxDays ago).

-- Silos/SalesOrderLine_ForeignAssetOriginatorClientEmailSent: the originator client has been e-mailed the line.

-- Silos/ForeignAsset_ConsignmentRecipientList and _OriginatorRecipientList: the client's active foreign-asset
-- recipient contacts (external), and the Config.ForeignAssetCCEmailAddress copy (internal); IsExternal: the external only.
CREATE FUNCTION dbo.fn_ForeignAssetRecipients(ClientID integer)
RETURNS TABLE (clientid integer, displayname text, emailaddress text, isbcc boolean, iscc boolean, isexternal boolean) LANGUAGE sql STABLE AS $$
    SELECT k.ClientID, coalesce(k.ContactName, trim(coalesce(k.FirstName, '') || ' ' || coalesce(k.LastName, ''))), k.EmailAddress,
           false, coalesce(k.IsCC, false), true
    FROM dbo.Contact k WHERE k.ClientID = $1 AND k.IsForeignAssetRecipient AND k.IsActive AND k.EmailAddress IS NOT NULL
    UNION ALL
    SELECT $1, f.ForeignAssetCCEmailAddress, f.ForeignAssetCCEmailAddress, false, true, false
    FROM dbo.Config f WHERE f.ForeignAssetCCEmailAddress IS NOT NULL
$$;

-- Silos/SalesOrderLine_ForeignAssetPendingList: the lines at the consignment client's stage (ForeignAssetStatus 1 to 4)
-- unless a status is asked for.

-- Silos/SalesOrderLine_ForeignAssetConfirmedList: the lines the consignment client confirmed, at the originator's
-- stage (ForeignAssetStatus 5 to 9) unless a status is asked for, of the originator client given.
CREATE TYPE dbo."usp_getsalesorderline_foreignassetconfirmedlist_row" AS ("assetid" integer, "assetmodelname" text, "assetserialno" text, "assettypeid" integer, "assettypename" text, "badgeclientname" text, "compositedeliverydate" date, "consignmentclientid" integer, "consignmentclientname" text, "labelclientname" text, "locationid" integer, "manufacturername" text, "originatorclientid" integer, "salesorderid" integer, "salesorderlineid" integer, "trafficlightid" integer, "manufactureyear" integer, "salesorderno" integer, "foreignassetstatusid" integer, "foreignassetstatusname" text, "destructionapproveddatetime" timestamp, "dispatchapproveddatetime" timestamp, "foreignassetoriginatorclientemailsentdatetime" timestamp, "moduleserialno" text, "manufacturerserialno" text, "originatorclientname" text, "locationname" text);
CREATE FUNCTION dbo."usp_getsalesorderline_foreignassetconfirmedlist"("assetserialno" text DEFAULT NULL, "assettypeid" integer DEFAULT NULL, "consignmentclientid" integer DEFAULT NULL, "locationid" integer DEFAULT NULL, "originatorclientid" integer DEFAULT NULL, "salesorderid" integer DEFAULT NULL, "foreignassetstatusid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_foreignassetconfirmedlist_row" LANGUAGE sql STABLE AS $$
    SELECT t."assetid",
           t."assetmodelname",
           t."assetserialno",
           t."assettypeid",
           t."assettypename",
           t."badgeclientname",
           t."compositedeliverydate",
           t."consignmentclientid",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."consignmentclientid"),
           t."labelclientname",
           t."locationid",
           t."manufacturername",
           t."originatorclientid",
           t."salesorderid",
           t."salesorderlineid",
           t."trafficlightid",
           t."manufactureyear",
           t."salesorderno",
           t."foreignassetstatusid",
           (SELECT x."foreignassetstatusname" FROM dbo."foreignassetstatus" x WHERE x."foreignassetstatusid" = t."foreignassetstatusid"),
           t."destructionapproveddatetime",
           t."dispatchapproveddatetime",
           t."foreignassetoriginatorclientemailsentdatetime",
           t."moduleserialno",
           t."manufacturerserialno",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."originatorclientid"),
           (SELECT x."locationname" FROM dbo."location" x WHERE x."locationid" = t."locationid")
    FROM dbo."salesorderline" t
    WHERE ($1 IS NULL OR upper(t."assetserialno") = upper($1))
      AND ($2 IS NULL OR t."assettypeid" = $2)
      AND ($3 IS NULL OR t."consignmentclientid" = $3)
      AND ($4 IS NULL OR t."locationid" = $4)
      AND ($5 IS NULL OR t."originatorclientid" = $5)
      AND ($6 IS NULL OR t."salesorderid" = $6)
      AND (CASE WHEN $7 IS NULL THEN t."foreignassetstatusid" BETWEEN 5 AND 9 ELSE t."foreignassetstatusid" = $7 END)
    ORDER BY t."salesorderlineid"
$$;

