-- Invoicing lists written by hand: Invoiceable Activity's summary (Silos/ClientInvoiceLine_Summary), Pending
-- Invoice Lines (Silos/ClientInvoiceSummaryLine_PendingList), Price Reviews and Price Review History
-- (Silos/ClientPriceReview_FullList, _List) and the statement status drop-down (Silos/ClientInvoiceStatus, its rows
-- seeded here from 002 Enums ClientInvoiceStatus). 210_functions_silos.sql leaves these procedures to this file.

INSERT INTO dbo.clientinvoicestatus (invoicestatusid, invoicestatusname, isstatement)
SELECT v.id, v.name, v.id < 10 OR v.id = 13
FROM (VALUES (-2, 'All Not Complete'), (-1, 'All Not Cancelled'), (1, 'Statement Pending Missing Prices'),
             (2, 'Statement Pending'), (3, 'Statement Confirmed'), (4, 'Statement Open Query'),
             (5, 'Statement Approval Warning'), (6, 'Statement Approval Exceeded'), (7, 'Statement Approved'),
             (9, 'Statement Confirmed Pending File'), (10, 'Invoice Sent'), (11, 'Invoice Pending'),
             (12, 'Invoice Confirmed'), (13, 'Statement Cancelled')) v (id, name)
WHERE NOT EXISTS (SELECT 1 FROM dbo.clientinvoicestatus s WHERE s.invoicestatusid = v.id);

-- Statement Approval's Approval Method (Silos/ApprovalMethod narrows its cached list by IsNotWeb): Web (3) is the client
-- portal's own, Email (1) the e-mailed approval (002 Enums ApprovalMethod).
UPDATE dbo.approvalmethod SET isnotweb = approvalmethodid <> 3, isemail = approvalmethodid = 1 WHERE approvalmethodid BETWEEN 1 AND 4;

-- Invoiceable Activity: the client's activity lines processed in the period, one row per client, statement, date,
-- line type, asset type, model, meter and hazard group, hazardous battery client and client price.
CREATE TYPE dbo."usp_getclientinvoiceline_summary_row" AS ("assetmodelid" integer, "assetmodelname" text, "assettypeid" integer, "assettypename" text, "clientid" integer, "clientname" text, "clientprice" numeric, "clientpriceid" integer, "clientpriceref" text, "hasclientprice" boolean, "hasclientpriceorfutureprocesseddate" boolean, "hasnoclientprice" boolean, "hazardgroupid" integer, "hazardgroupname" text, "invoicelinetypeid" integer, "invoicelinetypename" text, "itemqty" integer, "processeddate" date, "smartmetergroupid" integer, "smartmetergroupname" text, "trafficlightid" integer, "clientinvoiceid" integer, "markuppercent" numeric, "invoiceref" text, "totalpriceexcvat" numeric, "hazardousbatteryconsignmentclientid" integer, "hazardousbatteryconsignmentclientname" text, "clientinvoicelinestatusname" text);
CREATE FUNCTION dbo.usp_GetClientInvoiceLine_Summary(ProcessedFromDate date DEFAULT NULL, ProcessedToDate date DEFAULT NULL,
        AssetModelID integer DEFAULT NULL, AssetTypeID integer DEFAULT NULL, ClientID integer DEFAULT NULL,
        ClientPriceID integer DEFAULT NULL, HasClientPrice boolean DEFAULT NULL, HasNoClientPrice boolean DEFAULT NULL,
        HazardGroupID integer DEFAULT NULL, InvoiceLineTypeID integer DEFAULT NULL, SmartMeterGroupID integer DEFAULT NULL,
        ClientInvoiceID integer DEFAULT NULL, HazardousBatteryConsignmentClientID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getclientinvoiceline_summary_row" LANGUAGE sql STABLE AS $$
    SELECT t.assetmodelid, (SELECT x.assetmodelname FROM dbo.assetmodel x WHERE x.assetmodelid = t.assetmodelid),
           t.assettypeid, (SELECT x.assettypename FROM dbo.assettype x WHERE x.assettypeid = t.assettypeid),
           t.clientid, (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.clientid), max(t.clientprice), t.clientpriceid,
           max(t.clientpriceref), bool_and(coalesce(t.hasclientprice, false)),
           bool_and(coalesce(t.hasclientprice, false) OR t.processeddate > current_date), NOT bool_and(coalesce(t.hasclientprice, false)),
           t.hazardgroupid, (SELECT x.hazardgroupname FROM dbo.hazardgroup x WHERE x.hazardgroupid = t.hazardgroupid),
           t.invoicelinetypeid, (SELECT x.invoicelinetypename FROM dbo.invoicelinetype x WHERE x.invoicelinetypeid = t.invoicelinetypeid),
           sum(coalesce(t.itemqty, 1))::int, t.processeddate, t.smartmetergroupid,
           (SELECT x.smartmetergroupname FROM dbo.smartmetergroup x WHERE x.smartmetergroupid = t.smartmetergroupid),
           max(coalesce(t.trafficlightid, 3)), t.clientinvoiceid, max(t.markuppercent), max(t.invoiceref), sum(t.linepriceexcvat),
           t.hazardousbatteryconsignmentclientid,
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.hazardousbatteryconsignmentclientid),
           max(coalesce(t.clientinvoicelinestatusname, 'Missing Prices'))
    FROM dbo.clientinvoiceline t
    WHERE ($1 IS NULL OR t.processeddate >= $1) AND ($2 IS NULL OR t.processeddate <= $2)
      AND ($3 IS NULL OR t.assetmodelid = $3) AND ($4 IS NULL OR t.assettypeid = $4) AND ($5 IS NULL OR t.clientid = $5)
      AND ($6 IS NULL OR t.clientpriceid = $6)
      AND (NOT coalesce($7, false) OR coalesce(t.hasclientprice, false))
      AND (NOT coalesce($8, false) OR NOT coalesce(t.hasclientprice, false))
      AND ($9 IS NULL OR t.hazardgroupid = $9) AND ($10 IS NULL OR t.invoicelinetypeid = $10)
      AND ($11 IS NULL OR t.smartmetergroupid = $11) AND ($12 IS NULL OR t.clientinvoiceid = $12)
      AND ($13 IS NULL OR t.hazardousbatteryconsignmentclientid = $13)
    GROUP BY t.clientid, t.clientinvoiceid, t.processeddate, t.invoicelinetypeid, t.assettypeid, t.assetmodelid, t.smartmetergroupid,
             t.hazardgroupid, t.hazardousbatteryconsignmentclientid, t.clientpriceid
    ORDER BY t.processeddate, t.invoicelinetypeid, t.assettypeid
$$;

-- Pending Invoice Lines: activity not on a statement yet, by client, invoice group, consignment order, line type, asset type
-- and hazardous battery client.
CREATE TYPE dbo."usp_getclientinvoicesummaryline_pendinglist_row" AS ("assettypeid" integer, "assettypename" text, "clientid" integer, "clientinvoicegroupid" integer, "clientinvoicegroupname" text, "clientinvoicelinestatusname" text, "clientname" text, "hazardousbatteryconsignmentclientid" integer, "hazardousbatteryconsignmentclientname" text, "invoicelinetypeid" integer, "invoicelinetypename" text, "itemqty" integer, "salesorderid" integer, "salesorderno" integer, "totalpriceexcvat" numeric, "trafficlightid" integer);
CREATE FUNCTION dbo.usp_GetClientInvoiceSummaryLine_PendingList(AssetTypeID integer DEFAULT NULL, ClientID integer DEFAULT NULL,
        HazardousBatteryConsignmentClientID integer DEFAULT NULL, InvoiceLineTypeID integer DEFAULT NULL,
        ClientInvoiceGroupID integer DEFAULT NULL, SalesOrderID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getclientinvoicesummaryline_pendinglist_row" LANGUAGE sql STABLE AS $$
    SELECT t.assettypeid, (SELECT x.assettypename FROM dbo.assettype x WHERE x.assettypeid = t.assettypeid), t.clientid, g.id,
           (SELECT x.clientinvoicegroupname FROM dbo.clientinvoicegroup x WHERE x.clientinvoicegroupid = g.id),
           CASE WHEN bool_and(coalesce(t.hasclientprice, false)) THEN 'Statement Required' ELSE 'Missing Prices' END,
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.clientid), t.hazardousbatteryconsignmentclientid,
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.hazardousbatteryconsignmentclientid),
           t.invoicelinetypeid, (SELECT x.invoicelinetypename FROM dbo.invoicelinetype x WHERE x.invoicelinetypeid = t.invoicelinetypeid),
           sum(coalesce(t.itemqty, 1))::int, t.salesorderid, max(t.salesorderno), sum(t.linepriceexcvat),
           CASE WHEN bool_and(coalesce(t.hasclientprice, false)) THEN 2 ELSE 3 END
    FROM dbo.clientinvoiceline t
    LEFT JOIN dbo.salesorder o ON o.salesorderid = t.salesorderid
    CROSS JOIN LATERAL (SELECT coalesce(t.clientinvoicegroupid, o.clientinvoicegroupid) AS id) g
    WHERE t.clientinvoiceid IS NULL
      AND ($1 IS NULL OR t.assettypeid = $1) AND ($2 IS NULL OR t.clientid = $2)
      AND ($3 IS NULL OR t.hazardousbatteryconsignmentclientid = $3) AND ($4 IS NULL OR t.invoicelinetypeid = $4)
      AND ($5 IS NULL OR g.id = $5) AND ($6 IS NULL OR t.salesorderid = $6)
    GROUP BY t.clientid, g.id, t.salesorderid, t.invoicelinetypeid, t.assettypeid, t.hazardousbatteryconsignmentclientid
    ORDER BY t.clientid, t.salesorderid, t.invoicelinetypeid, t.assettypeid
$$;

-- Price Reviews: every client with client prices or a review, its last review, when the next is due and its status (Never
-- Reviewed, Not Due, Next Review Due within 30 days, Next Review Overdue); the composite Due (-1) is any but Not Due.
CREATE TYPE dbo."usp_getclientpricereview_fulllist_row" AS ("clientid" integer, "clientname" text, "clientpricereviewstatusname" text, "filterclientpricereviewstatusid" integer, "lastpricereviewdate" date, "nextpricereviewduedate" date, "trafficlightid" integer, "clientinvoicelinetypecount" integer, "clientpricecount" integer);
CREATE FUNCTION dbo.usp_GetClientPriceReview_FullList(LastPriceReviewFromDate date DEFAULT NULL, LastPriceReviewToDate date DEFAULT NULL,
        NextPriceReviewDueFromDate date DEFAULT NULL, NextPriceReviewDueToDate date DEFAULT NULL, ClientID integer DEFAULT NULL,
        FilterClientPriceReviewStatusID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getclientpricereview_fulllist_row" LANGUAGE sql STABLE AS $$
    SELECT s.clientid, s.clientname, (SELECT x.clientpricereviewstatusname FROM dbo.clientpricereviewstatus x WHERE x.clientpricereviewstatusid = s.status),
           s.status, s.lastdate, s.nextdate, CASE s.status WHEN 1 THEN 1 WHEN 2 THEN 2 ELSE 3 END, s.types, s.prices
    FROM (SELECT c.clientid, c.clientname, r.lastdate, r.nextdate,
                 CASE WHEN r.lastdate IS NULL THEN 4 WHEN r.nextdate < current_date THEN 3
                      WHEN r.nextdate <= current_date + 30 THEN 2 ELSE 1 END AS status,
                 (SELECT count(*) FROM dbo.clientinvoicelinetype l WHERE l.clientid = c.clientid AND l.isselected)::int AS types,
                 (SELECT count(*) FROM dbo.clientprice p WHERE p.clientid = c.clientid)::int AS prices
          FROM dbo.client c
          LEFT JOIN LATERAL (SELECT v.pricereviewdate AS lastdate, v.nextpricereviewduedate AS nextdate FROM dbo.clientpricereview v
                             WHERE v.clientid = c.clientid ORDER BY v.pricereviewdate DESC, v.clientpricereviewid DESC LIMIT 1) r ON true
          WHERE ($5 IS NULL OR c.clientid = $5)
            AND (r.lastdate IS NOT NULL OR EXISTS (SELECT 1 FROM dbo.clientprice p WHERE p.clientid = c.clientid))) s
    WHERE ($1 IS NULL OR s.lastdate >= $1) AND ($2 IS NULL OR s.lastdate <= $2)
      AND ($3 IS NULL OR s.nextdate >= $3) AND ($4 IS NULL OR s.nextdate <= $4)
      AND ($6 IS NULL OR CASE WHEN $6 = -1 THEN s.status <> 1 ELSE s.status = $6 END)
    ORDER BY s.clientname
$$;

-- Price Review History: each review, who completed it and the start of its notes.
CREATE TYPE dbo."usp_getclientpricereview_list_row" AS ("clientid" integer, "clientname" text, "clientpricereviewid" integer, "nextpricereviewduedate" date, "pricereviewdate" date, "pricereviewcompletedtext" text, "shortnotes" text);
CREATE FUNCTION dbo.usp_GetClientPriceReview_List(NextPriceReviewDueFromDate date DEFAULT NULL, NextPriceReviewDueToDate date DEFAULT NULL,
        PriceReviewFromDate date DEFAULT NULL, PriceReviewToDate date DEFAULT NULL, ClientID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getclientpricereview_list_row" LANGUAGE sql STABLE AS $$
    SELECT t.clientid, (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.clientid), t.clientpricereviewid,
           t.nextpricereviewduedate, t.pricereviewdate,
           (SELECT u.displayname FROM dbo.dbuser u WHERE u.dbuserid = t.pricereviewcompletedbyuid), left(t.notes, 50)
    FROM dbo.clientpricereview t
    WHERE ($1 IS NULL OR t.nextpricereviewduedate >= $1) AND ($2 IS NULL OR t.nextpricereviewduedate <= $2)
      AND ($3 IS NULL OR t.pricereviewdate >= $3) AND ($4 IS NULL OR t.pricereviewdate <= $4)
      AND ($5 IS NULL OR t.clientid = $5)
    ORDER BY t.pricereviewdate DESC, t.clientpricereviewid DESC
$$;

-- Statement queries (ClientInvoiceQuery.Editor, the Queries tab): a query is open until it is saved with who closed it
-- (its closing notes are kept either way); the editor then recalculates the statement, whose status an open query holds
-- at Statement Open Query. A query is not added to an approved or cancelled statement.
CREATE FUNCTION dbo.usp_SaveClientInvoiceQuery(ClientInvoiceID integer DEFAULT NULL, INOUT ClientInvoiceQueryID integer DEFAULT NULL,
        QueryClosedByUID integer DEFAULT NULL, QueryClosedNotes text DEFAULT NULL, QueryNotes text DEFAULT NULL,
        QueryByText text DEFAULT NULL, ClientID integer DEFAULT NULL, WebUID integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
    IF $2 IS NULL OR $2 = 0 THEN
        PERFORM dbo.ClientInvoice_CheckOpen($1);
        INSERT INTO dbo.clientinvoicequery AS t (clientinvoiceid, clientid, querynotes, querybytext, webuid, addeddatetime, statementversionno, queryclosednotes)
        SELECT $1, coalesce($7, c.clientid), $5, $6, $8, localtimestamp, c.statementversionno, $4 FROM dbo.clientinvoice c WHERE c.clientinvoiceid = $1
        RETURNING t.clientinvoicequeryid INTO usp_SaveClientInvoiceQuery.ClientInvoiceQueryID;
    ELSE
        UPDATE dbo.clientinvoicequery t SET querynotes = $5, querybytext = $6, queryclosednotes = $4 WHERE t.clientinvoicequeryid = $2;
    END IF;
    UPDATE dbo.clientinvoicequery t SET queryclosedbyuid = $3, isclosed = true,
        querycloseddatetime = coalesce(t.querycloseddatetime, localtimestamp),
        queryclosedbyuserdisplayname = (SELECT u.displayname FROM dbo.dbuser u WHERE u.dbuserid = $3)
    WHERE t.clientinvoicequeryid = usp_SaveClientInvoiceQuery.ClientInvoiceQueryID AND $3 IS NOT NULL;
END $$;

CREATE TYPE dbo."usp_getclientinvoicequery_row" AS ("clientinvoiceid" integer, "clientinvoicequeryid" integer, "queryclosedbyuid" integer, "queryclosednotes" text, "querynotes" text, "isclosed" boolean, "querybytext" text, "clientid" integer, "queryclosedbyuserdisplayname" text, "hasdebitorcreditline" boolean, "statementversionno" integer, "subitletext" text);
CREATE FUNCTION dbo.usp_GetClientInvoiceQuery(ClientInvoiceQueryID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getclientinvoicequery_row" LANGUAGE sql STABLE AS $$
    SELECT t.clientinvoiceid, t.clientinvoicequeryid, t.queryclosedbyuid, t.queryclosednotes, t.querynotes, t.isclosed, t.querybytext,
           t.clientid, t.queryclosedbyuserdisplayname,
           EXISTS (SELECT 1 FROM dbo.clientinvoicedebitline d WHERE d.clientinvoiceid = t.clientinvoiceid)
               OR EXISTS (SELECT 1 FROM dbo.clientinvoicecreditline d WHERE d.clientinvoiceid = t.clientinvoiceid),
           t.statementversionno, (SELECT c.invoiceref FROM dbo.clientinvoice c WHERE c.clientinvoiceid = t.clientinvoiceid)
    FROM dbo.clientinvoicequery t
    WHERE ($1 IS NULL OR t.clientinvoicequeryid = $1)
    ORDER BY t.clientinvoicequeryid
$$;

CREATE TYPE dbo."usp_getclientinvoicequery_list_row" AS ("addeddatetime" timestamp, "clientinvoiceid" integer, "clientinvoicequeryid" integer, "querycloseddatetime" timestamp, "queryclosedshortnotes" text, "queryshortnotes" text, "clientinvoicequerystatusname" text, "querybytext" text, "trafficlightid" integer, "statementversionno" integer, "clientid" integer, "queryclosedbyuserdisplayname" text, "clientinvoicequeryfilecount" integer, "queryno" text);
CREATE FUNCTION dbo.usp_GetClientInvoiceQuery_List(ClientInvoiceID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getclientinvoicequery_list_row" LANGUAGE sql STABLE AS $$
    SELECT t.addeddatetime, t.clientinvoiceid, t.clientinvoicequeryid, t.querycloseddatetime, left(t.queryclosednotes, 50),
           left(t.querynotes, 50), CASE WHEN t.isclosed THEN 'Closed' ELSE 'Open' END, t.querybytext,
           CASE WHEN t.isclosed THEN 1 ELSE 3 END, t.statementversionno, t.clientid, t.queryclosedbyuserdisplayname,
           (SELECT count(*)::int FROM dbo.clientinvoicequeryfile x WHERE x.clientinvoicequeryid = t.clientinvoicequeryid),
           (row_number() OVER (ORDER BY t.clientinvoicequeryid))::text
    FROM dbo.clientinvoicequery t
    WHERE t.clientinvoiceid = $1
    ORDER BY t.clientinvoicequeryid
$$;

-- A statement's files (ClientInvoice_StatementApproved.Editor, the Files tab) and a query's files (ClientInvoiceQuery.Details):
-- the file reference's name and sub type and when it was added are kept with the row for the lists.
CREATE FUNCTION dbo.ClientInvoiceFile_Name(FileRefID integer)
RETURNS text LANGUAGE sql STABLE AS $$
    SELECT f.filename || coalesce(f.fileextension, '') FROM dbo.fileref f WHERE f.filerefid = $1
$$;

CREATE FUNCTION dbo.usp_SaveClientInvoiceFile(INOUT ClientInvoiceFileID integer DEFAULT NULL, ClientInvoiceID integer DEFAULT NULL,
        FileRefID integer DEFAULT NULL, IsClientVisible boolean DEFAULT NULL, IsInvoice boolean DEFAULT NULL, IsStatement boolean DEFAULT NULL,
        IsPDFFile boolean DEFAULT NULL, IsCSVFile boolean DEFAULT NULL, IsAttachment boolean DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
    IF $1 IS NULL OR $1 = 0 THEN
        INSERT INTO dbo.clientinvoicefile AS t (clientinvoiceid, clientid, filerefid, isclientvisible, isinvoice, isstatement, ispdffile, iscsvfile,
                isattachment, filereffullname, filerefname, filesubtypename, lastupdatedtext)
        SELECT $2, c.clientid, $3, coalesce($4, false), coalesce($5, false), coalesce($6, false), coalesce($7, false), coalesce($8, false),
               coalesce($9, false), dbo.ClientInvoiceFile_Name($3), dbo.ClientInvoiceFile_Name($3),
               (SELECT f.filesubtypeadminname FROM dbo.fileref f WHERE f.filerefid = $3),
               to_char(localtimestamp, 'DD/MM/YYYY HH24:MI')
        FROM dbo.clientinvoice c WHERE c.clientinvoiceid = $2
        RETURNING t.clientinvoicefileid INTO usp_SaveClientInvoiceFile.ClientInvoiceFileID;
    ELSE
        UPDATE dbo.clientinvoicefile t SET filerefid = $3, isclientvisible = coalesce($4, false), isinvoice = coalesce($5, false),
            isstatement = coalesce($6, false), ispdffile = coalesce($7, false), iscsvfile = coalesce($8, false), isattachment = coalesce($9, false),
            filereffullname = dbo.ClientInvoiceFile_Name($3), filerefname = dbo.ClientInvoiceFile_Name($3)
        WHERE t.clientinvoicefileid = $1;
    END IF;
END $$;

CREATE FUNCTION dbo.usp_SaveClientInvoiceQueryFile(INOUT ClientInvoiceQueryFileID integer DEFAULT NULL, ClientInvoiceQueryID integer DEFAULT NULL,
        FileRefID integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
    IF $1 IS NULL OR $1 = 0 THEN
        INSERT INTO dbo.clientinvoicequeryfile AS t (clientinvoicequeryid, filerefid, filereffullname, lastupdatedtext)
        VALUES ($2, $3, dbo.ClientInvoiceFile_Name($3), to_char(localtimestamp, 'DD/MM/YYYY HH24:MI'))
        RETURNING t.clientinvoicequeryfileid INTO usp_SaveClientInvoiceQueryFile.ClientInvoiceQueryFileID;
    ELSE
        UPDATE dbo.clientinvoicequeryfile t SET filerefid = $3, filereffullname = dbo.ClientInvoiceFile_Name($3) WHERE t.clientinvoicequeryfileid = $1;
    END IF;
END $$;

-- The debit and credit line editors' type drop-downs: a type of the Debit invoice type (5) is a debit one, of Credit (6) a
-- credit one (002 Enums InvoiceType); each flag asked keeps only those.
CREATE TYPE dbo."usp_getdebitcreditinvoicelinetype_simplelist_row" AS ("debitcreditinvoicelinetypeid" integer, "iscredit" boolean, "isdebit" boolean, "linetypename" text, "isncrrefreq" boolean);
CREATE FUNCTION dbo.usp_GetDebitCreditInvoiceLineType_SimpleList(DebitCreditInvoiceLineTypeID integer DEFAULT NULL,
        IsCredit boolean DEFAULT NULL, IsDebit boolean DEFAULT NULL)
RETURNS SETOF dbo."usp_getdebitcreditinvoicelinetype_simplelist_row" LANGUAGE sql STABLE AS $$
    SELECT t.debitcreditinvoicelinetypeid, t.invoicetypeid = 6, t.invoicetypeid = 5, t.linetypename, t.isncrrefreq
    FROM dbo.debitcreditinvoicelinetype t
    WHERE ($1 IS NULL OR t.debitcreditinvoicelinetypeid = $1)
      AND (NOT coalesce($2, false) OR t.invoicetypeid = 6) AND (NOT coalesce($3, false) OR t.invoicetypeid = 5)
    ORDER BY t.sortorder NULLS LAST, t.linetypename
$$;

-- Statement Approval's Approved By: the client's contacts by their name (first and last name where the contact has no
-- name of its own).
CREATE TYPE dbo."usp_getcontact_simplelist_row" AS ("contactid" integer, "contactname" text, "isactive" boolean, "isstatementapprovalrecipient" boolean, "clientid" integer);
CREATE FUNCTION dbo.usp_GetContact_SimpleList(IsActive boolean DEFAULT NULL, IsStatementApprovalRecipient boolean DEFAULT NULL,
        ClientID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getcontact_simplelist_row" LANGUAGE sql STABLE AS $$
    SELECT t.contactid, coalesce(nullif(t.contactname, ''), concat_ws(' ', t.firstname, t.lastname)), t.isactive,
           t.isstatementapprovalrecipient, t.clientid
    FROM dbo.contact t
    WHERE (NOT coalesce($1, false) OR t.isactive) AND (NOT coalesce($2, false) OR t.isstatementapprovalrecipient)
      AND ($3 IS NULL OR t.clientid = $3)
    ORDER BY 2
$$;
