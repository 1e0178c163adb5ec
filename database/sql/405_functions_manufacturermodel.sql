-- The Manufacturer Models list (Silos/ManufacturerModel, screen ManufacturerModel.List), written by hand: a row's
-- asset type is its model's (the save takes no type), and the Asset Type filter applies.
-- 210_functions_silos.sql leaves this procedure to this file.
CREATE TYPE dbo."usp_getmanufacturermodel_row" AS ("assetmodelid" integer, "manufacturerid" integer, "manufacturermodelid" integer, "assettypeid" integer);
CREATE FUNCTION dbo."usp_getmanufacturermodel"("assetmodelid" integer DEFAULT NULL, "manufacturerid" integer DEFAULT NULL, "assettypeid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getmanufacturermodel_row" LANGUAGE sql STABLE AS $$
    SELECT t."assetmodelid",
           t."manufacturerid",
           t."manufacturermodelid",
           COALESCE(m."assettypeid", t."assettypeid")
    FROM dbo."manufacturermodel" t
    LEFT JOIN dbo."assetmodel" m ON m."assetmodelid" = t."assetmodelid"
    WHERE ($1 IS NULL OR t."assetmodelid" = $1)
      AND ($2 IS NULL OR t."manufacturerid" = $2)
      AND ($3 IS NULL OR COALESCE(m."assettypeid", t."assettypeid") = $3)
    ORDER BY t."manufacturermodelid"
$$;
