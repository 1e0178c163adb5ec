-- Failure categories list (Silos/FailureCategory_List, screen FailureCategory.List), written by hand because
-- the Silo sends four filters: the one category (FailureCategoryID), active ones only when IsActive is
-- true (false asks for all, as the Silo's cache reads it), the service item type, and the search text
-- (matched in the name, code and description). 210_functions_silos.sql leaves this procedure to this file.

CREATE TYPE dbo."usp_getfailurecategory_list_row" AS ("failurecategoryid" integer, "failurecategoryname" text, "failurecategoryshortdesc" text, "failurecode" text, "isactive" boolean, "serviceitemtypeid" integer, "failurecategorydesc" text, "serviceitemtypename" text, "isinvoiceasmajorrepair" boolean, "isinvoiceaspaintrepairboss" boolean, "isinvoiceaspaintrepaircannister" boolean);
CREATE FUNCTION dbo.usp_GetFailureCategory_List(FailureCategoryID integer DEFAULT NULL, IsActive boolean DEFAULT NULL,
        ServiceItemTypeID integer DEFAULT NULL, DBSearchText text DEFAULT NULL)
RETURNS SETOF dbo."usp_getfailurecategory_list_row" LANGUAGE sql STABLE AS $$
    SELECT t."failurecategoryid",
           t."failurecategoryname",
           left(t."failurecategorydesc", 50), -- the short description the grid shows
           t."failurecode",
           t."isactive",
           t."serviceitemtypeid",
           t."failurecategorydesc",
           (SELECT x."serviceitemtypename" FROM dbo."serviceitemtype" x WHERE x."serviceitemtypeid" = t."serviceitemtypeid"),
           t."isinvoiceasmajorrepair",
           t."isinvoiceaspaintrepairboss",
           t."isinvoiceaspaintrepaircannister"
    FROM dbo."failurecategory" t
    WHERE ($1 IS NULL OR t."failurecategoryid" = $1)
      AND (coalesce($2, false) = false OR t."isactive")
      AND ($3 IS NULL OR t."serviceitemtypeid" = $3)
      AND (coalesce($4, '') = '' OR concat_ws(' ', t."failurecategoryname", t."failurecode", t."failurecategorydesc") ILIKE '%' || $4 || '%')
    ORDER BY t."failurecategoryid"
$$;
