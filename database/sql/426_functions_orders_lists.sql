-- Orders, order lines, loads, repat and foreign lists and the Consignment Summary report's lists,
-- written by hand: each applies the parameters its Silo sends the way its callers mean them, and works out the
-- names, counts and flags its callers read from the rows that hold them. 210_functions_silos.sql leaves these
-- procedures to this file.

-- ---- Consignment Loads ----------------------------------------------------------------------------------------
-- The Loads list's status filter preselects Open Items (-1): the loads neither complete nor cancelled.
INSERT INTO dbo.salesorderloadstatus (salesorderloadstatusid, salesorderloadstatusname) VALUES (-1, 'Open Items')
ON CONFLICT (salesorderloadstatusid) DO NOTHING;

-- Silos/SalesOrderLoad_List: FilterSalesOrderID a load with that order, FilterConsignmentClientID a load with an
-- order of that client, HaulierTypeID its haulier's type, LoadNo its number, FilterSalesOrderLoadStatusID its status
-- (by name, as the load keeps it), the delivery dates bound its scheduled delivery date.
CREATE TYPE dbo."usp_getsalesorderload_list_row" AS ("drivername" text, "filtersalesorderid" integer, "haulierbookingref" text, "haulierid" integer, "hauliername" text, "hauliertypeid" integer, "lastupdatedtext" text, "loadno" integer, "loadtypeid" integer, "loadtypename" text, "salesordercount" integer, "salesorderloadid" integer, "vehiclereg" text, "filterconsignmentclientid" integer, "salesorderloadstatusname" text, "trafficlightid" integer, "scheduledcollectiondate" date, "scheduleddeliverydate" date, "hauliertypename" text, "filtersalesorderloadstatusid" integer, "originatorclientnametext" text);
CREATE FUNCTION dbo."usp_getsalesorderload_list"("filtersalesorderid" integer DEFAULT NULL, "haulierid" integer DEFAULT NULL, "hauliertypeid" integer DEFAULT NULL, "loadno" integer DEFAULT NULL, "loadtypeid" integer DEFAULT NULL, "filterconsignmentclientid" integer DEFAULT NULL, "filtersalesorderloadstatusid" integer DEFAULT NULL, "scheduleddeliverydatefrom" date DEFAULT NULL, "scheduleddeliverydateto" date DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderload_list_row" LANGUAGE sql STABLE AS $$
    SELECT t.drivername, $1, t.haulierbookingref, t.haulierid, h.hauliername, h.hauliertypeid, t.lastupdatedtext,
           coalesce(t.loadno, t.salesorderloadid), t.loadtypeid,
           (SELECT x.loadtypename FROM dbo.loadtype x WHERE x.loadtypeid = t.loadtypeid),
           (SELECT count(*)::int FROM dbo.salesorder x WHERE x.salesorderloadid = t.salesorderloadid),
           t.salesorderloadid, t.vehiclereg, $6, t.salesorderloadstatusname, t.trafficlightid,
           t.scheduledcollectiondate, t.scheduleddeliverydate,
           (SELECT x.hauliertypename FROM dbo.hauliertype x WHERE x.hauliertypeid = h.hauliertypeid),
           (SELECT x.salesorderloadstatusid FROM dbo.salesorderloadstatus x WHERE x.salesorderloadstatusid > 0
            AND x.salesorderloadstatusname = t.salesorderloadstatusname),
           dbo.SalesOrderLoad_OriginatorNames(t.salesorderloadid)
    FROM dbo.salesorderload t
    LEFT JOIN dbo.haulier h ON h.haulierid = t.haulierid
    WHERE ($1 IS NULL OR EXISTS (SELECT 1 FROM dbo.salesorder o WHERE o.salesorderloadid = t.salesorderloadid AND o.salesorderid = $1))
      AND ($2 IS NULL OR t.haulierid = $2)
      AND ($3 IS NULL OR h.hauliertypeid = $3)
      AND ($4 IS NULL OR coalesce(t.loadno, t.salesorderloadid) = $4)
      AND ($5 IS NULL OR t.loadtypeid = $5)
      AND ($6 IS NULL OR EXISTS (SELECT 1 FROM dbo.salesorder o WHERE o.salesorderloadid = t.salesorderloadid AND o.consignmentclientid = $6))
      AND ($7 IS NULL OR CASE WHEN $7 = -1 THEN NOT t.iscancelled AND NOT t.iscomplete
                              ELSE t.salesorderloadstatusname = (SELECT x.salesorderloadstatusname FROM dbo.salesorderloadstatus x
                                                                 WHERE x.salesorderloadstatusid = $7) END)
      AND ($8 IS NULL OR t.scheduleddeliverydate >= $8)
      AND ($9 IS NULL OR t.scheduleddeliverydate <= $9)
    ORDER BY t.salesorderloadid
$$;

-- Silos/SalesOrderLoad_Search (the load selector, an order's load): DBSearchText its number ("12" or "CL000012"),
-- booking ref or vehicle reg; IsActive the loads neither complete nor cancelled.
CREATE TYPE dbo."usp_getsalesorderload_search_row" AS ("haulierbookingref" text, "hauliername" text, "isactive" boolean, "loadno" integer, "loadtypename" text, "salesorderloadid" integer, "vehiclereg" text, "salesordercount" integer, "salesorderloadstatusname" text, "trafficlightid" integer, "scheduledcollectiondate" date, "scheduleddeliverydate" date, "originatorclientnametext" text);
CREATE FUNCTION dbo."usp_getsalesorderload_search"("dbsearchtext" text DEFAULT NULL, "isactive" boolean DEFAULT NULL, "salesorderloadid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderload_search_row" LANGUAGE sql STABLE AS $$
    SELECT t.haulierbookingref, (SELECT x.hauliername FROM dbo.haulier x WHERE x.haulierid = t.haulierid),
           NOT t.iscancelled AND NOT t.iscomplete, coalesce(t.loadno, t.salesorderloadid),
           (SELECT x.loadtypename FROM dbo.loadtype x WHERE x.loadtypeid = t.loadtypeid), t.salesorderloadid, t.vehiclereg,
           (SELECT count(*)::int FROM dbo.salesorder x WHERE x.salesorderloadid = t.salesorderloadid),
           t.salesorderloadstatusname, t.trafficlightid, t.scheduledcollectiondate, t.scheduleddeliverydate,
           dbo.SalesOrderLoad_OriginatorNames(t.salesorderloadid)
    FROM dbo.salesorderload t
    WHERE ($1 IS NULL OR coalesce(t.loadno, t.salesorderloadid)::text = btrim($1) OR upper(t.loadnotext) = upper(btrim($1))
           OR t.haulierbookingref ILIKE '%' || btrim($1) || '%' OR t.vehiclereg ILIKE '%' || btrim($1) || '%')
      AND (NOT coalesce($2, false) OR NOT t.iscancelled AND NOT t.iscomplete)
      AND ($3 IS NULL OR t.salesorderloadid = $3)
    ORDER BY t.salesorderloadid
$$;

-- Silos/Haulier_BySalesOrderLoadTypeID (Load Details' haulier): the hauliers of the load type (one kept for no
-- load type serves every type), only the active ones for a new load.
CREATE TYPE dbo."usp_gethaulier_bysalesorderloadtypeid_row" AS ("haulierid" integer, "hauliername" text, "isactive" boolean, "loadtypeid" integer);
CREATE FUNCTION dbo."usp_gethaulier_bysalesorderloadtypeid"("isactive" boolean DEFAULT NULL, "loadtypeid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_gethaulier_bysalesorderloadtypeid_row" LANGUAGE sql STABLE AS $$
    SELECT t.haulierid, t.hauliername, t.isactive, coalesce(t.loadtypeid, $2)
    FROM dbo.haulier t
    WHERE (NOT coalesce($1, false) OR t.isactive) AND ($2 IS NULL OR t.loadtypeid IS NULL OR t.loadtypeid = $2)
    ORDER BY t.hauliername
$$;

-- Silos/SalesOrder_SalesOrderLoadList (Load Details' orders): an order on a load is scheduled by the load's
-- dates unless it has its own; it is not delivered while it has no actual delivery.
CREATE TYPE dbo."usp_getsalesorder_salesorderloadlist_row" AS ("salesorderloadid" integer, "salesorderid" integer, "salesorderno" integer, "salesorderstatusname" text, "locationname" text, "weighbridgeticketname" text, "unloadedweight" numeric, "scheduleddeliverydate" date, "scheduledcollectiondate" date, "actualdeliverydatetime" timestamp, "consignmentclientname" text, "expectedpalletcount" integer, "ischargeable" boolean, "originatorclientname" text, "isnotdelivered" boolean, "deliverypalletcount" integer, "trafficlightid" integer);
CREATE FUNCTION dbo."usp_getsalesorder_salesorderloadlist"("salesorderloadid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorder_salesorderloadlist_row" LANGUAGE sql STABLE AS $$
    SELECT t.salesorderloadid, t.salesorderid, coalesce(t.salesorderno, t.salesorderid),
           (SELECT x.salesorderstatusname FROM dbo.salesorderstatus x WHERE x.salesorderstatusid = t.salesorderstatusid),
           (SELECT x.locationname FROM dbo.location x WHERE x.locationid = t.locationid),
           t.weighbridgeticketname, t.unloadedweight, coalesce(t.scheduleddeliverydate, l.scheduleddeliverydate),
           coalesce(t.scheduledcollectiondate, l.scheduledcollectiondate), t.actualdeliverydatetime,
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.consignmentclientid), t.expectedpalletcount, t.ischargeable,
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.originatorclientid), t.actualdeliverydatetime IS NULL,
           t.deliverypalletcount, t.trafficlightid
    FROM dbo.salesorder t
    LEFT JOIN dbo.salesorderload l ON l.salesorderloadid = t.salesorderloadid
    WHERE ($1 IS NULL OR t.salesorderloadid = $1)
    ORDER BY t.salesorderid
$$;

-- ---- Consignment orders ---------------------------------------------------------------------------------------
-- Silos/SalesOrder_Add: what its order type and invoice requirement say of it.
CREATE TYPE dbo."usp_getsalesorder_add_row" AS ("clientinvoicegroupid" integer, "clientinvoicegrouptypeid" integer, "collectionaddressid" integer, "consignmentclientid" integer, "consignmentclientname" text, "expectedpalletcount" integer, "ischargeable" boolean, "isincoming" boolean, "isinvoicegroup" boolean, "isnonconforming" boolean, "isrepatriationtransfer" boolean, "locationid" integer, "nonconformancenotes" text, "ordernotes" text, "originatorclientid" integer, "repatriatedfromclientid" integer, "salesorderid" integer, "salesorderloadid" integer, "salesordertypeid" integer, "salesordertypename" text, "transportcost" numeric);
CREATE FUNCTION dbo."usp_getsalesorder_add"("salesorderid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorder_add_row" LANGUAGE sql STABLE AS $$
    SELECT t.clientinvoicegroupid, t.clientinvoicegrouptypeid, t.collectionaddressid, t.consignmentclientid,
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.consignmentclientid), t.expectedpalletcount, t.ischargeable,
           coalesce(y.isincoming, false), coalesce(g.isinvoicegroup, false), t.isnonconforming, coalesce(y.isrepatriationtransfer, false),
           t.locationid, t.nonconformancenotes, t.ordernotes, t.originatorclientid, t.repatriatedfromclientid, t.salesorderid,
           t.salesorderloadid, t.salesordertypeid, y.salesordertypename, t.transportcost
    FROM dbo.salesorder t
    LEFT JOIN dbo.salesordertype y ON y.salesordertypeid = t.salesordertypeid
    LEFT JOIN dbo.clientinvoicegrouptype g ON g.clientinvoicegrouptypeid = t.clientinvoicegrouptypeid
    WHERE ($1 IS NULL OR t.salesorderid = $1)
    ORDER BY t.salesorderid
$$;

-- Silos/SalesOrderType: IsUserOption keeps the types an order can be added as; SalesOrderID the order's own type.
CREATE TYPE dbo."usp_getsalesordertype_row" AS ("salesordertypeid" integer, "salesordertypename" text, "isincoming" boolean, "istransfer" boolean, "isrepatriationtransfer" boolean, "isuseroption" boolean, "assetserialno" text, "assettypename" text, "rowno" integer, "salesorderid" integer, "importtransferorderlineid" integer, "servicecontractname" text);
CREATE FUNCTION dbo."usp_getsalesordertype"("salesordertypeid" integer DEFAULT NULL, "isuseroption" boolean DEFAULT NULL, "salesorderid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesordertype_row" LANGUAGE sql STABLE AS $$
    SELECT t.salesordertypeid, t.salesordertypename, t.isincoming, t.istransfer, t.isrepatriationtransfer, t.isuseroption,
           NULL::text, NULL::text, NULL::integer, $3, NULL::integer, NULL::text
    FROM dbo.salesordertype t
    WHERE ($1 IS NULL OR t.salesordertypeid = $1) AND (NOT coalesce($2, false) OR t.isuseroption)
      AND ($3 IS NULL OR t.salesordertypeid = (SELECT o.salesordertypeid FROM dbo.salesorder o WHERE o.salesorderid = $3))
    ORDER BY t.salesordertypeid
$$;

-- Silos/Address_BySalesOrderID (the order's collection address): the originator client's addresses (its main
-- one and those kept for it) and the order's own, each by its short text (380's Address_ShortText).
CREATE TYPE dbo."usp_getaddress_bysalesorderid_row" AS ("addressid" integer, "clientid" integer, "salesorderid" integer, "shortaddresstext" text);
CREATE FUNCTION dbo."usp_getaddress_bysalesorderid"("clientid" integer DEFAULT NULL, "salesorderid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getaddress_bysalesorderid_row" LANGUAGE sql STABLE AS $$
    SELECT a.addressid, $1, $2, dbo.Address_ShortText(a)
    FROM dbo.address a
    WHERE a.clientid = $1
       OR a.addressid = (SELECT c.mainaddressid FROM dbo.client c WHERE c.clientid = $1)
       OR a.addressid = (SELECT o.collectionaddressid FROM dbo.salesorder o WHERE o.salesorderid = $2)
    ORDER BY a.addressid
$$;

-- Silos/Address (Address and Contact editors): its short text. (Its PostcodeURL has no rule and stays as kept.)
CREATE TYPE dbo."usp_getaddress_row" AS ("address1" text, "address2" text, "address3" text, "addressid" integer, "county" text, "postcode" text, "postcodeurl" text, "shortaddress" text, "town" text);
CREATE FUNCTION dbo."usp_getaddress"("addressid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getaddress_row" LANGUAGE sql STABLE AS $$
    SELECT t.address1, t.address2, t.address3, t.addressid, t.county, t.postcode, t.postcodeurl, dbo.Address_ShortText(t), t.town
    FROM dbo.address t
    WHERE ($1 IS NULL OR t.addressid = $1)
    ORDER BY t.addressid
$$;

-- Silos/Contact (Contact editor): its name (its first and last name when saved with none) and its address's short text.
CREATE TYPE dbo."usp_getcontact_row" AS ("addressid" integer, "clientid" integer, "contactid" integer, "contactname" text, "department" text, "emailaddress" text, "faxno" text, "firstname" text, "isactive" boolean, "iskeycontact" boolean, "lastname" text, "mobilephone" text, "notes" text, "officephone" text, "position" text, "shortaddress" text, "titleid" integer, "isweee" boolean, "isrepatassetallownerrecipient" boolean, "isconsignmentsummaryrecipient" boolean, "isforeignassetrecipient" boolean, "isrepatassetsuggestedownerrecipient" boolean, "isinvoicerecipient" boolean, "isstatementapprovalrecipient" boolean);
CREATE FUNCTION dbo."usp_getcontact"("contactid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getcontact_row" LANGUAGE sql STABLE AS $$
    SELECT t.addressid, t.clientid, t.contactid, coalesce(t.contactname, nullif(concat_ws(' ', t.firstname, t.lastname), '')),
           t.department, t.emailaddress, t.faxno, t.firstname, t.isactive, t.iskeycontact, t.lastname, t.mobilephone, t.notes,
           t.officephone, t.position, (SELECT dbo.Address_ShortText(a) FROM dbo.address a WHERE a.addressid = t.addressid),
           t.titleid, t.isweee, t.isrepatassetallownerrecipient, t.isconsignmentsummaryrecipient, t.isforeignassetrecipient,
           t.isrepatassetsuggestedownerrecipient, t.isinvoicerecipient, t.isstatementapprovalrecipient
    FROM dbo.contact t
    WHERE ($1 IS NULL OR t.contactid = $1)
    ORDER BY t.contactid
$$;

-- Silos/SalesOrderFile (an order's Files tab) and Silos/RepatAssetActionFile (a repat action's files): the file by
-- its uploaded file's name and sub type; each save records who saved it and when; a delete removes the link row
-- (the order's or action's link to the file), the file itself stays.
CREATE TYPE dbo."usp_getsalesorderfile_row" AS ("filerefid" integer, "lastupdatedtext" text, "salesorderfileid" integer, "salesorderid" integer, "filereffullname" text);
CREATE FUNCTION dbo."usp_getsalesorderfile"("salesorderid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderfile_row" LANGUAGE sql STABLE AS $$
    SELECT t.filerefid, t.lastupdatedtext, t.salesorderfileid, t.salesorderid, f.filename || coalesce(f.fileextension, '')
    FROM dbo.salesorderfile t LEFT JOIN dbo.fileref f ON f.filerefid = t.filerefid
    WHERE ($1 IS NULL OR t.salesorderid = $1)
    ORDER BY t.salesorderfileid
$$;

CREATE FUNCTION dbo."usp_savesalesorderfile"("filerefid" integer DEFAULT NULL, INOUT "salesorderfileid" integer DEFAULT NULL, "salesorderid" integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $2 IS NULL OR $2 = 0 THEN
        INSERT INTO dbo.salesorderfile AS t (filerefid, salesorderid) VALUES ($1, $3) RETURNING t.salesorderfileid INTO "usp_savesalesorderfile"."salesorderfileid";
    ELSE
        UPDATE dbo.salesorderfile AS t SET filerefid = $1, salesorderid = $3 WHERE t.salesorderfileid = $2;
    END IF;
    UPDATE dbo.salesorderfile AS t SET lastupdatedtext = dbo.SavedByText()
    WHERE t.salesorderfileid = "usp_savesalesorderfile"."salesorderfileid";
END $$;

CREATE FUNCTION dbo.usp_DeleteSalesOrderFile(salesorderfileid integer DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$
    DELETE FROM dbo.salesorderfile t WHERE t.salesorderfileid = $1;
$$;

CREATE TYPE dbo."usp_getrepatassetactionfile_row" AS ("filerefid" integer, "repatassetactionfileid" integer, "repatassetactionid" integer, "addedtext" text, "filesubtypename" text, "filereffullname" text);
CREATE FUNCTION dbo."usp_getrepatassetactionfile"("repatassetactionid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getrepatassetactionfile_row" LANGUAGE sql STABLE AS $$
    SELECT t.filerefid, t.repatassetactionfileid, t.repatassetactionid, t.addedtext, f.filesubtypeadminname,
           f.filename || coalesce(f.fileextension, '')
    FROM dbo.repatassetactionfile t LEFT JOIN dbo.fileref f ON f.filerefid = t.filerefid
    WHERE ($1 IS NULL OR t.repatassetactionid = $1)
    ORDER BY t.repatassetactionfileid
$$;

CREATE FUNCTION dbo."usp_saverepatassetactionfile"("filerefid" integer DEFAULT NULL, INOUT "repatassetactionfileid" integer DEFAULT NULL, "repatassetactionid" integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $2 IS NULL OR $2 = 0 THEN
        INSERT INTO dbo.repatassetactionfile AS t (filerefid, repatassetactionid, addedtext)
        VALUES ($1, $3, dbo.SavedByText())
        RETURNING t.repatassetactionfileid INTO "usp_saverepatassetactionfile"."repatassetactionfileid";
    ELSE
        UPDATE dbo.repatassetactionfile AS t SET filerefid = $1, repatassetactionid = $3 WHERE t.repatassetactionfileid = $2;
    END IF;
END $$;

CREATE FUNCTION dbo.usp_DeleteRepatAssetActionFile(repatassetactionfileid integer DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$
    DELETE FROM dbo.repatassetactionfile t WHERE t.repatassetactionfileid = $1;
$$;

-- Silos/SalesOrderAssetType_List and its Process (an order's Asset Types tab), as a client's asset types (253):
-- every asset type, ticked when the order has it; ticking adds the order's row with when, unticking removes it.
CREATE TYPE dbo."usp_getsalesorderassettype_list_row" AS ("assettypeid" integer, "assettypename" text, "lastupdatedtext" text, "salesorderassettypeid" integer, "salesorderid" integer, "isselected" boolean);
CREATE FUNCTION dbo."usp_getsalesorderassettype_list"("salesorderid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderassettype_list_row" LANGUAGE sql STABLE AS $$
    SELECT x.assettypeid, x.assettypename, t.lastupdatedtext, t.salesorderassettypeid, $1, t.salesorderassettypeid IS NOT NULL
    FROM dbo.assettype x
    LEFT JOIN dbo.salesorderassettype t ON t.assettypeid = x.assettypeid AND t.salesorderid = $1
    ORDER BY x.assettypename
$$;

CREATE FUNCTION dbo."usp_processsalesorderassettype"("assettypeid" integer DEFAULT NULL, "salesorderassettypeid" integer DEFAULT NULL, "salesorderid" integer DEFAULT NULL, "isselected" boolean DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    DELETE FROM dbo.salesorderassettype t WHERE t.salesorderid = $3 AND t.assettypeid = $1;
    IF coalesce($4, false) THEN
        INSERT INTO dbo.salesorderassettype (salesorderid, assettypeid, isselected, lastupdatedtext)
        VALUES ($3, $1, true, dbo.SavedByText());
    END IF;
END $$;

-- ---- Consignment Summary report (SalesOrder_Summary) ----------------------------------------------------------
-- Silos/SalesOrder_Report: the order's foreign assets received (match types 3, 4, 10), whether more than one
-- asset type came under each service (Disposal 1, Repatriation 2, Triage Refurbishment 3), whether the
-- consignment client is an installer; dated today.
CREATE TYPE dbo."usp_getsalesorder_report_row" AS ("actualdeliverydatetime" timestamp, "consignmentclientname" text, "isnonconforming" boolean, "originatorclientname" text, "salesorderid" integer, "salesorderno" integer, "hasforeignasset" boolean, "salesorderlineforeignassetcount" integer, "hasmissingasset" boolean, "reportdate" date, "hasmultipledisposalassettype" boolean, "hasmultiplerepatriationassettype" boolean, "hasmultipletriagerefurbishmentassettype" boolean, "hasprocessedasset" boolean, "isconsignmentclientinstaller" boolean);
CREATE FUNCTION dbo."usp_getsalesorder_report"("salesorderid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorder_report_row" LANGUAGE sql STABLE AS $$
    SELECT t.actualdeliverydatetime, (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.consignmentclientid),
           t.isnonconforming, (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.originatorclientid),
           t.salesorderid, coalesce(t.salesorderno, t.salesorderid), s.foreigncount > 0, s.foreigncount, t.hasmissingasset,
           current_date, s.disposaltypes > 1, s.repatriationtypes > 1, s.triagetypes > 1, t.hasprocessedasset,
           coalesce((SELECT x.isinstaller FROM dbo.client x WHERE x.clientid = t.consignmentclientid), false)
    FROM dbo.salesorder t
    CROSS JOIN LATERAL (SELECT count(*) FILTER (WHERE l.assetmatchtypeid IN (3, 4, 10))::int AS foreigncount,
                               count(DISTINCT l.assettypeid) FILTER (WHERE c.servicetypeid = 1) AS disposaltypes,
                               count(DISTINCT l.assettypeid) FILTER (WHERE c.servicetypeid = 2) AS repatriationtypes,
                               count(DISTINCT l.assettypeid) FILTER (WHERE c.servicetypeid = 3) AS triagetypes
                        FROM dbo.salesorderline l LEFT JOIN dbo.servicecontract c ON c.servicecontractid = l.servicecontractid
                        WHERE l.salesorderid = t.salesorderid) s
    WHERE ($1 IS NULL OR t.salesorderid = $1)
    ORDER BY t.salesorderid
$$;

-- The order's checked-in lines of one of the report's kinds, counted per asset type (report_lines, 390): Expected
-- (match type 1), Additional (2, 7, 8, 9, 11), Destruction Approved (approved or destroyed), Dispatch Approved
-- (approved or dispatched), Dispatched, Destroyed (or approved for destruction), Failed In/Non/Out of/Unknown
-- Warranty (their critical fail statuses 11, 25, 10, 12), Processing Complete (not critically failed), Stored,
-- Triage (every line received), Received. ServiceTypeID keeps the lines of that service only; the Disposal and
-- Triage Refurbishment flags keep those of the services they name.
CREATE FUNCTION dbo.SalesOrderSummary_Count(SalesOrderID integer, Kind text, ServiceTypeID integer DEFAULT NULL,
        IsDisposal boolean DEFAULT NULL, IsTriageRefurbishment boolean DEFAULT NULL)
RETURNS TABLE (assettypename text, totalassetcount integer, totalrepatriationassetcount integer)
LANGUAGE sql STABLE AS $$
    SELECT x.assettypename, count(*)::int, count(*) FILTER (WHERE x.servicetypeid = 2)::int
    FROM dbo.report_lines() x JOIN dbo.salesorderline l ON l.salesorderlineid = x.salesorderlineid
    WHERE x.salesorderid = $1 AND x.checkedindate IS NOT NULL AND ($3 IS NULL OR x.servicetypeid = $3)
      AND (NOT coalesce($4, false) AND NOT coalesce($5, false) OR $4 AND x.servicetypeid = 1 OR $5 AND x.servicetypeid = 3)
      AND CASE $2 WHEN 'Expected' THEN x.assetmatchtypeid = 1
                  WHEN 'Additional' THEN x.assetmatchtypeid IN (2, 7, 8, 9, 11)
                  WHEN 'DestructionApproved' THEN l.isdestructionapproved OR x.assetstatusid IN (6, 18)
                  WHEN 'DispatchApproved' THEN l.isdispatchapproved OR x.assetstatusid IN (7, 8) OR x.dispatcheddate IS NOT NULL
                  WHEN 'Dispatched' THEN x.assetstatusid = 7 OR x.dispatcheddate IS NOT NULL
                  WHEN 'FailedInWarranty' THEN x.assetstatusid = 11
                  WHEN 'FailedNonWarranty' THEN x.assetstatusid = 25
                  WHEN 'FailedOutWarranty' THEN x.assetstatusid = 10
                  WHEN 'FailedUnknownWarranty' THEN x.assetstatusid = 12
                  WHEN 'ProcessingComplete' THEN x.hasprocessingcomplete AND x.assetstatusid NOT IN (10, 11, 12, 25)
                  WHEN 'Stored' THEN x.isinstorage
                  ELSE true END
    GROUP BY x.assettypename
    ORDER BY x.assettypename
$$;

CREATE TYPE dbo."usp_getsalesorderline_expectedasset_reportlist_row" AS ("assettypename" text, "isdisposal" boolean, "istriagerefurbishment" boolean, "salesorderid" integer, "totalassetcount" integer);
CREATE FUNCTION dbo."usp_getsalesorderline_expectedasset_reportlist"("isdisposal" boolean DEFAULT NULL, "istriagerefurbishment" boolean DEFAULT NULL, "salesorderid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_expectedasset_reportlist_row" LANGUAGE sql STABLE AS $$
    SELECT c.assettypename, $1, $2, $3, c.totalassetcount FROM dbo.SalesOrderSummary_Count($3, 'Expected', NULL, $1, $2) c
$$;

CREATE TYPE dbo."usp_getsalesorderline_additionalasset_reportlist_row" AS ("assettypename" text, "isdisposal" boolean, "istriagerefurbishment" boolean, "salesorderid" integer, "totalassetcount" integer);
CREATE FUNCTION dbo."usp_getsalesorderline_additionalasset_reportlist"("isdisposal" boolean DEFAULT NULL, "istriagerefurbishment" boolean DEFAULT NULL, "salesorderid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_additionalasset_reportlist_row" LANGUAGE sql STABLE AS $$
    SELECT c.assettypename, $1, $2, $3, c.totalassetcount FROM dbo.SalesOrderSummary_Count($3, 'Additional', NULL, $1, $2) c
$$;

CREATE TYPE dbo."usp_getsalesorderline_destructionapproved_reportlist_row" AS ("assettypename" text, "isdisposal" boolean, "istriagerefurbishment" boolean, "salesorderid" integer, "totalassetcount" integer);
CREATE FUNCTION dbo."usp_getsalesorderline_destructionapproved_reportlist"("isdisposal" boolean DEFAULT NULL, "istriagerefurbishment" boolean DEFAULT NULL, "salesorderid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_destructionapproved_reportlist_row" LANGUAGE sql STABLE AS $$
    SELECT c.assettypename, $1, $2, $3, c.totalassetcount FROM dbo.SalesOrderSummary_Count($3, 'DestructionApproved', NULL, $1, $2) c
$$;

-- the Disposal section's dispatched assets
CREATE TYPE dbo."usp_getsalesorderline_dispatchapproved_reportlist_row" AS ("assettypename" text, "salesorderid" integer, "totalassetcount" integer);
CREATE FUNCTION dbo."usp_getsalesorderline_dispatchapproved_reportlist"("salesorderid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_dispatchapproved_reportlist_row" LANGUAGE sql STABLE AS $$
    SELECT c.assettypename, $1, c.totalassetcount FROM dbo.SalesOrderSummary_Count($1, 'DispatchApproved', 1) c
$$;

-- the Triage Refurbishment sections' lists
CREATE TYPE dbo."usp_getsalesorderline_triageasset_reportlist_row" AS ("assettypename" text, "salesorderid" integer, "totalassetcount" integer);
CREATE FUNCTION dbo."usp_getsalesorderline_triageasset_reportlist"("salesorderid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_triageasset_reportlist_row" LANGUAGE sql STABLE AS $$
    SELECT c.assettypename, $1, c.totalassetcount FROM dbo.SalesOrderSummary_Count($1, 'Triage', 3) c
$$;

CREATE TYPE dbo."usp_getsalesorderline_processingcomplete_reportlist_row" AS ("assettypename" text, "salesorderid" integer, "totalassetcount" integer);
CREATE FUNCTION dbo."usp_getsalesorderline_processingcomplete_reportlist"("salesorderid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_processingcomplete_reportlist_row" LANGUAGE sql STABLE AS $$
    SELECT c.assettypename, $1, c.totalassetcount FROM dbo.SalesOrderSummary_Count($1, 'ProcessingComplete', 3) c
$$;

CREATE TYPE dbo."usp_getsalesorderline_failedinwarranty_reportlist_row" AS ("assettypename" text, "salesorderid" integer, "totalassetcount" integer);
CREATE FUNCTION dbo."usp_getsalesorderline_failedinwarranty_reportlist"("salesorderid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_failedinwarranty_reportlist_row" LANGUAGE sql STABLE AS $$
    SELECT c.assettypename, $1, c.totalassetcount FROM dbo.SalesOrderSummary_Count($1, 'FailedInWarranty', 3) c
$$;

CREATE TYPE dbo."usp_getsalesorderline_failednonwarranty_reportlist_row" AS ("assettypename" text, "salesorderid" integer, "totalassetcount" integer);
CREATE FUNCTION dbo."usp_getsalesorderline_failednonwarranty_reportlist"("salesorderid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_failednonwarranty_reportlist_row" LANGUAGE sql STABLE AS $$
    SELECT c.assettypename, $1, c.totalassetcount FROM dbo.SalesOrderSummary_Count($1, 'FailedNonWarranty', 3) c
$$;

CREATE TYPE dbo."usp_getsalesorderline_failedoutwarranty_reportlist_row" AS ("assettypename" text, "salesorderid" integer, "totalassetcount" integer);
CREATE FUNCTION dbo."usp_getsalesorderline_failedoutwarranty_reportlist"("salesorderid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_failedoutwarranty_reportlist_row" LANGUAGE sql STABLE AS $$
    SELECT c.assettypename, $1, c.totalassetcount FROM dbo.SalesOrderSummary_Count($1, 'FailedOutWarranty', 3) c
$$;

CREATE TYPE dbo."usp_getsalesorderline_failedunknownwarranty_reportlist_row" AS ("assettypename" text, "salesorderid" integer, "totalassetcount" integer);
CREATE FUNCTION dbo."usp_getsalesorderline_failedunknownwarranty_reportlist"("salesorderid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_failedunknownwarranty_reportlist_row" LANGUAGE sql STABLE AS $$
    SELECT c.assettypename, $1, c.totalassetcount FROM dbo.SalesOrderSummary_Count($1, 'FailedUnknownWarranty', 3) c
$$;

CREATE TYPE dbo."usp_getsalesorderline_dispatched_reportlist_row" AS ("assettypename" text, "salesorderid" integer, "totalassetcount" integer);
CREATE FUNCTION dbo."usp_getsalesorderline_dispatched_reportlist"("salesorderid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_dispatched_reportlist_row" LANGUAGE sql STABLE AS $$
    SELECT c.assettypename, $1, c.totalassetcount FROM dbo.SalesOrderSummary_Count($1, 'Dispatched', 3) c
$$;

CREATE TYPE dbo."usp_getsalesorderline_stored_reportlist_row" AS ("assettypename" text, "salesorderid" integer, "totalassetcount" integer);
CREATE FUNCTION dbo."usp_getsalesorderline_stored_reportlist"("salesorderid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_stored_reportlist_row" LANGUAGE sql STABLE AS $$
    SELECT c.assettypename, $1, c.totalassetcount FROM dbo.SalesOrderSummary_Count($1, 'Stored', 3) c
$$;

-- the Repatriation section's lists: every line received (and those of the repatriation service), the repatriation
-- service's dispatched (Assets Repatriated), the destroyed
CREATE TYPE dbo."usp_getsalesorderline_receivedasset_reportlist_row" AS ("assettypename" text, "salesorderid" integer, "totalassetcount" integer, "totalrepatriationassetcount" integer);
CREATE FUNCTION dbo."usp_getsalesorderline_receivedasset_reportlist"("salesorderid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_receivedasset_reportlist_row" LANGUAGE sql STABLE AS $$
    SELECT c.assettypename, $1, c.totalassetcount, c.totalrepatriationassetcount FROM dbo.SalesOrderSummary_Count($1, 'Received') c
$$;

CREATE TYPE dbo."usp_getsalesorderline_repatriated_reportlist_row" AS ("assettypename" text, "salesorderid" integer, "totalassetcount" integer);
CREATE FUNCTION dbo."usp_getsalesorderline_repatriated_reportlist"("salesorderid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_repatriated_reportlist_row" LANGUAGE sql STABLE AS $$
    SELECT c.assettypename, $1, c.totalassetcount FROM dbo.SalesOrderSummary_Count($1, 'Dispatched', 2) c
$$;

CREATE TYPE dbo."usp_getsalesorderline_destroyed_reportlist_row" AS ("assettypename" text, "salesorderid" integer, "totalassetcount" integer);
CREATE FUNCTION dbo."usp_getsalesorderline_destroyed_reportlist"("salesorderid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_destroyed_reportlist_row" LANGUAGE sql STABLE AS $$
    SELECT c.assettypename, $1, c.totalassetcount FROM dbo.SalesOrderSummary_Count($1, 'DestructionApproved', 2) c
$$;

-- ---- Foreign and repat assets ---------------------------------------------------------------------------------
-- Silos/ForeignAssetStatus (the Pending and Confirmed breakdowns' status filters): IsAllConsignment keeps the
-- consignment client's stages (1-4), IsAllOriginator the originator's (5 on); each by its own name.
CREATE TYPE dbo."usp_getforeignassetstatus_row" AS ("foreignassetstatusid" integer, "foreignassetstatusname" text, "isallconsignment" boolean, "isalloriginator" boolean);
CREATE FUNCTION dbo."usp_getforeignassetstatus"("isallconsignment" boolean DEFAULT NULL, "isalloriginator" boolean DEFAULT NULL)
RETURNS SETOF dbo."usp_getforeignassetstatus_row" LANGUAGE sql STABLE AS $$
    SELECT t.foreignassetstatusid, t.foreignassetstatusname, t.foreignassetstatusid <= 4, t.foreignassetstatusid >= 5
    FROM dbo.foreignassetstatus t
    WHERE (NOT coalesce($1, false) OR t.foreignassetstatusid <= 4) AND (NOT coalesce($2, false) OR t.foreignassetstatusid >= 5)
    ORDER BY t.foreignassetstatusid
$$;

-- Silos/RepatAssetDecision: the decisions open to the client (one kept for no client is open to all).
CREATE TYPE dbo."usp_getrepatassetdecision_row" AS ("clientid" integer, "istransfer" boolean, "repatassetdecisionid" integer, "repatassetdecisionname" text);
CREATE FUNCTION dbo."usp_getrepatassetdecision"("clientid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getrepatassetdecision_row" LANGUAGE sql STABLE AS $$
    SELECT coalesce(t.clientid, $1), t.istransfer, t.repatassetdecisionid, t.repatassetdecisionname
    FROM dbo.repatassetdecision t
    WHERE $1 IS NULL OR t.clientid IS NULL OR t.clientid = $1
    ORDER BY t.repatassetdecisionid
$$;

-- Silos/SalesOrderLine_RepatAssetActionList (Repat Asset Action Details): the lines of that action.
CREATE TYPE dbo."usp_getsalesorderline_repatassetactionlist_row" AS ("assetmodelname" text, "assetserialno" text, "assetstatusname" text, "assettypename" text, "consignmentclientname" text, "ownerclientname" text, "repatassetactionid" integer, "salesorderlineid" integer, "salesorderno" integer, "trafficlightid" integer, "repatassetdecisionname" text);
CREATE FUNCTION dbo."usp_getsalesorderline_repatassetactionlist"("repatassetactionid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_repatassetactionlist_row" LANGUAGE sql STABLE AS $$
    SELECT (SELECT x.assetmodelname FROM dbo.assetmodel x WHERE x.assetmodelid = t.assetmodelid), t.assetserialno,
           (SELECT x.assetstatusname FROM dbo.assetstatus x WHERE x.assetstatusid = t.assetstatusid),
           (SELECT x.assettypename FROM dbo.assettype x WHERE x.assettypeid = t.assettypeid),
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.consignmentclientid),
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.ownerclientid),
           t.repatassetactionid, t.salesorderlineid,
           coalesce(t.salesorderno, (SELECT o.salesorderno FROM dbo.salesorder o WHERE o.salesorderid = t.salesorderid)),
           t.trafficlightid,
           (SELECT x.repatassetdecisionname FROM dbo.repatassetdecision x WHERE x.repatassetdecisionid = t.repatassetdecisionid)
    FROM dbo.salesorderline t
    WHERE t.repatassetactionid = $1
    ORDER BY t.salesorderlineid
$$;

-- Silos/SalesOrderLine_RepatAssetDecisionReviewList (Repat Decision Review, its export, a decision's transfers): the
-- lines a repat decision was taken on, by the screen's filters (Last Repat Decision: the user's last batch); a
-- transfer goes from the line's order to its pending transfer order.
CREATE TYPE dbo."usp_getsalesorderline_repatassetdecisionreviewlist_row" AS ("assetid" integer, "assetmatchtypename" text, "assetmodelid" integer, "assetmodelname" text, "assetserialno" text, "assetstatusid" integer, "assetstatusname" text, "assettypeid" integer, "assettypename" text, "compositerepatassetdecisionbyuid" integer, "compositerepatassetdecisiondate" date, "compositerepatassetdecisionid" integer, "compositerepatassetdecisionname" text, "compositerepatassetdecisiontext" text, "consignmentclientname" text, "hassalesorderid" boolean, "iscompositelastrepatassetdecision" boolean, "locationid" integer, "ownerclientid" integer, "ownerclientname" text, "pendingtransfersalesorderid" integer, "salesorderid" integer, "salesorderlineid" integer, "salesorderno" integer, "servicecontractname" text, "trafficlightid" integer, "transferfromsalesorderno" text, "transfertosalesorderno" text, "shortrepatassetactiontext" text, "locationname" text, "badgeclientname" text, "labelclientname" text, "manufacturername" text);
CREATE FUNCTION dbo."usp_getsalesorderline_repatassetdecisionreviewlist"("assetmodelid" integer DEFAULT NULL, "assetserialno" text DEFAULT NULL, "assetstatusid" integer DEFAULT NULL, "assettypeid" integer DEFAULT NULL, "compositerepatassetdecisionbyuid" integer DEFAULT NULL, "compositerepatassetdecisiondate" date DEFAULT NULL, "compositerepatassetdecisionid" integer DEFAULT NULL, "iscompositelastrepatassetdecision" boolean DEFAULT NULL, "locationid" integer DEFAULT NULL, "ownerclientid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_repatassetdecisionreviewlist_row" LANGUAGE sql STABLE AS $$
    SELECT t.assetid, (SELECT x.assetmatchtypename FROM dbo.assetmatchtype x WHERE x.assetmatchtypeid = t.assetmatchtypeid),
           t.assetmodelid, (SELECT x.assetmodelname FROM dbo.assetmodel x WHERE x.assetmodelid = t.assetmodelid), t.assetserialno,
           t.assetstatusid, (SELECT x.assetstatusname FROM dbo.assetstatus x WHERE x.assetstatusid = t.assetstatusid),
           t.assettypeid, (SELECT x.assettypename FROM dbo.assettype x WHERE x.assettypeid = t.assettypeid),
           t.compositerepatassetdecisionbyuid, t.compositerepatassetdecisiondate, t.compositerepatassetdecisionid,
           d.repatassetdecisionname, t.compositerepatassetdecisiontext,
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.consignmentclientid), t.salesorderid IS NOT NULL,
           t.iscompositelastrepatassetdecision, t.locationid, t.ownerclientid,
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.ownerclientid), t.pendingtransfersalesorderid,
           t.salesorderid, t.salesorderlineid, o.salesorderno,
           (SELECT x.servicecontractname FROM dbo.servicecontract x WHERE x.servicecontractid = t.servicecontractid), t.trafficlightid,
           CASE WHEN p.salesorderid IS NOT NULL THEN o.salesorderno::text END, p.salesorderno::text, t.shortrepatassetactiontext,
           (SELECT x.locationname FROM dbo.location x WHERE x.locationid = t.locationid),
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.badgeclientid),
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.labelclientid),
           (SELECT x.manufacturername FROM dbo.manufacturer x WHERE x.manufacturerid = t.manufacturerid)
    FROM dbo.salesorderline t
    JOIN dbo.repatassetdecision d ON d.repatassetdecisionid = t.compositerepatassetdecisionid
    LEFT JOIN dbo.salesorder o ON o.salesorderid = t.salesorderid
    LEFT JOIN dbo.salesorder p ON p.salesorderid = t.pendingtransfersalesorderid
    WHERE ($1 IS NULL OR t.assetmodelid = $1) AND ($2 IS NULL OR upper(t.assetserialno) = upper(btrim($2)))
      AND ($3 IS NULL OR t.assetstatusid = $3) AND ($4 IS NULL OR t.assettypeid = $4)
      AND ($5 IS NULL OR t.compositerepatassetdecisionbyuid = $5) AND ($6 IS NULL OR t.compositerepatassetdecisiondate = $6)
      AND ($7 IS NULL OR t.compositerepatassetdecisionid = $7) AND (NOT coalesce($8, false) OR t.iscompositelastrepatassetdecision)
      AND ($9 IS NULL OR t.locationid = $9) AND ($10 IS NULL OR t.ownerclientid = $10)
    ORDER BY t.salesorderlineid
$$;

-- Silos/SalesOrderLine_RepatAssetDispatchDestructionList (Repat Assets (Dispatch and Destruction)): the repat lines
-- whose industry list notification expired (repat status 6), approved for destruction (9) or dispatch (10) or whose
-- owner wants them dispatched (11), counted per owner, consignment client and asset type; the expired ones can be
-- approved for destruction, those to dispatch have a dispatch order to view.
CREATE TYPE dbo."usp_getsalesorderline_repatassetdispatchdestructionlist_row" AS ("approvedfordispatchcount" integer, "assettypeid" integer, "assettypename" text, "consignmentclientid" integer, "consignmentclientname" text, "allownersnotificationexpiredcount" integer, "compositeownerclientid" integer, "compositeownerclientname" text, "isapprovable" boolean, "isdispatchable" boolean, "dispatchrequiredcount" integer, "approvedfordestructioncount" integer);
CREATE FUNCTION dbo."usp_getsalesorderline_repatassetdispatchdestructionlist"("compositeownerclientid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_repatassetdispatchdestructionlist_row" LANGUAGE sql STABLE AS $$
    SELECT g.dispatch, g.assettypeid, (SELECT x.assettypename FROM dbo.assettype x WHERE x.assettypeid = g.assettypeid),
           g.consignmentclientid, (SELECT x.clientname FROM dbo.client x WHERE x.clientid = g.consignmentclientid), g.expired,
           g.compositeownerclientid, (SELECT x.clientname FROM dbo.client x WHERE x.clientid = g.compositeownerclientid),
           g.expired > 0, g.required + g.dispatch > 0, g.required, g.destruction
    FROM (SELECT l.compositeownerclientid, l.consignmentclientid, l.assettypeid,
                 count(*) FILTER (WHERE l.repatassetstatusid = 6)::int AS expired,
                 count(*) FILTER (WHERE l.repatassetstatusid = 9)::int AS destruction,
                 count(*) FILTER (WHERE l.repatassetstatusid = 10)::int AS dispatch,
                 count(*) FILTER (WHERE l.repatassetstatusid = 11)::int AS required
          FROM dbo.salesorderline l
          WHERE l.repatassetstatusid IN (6, 9, 10, 11) AND ($1 IS NULL OR l.compositeownerclientid = $1)
          GROUP BY 1, 2, 3) g
    ORDER BY 8, 5, 3
$$;

-- Silos/SalesOrderLine_ServiceContractTransferList (a Service Contract Transfer order's lines to add): the client's
-- lines in stock by the screen's filters, as Add All takes them (256's SalesOrderLine_InStockByFilters: the current
-- order and contract are the line's own), IsNotPendingTransfer leaving out those already pending a transfer; each with
-- its current contract, its pending transfer order and where it stands; SalesOrderID the transfer order they are for.
CREATE TYPE dbo."usp_getsalesorderline_servicecontracttransferlist_row" AS ("assetid" integer, "assetmatchtypename" text, "assetmodelid" integer, "assetmodelname" text, "assetserialno" text, "assetstatusname" text, "assettypeid" integer, "assettypename" text, "badgeclientname" text, "consignmentclientid" integer, "consignmentclientname" text, "currentsalesorderid" integer, "currentservicecontractid" integer, "currentservicecontractname" text, "filterassetstatusid" integer, "isnotpendingtransfer" boolean, "ispendingtransfer" boolean, "isselected" boolean, "labelclientname" text, "locationid" integer, "manufacturerid" integer, "manufacturername" text, "ownerclientname" text, "pendingtransfersalesorderid" integer, "pendingtransfersalesorderno" text, "salesorderid" integer, "salesorderlineid" integer, "salesorderno" integer, "stockcagestocklocationname" text, "trafficlightid" integer, "criticalfailurecategoryid" integer, "criticalfailurecategoryname" text, "stocklayerstocklocationfullname" text);
CREATE FUNCTION dbo."usp_getsalesorderline_servicecontracttransferlist"("assetmodelid" integer DEFAULT NULL, "assetserialno" text DEFAULT NULL, "assettypeid" integer DEFAULT NULL, "consignmentclientid" integer DEFAULT NULL, "currentsalesorderid" integer DEFAULT NULL, "currentservicecontractid" integer DEFAULT NULL, "filterassetstatusid" integer DEFAULT NULL, "isnotpendingtransfer" boolean DEFAULT NULL, "locationid" integer DEFAULT NULL, "manufacturerid" integer DEFAULT NULL, "salesorderid" integer DEFAULT NULL, "stockcagestocklocationname" text DEFAULT NULL, "criticalfailurecategoryid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_servicecontracttransferlist_row" LANGUAGE sql STABLE AS $$
    SELECT t.assetid, (SELECT x.assetmatchtypename FROM dbo.assetmatchtype x WHERE x.assetmatchtypeid = t.assetmatchtypeid),
           t.assetmodelid, (SELECT x.assetmodelname FROM dbo.assetmodel x WHERE x.assetmodelid = t.assetmodelid), t.assetserialno,
           (SELECT x.assetstatusname FROM dbo.assetstatus x WHERE x.assetstatusid = t.assetstatusid),
           t.assettypeid, (SELECT x.assettypename FROM dbo.assettype x WHERE x.assettypeid = t.assettypeid),
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.badgeclientid), t.consignmentclientid,
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.consignmentclientid), t.salesorderid, t.servicecontractid,
           (SELECT x.servicecontractname FROM dbo.servicecontract x WHERE x.servicecontractid = t.servicecontractid), $7,
           t.pendingtransfersalesorderid IS NULL, t.pendingtransfersalesorderid IS NOT NULL, false,
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.labelclientid), t.locationid, t.manufacturerid,
           (SELECT x.manufacturername FROM dbo.manufacturer x WHERE x.manufacturerid = t.manufacturerid),
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.ownerclientid), t.pendingtransfersalesorderid,
           (SELECT o.salesorderno::text FROM dbo.salesorder o WHERE o.salesorderid = t.pendingtransfersalesorderid),
           coalesce($11, t.salesorderid), t.salesorderlineid, (SELECT o.salesorderno FROM dbo.salesorder o WHERE o.salesorderid = t.salesorderid),
           dbo.stocklocation_fullname(t.stockcagestocklocationid), t.trafficlightid, t.criticalfailurecategoryid,
           (SELECT x.failurecategoryname FROM dbo.failurecategory x WHERE x.failurecategoryid = t.criticalfailurecategoryid),
           dbo.stocklocation_fullname(t.stocklayerstocklocationid)
    FROM dbo.salesorderline t
    WHERE t.salesorderlineid = ANY (dbo.SalesOrderLine_InStockByFilters($1, $2, $3, $5, $6, $7, $9, $10, $12, NULL, $4, $13))
      AND (NOT coalesce($8, false) OR t.pendingtransfersalesorderid IS NULL)
    ORDER BY t.salesorderlineid
$$;

-- Silos/SalesOrderLine_RepatriationTransferList (a Repatriation Transfer order's lines to add): the Repatriated From
-- client's lines in stock that the new consignment client owns (SalesOrderLine_OwnerClientID, 251: its own owner, else its
-- composite owner), as Add All Repatriation takes them: the Service Contract Transfer list's lines by the same filters,
-- of that owner, in that handling unit; each with its owner and handling unit.
CREATE TYPE dbo."usp_getsalesorderline_repatriationtransferlist_row" AS ("assetid" integer, "assetmatchtypename" text, "assetmodelid" integer, "assetmodelname" text, "assetserialno" text, "assetstatusname" text, "assettypeid" integer, "assettypename" text, "badgeclientname" text, "consignmentclientname" text, "currentsalesorderid" integer, "currentservicecontractid" integer, "currentservicecontractname" text, "filterassetstatusid" integer, "isnotpendingtransfer" boolean, "ispendingtransfer" boolean, "isselected" boolean, "labelclientname" text, "locationid" integer, "manufacturerid" integer, "manufacturername" text, "ownerclientid" integer, "ownerclientname" text, "pendingtransfersalesorderid" integer, "pendingtransfersalesorderno" text, "salesorderid" integer, "salesorderlineid" integer, "salesorderno" integer, "stockcagestocklocationname" text, "trafficlightid" integer, "consignmentclientid" integer, "handlingunitstocklocationname" text, "criticalfailurecategoryid" integer, "criticalfailurecategoryname" text, "stocklayerstocklocationfullname" text);
CREATE FUNCTION dbo."usp_getsalesorderline_repatriationtransferlist"("assetmodelid" integer DEFAULT NULL, "assetserialno" text DEFAULT NULL, "assettypeid" integer DEFAULT NULL, "currentsalesorderid" integer DEFAULT NULL, "currentservicecontractid" integer DEFAULT NULL, "filterassetstatusid" integer DEFAULT NULL, "isnotpendingtransfer" boolean DEFAULT NULL, "locationid" integer DEFAULT NULL, "manufacturerid" integer DEFAULT NULL, "ownerclientid" integer DEFAULT NULL, "salesorderid" integer DEFAULT NULL, "stockcagestocklocationname" text DEFAULT NULL, "consignmentclientid" integer DEFAULT NULL, "handlingunitstocklocationname" text DEFAULT NULL, "criticalfailurecategoryid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_repatriationtransferlist_row" LANGUAGE sql STABLE AS $$
    SELECT s.assetid, s.assetmatchtypename, s.assetmodelid, s.assetmodelname, s.assetserialno, s.assetstatusname, s.assettypeid,
           s.assettypename, s.badgeclientname, s.consignmentclientname, s.currentsalesorderid, s.currentservicecontractid,
           s.currentservicecontractname, s.filterassetstatusid, s.isnotpendingtransfer, s.ispendingtransfer, s.isselected,
           s.labelclientname, s.locationid, s.manufacturerid, s.manufacturername, dbo.SalesOrderLine_OwnerClientID(t),
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = dbo.SalesOrderLine_OwnerClientID(t)),
           s.pendingtransfersalesorderid, s.pendingtransfersalesorderno, s.salesorderid, s.salesorderlineid, s.salesorderno,
           s.stockcagestocklocationname, s.trafficlightid, s.consignmentclientid, dbo.SalesOrderLine_HandlingUnitName(t),
           s.criticalfailurecategoryid, s.criticalfailurecategoryname, s.stocklayerstocklocationfullname
    FROM dbo."usp_getsalesorderline_servicecontracttransferlist"($1, $2, $3, $13, $4, $5, $6, $7, $8, $9, $11, $12, $15) s
    JOIN dbo.salesorderline t ON t.salesorderlineid = s.salesorderlineid
    WHERE ($10 IS NULL OR dbo.SalesOrderLine_OwnerClientID(t) = $10)
      AND ($14 IS NULL OR upper(dbo.SalesOrderLine_HandlingUnitName(t)) = upper(btrim($14)))
    ORDER BY s.salesorderlineid
$$;
