-- The e-mail jobs' lists and "sent" marks (GALROREN/Common/Jobs *Emailer): each list selects what its
-- name says, and a sent mark moves the line on, so a job sends each mail once.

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

-- RepatAssetStatus names (the enum RepatAssetStatus), which the repatriation lists show.
ALTER TABLE dbo.RepatAssetStatus ADD COLUMN IF NOT EXISTS RepatAssetStatusName text;
INSERT INTO dbo.RepatAssetStatus (RepatAssetStatusID, RepatAssetStatusName)
SELECT v.id, v.name
FROM (VALUES (1, 'Suggested Owner Email Not Sent'), (2, 'Suggested Owner Email Sent'), (3, 'Suggested Owner Notification Expired'),
             (4, 'All Owner Email Not Sent'), (5, 'All Owner Email Sent'), (6, 'All Owner Notification Expired'),
             (7, 'Owner Decision In Progress'), (8, 'Owner Import In Progress'), (9, 'Approved For Destruction'),
             (10, 'Approved For Dispatch'), (11, 'Dispatch Required')) AS v(id, name)
WHERE NOT EXISTS (SELECT 1 FROM dbo.RepatAssetStatus s WHERE s.RepatAssetStatusID = v.id);

-- Silos/SalesOrderLine_RepatSummaryList: per suggested (composite) owner, its repatriation lines counted by
-- status; lines with no owner make the industry list's row. HasSuggestedOwnerEmailNotSent /
-- HasActiveRepatAssetSuggestedOwnerRecipient select. An undo import is an owner's (the industry list's row takes none).
CREATE TYPE dbo."usp_getsalesorderline_repatsummarylist_row" AS ("allownersemailnotsentcount" integer, "allownersemailsentcount" integer, "allownersnotificationexpiredcount" integer, "approvedfordestructioncount" integer, "approvedfordispatchcount" integer, "compositeownerclientid" integer, "compositeownerclientname" text, "hasownerdecisioninprogress" boolean, "hasownerimportinprogress" boolean, "hassuggestedowneremailnotsent" boolean, "ownerdecisioninprogresscount" integer, "ownerimportinprogresscount" integer, "repatassetactionid" integer, "repatassetpendingcount" integer, "suggestedowneremailnotsentcount" integer, "suggestedowneremailsentcount" integer, "suggestedownernotificationexpiredcount" integer, "isnotindustrylist" boolean, "hasdispatchanddestruction" boolean, "dispatchrequiredcount" integer, "isimportable" boolean, "hasnoactiverepatassetsuggestedownerrecipient" boolean, "hasactiverepatassetsuggestedownerrecipient" boolean, "hasundorepatassetactionimportinprogress" boolean, "hasnoundorepatassetactionimportinprogress" boolean);
CREATE FUNCTION dbo.usp_GetSalesOrderLine_RepatSummaryList(CompositeOwnerClientID integer DEFAULT NULL,
        HasSuggestedOwnerEmailNotSent boolean DEFAULT NULL, HasActiveRepatAssetSuggestedOwnerRecipient boolean DEFAULT NULL)
RETURNS SETOF dbo.usp_getsalesorderline_repatsummarylist_row LANGUAGE sql STABLE AS $$
    SELECT s.n4, s.n5, s.n6, s.n9, s.n10, s.clientid, coalesce(s.clientname, 'Industry List'), s.n7 > 0, s.n8 > 0, s.n1 > 0, s.n7, s.n8,
           NULL::integer, s.total, s.n1, s.n2, s.n3, s.clientid IS NOT NULL, s.n6 + s.n9 + s.n10 + s.n11 > 0, s.n11, (s.n2 + s.n5) > 0 AND s.n8 = 0,
           NOT s.recipient, s.recipient, s.undoimport, s.clientid IS NOT NULL AND NOT s.undoimport
    FROM (SELECT l.CompositeOwnerClientID AS clientid, (SELECT c.ClientName FROM dbo.Client c WHERE c.ClientID = l.CompositeOwnerClientID) AS clientname,
                 count(*)::int AS total,
                 count(*) FILTER (WHERE l.RepatAssetStatusID = 1)::int AS n1, count(*) FILTER (WHERE l.RepatAssetStatusID = 2)::int AS n2,
                 count(*) FILTER (WHERE l.RepatAssetStatusID = 3)::int AS n3, count(*) FILTER (WHERE l.RepatAssetStatusID = 4)::int AS n4,
                 count(*) FILTER (WHERE l.RepatAssetStatusID = 5)::int AS n5, count(*) FILTER (WHERE l.RepatAssetStatusID = 6)::int AS n6,
                 count(*) FILTER (WHERE l.RepatAssetStatusID = 7)::int AS n7, count(*) FILTER (WHERE l.RepatAssetStatusID = 8)::int AS n8,
                 count(*) FILTER (WHERE l.RepatAssetStatusID = 9)::int AS n9, count(*) FILTER (WHERE l.RepatAssetStatusID = 10)::int AS n10,
                 count(*) FILTER (WHERE l.RepatAssetStatusID = 11)::int AS n11,
                 EXISTS (SELECT 1 FROM dbo.Contact k WHERE k.ClientID = l.CompositeOwnerClientID AND k.IsRepatAssetSuggestedOwnerRecipient
                         AND k.IsActive AND k.EmailAddress IS NOT NULL) AS recipient,
                 EXISTS (SELECT 1 FROM dbo.UndoRepatAssetActionImport i WHERE i."OwnerClientID" = l.CompositeOwnerClientID) AS undoimport
          FROM dbo.SalesOrderLine l
          WHERE l.RepatAssetStatusID IS NOT NULL AND ($1 IS NULL OR l.CompositeOwnerClientID = $1)
          GROUP BY l.CompositeOwnerClientID) s
    WHERE (NOT coalesce($2, false) OR s.n1 > 0) AND (NOT coalesce($3, false) OR s.recipient)
    ORDER BY s.clientname
$$;

-- Silos/SalesOrderLine_RepatSuggestedOwnerEmailSent: the suggested owner has been e-mailed the line.
CREATE FUNCTION dbo.usp_ProcessSalesOrderLine_RepatSuggestedOwnerEmailSent(SalesOrderLineID integer DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$
    UPDATE dbo.SalesOrderLine l SET RepatSuggestedOwnerEmailSentDateTime = localtimestamp,
           RepatAssetStatusID = CASE WHEN l.RepatAssetStatusID = 1 THEN 2 ELSE l.RepatAssetStatusID END
    WHERE l.SalesOrderLineID = $1
$$;

-- Silos/RepatAsset_SuggestedOwnerRecipientList: the owner's active suggested-owner recipient contacts
-- (external), and the Config.RepatAssetCCEmailAddress copy (internal); IsExternal: the external only.
CREATE TYPE dbo."usp_getrepatasset_suggestedownerrecipientlist_row" AS ("displayname" text, "emailaddress" text, "isbcc" boolean, "iscc" boolean, "suggestedownerclientid" integer, "isexternal" boolean);
CREATE FUNCTION dbo.usp_GetRepatAsset_SuggestedOwnerRecipientList(SuggestedOwnerClientID integer DEFAULT NULL, IsExternal boolean DEFAULT NULL)
RETURNS SETOF dbo.usp_getrepatasset_suggestedownerrecipientlist_row LANGUAGE sql STABLE AS $$
    SELECT coalesce(k.ContactName, trim(coalesce(k.FirstName, '') || ' ' || coalesce(k.LastName, ''))), k.EmailAddress, false,
           coalesce(k.IsCC, false), k.ClientID, true
    FROM dbo.Contact k WHERE k.ClientID = $1 AND k.IsRepatAssetSuggestedOwnerRecipient AND k.IsActive AND k.EmailAddress IS NOT NULL
    UNION ALL
    SELECT f.RepatAssetCCEmailAddress, f.RepatAssetCCEmailAddress, false, true, $1, false
    FROM dbo.Config f WHERE f.RepatAssetCCEmailAddress IS NOT NULL AND NOT coalesce($2, false)
$$;

-- Silos/SalesOrderLine_RepatList: the repatriation lines, of the status asked for.
CREATE TYPE dbo."usp_getsalesorderline_repatlist_row" AS ("assetid" integer, "assetmodelname" text, "assetserialno" text, "assettypeid" integer, "assettypename" text, "badgeclientname" text, "compositedeliverydate" date, "compositeownerclientid" integer, "consignmentclientname" text, "labelclientname" text, "locationid" integer, "manufacturername" text, "manufacturerserialno" text, "manufactureyear" integer, "moduleserialno" text, "originatorclientname" text, "repatassetstatusid" integer, "repatassetstatusname" text, "repatsuggestedowneremailsentdatetime" timestamp, "salesorderid" integer, "salesorderlineid" integer, "salesorderno" integer, "trafficlightid" integer, "destructionapproveddatetime" timestamp, "dispatchapproveddatetime" timestamp, "repatallowneremailsentdatetime" timestamp, "compositeownerclientname" text, "consignmentclientid" integer, "dispatchorderid" integer, "hasdispatchorderid" integer, "locationname" text, "modelgroupid" integer, "modelgroupname" text, "returnreasonid" integer, "returnreasonname" text, "handlingunitstocklocationname" text, "stocklocationname" text, "stocklocationstocklocationname" text);
CREATE FUNCTION dbo."usp_getsalesorderline_repatlist"("assetserialno" text DEFAULT NULL, "assettypeid" integer DEFAULT NULL, "compositeownerclientid" integer DEFAULT NULL, "locationid" integer DEFAULT NULL, "repatassetstatusid" integer DEFAULT NULL, "salesorderid" integer DEFAULT NULL, "consignmentclientid" integer DEFAULT NULL, "modelgroupid" integer DEFAULT NULL, "returnreasonid" integer DEFAULT NULL, "destructionapprovedfromdate" date DEFAULT NULL, "destructionapprovedtodate" date DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_repatlist_row" LANGUAGE sql STABLE AS $$
    SELECT t."assetid",
           t."assetmodelname",
           t."assetserialno",
           t."assettypeid",
           t."assettypename",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."badgeclientid"),
           t."compositedeliverydate",
           t."compositeownerclientid",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."consignmentclientid"),
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."labelclientid"),
           t."locationid",
           t."manufacturername",
           coalesce(t."manufacturerserialno", a."manufacturerserialno"),
           t."manufactureyear",
           coalesce(t."moduleserialno", a."moduleserialno"),
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."originatorclientid"),
           t."repatassetstatusid",
           (SELECT x."repatassetstatusname" FROM dbo."repatassetstatus" x WHERE x."repatassetstatusid" = t."repatassetstatusid"),
           t."repatsuggestedowneremailsentdatetime",
           t."salesorderid",
           t."salesorderlineid",
           t."salesorderno",
           t."trafficlightid",
           t."destructionapproveddatetime",
           t."dispatchapproveddatetime",
           t."repatallowneremailsentdatetime",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."compositeownerclientid"),
           t."consignmentclientid",
           t."dispatchorderid",
           t."hasdispatchorderid",
           (SELECT x."locationname" FROM dbo."location" x WHERE x."locationid" = t."locationid"),
           t."modelgroupid",
           (SELECT x."modelgroupname" FROM dbo."modelgroup" x WHERE x."modelgroupid" = t."modelgroupid"),
           t."returnreasonid",
           (SELECT x."returnreasonname" FROM dbo."returnreason" x WHERE x."returnreasonid" = t."returnreasonid"),
           CASE WHEN p.stocklocationtypeid = 7 THEN p.stocklocationname END,
           dbo.stocklocation_fullname(CASE WHEN c.stocklocationid IS NOT NULL THEN t."stocklayerstocklocationid" END),
           dbo.stocklocation_fullname(CASE WHEN p.stocklocationtypeid = 7 THEN p.parentstocklocationid ELSE p.stocklocationid END)
    FROM dbo."salesorderline" t
    LEFT JOIN dbo."asset" a ON a."assetid" = t."assetid" -- its serial numbers are its asset's
    -- in stock: its layer, and where its cage stands (a handling unit, or a place)
    LEFT JOIN dbo.stocklocation c ON c.stocklocationid = t.stockcagestocklocationid AND t.isinstock
    LEFT JOIN dbo.stocklocation p ON p.stocklocationid = c.parentstocklocationid
    WHERE t."repatassetstatusid" IS NOT NULL AND ($1 IS NULL OR upper(t."assetserialno") = upper($1))
      AND ($2 IS NULL OR t."assettypeid" = $2)
      AND ($3 IS NULL OR t."compositeownerclientid" = $3)
      AND ($4 IS NULL OR t."locationid" = $4)
      AND ($5 IS NULL OR t."repatassetstatusid" = $5)
      AND ($6 IS NULL OR t."salesorderid" = $6)
      AND ($7 IS NULL OR t."consignmentclientid" = $7)
      AND ($8 IS NULL OR t."modelgroupid" = $8)
      AND ($9 IS NULL OR t."returnreasonid" = $9)
      AND ($10 IS NULL OR t."destructionapproveddate" >= $10)
      AND ($11 IS NULL OR t."destructionapproveddate"::date <= $11::date)
    ORDER BY t."salesorderlineid"
$$;

