-- Asset owner library (Silos/ClientAsset, screen ClientAsset.List), written by hand because the Silo sends
-- three filters, each left out when NULL: the serial number (matched whole, upper and lower case alike, as
-- the Silo's own cache filter does), the asset type and the client. 210_functions_silos.sql leaves this
-- procedure to this file.

CREATE TYPE dbo."usp_getclientasset_row" AS ("addedtext" text, "assetmodelname" text, "assetserialno" text, "assettypename" text, "clientassetid" integer, "clientname" text, "lastupdatedtext" text, "manufacturername" text, "assettypeid" integer, "clientid" integer);
CREATE FUNCTION dbo.usp_GetClientAsset(AssetSerialNo text DEFAULT NULL, AssetTypeID integer DEFAULT NULL,
        ClientID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getclientasset_row" LANGUAGE sql STABLE AS $$
    SELECT t."addedtext",
           (SELECT x."assetmodelname" FROM dbo."assetmodel" x WHERE x."assetmodelid" = t."assetmodelid"),
           t."assetserialno",
           (SELECT x."assettypename" FROM dbo."assettype" x WHERE x."assettypeid" = t."assettypeid"),
           t."clientassetid",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."clientid"),
           t."lastupdatedtext",
           (SELECT x."manufacturername" FROM dbo."manufacturer" x WHERE x."manufacturerid" = t."manufacturerid"),
           t."assettypeid",
           t."clientid"
    FROM dbo."clientasset" t
    WHERE ($1 IS NULL OR upper(coalesce(t."assetserialno", '')) = upper($1))
      AND ($2 IS NULL OR t."assettypeid" = $2)
      AND ($3 IS NULL OR t."clientid" = $3)
    ORDER BY t."clientassetid"
$$;
