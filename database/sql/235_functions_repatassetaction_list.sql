-- Repat asset imports (Silos/RepatAssetAction_List, screen RepatAssetAction.List), written by hand because the
-- Silo sends three filters, each left out when NULL: the owner client, the import status and AddedDate, the day of
-- the import's added text (383: when it was added). 210_functions_silos.sql leaves this procedure to this file.

CREATE TYPE dbo."usp_getrepatassetaction_list_row" AS ("ownerclientid" integer, "ownerclientname" text, "repatassetactionid" integer, "addedtext" text, "importstatusname" text, "trafficlightid" integer, "shortactiontext" text, "importstatusid" integer);
CREATE FUNCTION dbo.usp_GetRepatAssetAction_List(OwnerClientID integer DEFAULT NULL, AddedDate date DEFAULT NULL,
        ImportStatusID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getrepatassetaction_list_row" LANGUAGE sql STABLE AS $$
    SELECT t."ownerclientid",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."ownerclientid"),
           t."repatassetactionid",
           t."addedtext",
           (SELECT x."importstatusname" FROM dbo."importstatus" x WHERE x."importstatusid" = t."importstatusid"),
           t."trafficlightid",
           t."shortactiontext",
           t."importstatusid"
    FROM dbo."repatassetaction" t
    WHERE ($1 IS NULL OR t."ownerclientid" = $1)
      AND ($2 IS NULL OR substring(t."addedtext" from '\d\d/\d\d/\d{4}') = to_char($2, 'DD/MM/YYYY'))
      AND ($3 IS NULL OR t."importstatusid" = $3)
    ORDER BY t."repatassetactionid"
$$;
