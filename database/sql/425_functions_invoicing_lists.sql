-- Invoicing lists and lookups written by hand: each applies its parameters as its callers mean them and
-- works out from the rows that hold them the columns the screens, the statement document and the jobs read.
-- 210_functions_silos.sql (and 415 for usp_GetClientPriceItem) leave these procedures to this file.

-- The invoice line types of a service step's type (the Service Step editor's drop-down): each type's own name says it.
UPDATE dbo.invoicelinetype t SET serviceitemtypeid = CASE WHEN t.invoicelinetypename LIKE 'Visual%' THEN 1
        WHEN t.invoicelinetypename LIKE 'Functional%' THEN 2 WHEN t.invoicelinetypename LIKE 'Packing%' THEN 3
        WHEN t.invoicelinetypename LIKE 'Load Soundness%' THEN 4 WHEN t.invoicelinetypename LIKE 'Cleaning%' THEN 5 END
WHERE t.serviceitemtypeid IS NULL;

-- A client price's reference (the Client Price drop-downs) names its line type and what it is for; a Cost Plus Basis line
-- type is priced by mark-up (002 Enums InvoicePriceBasis.CostPlus), a monthly one per month, a pallet or kilogram one per
-- item, the rest per asset (its price basis, Client Prices' Pricing Description). Kept with the row by its save.
CREATE FUNCTION dbo.ClientPrice_SetNames(ClientPriceID integer)
RETURNS void LANGUAGE sql AS $$
    UPDATE dbo.clientprice t SET
        clientpriceref = concat_ws(' - ', (SELECT x.invoicelinetypename FROM dbo.invoicelinetype x WHERE x.invoicelinetypeid = t.invoicelinetypeid),
                                   (SELECT x.assettypename FROM dbo.assettype x WHERE x.assettypeid = t.assettypeid),
                                   (SELECT x.assetmodelname FROM dbo.assetmodel x WHERE x.assetmodelid = t.assetmodelid),
                                   (SELECT x.hazardgroupname FROM dbo.hazardgroup x WHERE x.hazardgroupid = t.hazardgroupid),
                                   (SELECT x.smartmetergroupname FROM dbo.smartmetergroup x WHERE x.smartmetergroupid = t.smartmetergroupid)),
        iscostplus = t.invoicelinetypeid IN (54, 55), isnotcostplus = t.invoicelinetypeid NOT IN (54, 55),
        invoicepricebasisname = CASE WHEN t.invoicelinetypeid IN (54, 55) THEN 'Cost Plus' WHEN t.invoicelinetypeid IN (44, 45, 61, 62) THEN 'Per Month'
                                     WHEN t.invoicelinetypeid IN (27, 47, 48, 50, 51, 64, 65) THEN 'Per Item' ELSE 'Per Asset' END,
        hassmartmetergroup = t.smartmetergroupid IS NOT NULL
    WHERE $1 IS NULL OR t.clientpriceid = $1
$$;
SELECT dbo.ClientPrice_SetNames(NULL);

-- Silos/ClientPrice
CREATE FUNCTION dbo."usp_saveclientprice"("assetmodelid" integer DEFAULT NULL, "assettypeid" integer DEFAULT NULL, "clientid" integer DEFAULT NULL, INOUT "clientpriceid" integer DEFAULT NULL, "hazardgroupid" integer DEFAULT NULL, "invoicelinetypeid" integer DEFAULT NULL, "smartmetergroupid" integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $4 IS NULL OR $4 = 0 THEN
        INSERT INTO dbo."clientprice" AS t ("assetmodelid", "assettypeid", "clientid", "hazardgroupid", "invoicelinetypeid", "smartmetergroupid") VALUES ($1, $2, $3, $5, $6, $7) RETURNING t."clientpriceid" INTO "usp_saveclientprice"."clientpriceid";
    ELSE
        UPDATE dbo."clientprice" AS t SET "assetmodelid" = $1, "assettypeid" = $2, "clientid" = $3, "hazardgroupid" = $5, "invoicelinetypeid" = $6, "smartmetergroupid" = $7 WHERE t."clientpriceid" = $4;
    END IF;
    PERFORM dbo.ClientPrice_SetNames("usp_saveclientprice"."clientpriceid");
END $$;

-- Silos/ClientPriceItem (Client Price Updates): an item is Current when it is the price in force today, the latest from
-- date not after today whose end is not past (as the Client Prices list takes it), so a superseded item is not.
CREATE TYPE dbo."usp_getclientpriceitem_row" AS ("assettypeid" integer, "assettypename" text, "clientid" integer, "clientname" text, "clientprice" numeric, "clientpriceid" integer, "clientpriceitemid" integer, "fromdate" date, "invoicelinetypeid" integer, "invoicelinetypename" text, "iscurrent" boolean, "lastupdatedtext" text, "markuppercent" numeric, "todate" date, "trafficlightid" integer, "assetmodelid" integer, "hazardgroupid" integer, "smartmetergroupid" integer);
CREATE FUNCTION dbo."usp_getclientpriceitem"("clientpriceid" integer DEFAULT NULL, "clientpriceitemid" integer DEFAULT NULL, "assetmodelid" integer DEFAULT NULL, "hazardgroupid" integer DEFAULT NULL, "smartmetergroupid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getclientpriceitem_row" LANGUAGE sql STABLE AS $$
    SELECT t.assettypeid, (SELECT x.assettypename FROM dbo.assettype x WHERE x.assettypeid = t.assettypeid),
           t.clientid, (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.clientid), t.clientprice, t.clientpriceid,
           t.clientpriceitemid, t.fromdate, t.invoicelinetypeid,
           (SELECT x.invoicelinetypename FROM dbo.invoicelinetype x WHERE x.invoicelinetypeid = t.invoicelinetypeid),
           t.clientpriceitemid IS NOT DISTINCT FROM
               (SELECT c.clientpriceitemid FROM dbo.clientpriceitem c
                WHERE c.clientpriceid = t.clientpriceid AND c.fromdate <= current_date AND (c.todate IS NULL OR c.todate >= current_date)
                ORDER BY c.fromdate DESC, c.clientpriceitemid DESC LIMIT 1),
           t.lastupdatedtext, t.markuppercent, t.todate, t.trafficlightid,
           coalesce(t.assetmodelid, p.assetmodelid), coalesce(t.hazardgroupid, p.hazardgroupid), coalesce(t.smartmetergroupid, p.smartmetergroupid)
    FROM dbo.clientpriceitem t LEFT JOIN dbo.clientprice p ON p.clientpriceid = t.clientpriceid
    WHERE ($1 IS NULL OR t.clientpriceid = $1)
      AND ($2 IS NULL OR t.clientpriceitemid = $2)
      AND ($3 IS NULL OR coalesce(t.assetmodelid, p.assetmodelid) = $3)
      AND ($4 IS NULL OR coalesce(t.hazardgroupid, p.hazardgroupid) = $4)
      AND ($5 IS NULL OR coalesce(t.smartmetergroupid, p.smartmetergroupid) = $5)
    ORDER BY t.clientpriceitemid
$$;

-- Silos/VATRate (Data Admin > VAT Rates): a rate runs until the day before the next rate of its VAT type starts; the one in
-- force today is Current; a save records who saved it and when.
CREATE TYPE dbo."usp_getvatrate_row" AS ("fromdate" date, "iscurrent" boolean, "lastupdatedtext" text, "todate" date, "vatrate" numeric, "vatrateid" integer, "vattypeid" integer, "trafficlightid" integer);
CREATE FUNCTION dbo."usp_getvatrate"("vattypeid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getvatrate_row" LANGUAGE sql STABLE AS $$
    SELECT t.fromdate, t.fromdate <= current_date AND (n.todate IS NULL OR n.todate >= current_date), t.lastupdatedtext, n.todate,
           t.vatrate, t.vatrateid, t.vattypeid, t.trafficlightid
    FROM dbo.vatrate t
    CROSS JOIN LATERAL (SELECT coalesce(t.todate, (SELECT min(x.fromdate) - 1 FROM dbo.vatrate x
                                                   WHERE x.vattypeid IS NOT DISTINCT FROM t.vattypeid AND x.fromdate > t.fromdate)) AS todate) n
    WHERE ($1 IS NULL OR t.vattypeid = $1)
    ORDER BY t.vatrateid
$$;

CREATE FUNCTION dbo."usp_savevatrate"("fromdate" date DEFAULT NULL, "vatrate" numeric DEFAULT NULL, INOUT "vatrateid" integer DEFAULT NULL, "vattypeid" integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $3 IS NULL OR $3 = 0 THEN
        INSERT INTO dbo."vatrate" AS t ("fromdate", "vatrate", "vattypeid") VALUES ($1, $2, $4) RETURNING t."vatrateid" INTO "usp_savevatrate"."vatrateid";
    ELSE
        UPDATE dbo."vatrate" AS t SET "fromdate" = $1, "vatrate" = $2, "vattypeid" = $4 WHERE t."vatrateid" = $3;
    END IF;
    UPDATE dbo."vatrate" AS t SET "lastupdatedtext" = dbo.SavedByText()
    WHERE t."vatrateid" = "usp_savevatrate"."vatrateid";
END $$;

-- Silos/ApprovalMethod (Statement Approval): IsNotWeb keeps the methods other than the client portal's own.
CREATE TYPE dbo."usp_getapprovalmethod_row" AS ("approvalmethodid" integer, "approvalmethodname" text, "isemail" boolean, "isnotweb" boolean);
CREATE FUNCTION dbo."usp_getapprovalmethod"("isnotweb" boolean DEFAULT NULL)
RETURNS SETOF dbo."usp_getapprovalmethod_row" LANGUAGE sql STABLE AS $$
    SELECT t.approvalmethodid, t.approvalmethodname, t.isemail, t.isnotweb
    FROM dbo.approvalmethod t
    WHERE NOT coalesce($1, false) OR t.isnotweb
    ORDER BY t.approvalmethodid
$$;

-- Silos/ClientInvoiceGroupType: IsUserOption keeps the invoicing requirements a user may choose (not Manual).
CREATE TYPE dbo."usp_getclientinvoicegrouptype_row" AS ("clientinvoicegrouptypeid" integer, "clientinvoicegrouptypename" text, "isinvoicegroup" boolean, "isuseroption" boolean);
CREATE FUNCTION dbo."usp_getclientinvoicegrouptype"("clientinvoicegrouptypeid" integer DEFAULT NULL, "isuseroption" boolean DEFAULT NULL)
RETURNS SETOF dbo."usp_getclientinvoicegrouptype_row" LANGUAGE sql STABLE AS $$
    SELECT t.clientinvoicegrouptypeid, t.clientinvoicegrouptypename, t.isinvoicegroup, t.isuseroption
    FROM dbo.clientinvoicegrouptype t
    WHERE ($1 IS NULL OR t.clientinvoicegrouptypeid = $1) AND (NOT coalesce($2, false) OR t.isuseroption)
    ORDER BY t.clientinvoicegrouptypeid
$$;

-- Silos/ClientInvoiceStatus (the Statements filter): each flag keeps the statuses it names.
CREATE TYPE dbo."usp_getclientinvoicestatus_row" AS ("invoicestatusid" integer, "invoicestatusname" text, "isclientvisible" boolean, "isstatement" boolean);
CREATE FUNCTION dbo."usp_getclientinvoicestatus"("isclientvisible" boolean DEFAULT NULL, "isstatement" boolean DEFAULT NULL)
RETURNS SETOF dbo."usp_getclientinvoicestatus_row" LANGUAGE sql STABLE AS $$
    SELECT t.invoicestatusid, t.invoicestatusname, coalesce(t.isclientvisible, false), coalesce(t.isstatement, false)
    FROM dbo.clientinvoicestatus t
    WHERE (NOT coalesce($1, false) OR t.isclientvisible) AND (NOT coalesce($2, false) OR t.isstatement)
    ORDER BY t.clientinvoicestatusid
$$;

-- Silos/ClientInvoiceJournal (the statement's Journal tab): once approved, the invoice's amounts by nominal code, a line's
-- amount to credit (a credit line's to debit), on the invoice date.
CREATE TYPE dbo."usp_getclientinvoicejournal_row" AS ("clientinvoiceid" integer, "clientinvoicejournalid" integer, "creditamtexcvat" numeric, "debitamtexcvat" numeric, "journaldate" date, "nominalfullname" text);
CREATE FUNCTION dbo."usp_getclientinvoicejournal"("clientinvoiceid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getclientinvoicejournal_row" LANGUAGE sql STABLE AS $$
    SELECT c.clientinvoiceid, (row_number() OVER (ORDER BY c.clientinvoiceid, x.nominal))::int,
           sum(greatest(x.totalpriceexcvat, 0)), sum(greatest(-x.totalpriceexcvat, 0)), c.invoicedate, x.nominal
    FROM dbo.clientinvoice c
    CROSS JOIN LATERAL (SELECT coalesce(l.nominalfullname, 'No Nominal Code') AS nominal, l.totalpriceexcvat
                        FROM dbo.ClientInvoice_DocumentLine(c.clientinvoiceid) l) x
    WHERE c.clientinvoiceid = $1 AND (SELECT s.iscomplete FROM dbo.ClientInvoice_State(c.clientinvoiceid) s)
    GROUP BY c.clientinvoiceid, c.invoicedate, x.nominal
    ORDER BY 2
$$;

-- Silos/ClientInvoice
CREATE TYPE dbo."usp_getclientinvoice_row" AS ("clientid" integer, "clientinvoicegroupid" integer, "clientinvoicegrouptypename" text, "clientinvoiceid" integer, "clientname" text, "clientporef" text, "fromdate" date, "fulladdress" text, "invoicedate" date, "invoicefrequencyname" text, "invoicestatusname" text, "invoicetypename" text, "salesorderid" integer, "salesorderno" integer, "statementdate" date, "statementversionno" integer, "todate" date, "trafficlightid" integer, "clientinvoicegroupname" text, "vatrate" numeric, "isinvoicegroup" boolean, "isseparate" boolean, "invoiceref" text, "totalpriceexcvat" numeric, "totalpriceincvat" numeric, "totalpricevat" numeric, "lastupdatedtext" text, "clientinvoicecreditlinecount" integer, "clientinvoicedebitlinecount" integer, "clientinvoicefilecount" integer, "clientinvoicequerycount" integer, "iscomplete" boolean, "ismanual" boolean, "ismanufacturerclient" boolean, "isnotmanual" boolean, "sageinvoiceno" text, "isstatementapprovalexceeded" boolean, "isstatementapprovalwarning" boolean, "isstatementconfirmed" boolean, "isstatementconfirmedpendingfile" boolean, "isstatementopenquery" boolean, "isstatementpending" boolean, "isstatementpendingmissingprices" boolean, "invoicesenttext" text, "statementapprovedtext" text, "statementconfirmedtext" text, "invoiceduedate" date, "clientinvoicesummarylinecount" integer, "clientinvoiceemailcount" integer, "hasclientinvoiceemail" boolean, "clientinvoicefootertext" text, "isinvoice" boolean, "hasclientinvoicecreditline" boolean, "hasclientinvoicedebitline" boolean, "clientinvoicenominalbreakdowncount" integer, "isaccruetoactivitydates" boolean, "isinvoiceconfirmed" boolean, "clientinvoicejournalcount" integer, "isinvoicesent" boolean, "approvalmethodname" text, "approvalnotes" text, "approvalmethodid" integer, "statementapprovedbycontactid" integer, "statementapprovedcontactname" text, "statementcancelledtext" text, "isstatementcancelled" boolean);
CREATE FUNCTION dbo."usp_getclientinvoice"("clientinvoiceid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getclientinvoice_row" LANGUAGE sql STABLE AS $$
    SELECT t.clientid, t.clientinvoicegroupid,
           (SELECT x.clientinvoicegrouptypename FROM dbo.clientinvoicegrouptype x WHERE x.clientinvoicegrouptypeid = t.clientinvoicegrouptypeid),
           t.clientinvoiceid, (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.clientid), t.clientporef, t.fromdate,
           t.fulladdress, t.invoicedate, s.invoicefrequencyname, t.invoicestatusname,
           (SELECT x.invoicetypename FROM dbo.invoicetype x WHERE x.invoicetypeid = t.invoicetypeid),
           t.salesorderid, t.salesorderno, t.statementdate, t.statementversionno, t.todate, t.trafficlightid,
           (SELECT x.clientinvoicegroupname FROM dbo.clientinvoicegroup x WHERE x.clientinvoicegroupid = t.clientinvoicegroupid),
           t.vatrate, coalesce(t.isinvoicegroup, false), coalesce(t.isseparate, false), t.invoiceref, t.totalpriceexcvat,
           t.totalpriceincvat, t.totalpricevat, t.lastupdatedtext,
           (SELECT count(*)::int FROM dbo.clientinvoicecreditline x WHERE x.clientinvoiceid = t.clientinvoiceid),
           (SELECT count(*)::int FROM dbo.clientinvoicedebitline x WHERE x.clientinvoiceid = t.clientinvoiceid),
           (SELECT count(*)::int FROM dbo.clientinvoicefile x WHERE x.clientinvoiceid = t.clientinvoiceid),
           (SELECT count(*)::int FROM dbo.clientinvoicequery x WHERE x.clientinvoiceid = t.clientinvoiceid),
           s.iscomplete, coalesce(t.ismanual, false), s.ismanufacturerclient, coalesce(t.isnotmanual, false), t.sageinvoiceno,
           s.isstatementapprovalexceeded, s.isstatementapprovalwarning, coalesce(t.isstatementconfirmed, false),
           s.isstatementconfirmedpendingfile, coalesce(t.isstatementopenquery, false), coalesce(t.isstatementpending, false),
           coalesce(t.isstatementpendingmissingprices, false), t.invoicesenttext, t.statementapprovedtext, t.statementconfirmedtext,
           s.invoiceduedate,
           (SELECT count(*)::int FROM dbo.clientinvoicesummaryline x WHERE x.clientinvoiceid = t.clientinvoiceid),
           (SELECT count(*)::int FROM dbo.clientinvoiceemail x WHERE x.clientinvoiceid = t.clientinvoiceid),
           EXISTS (SELECT 1 FROM dbo.clientinvoiceemail x WHERE x.clientinvoiceid = t.clientinvoiceid),
           s.clientinvoicefootertext, s.isinvoice,
           coalesce(t.hasclientinvoicecreditline, false), coalesce(t.hasclientinvoicedebitline, false),
           (SELECT count(*)::int FROM dbo.clientinvoicenominalbreakdown x WHERE x.clientinvoiceid = t.clientinvoiceid),
           coalesce(t.isaccruetoactivitydates, false), coalesce(t.isinvoiceconfirmed, false),
           (SELECT count(*)::int FROM dbo.usp_getclientinvoicejournal(t.clientinvoiceid)),
           coalesce(t.isinvoicesent, false),
           (SELECT x.approvalmethodname FROM dbo.approvalmethod x WHERE x.approvalmethodid = t.approvalmethodid),
           t.approvalnotes, t.approvalmethodid, t.statementapprovedbycontactid, t.statementapprovedcontactname,
           t.statementcancelledtext, coalesce(t.isstatementcancelled, false)
    FROM dbo.clientinvoice t CROSS JOIN LATERAL dbo.ClientInvoice_State(t.clientinvoiceid) s
    WHERE ($1 IS NULL OR t.clientinvoiceid = $1)
    ORDER BY t.clientinvoiceid
$$;

-- Silos/ClientInvoice_Search (the statement picker): the search text finds a statement by its number, its client, its
-- consignment order number or the client's PO reference.
CREATE TYPE dbo."usp_getclientinvoice_search_row" AS ("clientid" integer, "clientinvoicegroupname" text, "clientinvoicegrouptypename" text, "clientinvoiceid" integer, "clientname" text, "invoicefrequencyname" text, "invoicestatusname" text, "invoicetypename" text, "salesorderno" integer, "statementversionno" integer, "trafficlightid" integer, "invoiceref" text);
CREATE FUNCTION dbo."usp_getclientinvoice_search"("dbsearchtext" text DEFAULT NULL, "clientid" integer DEFAULT NULL, "clientinvoiceid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getclientinvoice_search_row" LANGUAGE sql STABLE AS $$
    SELECT t.clientid,
           (SELECT x.clientinvoicegroupname FROM dbo.clientinvoicegroup x WHERE x.clientinvoicegroupid = t.clientinvoicegroupid),
           (SELECT x.clientinvoicegrouptypename FROM dbo.clientinvoicegrouptype x WHERE x.clientinvoicegrouptypeid = t.clientinvoicegrouptypeid),
           t.clientinvoiceid, k.clientname, (SELECT s.invoicefrequencyname FROM dbo.ClientInvoice_State(t.clientinvoiceid) s),
           t.invoicestatusname, (SELECT x.invoicetypename FROM dbo.invoicetype x WHERE x.invoicetypeid = t.invoicetypeid),
           t.salesorderno, t.statementversionno, t.trafficlightid, t.invoiceref
    FROM dbo.clientinvoice t LEFT JOIN dbo.client k ON k.clientid = t.clientid
    WHERE ($2 IS NULL OR t.clientid = $2)
      AND ($3 IS NULL OR t.clientinvoiceid = $3)
      AND (nullif(btrim($1), '') IS NULL OR t.invoiceref ILIKE '%' || btrim($1) || '%' OR k.clientname ILIKE '%' || btrim($1) || '%'
           OR t.salesorderno::text = btrim($1) OR t.clientporef ILIKE '%' || btrim($1) || '%')
    ORDER BY t.clientinvoiceid
$$;

-- Silos/ClientInvoiceSummaryLine_FullList (the statement and invoice document): the statement's own lines, its summary
-- lines then its debit and credit lines, numbered as the debit and credit tabs number them.
CREATE TYPE dbo."usp_getclientinvoicesummaryline_fulllist_row" AS ("clientinvoiceid" integer, "description" text, "invoicelineno" text, "invoicelinetypename" text, "itemprice" numeric, "itemqty" integer, "totalpriceexcvat" numeric);
CREATE FUNCTION dbo."usp_getclientinvoicesummaryline_fulllist"("clientinvoiceid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getclientinvoicesummaryline_fulllist_row" LANGUAGE sql STABLE AS $$
    SELECT $1, x.description, x.invoicelineno::text, x.invoicelinetypename, x.itemprice, x.itemqty, x.totalpriceexcvat
    FROM dbo.ClientInvoice_DocumentLine($1) x
    ORDER BY x.invoicelineno
$$;

-- Silos/ClientInvoiceSummaryLine_SimpleList (a credit line's Related Line): the statement's summary lines by number and
-- description.
CREATE TYPE dbo."usp_getclientinvoicesummaryline_simplelist_row" AS ("clientinvoicesummarylineid" integer, "clientinvoicesummarylinetext" text);
CREATE FUNCTION dbo."usp_getclientinvoicesummaryline_simplelist"("clientinvoiceid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getclientinvoicesummaryline_simplelist_row" LANGUAGE sql STABLE AS $$
    SELECT x.lineid, concat_ws(' - ', x.invoicelineno::text, x.description)
    FROM dbo.ClientInvoice_DocumentLine($1) x
    WHERE x.kind = 1
    ORDER BY x.invoicelineno
$$;

-- Silos/ClientInvoiceDebitLine, _List and ClientInvoiceCreditLine: a line is numbered as on the statement, is on its
-- statement's version and is of the next version while its statement is open; a credit line's type says whether it needs
-- an NCR reference.
CREATE TYPE dbo."usp_getclientinvoicedebitline_list_row" AS ("clientinvoicedebitlineid" integer, "clientinvoiceid" integer, "invoicelineno" text, "itemprice" numeric, "itemqty" integer, "linepriceexcvat" numeric, "linetypename" text, "shortdescription" text, "statementversionno" integer, "trafficlightid" integer, "isfutureversion" boolean, "clientid" integer);
CREATE FUNCTION dbo."usp_getclientinvoicedebitline_list"("clientinvoiceid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getclientinvoicedebitline_list_row" LANGUAGE sql STABLE AS $$
    SELECT t.clientinvoicedebitlineid, t.clientinvoiceid,
           (SELECT x.invoicelineno::text FROM dbo.ClientInvoice_DocumentLine(t.clientinvoiceid) x WHERE x.kind = 2 AND x.lineid = t.clientinvoicedebitlineid),
           t.itemprice, t.itemqty, t.linepriceexcvat, t.linetypename, t.shortdescription,
           coalesce(t.statementversionno, c.statementversionno), t.trafficlightid, dbo.ClientInvoice_IsOpen(t.clientinvoiceid), t.clientid
    FROM dbo.clientinvoicedebitline t LEFT JOIN dbo.clientinvoice c ON c.clientinvoiceid = t.clientinvoiceid
    WHERE ($1 IS NULL OR t.clientinvoiceid = $1)
    ORDER BY t.clientinvoicedebitlineid
$$;

CREATE TYPE dbo."usp_getclientinvoicedebitline_row" AS ("clientinvoicedebitlineid" integer, "clientinvoiceid" integer, "description" text, "itemprice" numeric, "itemqty" integer, "debitcreditinvoicelinetypeid" integer, "isfutureversion" boolean, "clientid" integer, "ismanual" boolean);
CREATE FUNCTION dbo."usp_getclientinvoicedebitline"("clientinvoicedebitlineid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getclientinvoicedebitline_row" LANGUAGE sql STABLE AS $$
    SELECT t.clientinvoicedebitlineid, t.clientinvoiceid, t.description, t.itemprice, t.itemqty, t.debitcreditinvoicelinetypeid,
           dbo.ClientInvoice_IsOpen(t.clientinvoiceid), t.clientid, coalesce(t.ismanual, false)
    FROM dbo.clientinvoicedebitline t
    WHERE ($1 IS NULL OR t.clientinvoicedebitlineid = $1)
    ORDER BY t.clientinvoicedebitlineid
$$;

CREATE TYPE dbo."usp_getclientinvoicecreditline_row" AS ("clientinvoicecreditlineid" integer, "clientinvoiceid" integer, "description" text, "itemprice" numeric, "itemqty" integer, "ncrref" text, "debitcreditinvoicelinetypeid" integer, "isncrrefreq" boolean, "relatedclientinvoicesummarylineid" integer, "isfutureversion" boolean, "ismanual" boolean, "clientid" integer);
CREATE FUNCTION dbo."usp_getclientinvoicecreditline"("clientinvoicecreditlineid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getclientinvoicecreditline_row" LANGUAGE sql STABLE AS $$
    SELECT t.clientinvoicecreditlineid, t.clientinvoiceid, t.description, t.itemprice, t.itemqty, t.ncrref, t.debitcreditinvoicelinetypeid,
           coalesce((SELECT x.isncrrefreq FROM dbo.debitcreditinvoicelinetype x WHERE x.debitcreditinvoicelinetypeid = t.debitcreditinvoicelinetypeid), t.isncrrefreq, false),
           t.relatedclientinvoicesummarylineid, dbo.ClientInvoice_IsOpen(t.clientinvoiceid), coalesce(t.ismanual, false), t.clientid
    FROM dbo.clientinvoicecreditline t
    WHERE ($1 IS NULL OR t.clientinvoicecreditlineid = $1)
    ORDER BY t.clientinvoicecreditlineid
$$;

-- Silos/ClientInvoiceEmail (the statement's E-mails tab and the approval warning and exceeded jobs): a sent e-mail keeps its
-- type's name (002 Enums ClientInvoiceEmailType) and when it was sent.
CREATE TYPE dbo."usp_getclientinvoiceemail_row" AS ("clientinvoiceemailid" integer, "clientinvoiceemailtypename" text, "clientinvoiceid" integer, "senttext" text, "trafficlightid" integer);
CREATE FUNCTION dbo."usp_getclientinvoiceemail"("clientinvoiceid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getclientinvoiceemail_row" LANGUAGE sql STABLE AS $$
    SELECT t.clientinvoiceemailid,
           coalesce(t.clientinvoiceemailtypename, CASE t.clientinvoiceemailtypeid WHEN 1 THEN 'Statement Approval Warning' WHEN 2 THEN 'Statement Approval Exceeded' END),
           t.clientinvoiceid, t.senttext, t.trafficlightid
    FROM dbo.clientinvoiceemail t
    WHERE ($1 IS NULL OR t.clientinvoiceid = $1)
    ORDER BY t.clientinvoiceemailid
$$;

CREATE FUNCTION dbo."usp_saveclientinvoiceemail"(INOUT "clientinvoiceemailid" integer DEFAULT NULL, "clientinvoiceemailtypeid" integer DEFAULT NULL, "clientinvoiceid" integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $1 IS NULL OR $1 = 0 THEN
        INSERT INTO dbo."clientinvoiceemail" AS t ("clientinvoiceemailtypeid", "clientinvoiceid", "senttext")
        VALUES ($2, $3, dbo.SavedByText())
        RETURNING t."clientinvoiceemailid" INTO "usp_saveclientinvoiceemail"."clientinvoiceemailid";
    ELSE
        UPDATE dbo."clientinvoiceemail" AS t SET "clientinvoiceemailtypeid" = $2, "clientinvoiceid" = $3 WHERE t."clientinvoiceemailid" = $1;
    END IF;
    UPDATE dbo."clientinvoiceemail" AS t SET "clientinvoiceemailtypename" = CASE $2 WHEN 1 THEN 'Statement Approval Warning' WHEN 2 THEN 'Statement Approval Exceeded' END
    WHERE t."clientinvoiceemailid" = "usp_saveclientinvoiceemail"."clientinvoiceemailid";
END $$;

-- Silos/ClientInvoiceFile (the statement's Files tab): the statement or invoice document the jobs made (their PDF) is the
-- client invoice document.
CREATE TYPE dbo."usp_getclientinvoicefile_row" AS ("clientid" integer, "clientinvoicefileid" integer, "clientinvoiceid" integer, "filerefid" integer, "isclientinvoicedocument" boolean, "isclientvisible" boolean, "isinvoice" boolean, "isstatement" boolean, "lastupdatedtext" text, "filesubtypename" text, "filereffullname" text);
CREATE FUNCTION dbo."usp_getclientinvoicefile"("clientinvoiceid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getclientinvoicefile_row" LANGUAGE sql STABLE AS $$
    SELECT t.clientid, t.clientinvoicefileid, t.clientinvoiceid, t.filerefid, coalesce(t.ispdffile, false), t.isclientvisible, t.isinvoice,
           t.isstatement, t.lastupdatedtext, t.filesubtypename, t.filereffullname
    FROM dbo.clientinvoicefile t
    WHERE ($1 IS NULL OR t.clientinvoiceid = $1)
    ORDER BY t.clientinvoicefileid
$$;

-- Silos/InvoiceLineType_SimpleList: a service step type's line types; Caps Replaced is the caps line type (002 Enums
-- InvoiceLineType.CapsReplaced).
CREATE TYPE dbo."usp_getinvoicelinetype_simplelist_row" AS ("invoicelinetypeid" integer, "invoicelinetypename" text, "isnotpricebyassettype" boolean, "serviceitemtypeid" integer, "iscapsreplaced" boolean);
CREATE FUNCTION dbo."usp_getinvoicelinetype_simplelist"("serviceitemtypeid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getinvoicelinetype_simplelist_row" LANGUAGE sql STABLE AS $$
    SELECT t.invoicelinetypeid, t.invoicelinetypename, coalesce(t.isnotpricebyassettype, false), t.serviceitemtypeid, t.invoicelinetypeid = 40
    FROM dbo.invoicelinetype t
    WHERE $1 IS NULL OR t.serviceitemtypeid = $1
    ORDER BY t.invoicelinetypeid
$$;

-- An invoice line with what its asset's rows hold (the statement's activity, storage and transport exports and the Invoice
-- Lines export): the asset's dispatch order and load, its destruction certificate, critical failure, contract, the contract's
-- step of the line's type, its cage and status; a storage line's days; an RHD line type and a hazardous battery one by name.
CREATE FUNCTION dbo.ClientInvoiceLine_Detail(ClientInvoiceID integer)
RETURNS TABLE (clientinvoicelineid integer, dispatchorderno integer, dispatchloadno integer, certificateno integer, certificatenotext text,
               failurecode text, failurecategoryname text, servicecontractid integer, serviceitemname text, stocklocationname text,
               lastassetstatusname text, hazardgroupid integer, smartmetergroupid integer, compositestartdate date, compositeenddate date,
               noofdays integer, isrhd boolean, ishazardousbatteryanddestructionapproved boolean) LANGUAGE sql STABLE AS $$
    SELECT t.clientinvoicelineid, coalesce(t.dispatchorderno, o.dispatchorderno), coalesce(t.dispatchloadno, d.dispatchloadno),
           coalesce(t.certificateno, c.certificateno), coalesce(t.certificatenotext, c.certificatenotext),
           coalesce(t.failurecode, f.failurecode), coalesce(t.failurecategoryname, f.failurecategoryname), x.servicecontractid,
           coalesce(t.serviceitemname, t.serviceitemfullname, (SELECT i.serviceitemname FROM dbo.serviceitem i WHERE i.servicecontractid = x.servicecontractid
                                                               AND i.invoicelinetypeid = t.invoicelinetypeid ORDER BY i.sortorder, i.serviceitemid LIMIT 1)),
           coalesce(t.stocklocationname, t.laststocklocationname, l.stockcagestocklocationname),
           coalesce(t.lastassetstatusname, (SELECT s.assetstatusname FROM dbo.assetstatus s WHERE s.assetstatusid = a.assetstatusid)),
           coalesce(t.hazardgroupid, m.hazardgroupid), coalesce(t.smartmetergroupid, m.smartmetergroupid),
           coalesce(t.compositestartdate, t.fromdate), coalesce(t.compositeenddate, t.todate),
           coalesce(t.noofdays, t.todate - t.fromdate + 1), t.invoicelinetypeid IN (48, 51), t.invoicelinetypeid IN (49, 50, 51, 65, 66)
    FROM dbo.clientinvoiceline t
    LEFT JOIN dbo.asset a ON a.assetid = t.assetid
    LEFT JOIN LATERAL (SELECT s.* FROM dbo.salesorderline s WHERE s.salesorderid = t.salesorderid
                       AND (s.assetid = t.assetid OR upper(s.assetserialno) = upper(t.assetserialno)) ORDER BY s.salesorderlineid LIMIT 1) l ON true
    LEFT JOIN dbo.dispatchorder o ON o.dispatchorderid = coalesce(a.dispatchorderid, l.dispatchorderid)
    LEFT JOIN dbo.dispatchload d ON d.dispatchloadid = coalesce(t.dispatchloadid, o.dispatchloadid)
    LEFT JOIN dbo.destructioncertificate c ON c.destructioncertificateid = coalesce(t.destructioncertificateid, l.destructioncertificateid)
    LEFT JOIN dbo.failurecategory f ON f.failurecategoryid = coalesce(a.criticalfailurecategoryid, l.criticalfailurecategoryid)
    LEFT JOIN dbo.assetmodel m ON m.assetmodelid = t.assetmodelid
    CROSS JOIN LATERAL (SELECT coalesce(t.servicecontractid, a.servicecontractid, l.servicecontractid) AS servicecontractid) x
    WHERE $1 IS NULL OR t.clientinvoiceid = $1
$$;

-- Invoiceable Activity: the invoice lines by the screen's filters.
CREATE TYPE dbo."usp_getclientinvoiceline_row" AS ("assetid" integer, "assetmodelid" integer, "assetmodelname" text, "assetserialno" text, "assettypeid" integer, "assettypename" text, "clientid" integer, "clientinvoicelineid" integer, "clientname" text, "clientpriceid" integer, "clientpriceref" text, "compositeenddate" date, "compositestartdate" date, "dispatchloadid" integer, "dispatchorderno" integer, "failurecode" text, "fromdate" date, "hazardgroupid" integer, "hazardgroupname" text, "invoicelinetypeid" integer, "invoicelinetypename" text, "itemqty" integer, "noofdays" integer, "processeddate" date, "processeddatetime" timestamp, "salesorderid" integer, "salesorderno" integer, "servicecontractid" integer, "servicecontractname" text, "serviceitemname" text, "smartmetergroupid" integer, "smartmetergroupname" text, "todate" date, "trafficlightid" integer, "certificateno" integer, "dispatchloadno" integer, "stocklocationname" text, "isassetactivity" boolean, "isassetstorage" boolean, "isallresortandpalletisation" boolean, "clientinvoiceid" integer, "destructioncertificateid" integer, "stocktakeref" text, "hasclientinvoiceid" integer, "istransportinboundcostplusbasis" boolean, "istransportoutboundcostplusbasis" boolean, "invoiceref" text, "hazardousbatteryconsignmentclientid" integer, "hazardousbatteryconsignmentclientname" text, "clientinvoicelinestatusname" text, "istonnedestroyed" boolean, "hasclientprice" boolean, "hasnoclientprice" boolean, "clientinvoicegroupid" integer, "clientinvoicegroupname" text, "clientprice" numeric, "linepriceexcvat" numeric);
CREATE FUNCTION dbo.usp_GetClientInvoiceLine(AssetModelID integer DEFAULT NULL, AssetSerialNo text DEFAULT NULL,
        AssetTypeID integer DEFAULT NULL, ClientID integer DEFAULT NULL, ClientPriceID integer DEFAULT NULL,
        DispatchOrderNo integer DEFAULT NULL, HazardGroupID integer DEFAULT NULL, InvoiceLineTypeID integer DEFAULT NULL,
        ProcessedDate date DEFAULT NULL, SalesOrderID integer DEFAULT NULL, ServiceContractID integer DEFAULT NULL,
        SmartMeterGroupID integer DEFAULT NULL, CertificateNo integer DEFAULT NULL, DispatchLoadNo integer DEFAULT NULL,
        StockLocationName text DEFAULT NULL, ClientInvoiceID integer DEFAULT NULL,
        HazardousBatteryConsignmentClientID integer DEFAULT NULL, HasClientPrice boolean DEFAULT NULL,
        HasNoClientPrice boolean DEFAULT NULL, ClientInvoiceGroupID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getclientinvoiceline_row" LANGUAGE sql STABLE AS $$
    SELECT t.assetid, t.assetmodelid, (SELECT x.assetmodelname FROM dbo.assetmodel x WHERE x.assetmodelid = t.assetmodelid),
           t.assetserialno, t.assettypeid, (SELECT x.assettypename FROM dbo.assettype x WHERE x.assettypeid = t.assettypeid),
           t.clientid, t.clientinvoicelineid, (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.clientid),
           t.clientpriceid, t.clientpriceref, e.compositeenddate, e.compositestartdate, t.dispatchloadid, e.dispatchorderno,
           e.failurecode, t.fromdate, t.hazardgroupid, (SELECT x.hazardgroupname FROM dbo.hazardgroup x WHERE x.hazardgroupid = t.hazardgroupid),
           t.invoicelinetypeid, (SELECT x.invoicelinetypename FROM dbo.invoicelinetype x WHERE x.invoicelinetypeid = t.invoicelinetypeid),
           t.itemqty, e.noofdays, t.processeddate, t.processeddatetime, t.salesorderid, t.salesorderno, e.servicecontractid,
           (SELECT x.servicecontractname FROM dbo.servicecontract x WHERE x.servicecontractid = e.servicecontractid),
           e.serviceitemname, t.smartmetergroupid,
           (SELECT x.smartmetergroupname FROM dbo.smartmetergroup x WHERE x.smartmetergroupid = t.smartmetergroupid),
           t.todate, t.trafficlightid, e.certificateno, e.dispatchloadno, e.stocklocationname, t.isassetactivity,
           t.isassetstorage OR t.invoicelinetypeid IN (46, 49, 63, 66), -- Storage Per Asset ...
           t.isallresortandpalletisation OR t.invoicelinetypeid IN (30, 31, 32, 60), -- Resort And Palletisation For ...
           t.clientinvoiceid, t.destructioncertificateid, t.stocktakeref, t.clientinvoiceid,
           t.istransportinboundcostplusbasis OR t.invoicelinetypeid = 54, t.istransportoutboundcostplusbasis OR t.invoicelinetypeid = 55,
           t.invoiceref, t.hazardousbatteryconsignmentclientid,
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.hazardousbatteryconsignmentclientid),
           coalesce(t.clientinvoicelinestatusname, 'Missing Prices'), t.istonnedestroyed, coalesce(t.hasclientprice, false),
           NOT coalesce(t.hasclientprice, false), t.clientinvoicegroupid,
           (SELECT x.clientinvoicegroupname FROM dbo.clientinvoicegroup x WHERE x.clientinvoicegroupid = t.clientinvoicegroupid),
           t.clientprice, t.linepriceexcvat
    FROM dbo.clientinvoiceline t JOIN dbo.ClientInvoiceLine_Detail($16) e ON e.clientinvoicelineid = t.clientinvoicelineid -- what its asset's rows hold
    WHERE ($1 IS NULL OR t.assetmodelid = $1)
      AND ($2 IS NULL OR upper(t.assetserialno) = upper($2))
      AND ($3 IS NULL OR t.assettypeid = $3)
      AND ($4 IS NULL OR t.clientid = $4)
      AND ($5 IS NULL OR t.clientpriceid = $5)
      AND ($6 IS NULL OR e.dispatchorderno = $6)
      AND ($7 IS NULL OR t.hazardgroupid = $7)
      AND ($8 IS NULL OR t.invoicelinetypeid = $8)
      AND ($9 IS NULL OR t.processeddate = $9)
      AND ($10 IS NULL OR t.salesorderid = $10)
      AND ($11 IS NULL OR e.servicecontractid = $11)
      AND ($12 IS NULL OR t.smartmetergroupid = $12)
      AND ($13 IS NULL OR e.certificateno = $13)
      AND ($14 IS NULL OR e.dispatchloadno = $14)
      AND ($15 IS NULL OR upper(e.stocklocationname) = upper($15))
      AND ($16 IS NULL OR t.clientinvoiceid = $16)
      AND ($17 IS NULL OR t.hazardousbatteryconsignmentclientid = $17)
      AND (NOT coalesce($18, false) OR coalesce(t.hasclientprice, false))
      AND (NOT coalesce($19, false) OR NOT coalesce(t.hasclientprice, false))
      AND ($20 IS NULL OR t.clientinvoicegroupid = $20)
    ORDER BY t.clientinvoicelineid
$$;

-- Silos/ClientInvoiceLine_PalletStorage: the statement's Storage Per Pallet lines (per week or month, and their hazardous
-- battery ones; as usp_GetClientInvoice_List's HasPalletStorage).
CREATE TYPE dbo."usp_getclientinvoiceline_palletstorage_row" AS ("clientinvoiceid" integer, "compositestartdate" date, "fromdate" date, "invoicelinetypename" text, "itemqty" integer, "laststocklocationname" text, "linepriceexcvat" numeric, "todate" date, "clientprice" numeric);
CREATE FUNCTION dbo."usp_getclientinvoiceline_palletstorage"("clientinvoiceid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getclientinvoiceline_palletstorage_row" LANGUAGE sql STABLE AS $$
    SELECT t."clientinvoiceid",
           e.compositestartdate, -- the storage's start and its last place (ClientInvoiceLine_Detail)
           t."fromdate",
           (SELECT x."invoicelinetypename" FROM dbo."invoicelinetype" x WHERE x."invoicelinetypeid" = t."invoicelinetypeid"),
           t."itemqty",
           coalesce(t."laststocklocationname", e.stocklocationname),
           t."linepriceexcvat",
           t."todate",
           t."clientprice"
    FROM dbo."clientinvoiceline" t JOIN dbo.ClientInvoiceLine_Detail($1) e ON e.clientinvoicelineid = t."clientinvoicelineid"
    WHERE ($1 IS NULL OR t."clientinvoiceid" = $1) AND t."invoicelinetypeid" IN (47, 50, 64, 65)
    ORDER BY t."clientinvoicelineid"
$$;

-- Silos/ClientInvoiceLine_AssetActivity (a statement's activity CSV): its asset activity lines (check-in and service steps).
CREATE TYPE dbo."usp_getclientinvoiceline_assetactivity_row" AS ("assetmodelname" text, "assetserialno" text, "assettypename" text, "clientinvoiceid" integer, "dispatchorderno" integer, "failurecategoryname" text, "hazardgroupname" text, "invoicelinetypename" text, "itemqty" integer, "linepriceexcvat" numeric, "processeddate" date, "salesorderno" integer, "servicecontractname" text, "serviceitemfullname" text, "smartmetergroupname" text, "clientprice" numeric, "certificatenotext" text);
CREATE FUNCTION dbo."usp_getclientinvoiceline_assetactivity"("clientinvoiceid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getclientinvoiceline_assetactivity_row" LANGUAGE sql STABLE AS $$
    SELECT (SELECT x.assetmodelname FROM dbo.assetmodel x WHERE x.assetmodelid = t.assetmodelid), t.assetserialno,
           (SELECT x.assettypename FROM dbo.assettype x WHERE x.assettypeid = t.assettypeid), t.clientinvoiceid, e.dispatchorderno,
           e.failurecategoryname, (SELECT x.hazardgroupname FROM dbo.hazardgroup x WHERE x.hazardgroupid = e.hazardgroupid),
           (SELECT x.invoicelinetypename FROM dbo.invoicelinetype x WHERE x.invoicelinetypeid = t.invoicelinetypeid),
           t.itemqty, t.linepriceexcvat, t.processeddate, t.salesorderno,
           (SELECT x.servicecontractname FROM dbo.servicecontract x WHERE x.servicecontractid = e.servicecontractid), e.serviceitemname,
           (SELECT x.smartmetergroupname FROM dbo.smartmetergroup x WHERE x.smartmetergroupid = e.smartmetergroupid), t.clientprice,
           e.certificatenotext
    FROM dbo.clientinvoiceline t JOIN dbo.ClientInvoiceLine_Detail($1) e ON e.clientinvoicelineid = t.clientinvoicelineid
    WHERE t.isassetactivity -- its asset activity lines (as usp_GetClientInvoice_List's HasAssetActivity)
    ORDER BY t.clientinvoicelineid
$$;

-- Silos/ClientInvoiceLine_AssetStorage (a statement's storage CSV): its Storage Per Asset lines (as usp_GetClientInvoiceLine's
-- IsAssetStorage) and its RHD ones (its Apply RH&D column).
CREATE TYPE dbo."usp_getclientinvoiceline_assetstorage_row" AS ("assetserialno" text, "clientinvoiceid" integer, "compositeenddate" date, "compositestartdate" date, "fromdate" date, "invoicelinetypename" text, "isrhd" boolean, "itemqty" integer, "laststocklocationname" text, "linepriceexcvat" numeric, "noofdays" integer, "todate" date, "clientprice" numeric, "lastassetstatusname" text, "ishazardousbatteryanddestructionapproved" boolean);
CREATE FUNCTION dbo."usp_getclientinvoiceline_assetstorage"("clientinvoiceid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getclientinvoiceline_assetstorage_row" LANGUAGE sql STABLE AS $$
    SELECT t.assetserialno, t.clientinvoiceid, e.compositeenddate, e.compositestartdate, t.fromdate,
           (SELECT x.invoicelinetypename FROM dbo.invoicelinetype x WHERE x.invoicelinetypeid = t.invoicelinetypeid), e.isrhd, t.itemqty,
           e.stocklocationname, t.linepriceexcvat, e.noofdays, t.todate, t.clientprice, e.lastassetstatusname,
           e.ishazardousbatteryanddestructionapproved
    FROM dbo.clientinvoiceline t JOIN dbo.ClientInvoiceLine_Detail($1) e ON e.clientinvoicelineid = t.clientinvoicelineid
    WHERE t.invoicelinetypeid IN (46, 49, 63, 66) OR e.isrhd
    ORDER BY t.clientinvoicelineid
$$;

-- Silos/ClientInvoiceLine_CostPlusTransport (a statement's transport CSV): its Transport Cost Plus Basis lines, each with
-- its cost: an inbound line's consignment order's transport cost, an outbound line's on its dispatch load (the load order's).
CREATE TYPE dbo."usp_getclientinvoiceline_costplustransport_row" AS ("clientinvoiceid" integer, "dispatchloadno" integer, "dispatchorderno" integer, "invoicelinetypename" text, "itemcost" numeric, "itemqty" integer, "linepriceexcvat" numeric, "processeddate" date, "salesorderno" integer);
CREATE FUNCTION dbo."usp_getclientinvoiceline_costplustransport"("clientinvoiceid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getclientinvoiceline_costplustransport_row" LANGUAGE sql STABLE AS $$
    SELECT t.clientinvoiceid, e.dispatchloadno, e.dispatchorderno,
           (SELECT x.invoicelinetypename FROM dbo.invoicelinetype x WHERE x.invoicelinetypeid = t.invoicelinetypeid),
           coalesce(t.itemcost, dbo.ClientInvoiceLine_TransportCost(t.invoicelinetypeid, t.salesorderid, e.dispatchloadno, e.dispatchorderno)), -- 260
           t.itemqty, t.linepriceexcvat, t.processeddate, t.salesorderno
    FROM dbo.clientinvoiceline t JOIN dbo.ClientInvoiceLine_Detail($1) e ON e.clientinvoicelineid = t.clientinvoicelineid
    WHERE t.invoicelinetypeid IN (54, 55)
    ORDER BY t.clientinvoicelineid
$$;

-- Silos/ClientInvoiceLine_ExportList (Invoiceable Activity's Export Breakdown to Excel): the lines of the breakdown's filters,
-- as Silos/ClientInvoiceLine (260) applies them.
CREATE TYPE dbo."usp_getclientinvoiceline_exportlist_row" AS ("assetmodelid" integer, "assetmodelname" text, "assetserialno" text, "assettypeid" integer, "assettypename" text, "certificateno" integer, "clientid" integer, "clientinvoiceid" integer, "clientinvoicelinestatusname" text, "clientname" text, "clientpriceid" integer, "clientpriceref" text, "compositeenddate" date, "compositestartdate" date, "dispatchloadno" integer, "dispatchorderno" integer, "failurecode" text, "fromdate" date, "hazardgroupid" integer, "hazardgroupname" text, "hazardousbatteryconsignmentclientid" integer, "hazardousbatteryconsignmentclientname" text, "invoicelinetypeid" integer, "invoicelinetypename" text, "itemqty" integer, "noofdays" integer, "processeddate" date, "processeddatetime" timestamp, "salesorderid" integer, "salesorderno" integer, "servicecontractid" integer, "servicecontractname" text, "serviceitemname" text, "smartmetergroupid" integer, "smartmetergroupname" text, "stocklocationname" text, "stocktakeref" text, "todate" date, "trafficlightid" integer, "hasclientprice" boolean, "hasnoclientprice" boolean, "clientinvoicegroupid" integer, "clientinvoicegroupname" text);
CREATE FUNCTION dbo."usp_getclientinvoiceline_exportlist"("assetmodelid" integer DEFAULT NULL, "assetserialno" text DEFAULT NULL, "assettypeid" integer DEFAULT NULL, "certificateno" integer DEFAULT NULL, "clientid" integer DEFAULT NULL, "clientinvoiceid" integer DEFAULT NULL, "clientpriceid" integer DEFAULT NULL, "dispatchloadno" integer DEFAULT NULL, "dispatchorderno" integer DEFAULT NULL, "hazardgroupid" integer DEFAULT NULL, "hazardousbatteryconsignmentclientid" integer DEFAULT NULL, "invoicelinetypeid" integer DEFAULT NULL, "processeddate" date DEFAULT NULL, "salesorderid" integer DEFAULT NULL, "servicecontractid" integer DEFAULT NULL, "smartmetergroupid" integer DEFAULT NULL, "stocklocationname" text DEFAULT NULL, "hasclientprice" boolean DEFAULT NULL, "hasnoclientprice" boolean DEFAULT NULL, "clientinvoicegroupid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getclientinvoiceline_exportlist_row" LANGUAGE sql STABLE AS $$
    SELECT t.assetmodelid, (SELECT x.assetmodelname FROM dbo.assetmodel x WHERE x.assetmodelid = t.assetmodelid), t.assetserialno,
           t.assettypeid, (SELECT x.assettypename FROM dbo.assettype x WHERE x.assettypeid = t.assettypeid), e.certificateno, t.clientid,
           t.clientinvoiceid, coalesce(t.clientinvoicelinestatusname, 'Missing Prices'),
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.clientid), t.clientpriceid, t.clientpriceref,
           e.compositeenddate, e.compositestartdate, e.dispatchloadno, e.dispatchorderno, e.failurecode, t.fromdate, e.hazardgroupid,
           (SELECT x.hazardgroupname FROM dbo.hazardgroup x WHERE x.hazardgroupid = e.hazardgroupid), t.hazardousbatteryconsignmentclientid,
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.hazardousbatteryconsignmentclientid), t.invoicelinetypeid,
           (SELECT x.invoicelinetypename FROM dbo.invoicelinetype x WHERE x.invoicelinetypeid = t.invoicelinetypeid), t.itemqty, e.noofdays,
           t.processeddate, t.processeddatetime, t.salesorderid, t.salesorderno, e.servicecontractid,
           (SELECT x.servicecontractname FROM dbo.servicecontract x WHERE x.servicecontractid = e.servicecontractid), e.serviceitemname,
           e.smartmetergroupid, (SELECT x.smartmetergroupname FROM dbo.smartmetergroup x WHERE x.smartmetergroupid = e.smartmetergroupid),
           e.stocklocationname, t.stocktakeref, t.todate, t.trafficlightid, coalesce(t.hasclientprice, false),
           NOT coalesce(t.hasclientprice, false), t.clientinvoicegroupid,
           (SELECT x.clientinvoicegroupname FROM dbo.clientinvoicegroup x WHERE x.clientinvoicegroupid = t.clientinvoicegroupid)
    FROM dbo.clientinvoiceline t JOIN dbo.ClientInvoiceLine_Detail($6) e ON e.clientinvoicelineid = t.clientinvoicelineid
    WHERE ($1 IS NULL OR t.assetmodelid = $1)
      AND ($2 IS NULL OR upper(t.assetserialno) = upper($2))
      AND ($3 IS NULL OR t.assettypeid = $3)
      AND ($4 IS NULL OR e.certificateno = $4)
      AND ($5 IS NULL OR t.clientid = $5)
      AND ($7 IS NULL OR t.clientpriceid = $7)
      AND ($8 IS NULL OR e.dispatchloadno = $8)
      AND ($9 IS NULL OR e.dispatchorderno = $9)
      AND ($10 IS NULL OR e.hazardgroupid = $10)
      AND ($11 IS NULL OR t.hazardousbatteryconsignmentclientid = $11)
      AND ($12 IS NULL OR t.invoicelinetypeid = $12)
      AND ($13 IS NULL OR t.processeddate = $13)
      AND ($14 IS NULL OR t.salesorderid = $14)
      AND ($15 IS NULL OR e.servicecontractid = $15)
      AND ($16 IS NULL OR e.smartmetergroupid = $16)
      AND ($17 IS NULL OR upper(e.stocklocationname) = upper($17))
      AND (NOT coalesce($18, false) OR coalesce(t.hasclientprice, false))
      AND (NOT coalesce($19, false) OR NOT coalesce(t.hasclientprice, false))
      AND ($20 IS NULL OR t.clientinvoicegroupid = $20)
    ORDER BY t.clientinvoicelineid
$$;
