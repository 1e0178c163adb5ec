-- Saves that record who saved a row and when, as the lists read it: Template Files' Added By and Last
-- Updated By, Client Price Updates' and a client's Invoice Groups' Last Updated. 210_functions_silos.sql leaves these procedures to this file.

-- Silos/TemplateFile
CREATE FUNCTION dbo."usp_savetemplatefile"("filerefid" integer DEFAULT NULL, "templatedesc" text DEFAULT NULL, INOUT "templatefileid" integer DEFAULT NULL, "templatename" text DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $3 IS NULL OR $3 = 0 THEN
        INSERT INTO dbo."templatefile" AS t ("filerefid", "templatedesc", "templatename", "addedtext") VALUES ($1, $2, $4, dbo.SavedByText()) RETURNING t."templatefileid" INTO "usp_savetemplatefile"."templatefileid";
    ELSE
        UPDATE dbo."templatefile" AS t SET "filerefid" = $1, "templatedesc" = $2, "templatename" = $4 WHERE t."templatefileid" = $3;
    END IF;
    UPDATE dbo."templatefile" AS t SET "lastupdatedtext" = dbo.SavedByText()
    WHERE t."templatefileid" = "usp_savetemplatefile"."templatefileid";
END $$;

-- Silos/ClientPriceItem
CREATE FUNCTION dbo."usp_saveclientpriceitem"("clientprice" numeric DEFAULT NULL, "clientpriceid" integer DEFAULT NULL, INOUT "clientpriceitemid" integer DEFAULT NULL, "fromdate" date DEFAULT NULL, "markuppercent" numeric DEFAULT NULL, "clientid" integer DEFAULT NULL, "invoicelinetypeid" integer DEFAULT NULL, "assettypeid" integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $3 IS NULL OR $3 = 0 THEN
        INSERT INTO dbo."clientpriceitem" AS t ("clientprice", "clientpriceid", "fromdate", "markuppercent", "clientid", "invoicelinetypeid", "assettypeid") VALUES ($1, $2, $4, $5, $6, $7, $8) RETURNING t."clientpriceitemid" INTO "usp_saveclientpriceitem"."clientpriceitemid";
    ELSE
        UPDATE dbo."clientpriceitem" AS t SET "clientprice" = $1, "clientpriceid" = $2, "fromdate" = $4, "markuppercent" = $5, "clientid" = $6, "invoicelinetypeid" = $7, "assettypeid" = $8 WHERE t."clientpriceitemid" = $3;
    END IF;
    UPDATE dbo."clientpriceitem" AS t SET "lastupdatedtext" = dbo.SavedByText()
    WHERE t."clientpriceitemid" = "usp_saveclientpriceitem"."clientpriceitemid";
END $$;

-- Silos/ClientInvoiceGroup
CREATE FUNCTION dbo."usp_saveclientinvoicegroup"("clientid" integer DEFAULT NULL, INOUT "clientinvoicegroupid" integer DEFAULT NULL, "clientinvoicegroupname" text DEFAULT NULL, "description" text DEFAULT NULL, "isactive" boolean DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $2 IS NULL OR $2 = 0 THEN
        INSERT INTO dbo."clientinvoicegroup" AS t ("clientid", "clientinvoicegroupname", "description", "isactive") VALUES ($1, $3, $4, coalesce($5, false)) RETURNING t."clientinvoicegroupid" INTO "usp_saveclientinvoicegroup"."clientinvoicegroupid";
    ELSE
        UPDATE dbo."clientinvoicegroup" AS t SET "clientid" = $1, "clientinvoicegroupname" = $3, "description" = $4, "isactive" = coalesce($5, false) WHERE t."clientinvoicegroupid" = $2;
    END IF;
    UPDATE dbo."clientinvoicegroup" AS t SET "lastupdatedtext" = dbo.SavedByText()
    WHERE t."clientinvoicegroupid" = "usp_saveclientinvoicegroup"."clientinvoicegroupid";
END $$;
