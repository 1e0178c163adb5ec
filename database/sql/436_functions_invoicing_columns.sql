-- Invoicing lists' columns that no save writes, worked out from the rows that hold them, written by hand.
-- 210_functions_silos.sql leaves these procedures to this file.

-- Silos/ClientInvoiceLine_TonneDestroyed (the invoice file job's Tonnage Destroyed CSV): each line with its destruction
-- certificate's number (ClientInvoiceLine_Detail, 425).
CREATE TYPE dbo."usp_getclientinvoiceline_tonnedestroyed_row" AS ("certificatenotext" text, "clientinvoiceid" integer, "clientprice" numeric, "invoicelinetypename" text, "itemqty" integer, "linepriceexcvat" numeric, "processeddate" date);
CREATE FUNCTION dbo."usp_getclientinvoiceline_tonnedestroyed"("clientinvoiceid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getclientinvoiceline_tonnedestroyed_row" LANGUAGE sql STABLE AS $$
    SELECT e.certificatenotext,
           t."clientinvoiceid",
           t."clientprice",
           (SELECT x."invoicelinetypename" FROM dbo."invoicelinetype" x WHERE x."invoicelinetypeid" = t."invoicelinetypeid"),
           t."itemqty",
           t."linepriceexcvat",
           t."processeddate"
    FROM dbo."clientinvoiceline" t JOIN dbo.ClientInvoiceLine_Detail($1) e ON e.clientinvoicelineid = t."clientinvoicelineid"
    ORDER BY t."clientinvoicelineid"
$$;
