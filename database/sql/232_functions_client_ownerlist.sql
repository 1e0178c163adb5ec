-- Asset owner clients (Silos/Client_OwnerList, the client filter of some 40 screens), written by hand:
-- IsUnknown is the client named 'Unknown' (as an unknown return reason or stock location; no save sets the
-- column of that name), IsNotUnknown its opposite, and the filters are applied here: active
-- clients only when IsActive is true, known clients only when IsNotUnknown is true, and ExcludeClientID
-- left out. 210_functions_silos.sql leaves this procedure to this file.

CREATE TYPE dbo."usp_getclient_ownerlist_row" AS ("clientid" integer, "clientname" text, "isactive" boolean, "isunknown" boolean, "isnotunknown" boolean, "excludeclientid" integer);
CREATE FUNCTION dbo.usp_GetClient_OwnerList(IsActive boolean DEFAULT NULL, IsNotUnknown boolean DEFAULT NULL,
        ExcludeClientID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getclient_ownerlist_row" LANGUAGE sql STABLE AS $$
    SELECT t."clientid",
           t."clientname",
           t."isactive",
           upper(btrim(t."clientname")) = 'UNKNOWN',
           upper(btrim(t."clientname")) IS DISTINCT FROM 'UNKNOWN',
           $3
    FROM dbo."client" t
    WHERE (NOT coalesce($1, false) OR t."isactive")
      AND (NOT coalesce($2, false) OR upper(btrim(t."clientname")) IS DISTINCT FROM 'UNKNOWN')
      AND ($3 IS NULL OR t."clientid" <> $3)
    ORDER BY t."clientid"
$$;
