-- Consignment orders and clients: the actions of SalesOrder.Details, SalesOrder_Delivery.Editor, Consignment
-- Loads, Service Contracts, Update Service Contracts and the selections on Client.Details, written by hand. An
-- order goes Open (1) → Confirmed (2) → Delivered (3), or Cancelled (7) while nothing of it is checked in.
-- 210_functions_silos.sql leaves these procedures to this file.

-- A new order is Open and takes the next order number.
CREATE SEQUENCE IF NOT EXISTS dbo.salesorderno_seq;
SELECT setval('dbo.salesorderno_seq', coalesce((SELECT max(o.salesorderno) FROM dbo.salesorder o), 0) + 1, false);
ALTER TABLE dbo.salesorder ALTER COLUMN salesorderstatusid SET DEFAULT 1,
    ALTER COLUMN salesorderno SET DEFAULT nextval('dbo.salesorderno_seq'),
    ALTER COLUMN isnotconfirmed SET DEFAULT true, ALTER COLUMN isnotcheckedin SET DEFAULT true, ALTER COLUMN trafficlightid SET DEFAULT 2;
-- A new service contract is Pending until it is confirmed (ServiceContract.Details' Confirm).
ALTER TABLE dbo.servicecontract ALTER COLUMN ispending SET DEFAULT true, ALTER COLUMN servicecontractstatusname SET DEFAULT 'Pending',
    ALTER COLUMN trafficlightid SET DEFAULT 2;

-- The order's cancelled text is a text (when it was cancelled), as SalesOrder.Details reads it; usp_GetSalesOrder
-- is the generated one with that column so typed, and what the order's own rows say of it: its type's flags (Incoming,
-- Transfer, Repatriation Transfer; types 3, 5, 6, 7 by name; an open transfer until complete or cancelled), its load's
-- scheduled dates where it has none, its foreign asset lines (match types 3, 4, 10, as the summary report counts them),
-- whether its lines come under Disposal, Repatriation or Triage Refurbishment, an Owner consignment client, an invoice
-- group requirement and the system's THN (by box) setting.
DO $$ BEGIN
    IF (SELECT data_type FROM information_schema.columns WHERE table_schema = 'dbo' AND table_name = 'salesorder'
        AND column_name = 'cancelledtext') = 'boolean' THEN
        ALTER TABLE dbo.salesorder ALTER COLUMN cancelledtext DROP DEFAULT, ALTER COLUMN cancelledtext DROP NOT NULL,
            ALTER COLUMN cancelledtext TYPE text USING NULL;
    END IF;
END $$;

CREATE TYPE dbo."usp_getsalesorder_row" AS ("consignmentclientid" integer, "isnonconforming" boolean, "originatorclientid" integer, "salesorderid" integer, "salesorderlinecount" integer, "salesorderno" integer, "scheduledcollectiondate" date, "scheduleddeliverydate" date, "unloadedweight" numeric, "weighbridgeticketno" integer, "salesorderfullname" text, "orderdatetime" timestamp, "consignmentclientname" text, "originatorclientname" text, "actualdeliverydatetime" timestamp, "trafficlightid" integer, "ischeckedin" boolean, "isnotcheckedin" boolean, "salesorderlinenotcheckedincount" integer, "salesorderstatusid" integer, "actualdeliverytext" text, "addedtext" text, "cancelledtext" text, "checkedintext" text, "confirmedtext" text, "lastupdatedtext" text, "weighbridgeticketname" text, "salesorderlineforeignassetcount" integer, "locationid" integer, "locationname" text, "istransfer" boolean, "salesorderlineimport_invalidcount" integer, "salesorderlineimport_validcount" integer, "hasinvalidimport" boolean, "hasvalidimport" boolean, "collectionaddressid" integer, "hassalesorderline" boolean, "hasnosalesorderlineimport" boolean, "hassalesorderlineimport" boolean, "hasnodisposal" boolean, "hasnorepatriation" boolean, "hasnotriagerefurbishment" boolean, "disposalreportsenttext" text, "repatriationreportsenttext" text, "triageconsignmentreportsenttext" text, "triageoriginatorreportsenttext" text, "hasmissingrepatriationnotification" boolean, "expectedpalletcount" integer, "hasnoforeignassetsalesorderline" boolean, "hasnomissingsalesorderline" boolean, "ischargeable" boolean, "nonconformancenotes" text, "ordernotes" text, "hasalldeliverypalletcheckedin" boolean, "salesordertransferlinecount" integer, "salesordertransferlineimport_invalidcount" integer, "salesordertransferlineimport_validcount" integer, "hasinvalidtransferimport" boolean, "hasnosalesordertransferlineimport" boolean, "hassalesordertransferlineimport" boolean, "hasvalidtransferimport" boolean, "hassalesordertransferline" boolean, "isopentransfer" boolean, "salesordertypeid" integer, "salesordertypename" text, "salesorderstatusname" text, "isincoming" boolean, "isconsignmentclientowner" boolean, "isrepatriationtransfer" boolean, "isservicecontracttransfer" boolean, "repatriatedfromclientid" integer, "repatriatedfromclientname" text, "salesorderfilecount" integer, "isquarantinetransferadd" boolean, "isquarantinetransferremove" boolean, "salesorderassettypecount" integer, "isinvalidservicecontracttransfer" boolean, "hasconsignmentsummaryrecipient" boolean, "hasoriginatorsummaryrecipient" boolean, "salesorderloadid" integer, "deliverypalletcount" integer, "transportcost" numeric, "clientinvoicegroupid" integer, "clientinvoicegrouptypeid" integer, "isinvoicegroup" boolean, "isconfirmed" boolean, "isnotconfirmed" boolean, "isthn" boolean, "isthnandisincoming" boolean, "isnotincoming" boolean);
CREATE FUNCTION dbo."usp_getsalesorder"("salesorderid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorder_row" LANGUAGE sql STABLE AS $$
    SELECT t."consignmentclientid",
           t."isnonconforming",
           t."originatorclientid",
           t."salesorderid",
           (SELECT count(*)::int FROM dbo."salesorderline" x WHERE x."salesorderid" = t."salesorderid"),
           t."salesorderno",
           coalesce(t."scheduledcollectiondate", l."scheduledcollectiondate"),
           coalesce(t."scheduleddeliverydate", l."scheduleddeliverydate"),
           t."unloadedweight",
           t."weighbridgeticketno",
           coalesce(t."salesorderfullname", t."salesorderno" || ' - ' || (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."consignmentclientid")),
           t."orderdatetime",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."consignmentclientid"),
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."originatorclientid"),
           t."actualdeliverydatetime",
           t."trafficlightid",
           t."ischeckedin",
           t."isnotcheckedin",
           t."salesorderlinenotcheckedincount",
           t."salesorderstatusid",
           t."actualdeliverytext",
           t."addedtext",
           t."cancelledtext",
           t."checkedintext",
           t."confirmedtext",
           t."lastupdatedtext",
           t."weighbridgeticketname",
           (SELECT count(*)::int FROM dbo."salesorderline" x WHERE x."salesorderid" = t."salesorderid" AND x."assetmatchtypeid" IN (3, 4, 10)),
           t."locationid",
           (SELECT x."locationname" FROM dbo."location" x WHERE x."locationid" = t."locationid"),
           t."istransfer" OR y."istransfer",
           t."salesorderlineimport_invalidcount",
           t."salesorderlineimport_validcount",
           t."hasinvalidimport",
           t."hasvalidimport",
           t."collectionaddressid",
           t."hassalesorderline",
           t."hasnosalesorderlineimport",
           t."hassalesorderlineimport",
           NOT (1 = ANY (s.servicetypeids)),
           NOT (2 = ANY (s.servicetypeids)),
           NOT (3 = ANY (s.servicetypeids)),
           t."disposalreportsenttext",
           t."repatriationreportsenttext",
           t."triageconsignmentreportsenttext",
           t."triageoriginatorreportsenttext",
           t."hasmissingrepatriationnotification",
           t."expectedpalletcount",
           t."hasnoforeignassetsalesorderline",
           t."hasnomissingsalesorderline",
           t."ischargeable",
           t."nonconformancenotes",
           t."ordernotes",
           t."hasalldeliverypalletcheckedin",
           (SELECT count(*)::int FROM dbo."salesordertransferline" x WHERE x."salesorderid" = t."salesorderid"),
           t."salesordertransferlineimport_invalidcount",
           t."salesordertransferlineimport_validcount",
           t."hasinvalidtransferimport",
           t."hasnosalesordertransferlineimport",
           t."hassalesordertransferlineimport",
           t."hasvalidtransferimport",
           t."hassalesordertransferline",
           t."isopentransfer" OR (y."istransfer" AND coalesce(t."salesorderstatusid", 1) NOT IN (4, 7, 9, 10, 12)),
           t."salesordertypeid",
           (SELECT x."salesordertypename" FROM dbo."salesordertype" x WHERE x."salesordertypeid" = t."salesordertypeid"),
           (SELECT x."salesorderstatusname" FROM dbo."salesorderstatus" x WHERE x."salesorderstatusid" = t."salesorderstatusid"),
           y."isincoming",
           coalesce((SELECT x."isowner" FROM dbo."client" x WHERE x."clientid" = t."consignmentclientid"), false),
           y."isrepatriationtransfer",
           y."salesordertypeid" = 3,
           t."repatriatedfromclientid",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."repatriatedfromclientid"),
           (SELECT count(*)::int FROM dbo."salesorderfile" x WHERE x."salesorderid" = t."salesorderid"),
           t."isquarantinetransferadd" OR y."salesordertypeid" = 5,
           t."isquarantinetransferremove" OR y."salesordertypeid" = 6,
           (SELECT count(*)::int FROM dbo."salesorderassettype" x WHERE x."salesorderid" = t."salesorderid"),
           y."salesordertypeid" = 7,
           EXISTS (SELECT 1 FROM dbo."contact" c WHERE c."clientid" = t."consignmentclientid" AND c."isconsignmentsummaryrecipient"
                   AND c."isactive" AND nullif(btrim(c."emailaddress"), '') IS NOT NULL),
           EXISTS (SELECT 1 FROM dbo."contact" c WHERE c."clientid" = t."originatorclientid" AND c."isconsignmentsummaryrecipient"
                   AND c."isactive" AND nullif(btrim(c."emailaddress"), '') IS NOT NULL),
           t."salesorderloadid",
           t."deliverypalletcount",
           t."transportcost",
           t."clientinvoicegroupid",
           t."clientinvoicegrouptypeid",
           coalesce((SELECT x."isinvoicegroup" FROM dbo."clientinvoicegrouptype" x WHERE x."clientinvoicegrouptypeid" = t."clientinvoicegrouptypeid"), false),
           t."isconfirmed",
           t."isnotconfirmed",
           g."isthn",
           g."isthn" AND y."isincoming",
           NOT y."isincoming"
    FROM dbo."salesorder" t
    LEFT JOIN dbo."salesorderload" l ON l."salesorderloadid" = t."salesorderloadid"
    JOIN dbo."salesordertype" y ON y."salesordertypeid" = coalesce(t."salesordertypeid", 1)
    CROSS JOIN LATERAL (SELECT coalesce((SELECT x."isthn" FROM dbo."config" x ORDER BY x."configid" LIMIT 1), false) AS "isthn") g
    CROSS JOIN LATERAL (SELECT array(SELECT DISTINCT k."servicetypeid" FROM dbo."salesorderline" x
                                     JOIN dbo."servicecontract" k ON k."servicecontractid" = x."servicecontractid"
                                     WHERE x."salesorderid" = t."salesorderid") AS servicetypeids) s
    WHERE ($1 IS NULL OR t."salesorderid" = $1)
    ORDER BY t."salesorderid"
$$;

CREATE FUNCTION dbo.SalesOrder_SetStatus(SalesOrderID integer, SalesOrderStatusID integer)
RETURNS void LANGUAGE sql AS $$
    UPDATE dbo.salesorder o SET salesorderstatusid = $2,
        trafficlightid = CASE WHEN $2 IN (4, 6, 9, 10, 12) THEN 1 WHEN $2 = 7 THEN 3 ELSE 2 END,
        isconfirmed = $2 NOT IN (1, 7), isnotconfirmed = $2 IN (1, 7)
    WHERE o.salesorderid = $1;
    -- the lines not yet checked in follow the order: Order Open, Confirmed, Delivered or Cancelled
    UPDATE dbo.salesorderline l SET assetstatusid = CASE $2 WHEN 1 THEN 2 WHEN 2 THEN 3 WHEN 3 THEN 4 WHEN 7 THEN 1 END
    WHERE l.salesorderid = $1 AND l.checkedindate IS NULL AND l.assetstatusid IN (1, 2, 3, 4) AND $2 IN (1, 2, 3, 7);
$$;

CREATE FUNCTION dbo.usp_ProcessSalesOrder_Confirm(SalesOrderID integer DEFAULT NULL, Undo boolean DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE
    v_status integer;
BEGIN
    SELECT o.salesorderstatusid INTO v_status FROM dbo.salesorder o WHERE o.salesorderid = $1;
    IF coalesce($2, false) THEN
        IF coalesce(v_status, 1) <> 2 THEN
            RAISE EXCEPTION '*Only a confirmed consignment order can be set back to open';
        END IF;
        PERFORM dbo.SalesOrder_SetStatus($1, 1);
        UPDATE dbo.salesorder o SET confirmedtext = NULL WHERE o.salesorderid = $1;
    ELSE
        IF coalesce(v_status, 1) NOT IN (1, 11) THEN
            RAISE EXCEPTION '*Only an open consignment order can be confirmed';
        END IF;
        PERFORM dbo.SalesOrder_SetStatus($1, 2);
        UPDATE dbo.salesorder o SET confirmedtext = to_char(localtimestamp, 'DD/MM/YYYY HH24:MI') WHERE o.salesorderid = $1;
    END IF;
END $$;

CREATE FUNCTION dbo.usp_ProcessSalesOrder_Cancel(SalesOrderID integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    IF EXISTS (SELECT 1 FROM dbo.salesorderline l WHERE l.salesorderid = $1 AND l.checkedindate IS NOT NULL) THEN
        RAISE EXCEPTION '*The consignment order has checked-in assets and cannot be cancelled';
    END IF;
    PERFORM dbo.SalesOrder_SetStatus($1, 7);
    UPDATE dbo.salesorder o SET cancelledtext = to_char(localtimestamp, 'DD/MM/YYYY HH24:MI') WHERE o.salesorderid = $1;
END $$;

-- Delivery: the weighbridge ticket, unloaded weight and delivery pallet count, and the status Delivered; undo
-- while nothing is checked in.
CREATE FUNCTION dbo.usp_ProcessSalesOrder_Delivery(INOUT SalesOrderID integer DEFAULT NULL, UnloadedWeight numeric DEFAULT NULL,
        WeighbridgeTicketNo integer DEFAULT NULL, DeliveryPalletCount integer DEFAULT NULL, Undo boolean DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
    IF coalesce($5, false) THEN
        IF EXISTS (SELECT 1 FROM dbo.salesorderline l WHERE l.salesorderid = $1 AND l.checkedindate IS NOT NULL) THEN
            RAISE EXCEPTION '*The consignment order has checked-in assets: its delivery cannot be undone';
        END IF;
        UPDATE dbo.salesorder o SET actualdeliverydatetime = NULL, actualdeliverytext = NULL, unloadedweight = NULL,
            weighbridgeticketno = NULL, weighbridgeticketname = NULL
        WHERE o.salesorderid = $1;
        PERFORM dbo.SalesOrder_SetStatus($1, 2);
        RETURN;
    END IF;
    IF EXISTS (SELECT 1 FROM dbo.salesorder o WHERE o.salesorderid = $1 AND o.salesorderstatusid = 7) THEN
        RAISE EXCEPTION '*The consignment order is cancelled';
    END IF;
    UPDATE dbo.salesorder o SET actualdeliverydatetime = localtimestamp, actualdeliverytext = to_char(localtimestamp, 'DD/MM/YYYY HH24:MI'),
        unloadedweight = $2, weighbridgeticketno = $3, weighbridgeticketname = 'WB' || $3,
        deliverypalletcount = coalesce($4, o.deliverypalletcount)
    WHERE o.salesorderid = $1;
    PERFORM dbo.SalesOrder_SetStatus($1, 3);
    -- the order's delivery pallets (D<id>), as many as it counts
    INSERT INTO dbo.stocklocation (stocklocationtypeid, salesorderid, locationid, isactive, isnotactive, stocklocationstatusid, addeddatetime)
    SELECT 2, o.salesorderid, o.locationid, true, false, 1, localtimestamp FROM dbo.salesorder o,
        generate_series(1, o.deliverypalletcount - (SELECT count(*) FROM dbo.stocklocation s WHERE s.stocklocationtypeid = 2 AND s.salesorderid = $1))
    WHERE o.salesorderid = $1;
END $$;

CREATE FUNCTION dbo.usp_ProcessSalesOrder_DisposalReportSent(SalesOrderID integer DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$
    UPDATE dbo.salesorder o SET disposalreportsenttext = to_char(localtimestamp, 'DD/MM/YYYY HH24:MI') WHERE o.salesorderid = $1;
$$;

CREATE FUNCTION dbo.usp_ProcessSalesOrder_RepatriationReportSent(SalesOrderID integer DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$
    UPDATE dbo.salesorder o SET repatriationreportsenttext = to_char(localtimestamp, 'DD/MM/YYYY HH24:MI') WHERE o.salesorderid = $1;
$$;

CREATE FUNCTION dbo.usp_ProcessSalesOrder_TriageConsignmentReportSent(SalesOrderID integer DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$
    UPDATE dbo.salesorder o SET triageconsignmentreportsenttext = to_char(localtimestamp, 'DD/MM/YYYY HH24:MI') WHERE o.salesorderid = $1;
$$;

CREATE FUNCTION dbo.usp_ProcessSalesOrderLoad_Cancel(SalesOrderLoadID integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    IF EXISTS (SELECT 1 FROM dbo.salesorder o WHERE o.salesorderloadid = $1 AND o.salesorderstatusid NOT IN (1, 2, 7, 11)) THEN
        RAISE EXCEPTION '*The consignment load has delivered orders and cannot be cancelled';
    END IF;
    UPDATE dbo.salesorderload l SET iscancelled = true, cancelledtext = to_char(localtimestamp, 'DD/MM/YYYY HH24:MI'), trafficlightid = 3, salesorderloadstatusname = 'Cancelled'
    WHERE l.salesorderloadid = $1;
    UPDATE dbo.salesorder o SET salesorderloadid = NULL WHERE o.salesorderloadid = $1;
END $$;

CREATE FUNCTION dbo.usp_ProcessServiceContract_Confirm(ServiceContractID integer DEFAULT NULL, Undo boolean DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$
    UPDATE dbo.servicecontract s SET isconfirmed = NOT coalesce($2, false), ispending = coalesce($2, false),
        confirmedtext = CASE WHEN coalesce($2, false) THEN NULL ELSE to_char(localtimestamp, 'DD/MM/YYYY HH24:MI') END,
        servicecontractstatusname = CASE WHEN coalesce($2, false) THEN 'Pending' ELSE 'Confirmed' END,
        trafficlightid = CASE WHEN coalesce($2, false) THEN 2 ELSE 1 END
    WHERE s.servicecontractid = $1;
    -- the client's consignment orders need an active confirmed contract (Client_SimpleList)
    UPDATE dbo.client c SET hasactiveconfirmedservicecontract = EXISTS (SELECT 1 FROM dbo.servicecontract x
        WHERE x.clientid = c.clientid AND x.isconfirmed AND x.isactive)
    WHERE c.clientid = (SELECT s.clientid FROM dbo.servicecontract s WHERE s.servicecontractid = $1);
$$;

-- Update Service Contracts / owner: a line's original details and service contract, or its owner.
CREATE FUNCTION dbo.usp_ProcessSalesOrderLine_OriginalServiceContractID(ConsignmentClientID integer DEFAULT NULL,
        OriginalAssetModelID integer DEFAULT NULL, OriginalAssetTypeID integer DEFAULT NULL, OriginalManufacturerID integer DEFAULT NULL,
        OriginalManufactureYear integer DEFAULT NULL, OriginalServiceContractID integer DEFAULT NULL, SalesOrderID integer DEFAULT NULL,
        SalesOrderLineID integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    UPDATE dbo.salesorderline l SET originalservicecontractid = $6, servicecontractid = coalesce($6, l.servicecontractid),
        originalassetmodelid = coalesce($2, l.originalassetmodelid), originalassettypeid = coalesce($3, l.originalassettypeid),
        originalmanufacturerid = coalesce($4, l.originalmanufacturerid), originalmanufactureyear = coalesce($5, l.originalmanufactureyear),
        servicecontractfullname = (SELECT s.servicecontractname FROM dbo.servicecontract s WHERE s.servicecontractid = $6)
    WHERE ($8 IS NOT NULL AND l.salesorderlineid = $8)
       OR ($8 IS NULL AND l.salesorderid = $7 AND ($1 IS NULL OR l.consignmentclientid = $1)
           AND NOT l.isdestroyed AND l.dispatcheddate IS NULL
           AND ($3 IS NULL OR coalesce(l.originalassettypeid, l.assettypeid) = $3) AND ($2 IS NULL OR coalesce(l.originalassetmodelid, l.assetmodelid) = $2)
           AND ($4 IS NULL OR coalesce(l.originalmanufacturerid, l.manufacturerid) = $4) AND ($5 IS NULL OR coalesce(l.originalmanufactureyear, l.manufactureyear) = $5));
    IF NOT FOUND THEN
        RAISE EXCEPTION '*There are no consignment order lines to update';
    END IF;
END $$;

CREATE FUNCTION dbo.usp_ProcessSalesOrderLine_UpdateOwnerClient(NewOwnerClientID integer DEFAULT NULL, SalesOrderLineID integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    UPDATE dbo.salesorderline l SET ownerclientid = $1, compositeownerclientid = $1 WHERE l.salesorderlineid = $2;
    UPDATE dbo.asset a SET ownerclientid = $1, compositeownerclientid = $1
    WHERE a.assetid = (SELECT l.assetid FROM dbo.salesorderline l WHERE l.salesorderlineid = $2);
END $$;

-- Client.Details: the client's asset types, invoice line types and client types, each ticked or not.
CREATE FUNCTION dbo.usp_ProcessClientAssetType(AssetTypeID integer DEFAULT NULL, ClientAssetTypeID integer DEFAULT NULL,
        ClientID integer DEFAULT NULL, IsSelected boolean DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    DELETE FROM dbo.clientassettype t WHERE t.clientid = $3 AND t.assettypeid = $1;
    IF coalesce($4, false) THEN
        INSERT INTO dbo.clientassettype (clientid, assettypeid, isselected, lastupdatedtext)
        VALUES ($3, $1, true, to_char(localtimestamp, 'DD/MM/YYYY HH24:MI'));
    END IF;
END $$;

CREATE FUNCTION dbo.usp_ProcessClientInvoiceLineType_IsSelected(ClientID integer DEFAULT NULL, InvoiceLineTypeID integer DEFAULT NULL,
        IsSelected boolean DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    DELETE FROM dbo.clientinvoicelinetype t WHERE t.clientid = $1 AND t.invoicelinetypeid = $2;
    IF coalesce($3, false) THEN
        INSERT INTO dbo.clientinvoicelinetype (clientid, invoicelinetypeid, isselected, trafficlightid) VALUES ($1, $2, true, 1);
    END IF;
END $$;

CREATE FUNCTION dbo.usp_ProcessClientTypeItem_IsSelected(ClientID integer DEFAULT NULL, ClientTypeID integer DEFAULT NULL,
        IsSelected boolean DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    DELETE FROM dbo.clienttypeitem t WHERE t.clientid = $1 AND t.clienttypeid = $2;
    IF coalesce($3, false) THEN
        INSERT INTO dbo.clienttypeitem (clientid, clienttypeid, isselected, trafficlightid) VALUES ($1, $2, true, 1);
    END IF;
    -- the client's flags (Owner 1, Manufacturer 2, Installer 4, Other 5) follow its types
    UPDATE dbo.client c SET isowner = $2 = 1 AND coalesce($3, false) OR $2 <> 1 AND c.isowner,
        ismanufacturer = $2 = 2 AND coalesce($3, false) OR $2 <> 2 AND c.ismanufacturer,
        isinstaller = $2 = 4 AND coalesce($3, false) OR $2 <> 4 AND c.isinstaller,
        isother = $2 = 5 AND coalesce($3, false) OR $2 <> 5 AND c.isother
    WHERE c.clientid = $1;
END $$;

-- Every type, ticked where the client has it.
CREATE TYPE dbo."usp_getclientinvoicelinetype_gridlist_row" AS ("clientid" integer, "invoicelinetypeid" integer, "invoicelinetypename" text, "isselected" boolean, "trafficlightid" integer);
CREATE FUNCTION dbo.usp_GetClientInvoiceLineType_GridList(ClientID integer DEFAULT NULL, IsSelected boolean DEFAULT NULL)
RETURNS SETOF dbo."usp_getclientinvoicelinetype_gridlist_row" LANGUAGE sql STABLE AS $$
    SELECT $1, x.invoicelinetypeid, x.invoicelinetypename, t.clientid IS NOT NULL, CASE WHEN t.clientid IS NULL THEN 2 ELSE 1 END
    FROM dbo.invoicelinetype x
    LEFT JOIN dbo.clientinvoicelinetype t ON t.invoicelinetypeid = x.invoicelinetypeid AND t.clientid = $1 AND t.isselected
    WHERE NOT coalesce($2, false) OR t.clientid IS NOT NULL
    ORDER BY x.invoicelinetypename
$$;

CREATE TYPE dbo."usp_getclienttypeitem_gridlist_row" AS ("clientid" integer, "clienttypeid" integer, "clienttypename" text, "isselected" boolean, "trafficlightid" integer);
CREATE FUNCTION dbo.usp_GetClientTypeItem_GridList(ClientID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getclienttypeitem_gridlist_row" LANGUAGE sql STABLE AS $$
    SELECT $1, x.clienttypeid, x.clienttypename, t.clientid IS NOT NULL, CASE WHEN t.clientid IS NULL THEN 2 ELSE 1 END
    FROM dbo.clienttype x
    LEFT JOIN dbo.clienttypeitem t ON t.clienttypeid = x.clienttypeid AND t.clientid = $1 AND t.isselected
    ORDER BY x.clienttypename
$$;
