-- Consignment orders' own columns, written by hand: Add Consignment and Order Details save an order
-- with when it was ordered and who added it and last updated it (dbo.SavedByText(), 100), as Consignment Order Details
-- and the Consignment Orders list show them. 210_functions_silos.sql leaves these procedures to this file.

-- Silos/SalesOrder
CREATE FUNCTION dbo."usp_savesalesorder"("consignmentclientid" integer DEFAULT NULL, "originatorclientid" integer DEFAULT NULL, INOUT "salesorderid" integer DEFAULT NULL, "isnonconforming" boolean DEFAULT NULL, "locationid" integer DEFAULT NULL, "collectionaddressid" integer DEFAULT NULL, "expectedpalletcount" integer DEFAULT NULL, "ischargeable" boolean DEFAULT NULL, "nonconformancenotes" text DEFAULT NULL, "ordernotes" text DEFAULT NULL, "salesordertypeid" integer DEFAULT NULL, "repatriatedfromclientid" integer DEFAULT NULL, "salesorderloadid" integer DEFAULT NULL, "transportcost" numeric DEFAULT NULL, "clientinvoicegroupid" integer DEFAULT NULL, "clientinvoicegrouptypeid" integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $3 IS NULL OR $3 = 0 THEN
        INSERT INTO dbo."salesorder" AS t ("consignmentclientid", "originatorclientid", "isnonconforming", "locationid", "collectionaddressid", "expectedpalletcount", "ischargeable", "nonconformancenotes", "ordernotes", "salesordertypeid", "repatriatedfromclientid", "salesorderloadid", "transportcost", "clientinvoicegroupid", "clientinvoicegrouptypeid", "orderdatetime", "addedtext") VALUES ($1, $2, coalesce($4, false), $5, $6, $7, coalesce($8, false), $9, $10, $11, $12, $13, $14, $15, $16, localtimestamp, dbo.SavedByText()) RETURNING t."salesorderid" INTO "usp_savesalesorder"."salesorderid";
    ELSE
        UPDATE dbo."salesorder" AS t SET "consignmentclientid" = $1, "originatorclientid" = $2, "isnonconforming" = coalesce($4, false), "locationid" = $5, "collectionaddressid" = $6, "expectedpalletcount" = $7, "ischargeable" = coalesce($8, false), "nonconformancenotes" = $9, "ordernotes" = $10, "salesordertypeid" = $11, "repatriatedfromclientid" = $12, "salesorderloadid" = $13, "transportcost" = $14, "clientinvoicegroupid" = $15, "clientinvoicegrouptypeid" = $16 WHERE t."salesorderid" = $3;
    END IF;
    UPDATE dbo."salesorder" AS t SET "lastupdatedtext" = dbo.SavedByText()
    WHERE t."salesorderid" = "usp_savesalesorder"."salesorderid";
END $$;
