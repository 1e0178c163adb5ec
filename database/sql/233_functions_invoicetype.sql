-- Invoice types (Silos/InvoiceType, the invoice type filter of DebitCreditInvoiceLineType.List/Editor and
-- ClientInvoice.List), written by hand: IsNotDebitOrCredit is the opposite of IsDebitOrCredit, and the two
-- filters are applied here (debit/credit types only, or the others only, when true). The seed rows of
-- 205_seed_lookups.sql carry names only: the Debit and Credit types (002 Enums InvoiceType.Debit = 5,
-- Credit = 6) are the debit-or-credit ones and Credit is the credit, so their flags are set here.
-- 210_functions_silos.sql leaves this procedure to this file.

UPDATE dbo."invoicetype" SET "isdebitorcredit" = ("invoicetypeid" IN (5, 6)), "iscredit" = ("invoicetypeid" = 6)
WHERE "invoicetypeid" BETWEEN 1 AND 6;

CREATE TYPE dbo."usp_getinvoicetype_row" AS ("invoicetypeid" integer, "invoicetypename" text, "iscredit" boolean, "isdebitorcredit" boolean, "isnotdebitorcredit" boolean);
CREATE FUNCTION dbo.usp_GetInvoiceType(IsDebitOrCredit boolean DEFAULT NULL, IsNotDebitOrCredit boolean DEFAULT NULL)
RETURNS SETOF dbo."usp_getinvoicetype_row" LANGUAGE sql STABLE AS $$
    SELECT t."invoicetypeid",
           t."invoicetypename",
           t."iscredit",
           t."isdebitorcredit",
           NOT t."isdebitorcredit"
    FROM dbo."invoicetype" t
    WHERE (NOT coalesce($1, false) OR t."isdebitorcredit")
      AND (NOT coalesce($2, false) OR NOT t."isdebitorcredit")
    ORDER BY t."invoicetypeid"
$$;
