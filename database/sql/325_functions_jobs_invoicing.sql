-- The invoice e-mail jobs' lists and "sent" marks (ClientInvoiceEmailer 12, the statement approval warning and
-- exceeded emailers 768 and 769): each list selects what its name says, so a job sends each mail once.

-- Silos/ClientInvoice_List: the invoices of the filters given. FilterInvoiceStatusID is a ClientInvoiceStatus: -1 all
-- not cancelled, -2 all not complete (sent, confirmed or cancelled), 9 the confirmed statements that wait for their file
-- (by ClientInvoice_State in 260; job 766 makes it); Statement Approval Warning (5) and Exceeded (6)
-- leave out the invoices already e-mailed about it (ClientInvoiceEmail type 1 and 2, as their e-mail jobs save). The frequency
-- is the client's invoice frequency. InvoiceFromDate and InvoiceToDate bound its period (From Date, To Date); nothing
-- holds a division, cost centre or invoice file type, so DivisionID, ClientCostCentreID, (Not)InClientInvoiceFileTypeID
-- and FilterList (their only caller sends none) select nothing here.
CREATE TYPE dbo."usp_getclientinvoice_list_row" AS ("clientid" integer, "clientinvoicegroupid" integer, "clientinvoicegrouptypeid" integer, "clientinvoicegrouptypename" text, "clientinvoiceid" integer, "clientname" text, "fromdate" date, "invoicedate" date, "invoicefrequencyname" text, "invoicestatusname" text, "invoicetypeid" integer, "invoicetypename" text, "salesorderid" integer, "salesorderno" integer, "statementdate" date, "statementversionno" integer, "todate" date, "trafficlightid" integer, "clientinvoicegroupname" text, "invoiceref" text, "hasassetactivity" boolean, "hasassetstorage" boolean, "hascostplustransport" boolean, "hasmonthlyfee" boolean, "haspalletstorage" boolean, "accountmanageremailaddress" text, "accountmanageruserdisplayname" text, "hastonnedestroyed" boolean, "filterinvoicestatusid" integer, "totalpriceexcvat" numeric, "isemailinvoice" boolean);
CREATE FUNCTION dbo."usp_getclientinvoice_list"("invoicedatefrom" date DEFAULT NULL, "invoicedateto" date DEFAULT NULL, "statementdatefrom" date DEFAULT NULL, "statementdateto" date DEFAULT NULL, "clientid" integer DEFAULT NULL, "clientinvoicegroupid" integer DEFAULT NULL, "clientinvoicegrouptypeid" integer DEFAULT NULL, "invoicetypeid" integer DEFAULT NULL, "salesorderid" integer DEFAULT NULL, "invoiceref" text DEFAULT NULL, "filterinvoicestatusid" integer DEFAULT NULL, "invoicefromdate" date DEFAULT NULL, "invoicetodate" date DEFAULT NULL, "divisionid" integer DEFAULT NULL, "clientcostcentreid" integer DEFAULT NULL, "notinclientinvoicefiletypeid" integer DEFAULT NULL, "clientinvoicefiletypeid" integer DEFAULT NULL, "filterlist" text DEFAULT NULL)
RETURNS SETOF dbo."usp_getclientinvoice_list_row" LANGUAGE sql STABLE AS $$
    SELECT t."clientid",
           t."clientinvoicegroupid",
           t."clientinvoicegrouptypeid",
           (SELECT x."clientinvoicegrouptypename" FROM dbo."clientinvoicegrouptype" x WHERE x."clientinvoicegrouptypeid" = t."clientinvoicegrouptypeid"),
           t."clientinvoiceid",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."clientid"),
           t."fromdate",
           t."invoicedate",
           coalesce(t."invoicefrequencyname", (SELECT f."invoicefrequencyname" FROM dbo."invoicefrequency" f JOIN dbo."client" k ON k."invoicefrequencyid" = f."invoicefrequencyid" WHERE k."clientid" = t."clientid")),
           t."invoicestatusname",
           t."invoicetypeid",
           (SELECT x."invoicetypename" FROM dbo."invoicetype" x WHERE x."invoicetypeid" = t."invoicetypeid"),
           t."salesorderid",
           t."salesorderno",
           t."statementdate",
           t."statementversionno",
           t."todate",
           t."trafficlightid",
           (SELECT x."clientinvoicegroupname" FROM dbo."clientinvoicegroup" x WHERE x."clientinvoicegroupid" = t."clientinvoicegroupid"),
           t."invoiceref",
           h.assetactivity,
           h.assetstorage,
           h.costplustransport,
           h.monthlyfee,
           h.palletstorage,
           (SELECT u."emailaddress" FROM dbo."dbuser" u JOIN dbo."client" k ON k."accountmanageruid" = u."dbuserid" WHERE k."clientid" = t."clientid"),
           (SELECT coalesce(u."userdisplayname", u."displayname") FROM dbo."dbuser" u JOIN dbo."client" k ON k."accountmanageruid" = u."dbuserid" WHERE k."clientid" = t."clientid"),
           h.tonnedestroyed,
           t."filterinvoicestatusid",
           t."totalpriceexcvat",
           coalesce(t."isemailinvoice", false) OR EXISTS (SELECT 1 FROM dbo."contact" k WHERE k."clientid" = t."clientid" AND k."isinvoicerecipient"
                                                          AND k."isactive" AND k."emailaddress" IS NOT NULL) -- as ClientInvoice_EmailList
    FROM dbo."clientinvoice" t
    -- the kinds of line it holds, each of which the invoice file job exports: by the line's flags, the monthly fees and pallet
    -- storage by their line types (45 Monthly Fees, 61 Monthly Credit, 62 Monthly Insurance Premium; 47, 50, 64, 65 Storage Per Pallet;
    -- 46, 49, 63, 66 Storage Per Asset and 54, 55 Transport Cost Plus Basis also, as usp_GetClientInvoiceLine)
    CROSS JOIN LATERAL (SELECT coalesce(bool_or(l."isassetactivity"), false) AS assetactivity,
                               coalesce(bool_or(l."isassetstorage" OR l."invoicelinetypeid" IN (46, 49, 63, 66)), false) AS assetstorage,
                               coalesce(bool_or(l."istransportinboundcostplusbasis" OR l."istransportoutboundcostplusbasis" OR l."invoicelinetypeid" IN (54, 55)), false) AS costplustransport,
                               coalesce(bool_or(l."invoicelinetypeid" IN (45, 61, 62)), false) AS monthlyfee,
                               coalesce(bool_or(l."invoicelinetypeid" IN (47, 50, 64, 65)), false) AS palletstorage,
                               coalesce(bool_or(l."istonnedestroyed"), false) AS tonnedestroyed
                        FROM dbo."clientinvoiceline" l WHERE l."clientinvoiceid" = t."clientinvoiceid") h
    WHERE ($5 IS NULL OR t."clientid" = $5)
      AND ($12 IS NULL OR t."fromdate" >= $12) AND ($13 IS NULL OR t."todate" <= $13)
      AND ($6 IS NULL OR t."clientinvoicegroupid" = $6)
      AND ($9 IS NULL OR t."salesorderid" = $9)
      AND ($1 IS NULL OR t."invoicedate" >= $1) AND ($2 IS NULL OR t."invoicedate" <= $2)
      AND ($3 IS NULL OR t."statementdate" >= $3) AND ($4 IS NULL OR t."statementdate" <= $4)
      AND ($7 IS NULL OR t."clientinvoicegrouptypeid" = $7) AND ($8 IS NULL OR t."invoicetypeid" = $8)
      AND ($10 IS NULL OR t."invoiceref" ILIKE '%' || $10 || '%')
      AND ($11 IS NULL OR CASE $11 WHEN -1 THEN t."invoicestatusid" IS DISTINCT FROM 13
                                   WHEN -2 THEN t."invoicestatusid" IS NULL OR t."invoicestatusid" NOT IN (10, 12, 13)
                                   WHEN 9 THEN (SELECT s.isstatementconfirmedpendingfile FROM dbo.ClientInvoice_State(t."clientinvoiceid") s)
                                   ELSE t."invoicestatusid" = $11 END)
      AND ($11 IS DISTINCT FROM 5 OR NOT EXISTS (SELECT 1 FROM dbo."clientinvoiceemail" e WHERE e."clientinvoiceid" = t."clientinvoiceid" AND e."clientinvoiceemailtypeid" = 1))
      AND ($11 IS DISTINCT FROM 6 OR NOT EXISTS (SELECT 1 FROM dbo."clientinvoiceemail" e WHERE e."clientinvoiceid" = t."clientinvoiceid" AND e."clientinvoiceemailtypeid" = 2))
    ORDER BY t."clientinvoiceid"
$$;


-- Silos/ClientInvoice_EmailList: the approved statements not yet sent as invoices; one is e-mailed when its client has
-- invoice recipients (as the approval says), else listed until the job has stored its invoice file.
CREATE TYPE dbo."usp_getclientinvoice_emaillist_row" AS ("clientid" integer, "clientinvoiceid" integer, "clientname" text, "invoiceref" text, "isemailinvoice" boolean);
CREATE FUNCTION dbo.usp_GetClientInvoice_EmailList()
RETURNS SETOF dbo.usp_getclientinvoice_emaillist_row LANGUAGE sql STABLE AS $$
    SELECT t.ClientID, t.ClientInvoiceID, (SELECT c.ClientName FROM dbo.Client c WHERE c.ClientID = t.ClientID), t.InvoiceRef, e.isemail
    FROM dbo.ClientInvoice t
    CROSS JOIN LATERAL (SELECT t.IsEmailInvoice OR EXISTS (SELECT 1 FROM dbo.Contact k WHERE k.ClientID = t.ClientID AND k.IsInvoiceRecipient
                                                                  AND k.IsActive AND k.EmailAddress IS NOT NULL) AS isemail) e
    WHERE t.InvoiceStatusID = 7 AND NOT coalesce(t.IsInvoiceSent, false)
      AND (e.isemail OR NOT EXISTS (SELECT 1 FROM dbo.ClientInvoiceFile f WHERE f.ClientInvoiceID = t.ClientInvoiceID AND f.IsPDFFile AND f.IsCSVFile))
    ORDER BY t.ClientInvoiceID
$$;

-- Silos/ClientInvoice_InvoiceSent: the invoice has gone (Invoice Sent, 10).
CREATE FUNCTION dbo.usp_ProcessClientInvoice_InvoiceSent(ClientInvoiceID integer DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$
    UPDATE dbo.ClientInvoice t SET IsInvoiceSent = true, InvoiceSentText = to_char(localtimestamp, 'DD/MM/YYYY HH24:MI'),
           InvoiceStatusID = 10, FilterInvoiceStatusID = 10, InvoiceStatusName = 'Invoice Sent'
    WHERE t.ClientInvoiceID = $1
$$;

-- Silos/Contact_InvoiceRecipientList: the client's active invoice recipient contacts.
CREATE TYPE dbo."usp_getcontact_invoicerecipientlist_row" AS ("clientid" integer, "contactname" text, "emailaddress" text, "iscc" boolean);
CREATE FUNCTION dbo.usp_GetContact_InvoiceRecipientList(ClientID integer DEFAULT NULL)
RETURNS SETOF dbo.usp_getcontact_invoicerecipientlist_row LANGUAGE sql STABLE AS $$
    SELECT k.ClientID, coalesce(k.ContactName, trim(coalesce(k.FirstName, '') || ' ' || coalesce(k.LastName, ''))), k.EmailAddress, coalesce(k.IsCC, false)
    FROM dbo.Contact k
    WHERE ($1 IS NULL OR k.ClientID = $1) AND k.IsInvoiceRecipient AND k.IsActive AND k.EmailAddress IS NOT NULL
    ORDER BY k.ContactID
$$;

-- Silos/Contact_StatementApprovalContactList: the client's active statement approval contacts; with
-- IsStatementApprovalExceeded those for the exceeded e-mail, else those for the warning.
CREATE TYPE dbo."usp_getcontact_statementapprovalcontactlist_row" AS ("clientid" integer, "contactname" text, "emailaddress" text, "iscc" boolean, "isstatementapprovalexceeded" boolean);
CREATE FUNCTION dbo.usp_GetContact_StatementApprovalContactList(ClientID integer DEFAULT NULL, IsStatementApprovalExceeded boolean DEFAULT NULL)
RETURNS SETOF dbo.usp_getcontact_statementapprovalcontactlist_row LANGUAGE sql STABLE AS $$
    SELECT k.ClientID, coalesce(k.ContactName, trim(coalesce(k.FirstName, '') || ' ' || coalesce(k.LastName, ''))), k.EmailAddress, coalesce(k.IsCC, false),
           coalesce(k.IsStatementApprovalExceeded, false)
    FROM dbo.Contact k
    WHERE ($1 IS NULL OR k.ClientID = $1) AND k.IsStatementApprovalRecipient AND k.IsActive AND k.EmailAddress IS NOT NULL
      AND ($2 IS NULL OR coalesce(k.IsStatementApprovalExceeded, false) = $2)
    ORDER BY k.ContactID
$$;

-- Silos/ClientInvoiceLine_ReportList (the Invoiceable Activity report): the invoice lines of the activity of a day, with
-- what their asset's consignment line holds.
CREATE TYPE dbo."usp_getclientinvoiceline_reportlist_row" AS ("assetmodelname" text, "assetserialno" text, "assettypename" text, "compositeownerclientname" text, "invoicelinetypename" text, "locationname" text, "processeddatetime" timestamp, "returnreasonname" text, "trackingcode" text, "consignmentclientname" text, "thnreportmodelgroupname" text);
CREATE FUNCTION dbo."usp_getclientinvoiceline_reportlist"("processeddate" date DEFAULT NULL)
RETURNS SETOF dbo."usp_getclientinvoiceline_reportlist_row" LANGUAGE sql STABLE AS $$
    SELECT (SELECT x."assetmodelname" FROM dbo."assetmodel" x WHERE x."assetmodelid" = t."assetmodelid"),
           t."assetserialno",
           (SELECT x."assettypename" FROM dbo."assettype" x WHERE x."assettypeid" = t."assettypeid"),
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = coalesce(l."compositeownerclientid", l."ownerclientid")),
           (SELECT x."invoicelinetypename" FROM dbo."invoicelinetype" x WHERE x."invoicelinetypeid" = t."invoicelinetypeid"),
           (SELECT x."locationname" FROM dbo."location" x WHERE x."locationid" = coalesce(l."locationid", (SELECT o."locationid" FROM dbo."salesorder" o WHERE o."salesorderid" = t."salesorderid"))),
           t."processeddatetime",
           (SELECT x."returnreasonname" FROM dbo."returnreason" x WHERE x."returnreasonid" = l."returnreasonid"),
           l."trackingcode",
           t."consignmentclientname",
           (SELECT x."modelgroupname" FROM dbo."modelgroup" x WHERE x."modelgroupid" = l."modelgroupid")
    FROM dbo."clientinvoiceline" t -- its asset's consignment line: owner, place, return reason, tracking code and model group (SKU)
    LEFT JOIN LATERAL (SELECT s.* FROM dbo."salesorderline" s WHERE s."salesorderid" = t."salesorderid"
                       AND (s."assetid" = t."assetid" OR upper(s."assetserialno") = upper(t."assetserialno")) ORDER BY s."salesorderlineid" LIMIT 1) l ON true
    WHERE $1 IS NULL OR coalesce(t."processeddatetime"::date, t."processeddate") = $1
    ORDER BY t."clientinvoicelineid"
$$;

