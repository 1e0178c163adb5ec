-- Invoicing (Client Prices, Client Statements/Invoices, Invoiceable Activity), written by hand. An invoice
-- line (ClientInvoiceLine) is a client's priced activity: a checked-in asset of a consignment order gives an
-- Asset Check In line (invoice line type 38), a processed service step one of its service item's line type, a
-- transport cost a Transport Cost Plus Basis line (54, 55). Its price is the client price item of the client, line type
-- (and asset type or model where the price names one) in force on the line's processed date (a cost plus line's: its
-- cost with the item's markup added); a line with none is Missing Prices. An invoice (statement) takes a consignment order's, an invoice group's or no lines
-- (manual); its totals are the sum of its lines plus its debit lines less its credit lines, with VAT at the
-- current VAT rate. 210_functions_silos.sql leaves these procedures to this file.

INSERT INTO dbo.vatrate (fromdate, iscurrent, vatrate, trafficlightid, vattypeid)
SELECT DATE '2011-01-04', true, 0.2, 1, 1 WHERE NOT EXISTS (SELECT 1 FROM dbo.vatrate);
-- VAT Rates lists a rate under its VAT type (Standard) as a fraction (its column shows percent); an invoice keeps it in percent.
UPDATE dbo.vatrate SET vattypeid = 1 WHERE vattypeid IS NULL;
UPDATE dbo.vatrate SET vatrate = vatrate / 100 WHERE vatrate > 1;

CREATE FUNCTION dbo.VatRate_Current()
RETURNS numeric LANGUAGE sql STABLE AS $$
    SELECT 100 * coalesce((SELECT v.vatrate FROM dbo.vatrate v WHERE v.fromdate <= current_date
                     AND (v.todate IS NULL OR v.todate >= current_date) ORDER BY v.fromdate DESC LIMIT 1), 0)
$$;

-- The activity lines of a consignment order (every order's when NULL) that it has none of yet, in the order's line order:
-- an Asset Check In line (type 38) per checked-in asset and one of its service item's line type per processed service
-- step (one per asset and line type, as the check-in's); a Transport Inbound Cost Plus Basis line (54) for an order with a
-- transport cost once its assets are checked in, and a Transport Outbound Cost Plus Basis line (55) per dispatch load
-- order with a transport cost once its load is dispatched, on the order of its first asset on the load (with none there,
-- on no order, for the dispatch order's client).
CREATE FUNCTION dbo.ClientInvoiceLine_AddAssetActivity(SalesOrderID integer)
RETURNS void LANGUAGE sql AS $$
    INSERT INTO dbo.clientinvoiceline (clientid, salesorderid, salesorderno, assetid, assetserialno, assettypeid, assetmodelid,
            invoicelinetypeid, itemqty, processeddate, processeddatetime, fromdate, todate, isassetactivity, servicecontractid,
            serviceitemname, consignmentclientname)
    SELECT o.consignmentclientid, l.salesorderid, o.salesorderno, l.assetid, l.assetserialno, l.assettypeid, l.assetmodelid,
           a.invoicelinetypeid, 1, a.processeddatetime::date, a.processeddatetime, a.processeddatetime::date, a.processeddatetime::date, true,
           a.servicecontractid, a.serviceitemname, (SELECT c.clientname FROM dbo.client c WHERE c.clientid = o.consignmentclientid)
    FROM (SELECT DISTINCT ON (x.salesorderlineid, x.invoicelinetypeid) x.*
          FROM (SELECT l.salesorderlineid, 38 AS invoicelinetypeid, l.checkedindate::timestamp AS processeddatetime,
                       NULL::integer AS servicecontractid, NULL::text AS serviceitemname
                FROM dbo.salesorderline l WHERE l.checkedindate IS NOT NULL
                UNION ALL
                SELECT s.salesorderlineid, i.invoicelinetypeid, s.processeddatetime, s.servicecontractid, i.serviceitemname
                FROM dbo.assetserviceitem s JOIN dbo.serviceitem i ON i.serviceitemid = s.serviceitemid
                WHERE s.processeddatetime IS NOT NULL AND i.invoicelinetypeid IS NOT NULL) x
          ORDER BY x.salesorderlineid, x.invoicelinetypeid, x.processeddatetime) a
    JOIN dbo.salesorderline l ON l.salesorderlineid = a.salesorderlineid JOIN dbo.salesorder o ON o.salesorderid = l.salesorderid
    WHERE l.checkedindate IS NOT NULL AND ($1 IS NULL OR l.salesorderid = $1)
      AND NOT EXISTS (SELECT 1 FROM dbo.clientinvoiceline x WHERE x.invoicelinetypeid = a.invoicelinetypeid AND x.salesorderid = l.salesorderid
                      AND upper(x.assetserialno) = upper(l.assetserialno))
    ORDER BY l.salesorderlineid, a.processeddatetime;
    INSERT INTO dbo.clientinvoiceline (clientid, salesorderid, salesorderno, dispatchloadid, dispatchloadno, dispatchorderno,
            invoicelinetypeid, itemqty, processeddate, processeddatetime, fromdate, todate, istransportinboundcostplusbasis,
            istransportoutboundcostplusbasis, consignmentclientname)
    SELECT coalesce(o.consignmentclientid, t.consignmentclientid), o.salesorderid, o.salesorderno, t.dispatchloadid, t.dispatchloadno, t.dispatchorderno,
           t.invoicelinetypeid, 1, t.processeddate, t.processeddate, t.processeddate, t.processeddate, t.invoicelinetypeid = 54,
           t.invoicelinetypeid = 55, (SELECT c.clientname FROM dbo.client c WHERE c.clientid = coalesce(o.consignmentclientid, t.consignmentclientid))
    FROM (SELECT l.salesorderid, 54 AS invoicelinetypeid, NULL::integer AS dispatchloadid, NULL::integer AS dispatchloadno,
                 NULL::integer AS dispatchorderno, min(l.checkedindate) AS processeddate, NULL::integer AS consignmentclientid
          FROM dbo.salesorderline l JOIN dbo.salesorder x ON x.salesorderid = l.salesorderid
          WHERE l.checkedindate IS NOT NULL AND coalesce(x.transportcost, 0) <> 0
          GROUP BY l.salesorderid
          UNION ALL
          SELECT (SELECT l.salesorderid FROM dbo.salesorderline l WHERE l.dispatchloadid = lo.dispatchloadid
                  AND l.dispatchorderid = lo.dispatchorderid ORDER BY l.salesorderlineid LIMIT 1),
                 55, d.dispatchloadid, d.dispatchloadno, r.dispatchorderno, d.dispatchdate, r.consignmentclientid
          FROM dbo.dispatchloadorder lo JOIN dbo.dispatchload d ON d.dispatchloadid = lo.dispatchloadid
          JOIN dbo.dispatchorder r ON r.dispatchorderid = lo.dispatchorderid
          WHERE d.filterdispatchloadstatusid = 3 AND coalesce(lo.transportcost, 0) <> 0) t
    LEFT JOIN dbo.salesorder o ON o.salesorderid = t.salesorderid
    WHERE ($1 IS NULL OR o.salesorderid = $1)
      AND NOT EXISTS (SELECT 1 FROM dbo.clientinvoiceline x WHERE x.invoicelinetypeid = t.invoicelinetypeid AND x.salesorderid IS NOT DISTINCT FROM o.salesorderid
                      AND x.dispatchloadid IS NOT DISTINCT FROM t.dispatchloadid AND x.dispatchorderno IS NOT DISTINCT FROM t.dispatchorderno)
    ORDER BY o.salesorderid, t.invoicelinetypeid, t.dispatchloadid;
$$;

-- A Transport Cost Plus Basis line's cost: an inbound line's (54) consignment order's transport cost, an outbound line's (55)
-- dispatch load orders' on its load (the dispatch order's when it names one).
CREATE FUNCTION dbo.ClientInvoiceLine_TransportCost(InvoiceLineTypeID integer, SalesOrderID integer, DispatchLoadNo integer,
        DispatchOrderNo integer)
RETURNS numeric LANGUAGE sql STABLE AS $$
    SELECT CASE WHEN $1 = 54 THEN (SELECT x.transportcost FROM dbo.salesorder x WHERE x.salesorderid = $2)
                WHEN $1 = 55 THEN (SELECT sum(x.transportcost) FROM dbo.dispatchloadorder x JOIN dbo.dispatchload d ON d.dispatchloadid = x.dispatchloadid
                                   JOIN dbo.dispatchorder o ON o.dispatchorderid = x.dispatchorderid
                                   WHERE d.dispatchloadno = $3 AND ($4 IS NULL OR o.dispatchorderno = $4)) END
$$;

-- Prices the lines not on an approved statement: of the invoice given, else every such line.
CREATE FUNCTION dbo.usp_ProcessClientInvoiceLine_ClientPriceRefresh(ClientInvoiceID integer DEFAULT NULL,
        IsPriceRefreshReq boolean DEFAULT NULL, IsOvernight boolean DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE
    v_invoiceid integer;
BEGIN
    IF $1 IS NULL THEN
        PERFORM dbo.ClientInvoiceLine_AddAssetActivity(NULL);
    END IF;
    UPDATE dbo.clientinvoiceline t SET clientpriceid = p.clientpriceid, clientprice = p.clientprice,
        clientpriceref = p.clientpriceref, markuppercent = p.markuppercent, itemcost = k.itemcost,
        hasclientprice = p.clientprice IS NOT NULL, hasnoclientprice = p.clientprice IS NULL,
        linepriceexcvat = p.clientprice * coalesce(t.itemqty, 1), totalpriceexcvat = p.clientprice * coalesce(t.itemqty, 1),
        totalpricevat = round(p.clientprice * coalesce(t.itemqty, 1) * dbo.VatRate_Current() / 100, 2),
        totalpriceincvat = p.clientprice * coalesce(t.itemqty, 1) + round(p.clientprice * coalesce(t.itemqty, 1) * dbo.VatRate_Current() / 100, 2),
        trafficlightid = CASE WHEN p.clientprice IS NULL THEN 3 WHEN t.clientinvoiceid IS NULL THEN 2 ELSE 1 END,
        clientinvoicelinestatusname = CASE WHEN p.clientprice IS NULL THEN 'Missing Prices'
                                           WHEN t.clientinvoiceid IS NULL THEN 'Statement Required' ELSE 'On Statement' END
    FROM dbo.clientinvoiceline l
    CROSS JOIN LATERAL (SELECT CASE WHEN l.invoicelinetypeid IN (54, 55)
        THEN dbo.ClientInvoiceLine_TransportCost(l.invoicelinetypeid, l.salesorderid, l.dispatchloadno, l.dispatchorderno) ELSE l.itemcost END AS itemcost) k
    LEFT JOIN LATERAL (
        SELECT cp.clientpriceid, cp.clientpriceref, i.markuppercent, -- a cost plus line's price is its cost with the markup added
               CASE WHEN l.invoicelinetypeid IN (54, 55) THEN round(k.itemcost * (1 + i.markuppercent), 2) ELSE i.clientprice END AS clientprice
        FROM dbo.clientprice cp JOIN dbo.clientpriceitem i ON i.clientpriceid = cp.clientpriceid
        WHERE cp.clientid = l.clientid AND cp.invoicelinetypeid = l.invoicelinetypeid
          AND (cp.assettypeid IS NULL OR cp.assettypeid = l.assettypeid)
          AND (cp.assetmodelid IS NULL OR cp.assetmodelid = l.assetmodelid)
          AND i.fromdate <= coalesce(l.processeddate, current_date)
          AND (i.todate IS NULL OR i.todate >= coalesce(l.processeddate, current_date))
        ORDER BY (cp.assetmodelid IS NOT NULL) DESC, (cp.assettypeid IS NOT NULL) DESC, i.fromdate DESC, i.clientpriceitemid DESC
        LIMIT 1) p ON true
    WHERE t.clientinvoicelineid = l.clientinvoicelineid
      AND (($1 IS NULL AND (l.clientinvoiceid IS NULL OR l.clientinvoiceid IN
               (SELECT c.clientinvoiceid FROM dbo.clientinvoice c WHERE c.statementapprovedtext IS NULL)))
           OR l.clientinvoiceid = $1);
    FOR v_invoiceid IN SELECT c.clientinvoiceid FROM dbo.clientinvoice c
                       WHERE ($1 IS NULL AND c.statementapprovedtext IS NULL) OR c.clientinvoiceid = $1 LOOP
        PERFORM dbo.usp_ProcessClientInvoice_CalcTotals(v_invoiceid);
    END LOOP;
END $$;

-- An invoice's totals, summary lines and status from its rows (every invoice when NULL); an open query holds it at
-- Statement Open Query, when its debit and credit lines may be changed.
CREATE FUNCTION dbo.usp_ProcessClientInvoice_CalcTotals(ClientInvoiceID integer DEFAULT NULL, IsUpdated boolean DEFAULT NULL,
        IsOvernight boolean DEFAULT NULL, WebUID integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE
    v_vat numeric := dbo.VatRate_Current();
BEGIN
    UPDATE dbo.clientinvoicedebitline d SET linepriceexcvat = coalesce(d.itemprice, 0) * coalesce(d.itemqty, 1),
        shortdescription = left(d.description, 50), trafficlightid = 1,
        linetypename = (SELECT x.linetypename FROM dbo.debitcreditinvoicelinetype x WHERE x.debitcreditinvoicelinetypeid = d.debitcreditinvoicelinetypeid)
    WHERE $1 IS NULL OR d.clientinvoiceid = $1;
    UPDATE dbo.clientinvoicecreditline d SET linepriceexcvat = -abs(coalesce(d.itemprice, 0) * coalesce(d.itemqty, 1)),
        shortdescription = left(d.description, 50), trafficlightid = 1,
        linetypename = (SELECT x.linetypename FROM dbo.debitcreditinvoicelinetype x WHERE x.debitcreditinvoicelinetypeid = d.debitcreditinvoicelinetypeid)
    WHERE $1 IS NULL OR d.clientinvoiceid = $1;

    -- A summary line per line type and asset type, kept in place (a credit line names its related one by id).
    WITH g AS (
    SELECT l.clientinvoiceid, max(l.clientid) AS clientid, l.invoicelinetypeid, l.assettypeid, sum(coalesce(l.itemqty, 1))::int AS itemqty,
           max(l.clientprice) AS itemprice, sum(l.linepriceexcvat) AS totalpriceexcvat,
           (SELECT t.invoicelinetypename FROM dbo.invoicelinetype t WHERE t.invoicelinetypeid = l.invoicelinetypeid)
               || coalesce(' - ' || (SELECT a.assettypename FROM dbo.assettype a WHERE a.assettypeid = l.assettypeid), '') AS description,
           CASE WHEN bool_or(NOT coalesce(l.hasclientprice, false)) THEN 'Missing Prices' ELSE 'On Statement' END AS statusname,
           CASE WHEN bool_or(NOT coalesce(l.hasclientprice, false)) THEN 3 ELSE 1 END AS trafficlightid,
           (row_number() OVER (PARTITION BY l.clientinvoiceid ORDER BY l.invoicelinetypeid, l.assettypeid))::text AS invoicelineno
    FROM dbo.clientinvoiceline l
    WHERE l.clientinvoiceid IS NOT NULL AND ($1 IS NULL OR l.clientinvoiceid = $1)
    GROUP BY l.clientinvoiceid, l.invoicelinetypeid, l.assettypeid),
    u AS (UPDATE dbo.clientinvoicesummaryline s SET clientid = g.clientid, itemqty = g.itemqty, itemprice = g.itemprice,
            totalpriceexcvat = g.totalpriceexcvat, description = g.description, clientinvoicelinestatusname = g.statusname,
            trafficlightid = g.trafficlightid, invoicelineno = g.invoicelineno
          FROM g WHERE s.clientinvoiceid = g.clientinvoiceid AND s.invoicelinetypeid IS NOT DISTINCT FROM g.invoicelinetypeid
            AND s.assettypeid IS NOT DISTINCT FROM g.assettypeid),
    d AS (DELETE FROM dbo.clientinvoicesummaryline s WHERE ($1 IS NULL OR s.clientinvoiceid = $1)
            AND NOT EXISTS (SELECT 1 FROM g WHERE s.clientinvoiceid = g.clientinvoiceid AND s.invoicelinetypeid IS NOT DISTINCT FROM g.invoicelinetypeid
                            AND s.assettypeid IS NOT DISTINCT FROM g.assettypeid))
    INSERT INTO dbo.clientinvoicesummaryline (clientinvoiceid, clientid, invoicelinetypeid, assettypeid, itemqty, itemprice,
            totalpriceexcvat, description, clientinvoicelinestatusname, trafficlightid, invoicelineno)
    SELECT g.clientinvoiceid, g.clientid, g.invoicelinetypeid, g.assettypeid, g.itemqty, g.itemprice, g.totalpriceexcvat, g.description,
           g.statusname, g.trafficlightid, g.invoicelineno
    FROM g WHERE NOT EXISTS (SELECT 1 FROM dbo.clientinvoicesummaryline s WHERE s.clientinvoiceid = g.clientinvoiceid
                             AND s.invoicelinetypeid IS NOT DISTINCT FROM g.invoicelinetypeid AND s.assettypeid IS NOT DISTINCT FROM g.assettypeid);

    UPDATE dbo.clientinvoice c SET vatrate = v_vat,
        totalpriceexcvat = t.total, totalpricevat = round(t.total * v_vat / 100, 2),
        totalpriceincvat = t.total + round(t.total * v_vat / 100, 2),
        hasclientinvoicecreditline = t.credits > 0, hasclientinvoicedebitline = t.debits > 0,
        isstatementpendingmissingprices = t.missing > 0 AND c.statementapprovedtext IS NULL AND NOT c.isstatementcancelled,
        isstatementpending = t.missing = 0 AND c.statementapprovedtext IS NULL AND NOT c.isstatementcancelled AND NOT c.isstatementconfirmed,
        isstatementopenquery = s.id = 4,
        invoicestatusid = s.id, filterinvoicestatusid = s.id,
        invoicestatusname = CASE s.id WHEN 1 THEN 'Statement Pending Missing Prices' WHEN 2 THEN 'Statement Pending' WHEN 4 THEN 'Statement Open Query'
            WHEN 3 THEN 'Statement Confirmed' WHEN 7 THEN 'Statement Approved' WHEN 10 THEN 'Invoice Sent' ELSE 'Statement Cancelled' END,
        trafficlightid = CASE s.id WHEN 1 THEN 3 WHEN 2 THEN 2 WHEN 4 THEN 3 ELSE 1 END,
        invoiceref = coalesce(c.invoiceref, 'INV' || lpad(c.clientinvoiceid::text, 6, '0')),
        statementdate = coalesce(c.statementdate, current_date), statementversionno = coalesce(c.statementversionno, 1),
        fromdate = coalesce(t.fromdate, c.fromdate), todate = coalesce(t.todate, c.todate)
    FROM dbo.clientinvoice c0
    CROSS JOIN LATERAL (SELECT coalesce((SELECT sum(l.linepriceexcvat) FROM dbo.clientinvoiceline l WHERE l.clientinvoiceid = c0.clientinvoiceid), 0)
                             + coalesce((SELECT sum(d.linepriceexcvat) FROM dbo.clientinvoicedebitline d WHERE d.clientinvoiceid = c0.clientinvoiceid), 0)
                             + coalesce((SELECT sum(d.linepriceexcvat) FROM dbo.clientinvoicecreditline d WHERE d.clientinvoiceid = c0.clientinvoiceid), 0) AS total,
                               (SELECT count(*) FROM dbo.clientinvoicecreditline d WHERE d.clientinvoiceid = c0.clientinvoiceid) AS credits,
                               (SELECT count(*) FROM dbo.clientinvoicedebitline d WHERE d.clientinvoiceid = c0.clientinvoiceid) AS debits,
                               (SELECT count(*) FROM dbo.clientinvoiceline l WHERE l.clientinvoiceid = c0.clientinvoiceid
                                AND NOT coalesce(l.hasclientprice, false)) AS missing,
                               (SELECT min(l.processeddate) FROM dbo.clientinvoiceline l WHERE l.clientinvoiceid = c0.clientinvoiceid) AS fromdate,
                               (SELECT max(l.processeddate) FROM dbo.clientinvoiceline l WHERE l.clientinvoiceid = c0.clientinvoiceid) AS todate) t
    CROSS JOIN LATERAL (SELECT CASE WHEN c0.isstatementcancelled THEN 13 WHEN coalesce(c0.isinvoicesent, false) THEN 10
                                    WHEN c0.statementapprovedtext IS NOT NULL THEN 7
                                    WHEN EXISTS (SELECT 1 FROM dbo.clientinvoicequery q WHERE q.clientinvoiceid = c0.clientinvoiceid
                                                 AND NOT q.isclosed) THEN 4
                                    WHEN c0.isstatementconfirmed THEN 3 WHEN t.missing > 0 THEN 1 ELSE 2 END AS id) s
    WHERE c.clientinvoiceid = c0.clientinvoiceid AND ($1 IS NULL OR c0.clientinvoiceid = $1);
END $$;

-- The lines of a statement as its document lists them: its summary lines, then its debit lines, then its credit lines
-- (less), numbered on from 1, each with its line type, and its nominal code as the line type names it.
CREATE FUNCTION dbo.ClientInvoice_DocumentLine(ClientInvoiceID integer)
RETURNS TABLE (kind integer, lineid integer, invoicelineno integer, invoicelinetypename text, description text, itemprice numeric,
               itemqty integer, totalpriceexcvat numeric, nominalfullname text) LANGUAGE sql STABLE AS $$
    SELECT x.kind, x.lineid, (row_number() OVER (ORDER BY x.kind, x.k1, x.k2, x.lineid))::int, x.typename, x.description,
           x.itemprice, x.itemqty, x.total, x.nominal
    FROM (SELECT 1 AS kind, s.clientinvoicesummarylineid AS lineid, s.invoicelinetypeid AS k1, s.assettypeid AS k2,
                 t.invoicelinetypename AS typename, s.description, s.itemprice, s.itemqty, s.totalpriceexcvat AS total,
                 nullif(t.nominalcode, '') AS nominal
          FROM dbo.clientinvoicesummaryline s LEFT JOIN dbo.invoicelinetype t ON t.invoicelinetypeid = s.invoicelinetypeid
          WHERE s.clientinvoiceid = $1
          UNION ALL
          SELECT 2, d.clientinvoicedebitlineid, 0, 0, y.linetypename, d.description, d.itemprice, d.itemqty,
                 coalesce(d.itemprice, 0) * coalesce(d.itemqty, 1),
                 coalesce(n.nominalfullname, n.nominalcode || ' - ' || n.nominalname, nullif(y.nominalcode, ''))
          FROM dbo.clientinvoicedebitline d LEFT JOIN dbo.debitcreditinvoicelinetype y ON y.debitcreditinvoicelinetypeid = d.debitcreditinvoicelinetypeid
          LEFT JOIN dbo.nominalcode n ON n.nominalcodeid = y.nominalcodeid
          WHERE d.clientinvoiceid = $1
          UNION ALL
          SELECT 3, d.clientinvoicecreditlineid, 0, 0, y.linetypename, d.description, d.itemprice, d.itemqty,
                 -abs(coalesce(d.itemprice, 0) * coalesce(d.itemqty, 1)),
                 coalesce(n.nominalfullname, n.nominalcode || ' - ' || n.nominalname, nullif(y.nominalcode, ''))
          FROM dbo.clientinvoicecreditline d LEFT JOIN dbo.debitcreditinvoicelinetype y ON y.debitcreditinvoicelinetypeid = d.debitcreditinvoicelinetypeid
          LEFT JOIN dbo.nominalcode n ON n.nominalcodeid = y.nominalcodeid
          WHERE d.clientinvoiceid = $1) x
$$;

-- The flags of a statement the Client Statement/Invoice screen, its document and the jobs decide by: an approved (or sent)
-- statement is complete and becomes the invoice, due after the client's credit days (else the default's); a confirmed
-- statement not approved is past its approval warning, then its final limit, after the client's days from its
-- confirmation; with statement files generated, a confirmed statement waits for its file.
CREATE FUNCTION dbo.ClientInvoice_State(ClientInvoiceID integer)
RETURNS TABLE (iscomplete boolean, isinvoice boolean, invoiceduedate date, isstatementapprovalwarning boolean,
               isstatementapprovalexceeded boolean, isstatementconfirmedpendingfile boolean, invoicefrequencyname text,
               ismanufacturerclient boolean, clientinvoicefootertext text) LANGUAGE sql STABLE AS $$
    SELECT s.complete, s.complete AND NOT coalesce(c.isstatementcancelled, false),
           CASE WHEN s.complete THEN c.invoicedate + coalesce(k.creditdays, (SELECT g.clientinvoicedefaultcreditdays FROM dbo.config g LIMIT 1), 0) END,
           coalesce(s.awaiting AND current_date >= s.confirmed + k.statementapprovalwarningdays
                    AND NOT coalesce(current_date >= s.confirmed + k.statementapprovalfinallimitdays, false), false),
           coalesce(s.awaiting AND current_date >= s.confirmed + k.statementapprovalfinallimitdays, false),
           s.awaiting AND coalesce((SELECT g.isclientinvoicefilegenerate FROM dbo.config g LIMIT 1), false)
               AND NOT EXISTS (SELECT 1 FROM dbo.clientinvoicefile f WHERE f.clientinvoiceid = c.clientinvoiceid AND f.ispdffile),
           coalesce(c.invoicefrequencyname, (SELECT f.invoicefrequencyname FROM dbo.invoicefrequency f WHERE f.invoicefrequencyid = k.invoicefrequencyid)),
           coalesce(k.ismanufacturer, false), k.invoicefootertext
    FROM dbo.clientinvoice c
    LEFT JOIN dbo.client k ON k.clientid = c.clientid
    CROSS JOIN LATERAL (SELECT c.statementapprovedtext IS NOT NULL OR coalesce(c.isinvoicesent, false) AS complete,
                               coalesce(c.isstatementconfirmed, false) AND c.statementapprovedtext IS NULL
                                   AND NOT coalesce(c.isstatementcancelled, false) AS awaiting,
                               coalesce(to_date(left(c.statementconfirmedtext, 10), 'DD/MM/YYYY'), c.statementdate) AS confirmed) s
    WHERE c.clientinvoiceid = $1
$$;

-- A new invoice of a client, to which the caller attaches lines; its Invoicing Requirement (Enums.ClientInvoiceGroupType)
-- is Manual, Invoice Group, Separate (a consignment order's) or else General Invoicing.
CREATE FUNCTION dbo.ClientInvoice_New(ClientID integer, SalesOrderID integer, ClientInvoiceGroupID integer, IsManual boolean,
        ClientPORef text)
RETURNS integer LANGUAGE plpgsql AS $$
DECLARE
    v_id integer;
BEGIN
    INSERT INTO dbo.clientinvoice AS c (clientid, salesorderid, salesorderno, clientinvoicegroupid, ismanual, isnotmanual,
            isseparate, isinvoicegroup, clientinvoicegrouptypeid, clientporef, invoicedate, statementdate, fulladdress, lastupdatedtext)
    SELECT $1, $2, (SELECT o.salesorderno FROM dbo.salesorder o WHERE o.salesorderid = $2), $3, $4, NOT $4,
           $2 IS NOT NULL, $3 IS NOT NULL, CASE WHEN $4 THEN 4 WHEN $3 IS NOT NULL THEN 2 WHEN $2 IS NOT NULL THEN 3 ELSE 1 END,
           $5, current_date, current_date,
           dbo.Client_FullAddress($1), -- the client's main address (251)
           to_char(localtimestamp, 'DD/MM/YYYY HH24:MI')
    RETURNING c.clientinvoiceid INTO v_id;
    RETURN v_id;
END $$;

UPDATE dbo.clientinvoice c SET clientinvoicegrouptypeid = CASE WHEN c.ismanual THEN 4 WHEN c.clientinvoicegroupid IS NOT NULL THEN 2
                                                               WHEN c.salesorderid IS NOT NULL THEN 3 ELSE 1 END
WHERE c.clientinvoicegrouptypeid IS NULL;

-- A client with no client price cannot be invoiced for activity.
CREATE FUNCTION dbo.Client_CheckHasPrice(ClientID integer)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    IF NOT EXISTS (SELECT 1 FROM dbo.clientprice p JOIN dbo.clientpriceitem i ON i.clientpriceid = p.clientpriceid
                   WHERE p.clientid = $1) THEN
        RAISE EXCEPTION '*% has no Client Price: set up its Client Prices before it is invoiced',
            coalesce((SELECT c.clientname FROM dbo.client c WHERE c.clientid = $1), 'The client');
    END IF;
END $$;

-- The invoice of a consignment order: its activity lines not on an invoice yet.
CREATE FUNCTION dbo.usp_ProcessClientInvoice_AddSeparate(SalesOrderID integer DEFAULT NULL, INOUT ClientInvoiceCount integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
DECLARE
    v_clientid integer;
    v_id integer;
BEGIN
    SELECT o.consignmentclientid INTO v_clientid FROM dbo.salesorder o WHERE o.salesorderid = $1;
    IF NOT FOUND THEN
        RAISE EXCEPTION '*The consignment order % does not exist', $1;
    END IF;
    PERFORM dbo.Client_CheckHasPrice(v_clientid);
    PERFORM dbo.ClientInvoiceLine_AddAssetActivity($1);
    IF NOT EXISTS (SELECT 1 FROM dbo.clientinvoiceline l WHERE l.salesorderid = $1 AND l.clientinvoiceid IS NULL) THEN
        RAISE EXCEPTION '*The consignment order has no invoiceable activity that is not on an invoice';
    END IF;
    v_id := dbo.ClientInvoice_New(v_clientid, $1, NULL, false, NULL);
    UPDATE dbo.clientinvoiceline l SET clientinvoiceid = v_id, hasclientinvoiceid = v_id,
        invoiceref = 'INV' || lpad(v_id::text, 6, '0')
    WHERE l.salesorderid = $1 AND l.clientinvoiceid IS NULL;
    PERFORM dbo.usp_ProcessClientInvoiceLine_ClientPriceRefresh(v_id);
    ClientInvoiceCount := 1;
END $$;

-- The invoice of an invoice group: the activity lines of the group's consignment orders not on an invoice yet.
CREATE FUNCTION dbo.usp_ProcessClientInvoice_AddInvoiceGroup(INOUT ClientInvoiceCount integer DEFAULT NULL,
        ClientInvoiceGroupID integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
DECLARE
    v_clientid integer;
    v_id integer;
    v_orderid integer;
BEGIN
    SELECT g.clientid INTO v_clientid FROM dbo.clientinvoicegroup g WHERE g.clientinvoicegroupid = $2;
    PERFORM dbo.Client_CheckHasPrice(v_clientid);
    FOR v_orderid IN SELECT o.salesorderid FROM dbo.salesorder o WHERE o.clientinvoicegroupid = $2 LOOP
        PERFORM dbo.ClientInvoiceLine_AddAssetActivity(v_orderid);
    END LOOP;
    IF NOT EXISTS (SELECT 1 FROM dbo.clientinvoiceline l JOIN dbo.salesorder o ON o.salesorderid = l.salesorderid
                   WHERE o.clientinvoicegroupid = $2 AND l.clientinvoiceid IS NULL) THEN
        RAISE EXCEPTION '*The invoice group has no invoiceable activity that is not on an invoice';
    END IF;
    v_id := dbo.ClientInvoice_New(v_clientid, NULL, $2, false, NULL);
    UPDATE dbo.clientinvoiceline l SET clientinvoiceid = v_id, hasclientinvoiceid = v_id, clientinvoicegroupid = $2,
        invoiceref = 'INV' || lpad(v_id::text, 6, '0')
    WHERE l.clientinvoiceid IS NULL AND l.salesorderid IN (SELECT o.salesorderid FROM dbo.salesorder o WHERE o.clientinvoicegroupid = $2);
    PERFORM dbo.usp_ProcessClientInvoiceLine_ClientPriceRefresh(v_id);
    ClientInvoiceCount := 1;
END $$;

-- The General Invoicing statements: for each client with a client price, one of the activity lines not on an invoice yet
-- of its consignment orders invoiced by General Invoicing, and of no consignment order (a dispatch order's transport cost).
CREATE FUNCTION dbo.ClientInvoice_AddGeneral()
RETURNS integer LANGUAGE plpgsql AS $$
DECLARE
    v_clientid integer;
    v_id integer;
    n integer := 0;
BEGIN
    PERFORM dbo.ClientInvoiceLine_AddAssetActivity(NULL);
    FOR v_clientid IN SELECT DISTINCT l.clientid FROM dbo.clientinvoiceline l LEFT JOIN dbo.salesorder o ON o.salesorderid = l.salesorderid
                      WHERE l.clientinvoiceid IS NULL AND (l.salesorderid IS NULL OR o.clientinvoicegrouptypeid = 1)
                        AND EXISTS (SELECT 1 FROM dbo.clientprice p JOIN dbo.clientpriceitem i ON i.clientpriceid = p.clientpriceid
                                    WHERE p.clientid = l.clientid) LOOP
        v_id := dbo.ClientInvoice_New(v_clientid, NULL, NULL, false, NULL);
        UPDATE dbo.clientinvoiceline l SET clientinvoiceid = v_id, hasclientinvoiceid = v_id, invoiceref = 'INV' || lpad(v_id::text, 6, '0')
        WHERE l.clientinvoiceid IS NULL AND l.clientid = v_clientid
          AND (l.salesorderid IS NULL OR l.salesorderid IN (SELECT o.salesorderid FROM dbo.salesorder o WHERE o.clientinvoicegrouptypeid = 1));
        PERFORM dbo.usp_ProcessClientInvoiceLine_ClientPriceRefresh(v_id);
        n := n + 1;
    END LOOP;
    RETURN n;
END $$;

-- A manual invoice: no activity lines, its debit and credit lines are added on it.
CREATE FUNCTION dbo.usp_ProcessClientInvoice_AddManual(ClientID integer DEFAULT NULL, INOUT ClientInvoiceID integer DEFAULT NULL,
        ClientPORef text DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
    IF $1 IS NULL THEN
        RAISE EXCEPTION '*A client is required';
    END IF;
    ClientInvoiceID := dbo.ClientInvoice_New($1, NULL, NULL, true, $3);
    PERFORM dbo.usp_ProcessClientInvoice_CalcTotals(ClientInvoiceID);
END $$;

-- A statement is open (its lines go on its next version) until it is approved or cancelled.
CREATE FUNCTION dbo.ClientInvoice_IsOpen(ClientInvoiceID integer)
RETURNS boolean LANGUAGE sql STABLE AS $$
    SELECT coalesce((SELECT c.statementapprovedtext IS NULL AND NOT coalesce(c.isstatementcancelled, false)
                     FROM dbo.clientinvoice c WHERE c.clientinvoiceid = $1), false)
$$;

CREATE FUNCTION dbo.ClientInvoice_CheckOpen(ClientInvoiceID integer)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    IF EXISTS (SELECT 1 FROM dbo.clientinvoice c WHERE c.clientinvoiceid = $1
               AND (c.statementapprovedtext IS NOT NULL OR c.isstatementcancelled)) THEN
        RAISE EXCEPTION '*The statement is approved or cancelled and cannot be changed';
    END IF;
END $$;

CREATE FUNCTION dbo.usp_SaveClientInvoiceCreditLine(INOUT ClientInvoiceCreditLineID integer DEFAULT NULL,
        ClientInvoiceID integer DEFAULT NULL, Description text DEFAULT NULL, ItemPrice numeric DEFAULT NULL,
        ItemQty integer DEFAULT NULL, NCRRef text DEFAULT NULL, DebitCreditInvoiceLineTypeID integer DEFAULT NULL,
        RelatedClientInvoiceSummaryLineID integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
    PERFORM dbo.ClientInvoice_CheckOpen($2);
    IF $1 IS NULL OR $1 = 0 THEN
        INSERT INTO dbo.clientinvoicecreditline AS t (clientinvoiceid, description, itemprice, itemqty, ncrref,
                debitcreditinvoicelinetypeid, relatedclientinvoicesummarylineid, ismanual, clientid)
        VALUES ($2, $3, $4, coalesce($5, 1), $6, $7, $8, true, (SELECT c.clientid FROM dbo.clientinvoice c WHERE c.clientinvoiceid = $2))
        RETURNING t.clientinvoicecreditlineid INTO ClientInvoiceCreditLineID;
    ELSE
        UPDATE dbo.clientinvoicecreditline t SET description = $3, itemprice = $4, itemqty = coalesce($5, 1), ncrref = $6,
            debitcreditinvoicelinetypeid = $7, relatedclientinvoicesummarylineid = $8
        WHERE t.clientinvoicecreditlineid = $1;
    END IF;
END $$;

CREATE FUNCTION dbo.usp_DeleteClientInvoiceCreditLine(ClientInvoiceCreditLineID integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE
    v_invoiceid integer;
BEGIN
    PERFORM dbo.ClientInvoice_CheckOpen((SELECT t.clientinvoiceid FROM dbo.clientinvoicecreditline t WHERE t.clientinvoicecreditlineid = $1));
    DELETE FROM dbo.clientinvoicecreditline t WHERE t.clientinvoicecreditlineid = $1 RETURNING t.clientinvoiceid INTO v_invoiceid;
    IF v_invoiceid IS NOT NULL THEN
        PERFORM dbo.usp_ProcessClientInvoice_CalcTotals(v_invoiceid);
    END IF;
END $$;

CREATE FUNCTION dbo.usp_SaveClientInvoiceDebitLine(INOUT ClientInvoiceDebitLineID integer DEFAULT NULL,
        ClientInvoiceID integer DEFAULT NULL, Description text DEFAULT NULL, ItemPrice numeric DEFAULT NULL,
        ItemQty integer DEFAULT NULL, DebitCreditInvoiceLineTypeID integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
    PERFORM dbo.ClientInvoice_CheckOpen($2);
    IF $1 IS NULL OR $1 = 0 THEN
        INSERT INTO dbo.clientinvoicedebitline AS t (clientinvoiceid, description, itemprice, itemqty, debitcreditinvoicelinetypeid,
                ismanual, clientid)
        VALUES ($2, $3, $4, coalesce($5, 1), $6, true, (SELECT c.clientid FROM dbo.clientinvoice c WHERE c.clientinvoiceid = $2))
        RETURNING t.clientinvoicedebitlineid INTO ClientInvoiceDebitLineID;
    ELSE
        UPDATE dbo.clientinvoicedebitline t SET description = $3, itemprice = $4, itemqty = coalesce($5, 1),
            debitcreditinvoicelinetypeid = $6
        WHERE t.clientinvoicedebitlineid = $1;
    END IF;
END $$;

CREATE FUNCTION dbo.usp_DeleteClientInvoiceDebitLine(ClientInvoiceDebitLineID integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE
    v_invoiceid integer;
BEGIN
    PERFORM dbo.ClientInvoice_CheckOpen((SELECT t.clientinvoiceid FROM dbo.clientinvoicedebitline t WHERE t.clientinvoicedebitlineid = $1));
    DELETE FROM dbo.clientinvoicedebitline t WHERE t.clientinvoicedebitlineid = $1 RETURNING t.clientinvoiceid INTO v_invoiceid;
    IF v_invoiceid IS NOT NULL THEN
        PERFORM dbo.usp_ProcessClientInvoice_CalcTotals(v_invoiceid);
    END IF;
END $$;

CREATE TYPE dbo."usp_getclientinvoicecreditline_list_row" AS ("clientinvoicecreditlineid" integer, "clientinvoiceid" integer, "invoicelineno" text, "itemprice" numeric, "itemqty" integer, "linepriceexcvat" numeric, "ncrref" text, "linetypename" text, "shortdescription" text, "statementversionno" integer, "trafficlightid" integer, "relatedclientinvoicesummarylineno" text, "isfutureversion" boolean, "clientid" integer);
CREATE FUNCTION dbo.usp_GetClientInvoiceCreditLine_List(ClientInvoiceID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getclientinvoicecreditline_list_row" LANGUAGE sql STABLE AS $$
    SELECT t.clientinvoicecreditlineid, t.clientinvoiceid,
           (SELECT x.invoicelineno::text FROM dbo.ClientInvoice_DocumentLine(t.clientinvoiceid) x WHERE x.kind = 3 AND x.lineid = t.clientinvoicecreditlineid),
           t.itemprice, t.itemqty, t.linepriceexcvat,
           t.ncrref, t.linetypename, t.shortdescription,
           coalesce(t.statementversionno, (SELECT c.statementversionno FROM dbo.clientinvoice c WHERE c.clientinvoiceid = t.clientinvoiceid)), t.trafficlightid,
           (SELECT s.invoicelineno FROM dbo.clientinvoicesummaryline s WHERE s.clientinvoicesummarylineid = t.relatedclientinvoicesummarylineid),
           dbo.ClientInvoice_IsOpen(t.clientinvoiceid), t.clientid
    FROM dbo.clientinvoicecreditline t
    WHERE t.clientinvoiceid = $1
    ORDER BY t.clientinvoicecreditlineid
$$;

CREATE TYPE dbo."usp_getclientinvoicesummaryline_row" AS ("assettypeid" integer, "assettypename" text, "clientid" integer, "clientinvoiceid" integer, "hazardousbatteryconsignmentclientid" integer, "hazardousbatteryconsignmentclientname" text, "invoicelineno" text, "invoicelinetypeid" integer, "invoicelinetypename" text, "itemqty" integer, "totalpriceexcvat" numeric, "trafficlightid" integer, "clientinvoicelinestatusname" text);
CREATE FUNCTION dbo.usp_GetClientInvoiceSummaryLine(ClientInvoiceID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getclientinvoicesummaryline_row" LANGUAGE sql STABLE AS $$
    SELECT t.assettypeid, (SELECT x.assettypename FROM dbo.assettype x WHERE x.assettypeid = t.assettypeid), t.clientid,
           t.clientinvoiceid, t.hazardousbatteryconsignmentclientid,
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.hazardousbatteryconsignmentclientid), t.invoicelineno,
           t.invoicelinetypeid, (SELECT x.invoicelinetypename FROM dbo.invoicelinetype x WHERE x.invoicelinetypeid = t.invoicelinetypeid),
           t.itemqty, t.totalpriceexcvat, t.trafficlightid, t.clientinvoicelinestatusname
    FROM dbo.clientinvoicesummaryline t
    WHERE t.clientinvoiceid = $1
    ORDER BY t.clientinvoicesummarylineid
$$;

-- Statement approval (with its file, saved by the screen), confirmation and cancellation.
CREATE FUNCTION dbo.usp_ProcessClientInvoice_StatementApproved(INOUT ClientInvoiceID integer DEFAULT NULL,
        ApprovalMethodID integer DEFAULT NULL, ApprovalNotes text DEFAULT NULL, StatementApprovedByContactID integer DEFAULT NULL,
        WebUID integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
    PERFORM dbo.ClientInvoice_CheckOpen($1);
    IF EXISTS (SELECT 1 FROM dbo.clientinvoiceline l WHERE l.clientinvoiceid = $1 AND NOT coalesce(l.hasclientprice, false)) THEN
        RAISE EXCEPTION '*The statement has lines without a client price and cannot be approved';
    END IF;
    UPDATE dbo.clientinvoice c SET approvalmethodid = $2, approvalnotes = $3, statementapprovedbycontactid = $4, webuid = $5,
        statementapprovedtext = to_char(localtimestamp, 'DD/MM/YYYY HH24:MI'),
        statementapprovedcontactname = (SELECT coalesce(nullif(x.contactname, ''), concat_ws(' ', x.firstname, x.lastname)) FROM dbo.contact x WHERE x.contactid = $4)
    WHERE c.clientinvoiceid = $1;
    PERFORM dbo.usp_ProcessClientInvoice_CalcTotals($1);
END $$;

CREATE FUNCTION dbo.usp_ProcessClientInvoice_StatementConfirmed(ClientInvoiceID integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    PERFORM dbo.ClientInvoice_CheckOpen($1);
    IF EXISTS (SELECT 1 FROM dbo.clientinvoiceline l WHERE l.clientinvoiceid = $1 AND NOT coalesce(l.hasclientprice, false)) THEN
        RAISE EXCEPTION '*The statement has lines without a client price and cannot be confirmed';
    END IF;
    UPDATE dbo.clientinvoice c SET isstatementconfirmed = true, statementconfirmedtext = to_char(localtimestamp, 'DD/MM/YYYY HH24:MI')
    WHERE c.clientinvoiceid = $1;
    PERFORM dbo.usp_ProcessClientInvoice_CalcTotals($1);
END $$;

-- Cancelling a statement frees its activity lines for another invoice.
CREATE FUNCTION dbo.usp_ProcessClientInvoice_StatementCancelled(INOUT ClientInvoiceID integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
    PERFORM dbo.ClientInvoice_CheckOpen($1);
    UPDATE dbo.clientinvoiceline l SET clientinvoiceid = NULL, hasclientinvoiceid = NULL, invoiceref = NULL,
        clientinvoicelinestatusname = CASE WHEN coalesce(l.hasclientprice, false) THEN 'Statement Required' ELSE 'Missing Prices' END
    WHERE l.clientinvoiceid = $1;
    UPDATE dbo.clientinvoice c SET isstatementcancelled = true, statementcancelledtext = to_char(localtimestamp, 'DD/MM/YYYY HH24:MI')
    WHERE c.clientinvoiceid = $1;
    PERFORM dbo.usp_ProcessClientInvoice_CalcTotals($1);
END $$;

-- The invoice's totals by nominal code (of its lines' types and its debit and credit lines' types).
CREATE FUNCTION dbo.usp_ProcessClientInvoiceNominalBreakdown_Refresh(ClientInvoiceID integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    DELETE FROM dbo.clientinvoicenominalbreakdown b WHERE b.clientinvoiceid = $1;
    INSERT INTO dbo.clientinvoicenominalbreakdown (clientinvoiceid, nominalfullname, totalexcvat)
    SELECT $1, coalesce(x.nominalfullname, 'No Nominal Code'), sum(x.totalpriceexcvat)
    FROM dbo.ClientInvoice_DocumentLine($1) x
    GROUP BY x.nominalfullname;
END $$;

-- Batch increment (ClientPriceItem.Editor) of the client's prices (by type filters) that have an item before the date:
-- each gets a new item from that date of the price in force the day before raised by the amount and/or percent; its
-- items from that date on are overwritten and the one before ends the day before.
CREATE FUNCTION dbo.ClientPriceItem_Base(AssetTypeID integer, ClientID integer, FromDate date, InvoiceLineTypeID integer)
RETURNS TABLE (clientpriceitemid integer, clientpriceid integer, hasfuture boolean, hassamedate boolean) LANGUAGE sql STABLE AS $$
    SELECT DISTINCT ON (i.clientpriceid) i.clientpriceitemid, i.clientpriceid,
           EXISTS (SELECT 1 FROM dbo.clientpriceitem f WHERE f.clientpriceid = i.clientpriceid AND f.fromdate > $3),
           EXISTS (SELECT 1 FROM dbo.clientpriceitem f WHERE f.clientpriceid = i.clientpriceid AND f.fromdate = $3)
    FROM dbo.clientpriceitem i JOIN dbo.clientprice p ON p.clientpriceid = i.clientpriceid
    WHERE ($1 IS NULL OR p.assettypeid = $1) AND p.clientid = $2 AND ($4 IS NULL OR p.invoicelinetypeid = $4) AND i.fromdate < $3
    ORDER BY i.clientpriceid, i.fromdate DESC, i.clientpriceitemid DESC
$$;

CREATE FUNCTION dbo.usp_ProcessClientPriceItem_Increment(AssetTypeID integer DEFAULT NULL, ClientID integer DEFAULT NULL,
        INOUT ClientPriceItemCount integer DEFAULT NULL, FromDate date DEFAULT NULL, IncrementAmt numeric DEFAULT NULL,
        IncrementPercent numeric DEFAULT NULL, InvoiceLineTypeID integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
DECLARE
    v_ids integer[];
BEGIN
    IF $4 IS NULL THEN
        RAISE EXCEPTION '*The date the new prices start from is required';
    END IF;
    v_ids := array(SELECT b.clientpriceitemid FROM dbo.ClientPriceItem_Base($1, $2, $4, $7) b);
    DELETE FROM dbo.clientpriceitem f USING dbo.clientpriceitem i
    WHERE i.clientpriceitemid = ANY (v_ids) AND f.clientpriceid = i.clientpriceid AND f.fromdate >= $4;
    INSERT INTO dbo.clientpriceitem (clientpriceid, clientid, invoicelinetypeid, assettypeid, assetmodelid, fromdate, markuppercent,
            clientprice, iscurrent, trafficlightid, lastupdatedtext)
    SELECT i.clientpriceid, i.clientid, i.invoicelinetypeid, i.assettypeid, i.assetmodelid, $4, i.markuppercent,
           round((i.clientprice + coalesce($5, 0)) * (1 + coalesce($6, 0) / 100), 2), $4 <= current_date, 1,
           dbo.SavedByText()
    FROM dbo.clientpriceitem i WHERE i.clientpriceitemid = ANY (v_ids);
    UPDATE dbo.clientpriceitem i SET todate = $4 - 1, iscurrent = ($4 > current_date),
        lastupdatedtext = dbo.SavedByText()
    WHERE i.clientpriceitemid = ANY (v_ids);
    ClientPriceItemCount := cardinality(v_ids);
END $$;

-- The batch increment's warning counts: of the prices it would change, those with an item after the date, those with one
-- on the date, and those with neither.
CREATE TYPE dbo."usp_getclientpriceitem_futurepricecount_row" AS ("assettypeid" integer, "clientid" integer, "fromdate" date, "futurepricewithdifferentfromdatecount" integer, "futurepricewithsamefromdatecount" integer, "invoicelinetypeid" integer, "nofuturepricecount" integer, "pricecount" integer);
CREATE FUNCTION dbo.usp_GetClientPriceItem_FuturePriceCount(AssetTypeID integer DEFAULT NULL, ClientID integer DEFAULT NULL,
        FromDate date DEFAULT NULL, InvoiceLineTypeID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getclientpriceitem_futurepricecount_row" LANGUAGE sql STABLE AS $$
    SELECT $1, $2, $3, count(*) FILTER (WHERE b.hasfuture)::int, count(*) FILTER (WHERE b.hassamedate AND NOT b.hasfuture)::int, $4,
           count(*) FILTER (WHERE NOT b.hasfuture AND NOT b.hassamedate)::int, count(*)::int
    FROM dbo.ClientPriceItem_Base($1, $2, $3, $4) b
$$;

-- Silos/ClientPrice_List (Client Prices): each client price with its item current at the Price At Date
-- (FromDate), whose price the grid shows and edits; a price typed in is saved from that date (FROMDATE).
CREATE TYPE dbo."usp_getclientprice_list_row" AS ("assetmodelid" integer, "assetmodelname" text, "assettypeid" integer, "assettypename" text, "clientid" integer, "clientname" text, "clientpriceid" integer, "hazardgroupid" integer, "hazardgroupname" text, "invoicelinetypeid" integer, "invoicelinetypename" text, "smartmetergroupid" integer, "smartmetergroupname" text, "iscostplus" boolean, "isnotcostplus" boolean, "clientprice" numeric, "clientpriceitemid" integer, "currentfromdate" date, "fromdate" date, "hasclientpriceitem" boolean, "hasnoclientpriceitem" boolean, "markuppercent" numeric, "trafficlightid" integer, "invoicepricebasisname" text, "hasclientprice" boolean, "lastupdatedtext" text, "clientpriceref" text);
CREATE FUNCTION dbo.usp_GetClientPrice_List(assetmodelid integer DEFAULT NULL, assettypeid integer DEFAULT NULL,
        clientid integer DEFAULT NULL, hazardgroupid integer DEFAULT NULL, invoicelinetypeid integer DEFAULT NULL,
        smartmetergroupid integer DEFAULT NULL, fromdate date DEFAULT NULL, hasclientpriceitem boolean DEFAULT NULL,
        hasnoclientpriceitem boolean DEFAULT NULL)
RETURNS SETOF dbo.usp_getclientprice_list_row LANGUAGE sql STABLE AS $$
    SELECT t.assetmodelid, (SELECT x.assetmodelname FROM dbo.assetmodel x WHERE x.assetmodelid = t.assetmodelid),
           t.assettypeid, (SELECT x.assettypename FROM dbo.assettype x WHERE x.assettypeid = t.assettypeid),
           t.clientid, (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.clientid), t.clientpriceid,
           t.hazardgroupid, (SELECT x.hazardgroupname FROM dbo.hazardgroup x WHERE x.hazardgroupid = t.hazardgroupid),
           t.invoicelinetypeid, (SELECT x.invoicelinetypename FROM dbo.invoicelinetype x WHERE x.invoicelinetypeid = t.invoicelinetypeid),
           t.smartmetergroupid, (SELECT x.smartmetergroupname FROM dbo.smartmetergroup x WHERE x.smartmetergroupid = t.smartmetergroupid),
           t.iscostplus, t.isnotcostplus, i.clientprice, i.clientpriceitemid, i.fromdate, coalesce($7, current_date),
           i.clientpriceitemid IS NOT NULL, i.clientpriceitemid IS NULL, i.markuppercent,
           CASE WHEN i.clientprice IS NULL THEN 3 ELSE 1 END, t.invoicepricebasisname, i.clientprice IS NOT NULL,
           coalesce(i.lastupdatedtext, t.lastupdatedtext), t.clientpriceref -- Last Updated: of the price shown (419)
    FROM dbo.clientprice t
    LEFT JOIN LATERAL (SELECT c.clientpriceitemid, c.clientprice, c.fromdate, c.markuppercent, c.lastupdatedtext FROM dbo.clientpriceitem c
        WHERE c.clientpriceid = t.clientpriceid AND c.fromdate <= coalesce($7, current_date)
          AND (c.todate IS NULL OR c.todate >= coalesce($7, current_date))
        ORDER BY c.fromdate DESC, c.clientpriceitemid DESC LIMIT 1) i ON true
    WHERE ($1 IS NULL OR t.assetmodelid = $1) AND ($2 IS NULL OR t.assettypeid = $2) AND ($3 IS NULL OR t.clientid = $3)
      AND ($4 IS NULL OR t.hazardgroupid = $4) AND ($5 IS NULL OR t.invoicelinetypeid = $5)
      AND ($6 IS NULL OR t.smartmetergroupid = $6)
      AND (NOT coalesce($8, false) OR i.clientpriceitemid IS NOT NULL)
      AND (NOT coalesce($9, false) OR i.clientpriceitemid IS NULL)
    ORDER BY t.clientpriceid
$$;
