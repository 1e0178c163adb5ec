-- The Consignment Order and Client lists (Silos/SalesOrder_List, screen SalesOrder.List; Silos/Client_List, screen
-- Client.List), written by hand so that each filter the screens send applies; each is left out when NULL.
-- 210_functions_silos.sql leaves these procedures to this file.

-- FilterSalesOrderStatusID is a SalesOrderStatus, or -1 all not cancelled, -2 all not complete (cancelled, order
-- complete or fully invoiced); the delivery dates are the actual delivery date, else the scheduled one (the order's, else
-- its load's, as the load's orders list has it, 426); DBSearchText is a consignment number or a receipt (weighbridge
-- ticket) reference. Receive Consignment (CanHaveDelivery) is open to an incoming order as Order Details' delivery button
-- is: not by box (THN), not Open, Check In Complete, Processed, Cancelled, Order Complete or Transferred. The two
-- composite values are offered by the status filter (usp_GetSalesOrderStatus), which the list preselects at -2.
INSERT INTO dbo.salesorderstatus (salesorderstatusid, salesorderstatusname) VALUES (-1, 'All Not Cancelled'),
    (-2, 'All Not Complete')
ON CONFLICT (salesorderstatusid) DO NOTHING;
CREATE TYPE dbo."usp_getsalesorder_list_row" AS ("canhavedelivery" boolean, "clientinvoicegroupid" integer, "clientinvoicegroupname" text, "clientinvoicegrouptypeid" integer, "clientinvoicegrouptypename" text, "compositedeliverydate" date, "consignmentclientid" integer, "consignmentclientname" text, "deliverypalletcount" integer, "expectedpalletcount" integer, "filtersalesorderstatusid" integer, "ischargeable" boolean, "isnonconforming" boolean, "loadno" integer, "locationid" integer, "locationname" text, "orderdate" date, "originatorclientid" integer, "originatorclientname" text, "repatriatedfromclientname" text, "salesorderid" integer, "salesorderlinealloriginalassetcount" integer, "salesorderlinecheckedincount" integer, "salesorderloadid" integer, "salesorderno" integer, "salesorderstatusname" text, "salesordertypeid" integer, "salesordertypename" text, "scheduledcollectiondate" date, "shortordernotes" text, "trafficlightid" integer, "unloadedweight" numeric, "weighbridgeticketname" text);
CREATE FUNCTION dbo.usp_GetSalesOrder_List(DeliveryFromDate date DEFAULT NULL, DeliveryToDate date DEFAULT NULL,
        ConsignmentClientID integer DEFAULT NULL, OriginatorClientID integer DEFAULT NULL,
        FilterSalesOrderStatusID integer DEFAULT NULL, LocationID integer DEFAULT NULL, DBSearchText text DEFAULT NULL,
        IsChargeable boolean DEFAULT NULL, SalesOrderTypeID integer DEFAULT NULL, SalesOrderLoadID integer DEFAULT NULL,
        ClientInvoiceGroupID integer DEFAULT NULL, ClientInvoiceGroupTypeID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorder_list_row" LANGUAGE sql STABLE AS $$
    SELECT y.isincoming AND NOT g.isthn AND coalesce(t.salesorderstatusid, 1) NOT IN (1, 4, 6, 7, 9, 10), t.clientinvoicegroupid,
           (SELECT x.clientinvoicegroupname FROM dbo.clientinvoicegroup x WHERE x.clientinvoicegroupid = t.clientinvoicegroupid),
           t.clientinvoicegrouptypeid,
           (SELECT x.clientinvoicegrouptypename FROM dbo.clientinvoicegrouptype x WHERE x.clientinvoicegrouptypeid = t.clientinvoicegrouptypeid),
           coalesce(t.actualdeliverydatetime::date, t.scheduleddeliverydate, l.scheduleddeliverydate), t.consignmentclientid,
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.consignmentclientid),
           t.deliverypalletcount, t.expectedpalletcount, t.salesorderstatusid, t.ischargeable, t.isnonconforming,
           l.loadno, t.locationid,
           (SELECT x.locationname FROM dbo.location x WHERE x.locationid = t.locationid),
           coalesce(t.orderdatetime::date, t.orderdate), t.originatorclientid,
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.originatorclientid),
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.repatriatedfromclientid),
           t.salesorderid,
           (SELECT count(*)::int FROM dbo.salesorderline x WHERE x.salesorderid = t.salesorderid),
           (SELECT count(*)::int FROM dbo.salesorderline x WHERE x.salesorderid = t.salesorderid AND x.assetid IS NOT NULL),
           t.salesorderloadid, t.salesorderno,
           (SELECT x.salesorderstatusname FROM dbo.salesorderstatus x WHERE x.salesorderstatusid = t.salesorderstatusid),
           t.salesordertypeid,
           (SELECT x.salesordertypename FROM dbo.salesordertype x WHERE x.salesordertypeid = t.salesordertypeid),
           coalesce(t.scheduledcollectiondate, l.scheduledcollectiondate), left(t.ordernotes, 50), t.trafficlightid, t.unloadedweight, t.weighbridgeticketname
    FROM dbo.salesorder t
    LEFT JOIN dbo.salesorderload l ON l.salesorderloadid = t.salesorderloadid
    JOIN dbo.salesordertype y ON y.salesordertypeid = coalesce(t.salesordertypeid, 1)
    CROSS JOIN LATERAL (SELECT coalesce((SELECT x.isthn FROM dbo.config x ORDER BY x.configid LIMIT 1), false) AS isthn) g
    WHERE ($1 IS NULL OR coalesce(t.actualdeliverydatetime::date, t.scheduleddeliverydate, l.scheduleddeliverydate) >= $1)
      AND ($2 IS NULL OR coalesce(t.actualdeliverydatetime::date, t.scheduleddeliverydate, l.scheduleddeliverydate) <= $2)
      AND ($3 IS NULL OR t.consignmentclientid = $3)
      AND ($4 IS NULL OR t.originatorclientid = $4)
      AND ($5 IS NULL OR CASE $5 WHEN -1 THEN t.salesorderstatusid IS DISTINCT FROM 7
                                 WHEN -2 THEN t.salesorderstatusid IS NULL OR t.salesorderstatusid NOT IN (7, 9, 12)
                                 ELSE t.salesorderstatusid = $5 END)
      AND ($6 IS NULL OR t.locationid = $6)
      AND ($7 IS NULL OR t.salesorderno::text = trim($7) OR t.weighbridgeticketname ILIKE '%' || trim($7) || '%')
      AND (NOT coalesce($8, false) OR t.ischargeable)
      AND ($9 IS NULL OR t.salesordertypeid = $9)
      AND ($10 IS NULL OR t.salesorderloadid = $10)
      AND ($11 IS NULL OR t.clientinvoicegroupid = $11)
      AND ($12 IS NULL OR t.clientinvoicegrouptypeid = $12)
    ORDER BY t.salesorderid
$$;

-- Each ticked flag keeps only the clients that have it; DBSearchText is part of the client's name or reference; the key
-- contact is the client's contact so marked.
CREATE TYPE dbo."usp_getclient_list_row" AS ("clientid" integer, "clientname" text, "clienttypeid" integer, "isactive" boolean, "keycontactname" text, "isinstaller" boolean, "isowner" boolean, "clientref" text, "hasactiveconfirmedservicecontract" boolean, "ismanufacturer" boolean, "isother" boolean, "trafficlightid" integer);
CREATE FUNCTION dbo.usp_GetClient_List(ClientTypeID integer DEFAULT NULL, IsActive boolean DEFAULT NULL,
        DBSearchText text DEFAULT NULL, IsInstaller boolean DEFAULT NULL, IsOwner boolean DEFAULT NULL,
        HasActiveConfirmedServiceContract boolean DEFAULT NULL, IsManufacturer boolean DEFAULT NULL,
        IsOther boolean DEFAULT NULL)
RETURNS SETOF dbo."usp_getclient_list_row" LANGUAGE sql STABLE AS $$
    SELECT t.clientid, t.clientname, t.clienttypeid, t.isactive,
           (SELECT concat_ws(' ', k.firstname, k.lastname) FROM dbo.contact k WHERE k.clientid = t.clientid AND k.iskeycontact
            ORDER BY k.contactid LIMIT 1), t.isinstaller, t.isowner, t.clientref,
           s.hascontract, t.ismanufacturer, t.isother, t.trafficlightid
    FROM dbo.client t
    CROSS JOIN LATERAL (SELECT EXISTS (SELECT 1 FROM dbo.servicecontract c WHERE c.clientid = t.clientid
                                       AND c.isconfirmed AND c.isactive) AS hascontract) s
    WHERE ($1 IS NULL OR t.clienttypeid = $1)
      AND (NOT coalesce($2, false) OR t.isactive)
      AND ($3 IS NULL OR t.clientname ILIKE '%' || trim($3) || '%' OR t.clientref ILIKE '%' || trim($3) || '%')
      AND (NOT coalesce($4, false) OR t.isinstaller)
      AND (NOT coalesce($5, false) OR t.isowner)
      AND (NOT coalesce($6, false) OR s.hascontract)
      AND (NOT coalesce($7, false) OR t.ismanufacturer)
      AND (NOT coalesce($8, false) OR t.isother)
    ORDER BY t.clientname
$$;

-- The Consignment Order picker (Silos/SalesOrder_Search, screen SalesOrder.Selector): the orders of the client given
-- whose number, receipt reference or client name holds the search text; each ticked flag keeps only unconfirmed
-- (Open), incoming, separately invoiced (invoice requirement Separate, 3) or not fully invoiced (status 12) orders.
CREATE TYPE dbo."usp_getsalesorder_search_row" AS ("consignmentclientid" integer, "salesorderid" integer, "compositedeliverydate" date, "consignmentclientname" text, "originatorclientname" text, "salesorderno" integer, "salesorderstatusname" text, "salesorderfullname" text, "trafficlightid" integer, "weighbridgeticketname" text, "locationname" text, "isunconfirmed" boolean, "isincoming" boolean, "isseparate" boolean, "isnotfullyinvoiced" boolean);
CREATE FUNCTION dbo.usp_GetSalesOrder_Search(DBSearchText text DEFAULT NULL, ConsignmentClientID integer DEFAULT NULL,
        SalesOrderID integer DEFAULT NULL, IsUnconfirmed boolean DEFAULT NULL, IsIncoming boolean DEFAULT NULL,
        IsSeparate boolean DEFAULT NULL, IsNotFullyInvoiced boolean DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorder_search_row" LANGUAGE sql STABLE AS $$
    SELECT s.* FROM (
        SELECT t.consignmentclientid, t.salesorderid, coalesce(t.actualdeliverydatetime::date, t.scheduleddeliverydate), c.clientname,
               (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.originatorclientid), t.salesorderno,
               (SELECT x.salesorderstatusname FROM dbo.salesorderstatus x WHERE x.salesorderstatusid = t.salesorderstatusid),
               coalesce(t.salesorderfullname, t.salesorderno || ' - ' || c.clientname), t.trafficlightid, t.weighbridgeticketname,
               (SELECT x.locationname FROM dbo.location x WHERE x.locationid = t.locationid),
               coalesce(t.salesorderstatusid, 1) = 1 AS isunconfirmed, coalesce(t.salesordertypeid, 1) = 1 AS isincoming,
               coalesce(t.clientinvoicegrouptypeid = 3, false) AS isseparate, t.salesorderstatusid IS DISTINCT FROM 12 AS isnotfullyinvoiced
        FROM dbo.salesorder t LEFT JOIN dbo.client c ON c.clientid = t.consignmentclientid
        WHERE ($2 IS NULL OR t.consignmentclientid = $2) AND ($3 IS NULL OR t.salesorderid = $3)
          AND ($1 IS NULL OR t.salesorderno::text = trim($1) OR t.weighbridgeticketname ILIKE '%' || trim($1) || '%'
               OR c.clientname ILIKE '%' || trim($1) || '%')
    ) s
    WHERE (NOT coalesce($4, false) OR s.isunconfirmed) AND (NOT coalesce($5, false) OR s.isincoming)
      AND (NOT coalesce($6, false) OR s.isseparate) AND (NOT coalesce($7, false) OR s.isnotfullyinvoiced)
    ORDER BY s.salesorderid
$$;

-- The TorviNo client, whose asset owner library Asset Owner Summary imports ("Import TorviNo Limited Assets"): the client
-- of that name. Asset Owner Summary lists it and every client with an asset owner library (client assets).
CREATE FUNCTION dbo.Client_IsTorviNo(t dbo.client)
RETURNS boolean LANGUAGE sql STABLE AS $$
    SELECT t.istorvino OR upper(btrim(t.clientname)) LIKE 'TORVINO%'
$$;

-- The client drop-downs (Silos/Client_SimpleList: consignment clients of Add Consignment Order, clients of Add Service
-- Contract, Client Prices ...): each client's flags as its rows stand (not Other, with a service contract, with an
-- active confirmed one, with invoice line types), since the Silo also narrows a cached list by them; each flag asked
-- keeps only the clients that have it.
CREATE TYPE dbo."usp_getclient_simplelist_row" AS ("clientid" integer, "clientname" text, "isactive" boolean, "isnotother" boolean, "hasclientassetimport" boolean, "hasservicecontract" boolean, "hasactiveconfirmedservicecontract" boolean, "ismanufacturer" boolean, "ismixedrepatstockcage" boolean, "hasclientinvoicelinetype" boolean, "defaultclientinvoicegrouptypeid" integer);
CREATE FUNCTION dbo.usp_GetClient_SimpleList(ClientID integer DEFAULT NULL, IsActive boolean DEFAULT NULL,
        IsNotOther boolean DEFAULT NULL, HasClientAssetImport boolean DEFAULT NULL, HasServiceContract boolean DEFAULT NULL,
        HasActiveConfirmedServiceContract boolean DEFAULT NULL, IsManufacturer boolean DEFAULT NULL,
        IsMixedRepatStockCage boolean DEFAULT NULL, HasClientInvoiceLineType boolean DEFAULT NULL)
RETURNS SETOF dbo."usp_getclient_simplelist_row" LANGUAGE sql STABLE AS $$
    SELECT s.* FROM (
        SELECT t.clientid, t.clientname, t.isactive, NOT t.isother AS isnotother,
               t.hasclientassetimport OR dbo.Client_IsTorviNo(t) OR EXISTS (SELECT 1 FROM dbo.clientasset a WHERE a.clientid = t.clientid)
                   AS hasclientassetimport,
               EXISTS (SELECT 1 FROM dbo.servicecontract c WHERE c.clientid = t.clientid AND c.isactive) AS hasservicecontract,
               EXISTS (SELECT 1 FROM dbo.servicecontract c WHERE c.clientid = t.clientid AND c.isactive AND c.isconfirmed)
                   AS hasactiveconfirmedservicecontract,
               t.ismanufacturer, t.ismixedrepatstockcage,
               EXISTS (SELECT 1 FROM dbo.clientinvoicelinetype l WHERE l.clientid = t.clientid AND l.isselected) AS hasclientinvoicelinetype,
               t.defaultclientinvoicegrouptypeid
        FROM dbo.client t
        WHERE ($1 IS NULL OR t.clientid = $1)
    ) s
    WHERE (NOT coalesce($2, false) OR s.isactive) AND (NOT coalesce($3, false) OR s.isnotother)
      AND (NOT coalesce($4, false) OR s.hasclientassetimport) AND (NOT coalesce($5, false) OR s.hasservicecontract)
      AND (NOT coalesce($6, false) OR s.hasactiveconfirmedservicecontract) AND (NOT coalesce($7, false) OR s.ismanufacturer)
      AND (NOT coalesce($8, false) OR s.ismixedrepatstockcage) AND (NOT coalesce($9, false) OR s.hasclientinvoicelinetype)
    ORDER BY s.clientname
$$;

-- The choices Add Consignment Order offers (SalesOrderType and ClientInvoiceGroupType with IsUserOption): every order
-- type, incoming (1) or a transfer, and the invoice requirements an order can have (General Invoicing, Invoice Group,
-- Separate); Manual (4) is the manual statements'.
UPDATE dbo.salesordertype SET isuseroption = true, isincoming = salesordertypeid = 1, istransfer = salesordertypeid <> 1,
    isrepatriationtransfer = salesordertypeid = 4;
UPDATE dbo.clientinvoicegrouptype SET isuseroption = clientinvoicegrouptypeid IN (1, 2, 3), isinvoicegroup = clientinvoicegrouptypeid = 2;

-- Client.Details (Silos/Client): its main address and key contact (name, e-mail, office else mobile phone) from their own
-- rows (Address.Editor, Contact.Editor), HasServiceContract as the simple list computes it, its foreign and repat model group
-- counts from its model groups, IsNotOwner and IsNotOwnerOrInstaller from its client types, IsUnknown for the client named
-- 'Unknown' (as the owner list), the rest as the generated one.
CREATE TYPE dbo."usp_getclient_row" AS ("clientid" integer, "clientname" text, "contactcount" integer, "isactive" boolean, "keycontactemail" text, "keycontactname" text, "keycontactphone" text, "mainaddressid" integer, "town" text, "address1" text, "address2" text, "address3" text, "county" text, "postcode" text, "clientref" text, "clientassetmodelcount" integer, "isforeignassetcheckinphotoreq" boolean, "clienttext" text, "clientassettypecount" integer, "hasclientassetimport_torvino" boolean, "hasnoclientassetimport_torvino" boolean, "istorvino" boolean, "clientbadgelabelcount" integer, "foreignassetmodelgroupcount" integer, "clientinvoicelinetypecount" integer, "accountmanageruid" integer, "creditdays" integer, "invoicefootertext" text, "invoicefrequencyid" integer, "statementapprovalfinallimitdays" integer, "statementapprovalwarningdays" integer, "clientinvoicegroupcount" integer, "isinvoicebyinvoicetype" boolean, "hasactiveconfirmedservicecontract" boolean, "isnotowner" boolean, "repatassetmodelgroupcount" integer, "ismixedrepatstockcage" boolean, "hasservicecontract" boolean, "ismanufacturer" boolean, "isunknown" boolean, "isnotownerorinstaller" boolean, "trackingcodeprefix" text, "isporefreq" boolean, "defaultclientinvoicegrouptypeid" integer);
CREATE FUNCTION dbo."usp_getclient"("clientid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getclient_row" LANGUAGE sql STABLE AS $$
    SELECT t."clientid",
           t."clientname",
           (SELECT count(*)::int FROM dbo."contact" x WHERE x."clientid" = t."clientid"),
           t."isactive",
           (SELECT k.emailaddress FROM dbo.contact k WHERE k.clientid = t.clientid AND k.iskeycontact ORDER BY k.contactid LIMIT 1),
           (SELECT concat_ws(' ', k.firstname, k.lastname) FROM dbo.contact k WHERE k.clientid = t.clientid AND k.iskeycontact ORDER BY k.contactid LIMIT 1),
           (SELECT coalesce(k.officephone, k.mobilephone) FROM dbo.contact k WHERE k.clientid = t.clientid AND k.iskeycontact ORDER BY k.contactid LIMIT 1),
           t."mainaddressid",
           (SELECT a.town FROM dbo.address a WHERE a.addressid = t.mainaddressid),
           (SELECT a.address1 FROM dbo.address a WHERE a.addressid = t.mainaddressid),
           (SELECT a.address2 FROM dbo.address a WHERE a.addressid = t.mainaddressid),
           (SELECT a.address3 FROM dbo.address a WHERE a.addressid = t.mainaddressid),
           (SELECT a.county FROM dbo.address a WHERE a.addressid = t.mainaddressid),
           (SELECT a.postcode FROM dbo.address a WHERE a.addressid = t.mainaddressid),
           t."clientref",
           (SELECT count(*)::int FROM dbo."clientassetmodel" x WHERE x."clientid" = t."clientid"),
           t."isforeignassetcheckinphotoreq",
           t."clienttext",
           (SELECT count(*)::int FROM dbo."clientassettype" x WHERE x."clientid" = t."clientid"),
           EXISTS (SELECT 1 FROM dbo.clientassetimport_torvino i WHERE i."ClientID" = t.clientid),
           NOT EXISTS (SELECT 1 FROM dbo.clientassetimport_torvino i WHERE i."ClientID" = t.clientid),
           dbo.Client_IsTorviNo(t),
           (SELECT count(*)::int FROM dbo."clientbadgelabel" x WHERE x."clientid" = t."clientid"),
           (SELECT count(*)::int FROM dbo."modelgroup" x WHERE x."clientid" = t."clientid" AND x."isforeignassetmodelgroup"),
           (SELECT count(*)::int FROM dbo."clientinvoicelinetype" x WHERE x."clientid" = t."clientid"),
           t."accountmanageruid",
           t."creditdays",
           t."invoicefootertext",
           t."invoicefrequencyid",
           t."statementapprovalfinallimitdays",
           t."statementapprovalwarningdays",
           (SELECT count(*)::int FROM dbo."clientinvoicegroup" x WHERE x."clientid" = t."clientid"),
           t."isinvoicebyinvoicetype",
           t."hasactiveconfirmedservicecontract",
           NOT t."isowner",
           (SELECT count(*)::int FROM dbo."modelgroup" x WHERE x."clientid" = t."clientid" AND x."isrepatassetmodelgroup"),
           t."ismixedrepatstockcage",
           EXISTS (SELECT 1 FROM dbo.servicecontract c WHERE c.clientid = t.clientid AND c.isactive),
           t."ismanufacturer",
           upper(btrim(t."clientname")) = 'UNKNOWN',
           NOT (t."isowner" OR t."isinstaller"),
           t."trackingcodeprefix",
           t."isporefreq",
           t."defaultclientinvoicegrouptypeid"
    FROM dbo."client" t
    WHERE ($1 IS NULL OR t."clientid" = $1)
    ORDER BY t."clientid"
$$;

-- Silos/Contact_List (Client Details' Contacts grid): a contact saved with no name of its own is named by its first and
-- last name; its short address is its address's first line, town and postcode; its short notes the first 50 characters of its
-- notes.
CREATE TYPE dbo."usp_getcontact_list_row" AS ("addressid" integer, "clientid" integer, "contactid" integer, "department" text, "emailaddress" text, "faxno" text, "firstname" text, "isactive" boolean, "iskeycontact" boolean, "lastname" text, "mobilephone" text, "notes" text, "officephone" text, "position" text, "shortaddress" text, "titleid" integer, "contactname" text, "shortnotes" text, "isweee" boolean, "isrepatassetallownerrecipient" boolean, "isconsignmentsummaryrecipient" boolean, "isforeignassetrecipient" boolean, "isrepatassetsuggestedownerrecipient" boolean, "isinvoicerecipient" boolean, "isstatementapprovalrecipient" boolean);
CREATE FUNCTION dbo."usp_getcontact_list"("clientid" integer DEFAULT NULL, "isactive" boolean DEFAULT NULL)
RETURNS SETOF dbo."usp_getcontact_list_row" LANGUAGE sql STABLE AS $$
    SELECT t."addressid",
           t."clientid",
           t."contactid",
           t."department",
           t."emailaddress",
           t."faxno",
           t."firstname",
           t."isactive",
           t."iskeycontact",
           t."lastname",
           t."mobilephone",
           t."notes",
           t."officephone",
           t."position",
           (SELECT concat_ws(', ', nullif(btrim(a.address1), ''), nullif(btrim(a.town), ''), nullif(btrim(a.postcode), ''))
            FROM dbo.address a WHERE a.addressid = t."addressid"),
           t."titleid",
           coalesce(t."contactname", nullif(concat_ws(' ', t."firstname", t."lastname"), '')),
           left(t."notes", 50),
           t."isweee",
           t."isrepatassetallownerrecipient",
           t."isconsignmentsummaryrecipient",
           t."isforeignassetrecipient",
           t."isrepatassetsuggestedownerrecipient",
           t."isinvoicerecipient",
           t."isstatementapprovalrecipient"
    FROM dbo."contact" t
    WHERE ($1 IS NULL OR t."clientid" = $1)
      AND (NOT coalesce($2, false) OR t."isactive")
    ORDER BY t."contactid"
$$;
