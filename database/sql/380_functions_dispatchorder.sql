-- Dispatch Order screen's address drop-down (Silos/Address_ByDispatchOrderID), written by hand: the dispatch-to
-- client's addresses (its main address and the addresses kept for it) and the order's own address, each shown by
-- its short text (first line, town, postcode). 210_functions_silos.sql leaves this procedure to this file.

CREATE FUNCTION dbo.Address_ShortText(a dbo.address)
RETURNS text LANGUAGE sql IMMUTABLE AS $$
    SELECT concat_ws(', ', nullif(btrim(a.address1), ''), nullif(btrim(a.town), ''), nullif(btrim(a.postcode), ''))
$$;

CREATE TYPE dbo."usp_getaddress_bydispatchorderid_row" AS ("addressid" integer, "clientid" integer, "dispatchorderid" integer, "shortaddresstext" text);
CREATE FUNCTION dbo.usp_GetAddress_ByDispatchOrderID(ClientID integer DEFAULT NULL, DispatchOrderID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getaddress_bydispatchorderid_row" LANGUAGE sql STABLE AS $$
    SELECT a.addressid, $1, $2, dbo.Address_ShortText(a)
    FROM dbo.address a
    WHERE a.clientid = $1
       OR a.addressid = (SELECT c.mainaddressid FROM dbo.client c WHERE c.clientid = $1)
       OR a.addressid = (SELECT o.dispatchtoaddressid FROM dbo.dispatchorder o WHERE o.dispatchorderid = $2)
    ORDER BY a.addressid
$$;
