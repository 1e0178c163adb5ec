-- Written by hand (issue 55): list columns worked out from the rows that hold them. 210_functions_silos.sql leaves these
-- procedures to this file (their row types stay there).

-- Silos/ServiceType_All (Asset Status filter's service types): a service type's full name is its name, as a service
-- contract's is (365).
CREATE FUNCTION dbo."usp_getservicetype_all"()
RETURNS SETOF dbo."usp_getservicetype_all_row" LANGUAGE sql STABLE AS $$
    SELECT t."servicetypename", t."servicetypeid", t."servicetypename"
    FROM dbo."servicetype" t
    ORDER BY t."servicetypeid"
$$;

-- Silos/DBUserRole_SimpleList (a new user's Auto Collapse boxes take its role's): a role auto-collapses the filter panel
-- or the left menu when every active user of the role has it so.
CREATE FUNCTION dbo."usp_getdbuserrole_simplelist"("userroleid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getdbuserrole_simplelist_row" LANGUAGE sql STABLE AS $$
    SELECT coalesce(u.filterpanel, false), coalesce(u.leftmenu, false), t."iswindowsuser", t."userroleid"
    FROM dbo."dbuserrole" t
    CROSS JOIN LATERAL (SELECT bool_and(x.isautocollapsefilterpanel) AS filterpanel, bool_and(x.isautocollapseleftmenu) AS leftmenu
                        FROM dbo.dbuser x WHERE x.userroleid = t."userroleid" AND x.isactive) u
    WHERE ($1 IS NULL OR t."userroleid" = $1)
    ORDER BY t."userroleid"
$$;
