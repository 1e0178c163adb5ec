-- Written by hand: a list column worked out from the rows that hold it. 210_functions_silos.sql leaves this
-- procedure to this file (its row type stays there).

-- Silos/ServiceType_All (Asset Status filter's service types): a service type's full name is its name, as a service
-- contract's is (365).
CREATE FUNCTION dbo."usp_getservicetype_all"()
RETURNS SETOF dbo."usp_getservicetype_all_row" LANGUAGE sql STABLE AS $$
    SELECT t."servicetypename", t."servicetypeid", t."servicetypename"
    FROM dbo."servicetype" t
    ORDER BY t."servicetypeid"
$$;

