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
CREATE TYPE dbo."usp_getsalesorderline_foreignassetpendingsummarylist_row" AS ("consignmentclientid" integer, "consignmentclientname" text, "foreignassetpendingcount" integer, "consignmentdecisioninprogresscount" integer, "consignmentemailnotsentcount" integer, "consignmentemailsentcount" integer, "consignmentimportinprogresscount" integer, "hasconsignmentdecisioninprogress" boolean, "hasconsignmentemailnotsent" boolean, "hasconsignmentimportinprogress" boolean, "isimportable" boolean, "hasnoactiveforeignassetrecipient" boolean, "hasactiveforeignassetrecipient" boolean);
CREATE FUNCTION dbo.usp_GetSalesOrderLine_ForeignAssetPendingSummaryList(ConsignmentClientID integer DEFAULT NULL,
        HasConsignmentEmailNotSent boolean DEFAULT NULL, HasActiveForeignAssetRecipient boolean DEFAULT NULL)
RETURNS SETOF dbo.usp_getsalesorderline_foreignassetpendingsummarylist_row LANGUAGE sql STABLE AS $$
    SELECT s.clientid, s.clientname, s.pending, s.deciding, s.emailnotsent, s.emailsent, s.importing, coalesce(s.hasdeciding, false),
           s.emailnotsent > 0, s.importing > 0, s.emailsent > 0 AND s.importing = 0, NOT s.recipient, s.recipient
    FROM (SELECT l.ConsignmentClientID AS clientid, (SELECT c.ClientName FROM dbo.Client c WHERE c.ClientID = l.ConsignmentClientID) AS clientname,
                 count(*)::int AS pending, count(*) FILTER (WHERE l.ForeignAssetStatusID = 4)::int AS deciding,
                 count(*) FILTER (WHERE l.ForeignAssetStatusID = 1)::int AS emailnotsent, count(*) FILTER (WHERE l.ForeignAssetStatusID = 2)::int AS emailsent,
                 count(*) FILTER (WHERE l.ForeignAssetStatusID = 3)::int AS importing, bool_or(l.ForeignAssetStatusID = 4) AS hasdeciding,
                 EXISTS (SELECT 1 FROM dbo.Contact k WHERE k.ClientID = l.ConsignmentClientID AND k.IsForeignAssetRecipient AND k.IsActive
                         AND k.EmailAddress IS NOT NULL) AS recipient
          FROM dbo.SalesOrderLine l
          WHERE l.ForeignAssetStatusID BETWEEN 1 AND 4 AND ($1 IS NULL OR l.ConsignmentClientID = $1)
          GROUP BY l.ConsignmentClientID) s
    WHERE ($2 IS NULL OR (s.emailnotsent > 0) = $2) AND ($3 IS NULL OR s.recipient = $3)
    ORDER BY s.clientname
$$;

-- Silos/SalesOrderLine_ForeignAssetConsignmentClientEmailSent: the consignment client has been e-mailed the line.
CREATE FUNCTION dbo.usp_ProcessSalesOrderLine_ForeignAssetConsignmentClientEmailSent(SalesOrderLineID integer DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$
    UPDATE dbo.SalesOrderLine l SET ForeignAssetConsignmentClientEmailSentDateTime = localtimestamp,
           ForeignAssetStatusID = CASE WHEN l.ForeignAssetStatusID = 1 THEN 2 ELSE l.ForeignAssetStatusID END
    WHERE l.SalesOrderLineID = $1
$$;

-- Silos/SalesOrderLine_ForeignAssetConfirmedSummaryList: per originator client, its lines at the originator
-- stage counted by status (expired: e-mailed longer than Config.ForeignAssetOriginatorMaxDays ago).
CREATE TYPE dbo."usp_getsalesorderline_foreignassetconfirmedsummarylist_row" AS ("foreignassetconfirmedcount" integer, "originatorclientid" integer, "originatorclientname" text, "originatoremailnotsentcount" integer, "originatoremailsentcount" integer, "hasoriginatoremailnotsent" boolean, "approvedfordestructioncount" integer, "approvedfordispatchcount" integer, "hasoriginatoremailsent" boolean, "originatordaysexpiredcount" integer, "hasnoactiveforeignassetrecipient" boolean, "hasactiveforeignassetrecipient" boolean);
CREATE FUNCTION dbo.usp_GetSalesOrderLine_ForeignAssetConfirmedSummaryList(OriginatorClientID integer DEFAULT NULL,
        HasOriginatorEmailNotSent boolean DEFAULT NULL, HasActiveForeignAssetRecipient boolean DEFAULT NULL)
RETURNS SETOF dbo.usp_getsalesorderline_foreignassetconfirmedsummarylist_row LANGUAGE sql STABLE AS $$
    SELECT s.confirmed, s.clientid, s.clientname, s.emailnotsent, s.emailsent, s.emailnotsent > 0, s.destruction, s.dispatch,
           s.emailsent > 0, s.expired, NOT s.recipient, s.recipient
    FROM (SELECT l.OriginatorClientID AS clientid, (SELECT c.ClientName FROM dbo.Client c WHERE c.ClientID = l.OriginatorClientID) AS clientname,
                 count(*)::int AS confirmed, count(*) FILTER (WHERE l.ForeignAssetStatusID = 5)::int AS emailnotsent,
                 count(*) FILTER (WHERE l.ForeignAssetStatusID = 6)::int AS emailsent,
                 count(*) FILTER (WHERE l.ForeignAssetStatusID = 8)::int AS destruction, count(*) FILTER (WHERE l.ForeignAssetStatusID = 9)::int AS dispatch,
                 count(*) FILTER (WHERE l.ForeignAssetStatusID = 7 OR (l.ForeignAssetStatusID = 6 AND l.ForeignAssetOriginatorClientEmailSentDateTime
                        < localtimestamp - make_interval(days => (SELECT coalesce(max(f.ForeignAssetOriginatorMaxDays), 0) FROM dbo.Config f))))::int AS expired,
                 EXISTS (SELECT 1 FROM dbo.Contact k WHERE k.ClientID = l.OriginatorClientID AND k.IsForeignAssetRecipient AND k.IsActive
                         AND k.EmailAddress IS NOT NULL) AS recipient
          FROM dbo.SalesOrderLine l
          WHERE l.ForeignAssetStatusID BETWEEN 5 AND 9 AND ($1 IS NULL OR l.OriginatorClientID = $1)
          GROUP BY l.OriginatorClientID) s
    WHERE ($2 IS NULL OR (s.emailnotsent > 0) = $2) AND ($3 IS NULL OR s.recipient = $3)
    ORDER BY s.clientname
$$;

-- Silos/SalesOrderLine_ForeignAssetOriginatorClientEmailSent: the originator client has been e-mailed the line.
CREATE FUNCTION dbo.usp_ProcessSalesOrderLine_ForeignAssetOriginatorClientEmailSent(SalesOrderLineID integer DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$
    UPDATE dbo.SalesOrderLine l SET ForeignAssetOriginatorClientEmailSentDateTime = localtimestamp,
           ForeignAssetStatusID = CASE WHEN l.ForeignAssetStatusID = 5 THEN 6 ELSE l.ForeignAssetStatusID END
    WHERE l.SalesOrderLineID = $1
$$;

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

CREATE TYPE dbo."usp_getforeignasset_consignmentrecipientlist_row" AS ("consignmentclientid" integer, "displayname" text, "emailaddress" text, "isbcc" boolean, "iscc" boolean, "isexternal" boolean);
CREATE FUNCTION dbo.usp_GetForeignAsset_ConsignmentRecipientList(ConsignmentClientID integer DEFAULT NULL, IsExternal boolean DEFAULT NULL)
RETURNS SETOF dbo.usp_getforeignasset_consignmentrecipientlist_row LANGUAGE sql STABLE AS $$
    SELECT r.clientid, r.displayname, r.emailaddress, r.isbcc, r.iscc, r.isexternal FROM dbo.fn_ForeignAssetRecipients($1) r
    WHERE NOT coalesce($2, false) OR r.isexternal
$$;

CREATE TYPE dbo."usp_getforeignasset_originatorrecipientlist_row" AS ("displayname" text, "emailaddress" text, "isbcc" boolean, "iscc" boolean, "originatorclientid" integer, "isexternal" boolean);
CREATE FUNCTION dbo.usp_GetForeignAsset_OriginatorRecipientList(OriginatorClientID integer DEFAULT NULL, IsExternal boolean DEFAULT NULL)
RETURNS SETOF dbo.usp_getforeignasset_originatorrecipientlist_row LANGUAGE sql STABLE AS $$
    SELECT r.displayname, r.emailaddress, r.isbcc, r.iscc, r.clientid, r.isexternal FROM dbo.fn_ForeignAssetRecipients($1) r
    WHERE NOT coalesce($2, false) OR r.isexternal
$$;

-- Silos/SalesOrderLine_ForeignAssetPendingList: the lines at the consignment client's stage (ForeignAssetStatus 1 to 4)
-- unless a status is asked for.
CREATE TYPE dbo."usp_getsalesorderline_foreignassetpendinglist_row" AS ("assetmodelname" text, "assetserialno" text, "assettypename" text, "badgeclientname" text, "compositedeliverydate" date, "consignmentclientname" text, "foreignassetconsignmentclientemailsentdatetime" timestamp, "foreignassetstatusname" text, "labelclientname" text, "locationname" text, "manufacturername" text, "manufacturerserialno" text, "manufactureyear" integer, "moduleserialno" text, "originatorclientname" text, "salesorderlineid" integer, "salesorderno" integer);
CREATE FUNCTION dbo."usp_getsalesorderline_foreignassetpendinglist"("assetserialno" text DEFAULT NULL, "assettypeid" integer DEFAULT NULL, "consignmentclientid" integer DEFAULT NULL, "locationid" integer DEFAULT NULL, "salesorderid" integer DEFAULT NULL, "foreignassetstatusid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_foreignassetpendinglist_row" LANGUAGE sql STABLE AS $$
    SELECT t."assetmodelname",
           t."assetserialno",
           t."assettypename",
           t."badgeclientname",
           t."compositedeliverydate",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."consignmentclientid"),
           t."foreignassetconsignmentclientemailsentdatetime",
           (SELECT x."foreignassetstatusname" FROM dbo."foreignassetstatus" x WHERE x."foreignassetstatusid" = t."foreignassetstatusid"),
           t."labelclientname",
           (SELECT x."locationname" FROM dbo."location" x WHERE x."locationid" = t."locationid"),
           t."manufacturername",
           t."manufacturerserialno",
           t."manufactureyear",
           t."moduleserialno",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."originatorclientid"),
           t."salesorderlineid",
           t."salesorderno"
    FROM dbo."salesorderline" t
    WHERE ($1 IS NULL OR upper(t."assetserialno") = upper($1))
      AND ($2 IS NULL OR t."assettypeid" = $2)
      AND ($3 IS NULL OR t."consignmentclientid" = $3)
      AND ($4 IS NULL OR t."locationid" = $4)
      AND ($5 IS NULL OR t."salesorderid" = $5)
      AND (CASE WHEN $6 IS NULL THEN t."foreignassetstatusid" BETWEEN 1 AND 4 ELSE t."foreignassetstatusid" = $6 END)
    ORDER BY t."salesorderlineid"
$$;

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

