-- Data Admin's Nominal Codes (Silos/NominalCode): the list names each code by its code and name
-- ("4000 - Sales"), as the debit and credit line types' Nominal Code drop-down shows it.
-- 210_functions_silos.sql leaves this procedure to this file.

CREATE FUNCTION dbo."usp_getnominalcode"("isactive" boolean DEFAULT NULL)
RETURNS SETOF dbo."usp_getnominalcode_row" LANGUAGE sql STABLE AS $$
    SELECT t."isactive",
           t."lastupdatedtext",
           t."nominalcode",
           t."nominalcodeid",
           t."nominalname",
           concat_ws(' - ', t."nominalcode", t."nominalname")
    FROM dbo."nominalcode" t
    WHERE (NOT coalesce($1, false) OR t."isactive")
    ORDER BY t."nominalcodeid"
$$;
