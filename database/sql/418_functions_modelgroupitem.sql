-- Model group items, written by hand; 210_functions_silos.sql leaves this procedure to this file.

-- A model group's items (Client Details' Model Group Item Foreign/Repat Asset tabs, Service Contract Details' Model Group
-- Items): an item takes its group's client, asset type, service contract and kind (foreign, service contract's when the
-- group belongs to a contract, repat);
-- it is "not default" when its group is not the default one. An unset parameter (or a false flag) filters nothing.
CREATE TYPE dbo."usp_getmodelgroupitem_row" AS ("assetmodelid" integer, "assettypeid" integer, "clientid" integer, "modelgroupid" integer, "modelgroupitemid" integer, "servicecontractid" integer, "isforeignassetmodelgroup" boolean, "isservicecontractmodelgroup" boolean, "isrepatassetmodelgroup" boolean, "isnotdefault" boolean);
CREATE FUNCTION dbo."usp_getmodelgroupitem"("assettypeid" integer DEFAULT NULL, "clientid" integer DEFAULT NULL, "modelgroupid" integer DEFAULT NULL, "servicecontractid" integer DEFAULT NULL, "isforeignassetmodelgroup" boolean DEFAULT NULL, "isservicecontractmodelgroup" boolean DEFAULT NULL, "isrepatassetmodelgroup" boolean DEFAULT NULL, "isnotdefault" boolean DEFAULT NULL)
RETURNS SETOF dbo."usp_getmodelgroupitem_row" LANGUAGE sql STABLE AS $$
    SELECT t."assetmodelid", g."assettypeid", g."clientid", t."modelgroupid", t."modelgroupitemid", g."servicecontractid",
           g."isforeignassetmodelgroup", g."servicecontractid" IS NOT NULL, g."isrepatassetmodelgroup", NOT g."isdefault"
    FROM dbo."modelgroupitem" t
    JOIN dbo."modelgroup" g ON g."modelgroupid" = t."modelgroupid"
    WHERE ($1 IS NULL OR g."assettypeid" = $1)
      AND ($2 IS NULL OR g."clientid" = $2)
      AND ($3 IS NULL OR t."modelgroupid" = $3)
      AND ($4 IS NULL OR g."servicecontractid" = $4)
      AND (NOT coalesce($5, false) OR g."isforeignassetmodelgroup")
      AND (NOT coalesce($6, false) OR g."servicecontractid" IS NOT NULL)
      AND (NOT coalesce($7, false) OR g."isrepatassetmodelgroup")
      AND (NOT coalesce($8, false) OR NOT g."isdefault")
    ORDER BY t."modelgroupitemid"
$$;
