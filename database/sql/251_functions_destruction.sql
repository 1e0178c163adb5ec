-- Destruction (Destruction Approval and its import, Asset Destruction, Batch Asset Destruction, Certificates of
-- Destruction), written by hand. A consignment order line is in stock from its check-in until it is destroyed
-- or dispatched; approving it for destruction sets its approval date and the status Destruction Approved (18);
-- destroying it sets its destroyed date and the status Destroyed (6); a batch destruction groups the lines it
-- destroys by consignment client, asset type and order into unsigned certificates of destruction, which
-- signing marks Signed Pending File (job 195 makes its files, then Signed). 210_functions_silos.sql leaves these
-- procedures to this file.

ALTER TABLE dbo.destructionapprovalimport
    ADD COLUMN IF NOT EXISTS "RowNo" integer,
    ADD COLUMN IF NOT EXISTS "AssetSerialNo" varchar(20),
    ADD COLUMN IF NOT EXISTS "IsValid" boolean,
    ADD COLUMN IF NOT EXISTS "ErrorMessage" varchar(1000),
    ADD COLUMN IF NOT EXISTS "ConsignmentClientID" integer;

-- Lines in stock (checked in, neither destroyed nor dispatched).
CREATE FUNCTION dbo.SalesOrderLine_IsInStock(l dbo.salesorderline)
RETURNS boolean LANGUAGE sql IMMUTABLE AS $$
    SELECT l.checkedindate IS NOT NULL AND l.destroyeddate IS NULL AND l.dispatcheddate IS NULL AND NOT l.isdestroyed
$$;

-- A line's owner: its own, else its composite owner (check-in leaves the first empty; the line's totals write the second).
CREATE FUNCTION dbo.SalesOrderLine_OwnerClientID(l dbo.salesorderline)
RETURNS integer LANGUAGE sql IMMUTABLE AS $$
    SELECT coalesce(l.ownerclientid, l.compositeownerclientid)
$$;

-- A line's receipt reference: its own, else its order's weighbridge ticket.
CREATE FUNCTION dbo.SalesOrderLine_ReceiptRef(l dbo.salesorderline)
RETURNS text LANGUAGE sql STABLE AS $$
    SELECT coalesce(l.weighbridgeticketname, (SELECT o.weighbridgeticketname FROM dbo.salesorder o WHERE o.salesorderid = l.salesorderid))
$$;

-- A line's cage is the one it names, else cage "C<id>".
CREATE FUNCTION dbo.SalesOrderLine_StockCageName(l dbo.salesorderline)
RETURNS text LANGUAGE sql IMMUTABLE AS $$
    SELECT coalesce(l.stockcagestocklocationname, 'C' || l.stockcagestocklocationid)
$$;

-- The line's handling unit: its own, else its stock cage's parent when that is a handling unit (type 7).
CREATE FUNCTION dbo.SalesOrderLine_HandlingUnitName(l dbo.salesorderline)
RETURNS text LANGUAGE sql STABLE AS $$
    SELECT coalesce(l.handlingunitstocklocationname, (SELECT p.stocklocationname FROM dbo.stocklocation c
                    JOIN dbo.stocklocation p ON p.stocklocationid = c.parentstocklocationid AND p.stocklocationtypeid = 7
                    WHERE c.stocklocationid = l.stockcagestocklocationid))
$$;

CREATE FUNCTION dbo.usp_ProcessDestructionApprovalImport_Delete(ConsignmentClientID integer DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$
    DELETE FROM dbo.destructionapprovalimport i WHERE i."ConsignmentClientID" = $1;
$$;

CREATE FUNCTION dbo.usp_ProcessDestructionApprovalImport_DeleteInvalid(ConsignmentClientID integer DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$
    DELETE FROM dbo.destructionapprovalimport i WHERE i."ConsignmentClientID" = $1 AND NOT coalesce(i."IsValid", false);
$$;

-- A row is valid when its serial number is given once in the file and names an asset of the client in stock
-- that is not approved for destruction or dispatch yet.
CREATE FUNCTION dbo.usp_ProcessDestructionApprovalImport_Validate(ConsignmentClientID integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    UPDATE dbo.destructionapprovalimport i SET "AssetSerialNo" = nullif(btrim(i."AssetSerialNo"), '')
    WHERE i."ConsignmentClientID" = $1;
    UPDATE dbo.destructionapprovalimport i SET "ErrorMessage" = CASE
        WHEN i."AssetSerialNo" IS NULL THEN 'The serial number is required'
        WHEN (SELECT count(*) FROM dbo.destructionapprovalimport d WHERE d."ConsignmentClientID" = $1
              AND upper(d."AssetSerialNo") = upper(i."AssetSerialNo")) > 1 THEN 'The serial number is in the file more than once'
        WHEN NOT EXISTS (SELECT 1 FROM dbo.salesorderline l WHERE upper(l.assetserialno) = upper(i."AssetSerialNo")
                         AND l.consignmentclientid = $1 AND dbo.SalesOrderLine_IsInStock(l))
            THEN 'The serial number is not an asset of this client in stock'
        WHEN EXISTS (SELECT 1 FROM dbo.salesorderline l WHERE upper(l.assetserialno) = upper(i."AssetSerialNo")
                     AND l.consignmentclientid = $1 AND dbo.SalesOrderLine_IsInStock(l) AND l.isdestructionapproved)
            THEN 'The asset is already approved for destruction'
        WHEN EXISTS (SELECT 1 FROM dbo.salesorderline l WHERE upper(l.assetserialno) = upper(i."AssetSerialNo")
                     AND l.consignmentclientid = $1 AND dbo.SalesOrderLine_IsInStock(l) AND l.isdispatchapproved)
            THEN 'The asset is approved for dispatch'
        END
    WHERE i."ConsignmentClientID" = $1;
    UPDATE dbo.destructionapprovalimport i SET "IsValid" = i."ErrorMessage" IS NULL WHERE i."ConsignmentClientID" = $1;
END $$;

CREATE TYPE dbo."usp_getdestructionapproval_invalidimport_row" AS ("assetserialno" text, "consignmentclientid" integer, "destructionapprovalimportid" integer, "errormessage" text, "rowno" integer, "shorterrormessage" text);
CREATE FUNCTION dbo.usp_GetDestructionApproval_InvalidImport(ConsignmentClientID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getdestructionapproval_invalidimport_row" LANGUAGE sql STABLE AS $$
    SELECT i."AssetSerialNo", i."ConsignmentClientID", i.destructionapprovalimportid, i."ErrorMessage", i."RowNo", i."ErrorMessage"
    FROM dbo.destructionapprovalimport i
    WHERE ($1 IS NULL OR i."ConsignmentClientID" = $1) AND NOT i."IsValid"
    ORDER BY i."RowNo"
$$;

CREATE TYPE dbo."usp_getdestructionapproval_validimport_row" AS ("assetserialno" text, "consignmentclientid" integer, "destructionapprovalimportid" integer, "rowno" integer);
CREATE FUNCTION dbo.usp_GetDestructionApproval_ValidImport(ConsignmentClientID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getdestructionapproval_validimport_row" LANGUAGE sql STABLE AS $$
    SELECT i."AssetSerialNo", i."ConsignmentClientID", i.destructionapprovalimportid, i."RowNo"
    FROM dbo.destructionapprovalimport i
    WHERE i."ConsignmentClientID" = $1 AND i."IsValid"
    ORDER BY i."RowNo"
$$;

-- Approves (status 18, today) the lines of a line list, by filters or by the line given.
CREATE FUNCTION dbo.SalesOrderLine_ApproveDestruction(SalesOrderLineIDs integer[], ApprovedDate date)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    UPDATE dbo.salesorderline l SET isdestructionapproved = true, destructionapproveddate = coalesce($2, current_date),
        destructionapproveddatetime = localtimestamp, istransferredordispatchordestructionapproved = true, assetstatusid = 18
    WHERE l.salesorderlineid = ANY ($1);
    UPDATE dbo.asset a SET assetstatusid = 18, isdestructionapproved = true
    WHERE a.assetid IN (SELECT l.assetid FROM dbo.salesorderline l WHERE l.salesorderlineid = ANY ($1));
END $$;

CREATE FUNCTION dbo.usp_ProcessDestructionApproval_Commit(ConsignmentClientID integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    IF EXISTS (SELECT 1 FROM dbo.destructionapprovalimport i WHERE i."ConsignmentClientID" = $1 AND NOT coalesce(i."IsValid", false)) THEN
        RAISE EXCEPTION '*All invalid rows must be resolved or discarded before the assets can be approved for destruction';
    END IF;
    PERFORM dbo.SalesOrderLine_ApproveDestruction(array(
        SELECT l.salesorderlineid FROM dbo.salesorderline l JOIN dbo.destructionapprovalimport i
            ON upper(l.assetserialno) = upper(i."AssetSerialNo") AND i."ConsignmentClientID" = $1 AND i."IsValid"
        WHERE l.consignmentclientid = $1 AND dbo.SalesOrderLine_IsInStock(l) AND NOT l.isdestructionapproved), current_date);
    DELETE FROM dbo.destructionapprovalimport i WHERE i."ConsignmentClientID" = $1;
END $$;

-- Destruction Approval: the lines in stock not yet approved for destruction or dispatch, by the screen's filters
-- (DestructionApprovedDate is the date the approval gives, not a filter; the handling unit is the line's cage's), each
-- with its badge and label clients and receipt reference.
CREATE TYPE dbo."usp_getsalesorderline_destructionapprovallist_row" AS ("assetid" integer, "assetmodelid" integer, "assetserialno" text, "assetstatusid" integer, "assetstatusname" text, "assettypeid" integer, "assettypename" text, "consignmentclientid" integer, "consignmentclientname" text, "isselected" boolean, "salesorderid" integer, "salesorderlineid" integer, "trafficlightid" integer, "weighbridgeticketname" text, "assetmodelname" text, "manufacturername" text, "manufacturerid" integer, "locationid" integer, "badgeclientname" text, "labelclientname" text, "filterassetmatchtypeid" integer, "assetmatchtypename" text, "isinstorage" boolean, "stockcagestocklocationname" text, "servicecontractfullname" text, "servicecontractid" integer, "checkedindate" date, "destructionapproveddate" date, "handlingunitstocklocationname" text, "originatorclientid" integer, "originatorclientname" text, "criticalfailurecategoryid" integer, "criticalfailurecategoryname" text, "stocklayerstocklocationfullname" text, "compositeownerclientid" integer, "compositeownerclientname" text);
CREATE FUNCTION dbo.SalesOrderLine_DestructionApprovable(AssetModelID integer, AssetSerialNo text, AssetStatusID integer,
        AssetTypeID integer, ConsignmentClientID integer, SalesOrderID integer, ManufacturerID integer, LocationID integer,
        FilterAssetMatchTypeID integer, StockCageStockLocationName text, ServiceContractID integer,
        HandlingUnitStockLocationName text, SalesOrderLineID integer, CriticalFailureCategoryID integer, CompositeOwnerClientID integer)
RETURNS SETOF dbo.salesorderline LANGUAGE sql STABLE AS $$
    SELECT t.* FROM dbo.salesorderline t
    WHERE dbo.SalesOrderLine_IsInStock(t) AND NOT t.isdestructionapproved AND NOT t.isdispatchapproved
      AND ($1 IS NULL OR t.assetmodelid = $1)
      AND ($2 IS NULL OR upper(t.assetserialno) = upper($2))
      AND ($3 IS NULL OR t.assetstatusid = $3)
      AND ($4 IS NULL OR t.assettypeid = $4)
      AND ($5 IS NULL OR t.consignmentclientid = $5)
      AND ($6 IS NULL OR t.salesorderid = $6)
      AND ($7 IS NULL OR t.manufacturerid = $7)
      AND ($8 IS NULL OR t.locationid = $8)
      AND ($9 IS NULL OR t.filterassetmatchtypeid = $9)
      AND ($10 IS NULL OR upper(t.stockcagestocklocationname) = upper($10))
      AND ($11 IS NULL OR t.servicecontractid = $11)
      AND ($12 IS NULL OR upper(dbo.SalesOrderLine_HandlingUnitName(t)) = upper(btrim($12)))
      AND ($13 IS NULL OR t.salesorderlineid = $13)
      AND ($14 IS NULL OR t.criticalfailurecategoryid = $14)
      AND ($15 IS NULL OR t.compositeownerclientid = $15)
$$;
CREATE FUNCTION dbo.usp_GetSalesOrderLine_DestructionApprovalList(AssetModelID integer DEFAULT NULL, AssetSerialNo text DEFAULT NULL,
        AssetStatusID integer DEFAULT NULL, AssetTypeID integer DEFAULT NULL, ConsignmentClientID integer DEFAULT NULL,
        SalesOrderID integer DEFAULT NULL, ManufacturerID integer DEFAULT NULL, LocationID integer DEFAULT NULL,
        FilterAssetMatchTypeID integer DEFAULT NULL, StockCageStockLocationName text DEFAULT NULL,
        ServiceContractID integer DEFAULT NULL, DestructionApprovedDate date DEFAULT NULL,
        HandlingUnitStockLocationName text DEFAULT NULL, OriginatorClientID integer DEFAULT NULL,
        CriticalFailureCategoryID integer DEFAULT NULL, CompositeOwnerClientID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_destructionapprovallist_row" LANGUAGE sql STABLE AS $$
    SELECT t.assetid, t.assetmodelid, t.assetserialno, t.assetstatusid,
           (SELECT x.assetstatusname FROM dbo.assetstatus x WHERE x.assetstatusid = t.assetstatusid),
           t.assettypeid, t.assettypename, t.consignmentclientid,
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.consignmentclientid),
           t.isselected, t.salesorderid, t.salesorderlineid, t.trafficlightid, dbo.SalesOrderLine_ReceiptRef(t), t.assetmodelname,
           t.manufacturername, t.manufacturerid, t.locationid, (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.badgeclientid),
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.labelclientid), t.filterassetmatchtypeid,
           (SELECT x.assetmatchtypename FROM dbo.assetmatchtype x WHERE x.assetmatchtypeid = t.assetmatchtypeid),
           t.isinstorage, t.stockcagestocklocationname, t.servicecontractfullname, t.servicecontractid, t.checkedindate,
           t.destructionapproveddate, dbo.SalesOrderLine_HandlingUnitName(t), t.originatorclientid,
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.originatorclientid),
           t.criticalfailurecategoryid,
           (SELECT x.failurecategoryname FROM dbo.failurecategory x WHERE x.failurecategoryid = t.criticalfailurecategoryid),
           t.stocklayerstocklocationfullname, t.compositeownerclientid,
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.compositeownerclientid)
    FROM dbo.SalesOrderLine_DestructionApprovable($1, $2, $3, $4, $5, $6, $7, $8, $9, $10, $11, $13, NULL, $15, $16) t
    WHERE $14 IS NULL OR t.originatorclientid = $14
    ORDER BY t.salesorderlineid
$$;

CREATE FUNCTION dbo.usp_ProcessSalesOrderLine_ApproveAllForDestruction(AssetModelID integer DEFAULT NULL,
        AssetSerialNo text DEFAULT NULL, AssetStatusID integer DEFAULT NULL, AssetTypeID integer DEFAULT NULL,
        ConsignmentClientID integer DEFAULT NULL, FilterAssetMatchTypeID integer DEFAULT NULL, LocationID integer DEFAULT NULL,
        ManufacturerID integer DEFAULT NULL, SalesOrderID integer DEFAULT NULL, StockCageStockLocationName text DEFAULT NULL,
        ServiceContractID integer DEFAULT NULL, DestructionApprovedDate date DEFAULT NULL, SalesOrderLineID integer DEFAULT NULL,
        HandlingUnitStockLocationName text DEFAULT NULL, CriticalFailureCategoryID integer DEFAULT NULL,
        CompositeOwnerClientID integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE
    v_ids integer[];
BEGIN
    v_ids := array(SELECT t.salesorderlineid FROM dbo.SalesOrderLine_DestructionApprovable($1, $2, $3, $4, $5, $9, $8, $7, $6,
                   $10, $11, $14, $13, $15, $16) t);
    IF cardinality(v_ids) = 0 THEN
        RAISE EXCEPTION '*There are no assets to approve for destruction';
    END IF;
    PERFORM dbo.SalesOrderLine_ApproveDestruction(v_ids, $12);
END $$;

CREATE FUNCTION dbo.usp_ProcessSalesOrderLine_UndoDestructionApproval(SalesOrderLineID integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    UPDATE dbo.salesorderline l SET isdestructionapproved = false, destructionapproveddate = NULL,
        destructionapproveddatetime = NULL, istransferredordispatchordestructionapproved = false, assetstatusid = 9
    WHERE l.salesorderlineid = $1 AND l.isdestructionapproved AND dbo.SalesOrderLine_IsInStock(l);
    IF NOT FOUND THEN
        RAISE EXCEPTION '*The asset is not awaiting destruction';
    END IF;
    UPDATE dbo.asset a SET assetstatusid = 9, isdestructionapproved = false
    WHERE a.assetid = (SELECT l.assetid FROM dbo.salesorderline l WHERE l.salesorderlineid = $1);
END $$;

-- Batch Asset Destruction: the approved lines still in stock, at the stock location given (cage, layer or location), each
-- with its owner, badge and label clients, receipt reference, handling unit and cage.
CREATE TYPE dbo."usp_getsalesorderline_destructionlist_row" AS ("assetid" integer, "assetserialno" text, "assettypename" text, "salesorderid" integer, "salesorderlineid" integer, "trafficlightid" integer, "ownerclientname" text, "assetstatusname" text, "assetmodelname" text, "manufacturername" text, "badgeclientname" text, "labelclientname" text, "weighbridgeticketname" text, "assetmatchtypename" text, "consignmentclientname" text, "destructionapproveddate" date, "servicecontractfullname" text, "destroyeddate" date, "handlingunitstocklocationname" text, "criticalfailurecategoryname" text, "stocklayerstocklocationfullname" text, "isdestructionapproved" boolean, "stocklocationname" text);
CREATE FUNCTION dbo.SalesOrderLine_AtLocation(l dbo.salesorderline, StockLocationName text)
RETURNS boolean LANGUAGE sql STABLE AS $$
    SELECT $2 IS NULL OR upper($2) IN (upper(l.stocklocationname), upper(l.stockcagestocklocationname),
        upper(l.stocklayerstocklocationname), upper(dbo.SalesOrderLine_HandlingUnitName(l)))
$$;
CREATE FUNCTION dbo.usp_GetSalesOrderLine_DestructionList(DestroyedDate date DEFAULT NULL, StockLocationName text DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_destructionlist_row" LANGUAGE sql STABLE AS $$
    SELECT t.assetid, t.assetserialno, t.assettypename, t.salesorderid, t.salesorderlineid, t.trafficlightid,
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = dbo.SalesOrderLine_OwnerClientID(t)),
           (SELECT x.assetstatusname FROM dbo.assetstatus x WHERE x.assetstatusid = t.assetstatusid),
           t.assetmodelname, t.manufacturername, (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.badgeclientid),
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.labelclientid), dbo.SalesOrderLine_ReceiptRef(t),
           (SELECT x.assetmatchtypename FROM dbo.assetmatchtype x WHERE x.assetmatchtypeid = t.assetmatchtypeid),
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.consignmentclientid),
           t.destructionapproveddate, t.servicecontractfullname, t.destroyeddate, dbo.SalesOrderLine_HandlingUnitName(t),
           (SELECT x.failurecategoryname FROM dbo.failurecategory x WHERE x.failurecategoryid = t.criticalfailurecategoryid),
           t.stocklayerstocklocationfullname, t.isdestructionapproved, dbo.SalesOrderLine_StockCageName(t)
    FROM dbo.salesorderline t
    WHERE t.isdestructionapproved AND dbo.SalesOrderLine_IsInStock(t) AND dbo.SalesOrderLine_AtLocation(t, $2)
    ORDER BY t.salesorderlineid
$$;

-- Destroys the lines (status 6) on the date given.
CREATE FUNCTION dbo.SalesOrderLine_MarkDestroyed(SalesOrderLineIDs integer[], DestroyedDate date)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    UPDATE dbo.salesorderline l SET isdestroyed = true, destroyeddate = $2, destroyeddatetime = localtimestamp, assetstatusid = 6,
        destroyedtext = to_char($2, 'DD/MM/YYYY'), isinstock = false
    WHERE l.salesorderlineid = ANY ($1);
    UPDATE dbo.asset a SET assetstatusid = 6, isdestroyed = true, isinstock = false
    WHERE a.assetid IN (SELECT l.assetid FROM dbo.salesorderline l WHERE l.salesorderlineid = ANY ($1));
END $$;

-- A client's main address on one line (a certificate's client address).
CREATE FUNCTION dbo.Client_FullAddress(ClientID integer)
RETURNS text LANGUAGE sql STABLE AS $$
    SELECT concat_ws(', ', nullif(a.address1, ''), nullif(a.address2, ''), nullif(a.address3, ''), nullif(a.town, ''),
                     nullif(a.county, ''), nullif(a.postcode, ''))
    FROM dbo.client c JOIN dbo.address a ON a.addressid = c.mainaddressid WHERE c.clientid = $1
$$;

-- Batch destruction: every approved line in stock at the location is destroyed, and one unsigned certificate
-- of destruction is made per consignment client, asset type and order.
CREATE FUNCTION dbo.usp_ProcessSalesOrderLine_DestroyAll(DestroyedDate date DEFAULT NULL, StockLocationName text DEFAULT NULL,
        IsMarkAsInactive boolean DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE
    v_date date := coalesce($1, current_date);
    v_ids integer[];
    g record;
    v_certid integer;
BEGIN
    v_ids := array(SELECT t.salesorderlineid FROM dbo.salesorderline t
                   WHERE t.isdestructionapproved AND dbo.SalesOrderLine_IsInStock(t) AND dbo.SalesOrderLine_AtLocation(t, $2));
    IF cardinality(v_ids) = 0 THEN
        RAISE EXCEPTION '*There are no assets approved for destruction here';
    END IF;
    PERFORM dbo.SalesOrderLine_MarkDestroyed(v_ids, v_date);
    FOR g IN SELECT l.consignmentclientid, l.assettypeid, l.salesorderid, count(*)::int AS qty
             FROM dbo.salesorderline l WHERE l.salesorderlineid = ANY (v_ids)
             GROUP BY l.consignmentclientid, l.assettypeid, l.salesorderid LOOP
        INSERT INTO dbo.destructioncertificate AS c (assetqty, destroyedqty, destroyeddate, consignmentclientid, clientid,
                assettypeid, salesorderno, destructioncertificatestatusid, isunsigned, issigned, trafficlightid, ewccode,
                consignmentclientfulladdress, consignmentclientmainphoneno)
        SELECT g.qty, g.qty, v_date, g.consignmentclientid, g.consignmentclientid, g.assettypeid,
               (SELECT o.salesorderno FROM dbo.salesorder o WHERE o.salesorderid = g.salesorderid), 1, true, false, 2,
               (SELECT t.ewccode FROM dbo.assettype t WHERE t.assettypeid = g.assettypeid),
               dbo.Client_FullAddress(g.consignmentclientid),
               (SELECT coalesce(k.officephone, k.mobilephone) FROM dbo.contact k WHERE k.clientid = g.consignmentclientid
                AND k.iskeycontact ORDER BY k.contactid LIMIT 1)
        RETURNING c.destructioncertificateid INTO v_certid;
        UPDATE dbo.destructioncertificate c SET certificateno = v_certid, certificatenotext = 'DC' || lpad(v_certid::text, 6, '0'),
            certificatefilenameprefix = 'DC' || lpad(v_certid::text, 6, '0')
        WHERE c.destructioncertificateid = v_certid;
        UPDATE dbo.salesorderline l SET destructioncertificateid = v_certid, hasdestructioncertificateid = v_certid,
            destructioncertificatenotext = 'DC' || lpad(v_certid::text, 6, '0')
        WHERE l.salesorderlineid = ANY (v_ids) AND l.consignmentclientid IS NOT DISTINCT FROM g.consignmentclientid
          AND l.assettypeid IS NOT DISTINCT FROM g.assettypeid AND l.salesorderid IS NOT DISTINCT FROM g.salesorderid;
    END LOOP;
END $$;

-- Asset Destruction (operative): destroys one approved line at the destruction cage, or undoes that while the
-- line has no certificate.
CREATE FUNCTION dbo.usp_ProcessSalesOrderLine_Destroy(SalesOrderLineID integer DEFAULT NULL, Undo boolean DEFAULT NULL,
        StockCageStockLocationName text DEFAULT NULL, IsIgnoreDestructionLocked boolean DEFAULT NULL,
        SIMIMEINo text DEFAULT NULL, SIMRecoveredYNAnswerID integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE
    l dbo.salesorderline;
BEGIN
    SELECT * INTO l FROM dbo.salesorderline x WHERE x.salesorderlineid = $1;
    IF NOT FOUND THEN
        RAISE EXCEPTION '*The consignment order line % does not exist', $1;
    END IF;
    IF coalesce($2, false) THEN
        IF NOT l.isdestroyed THEN
            RAISE EXCEPTION '*The asset % is not destroyed', l.assetserialno;
        END IF;
        IF l.destructioncertificateid IS NOT NULL THEN
            RAISE EXCEPTION '*The asset % is on a certificate of destruction', l.assetserialno;
        END IF;
        UPDATE dbo.salesorderline x SET isdestroyed = false, destroyeddate = NULL, destroyeddatetime = NULL, destroyedtext = NULL, assetstatusid = 18, isinstock = true
        WHERE x.salesorderlineid = $1;
        UPDATE dbo.asset a SET assetstatusid = 18, isdestroyed = false, isinstock = true WHERE a.assetid = l.assetid;
        RETURN;
    END IF;
    IF NOT l.isdestructionapproved OR NOT dbo.SalesOrderLine_IsInStock(l) THEN
        RAISE EXCEPTION '*The asset % is not approved for destruction', l.assetserialno;
    END IF;
    PERFORM dbo.SalesOrderLine_MarkDestroyed(ARRAY[$1], current_date);
    UPDATE dbo.salesorderline x SET stockcagestocklocationname = coalesce($3, x.stockcagestocklocationname)
    WHERE x.salesorderlineid = $1;
    UPDATE dbo.asset a SET simimeino = coalesce($5, a.simimeino), simrecoveredynanswerid = coalesce($6, a.simrecoveredynanswerid)
    WHERE a.assetid = l.assetid;
END $$;

-- Signing: the certificate given, else every unsigned certificate the list's filters show, with the signer's
-- signature image and the weight as printed; they wait for their files (Signed Pending File), which job 195 makes at once.
CREATE FUNCTION dbo.usp_ProcessDestructionCertificate_Sign(AssetTypeID integer DEFAULT NULL, ConsignmentClientID integer DEFAULT NULL,
        DBSearchText text DEFAULT NULL, DestroyedDateFrom date DEFAULT NULL, DestroyedDateTo date DEFAULT NULL,
        DestructionCertificateID integer DEFAULT NULL, SalesOrderNo integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE
    v_user text;
    v_image bytea;
BEGIN
    SELECT coalesce(u.userdisplayname, u.displayname, u.username), u.signatureimage INTO v_user, v_image FROM dbo.dbuser u
    WHERE lower('galroren_' || u.username) = lower(session_user) LIMIT 1;
    IF v_image IS NULL THEN
        RAISE EXCEPTION '*Your user has no signature image to sign with';
    END IF;
    UPDATE dbo.destructioncertificate c SET issigned = true, isunsigned = false, destructioncertificatestatusid = 2, trafficlightid = 1,
        signatureimage = v_image,
        signedtext = to_char(localtimestamp, 'DD/MM/YYYY HH24:MI') || coalesce(' ' || v_user, ''),
        signedbyuserdisplayname = coalesce(v_user, session_user), weighttext = c.weight::text
    WHERE NOT c.issigned
      AND ($6 IS NULL OR c.destructioncertificateid = $6)
      AND ($6 IS NOT NULL OR (($1 IS NULL OR c.assettypeid = $1) AND ($2 IS NULL OR c.consignmentclientid = $2)
           AND ($3 IS NULL OR c.certificatenotext ILIKE '%' || $3 || '%') AND ($4 IS NULL OR c.destroyeddate >= $4)
           AND ($5 IS NULL OR c.destroyeddate <= $5) AND ($7 IS NULL OR c.salesorderno = $7)));
    IF NOT FOUND THEN
        RAISE EXCEPTION '*There are no unsigned certificates of destruction to sign';
    END IF;
    PERFORM dbo.usp_System_ProcessDBSchedule_Immediate(195);
END $$;

CREATE TYPE dbo."usp_getdestructioncertificate_list_row" AS ("assetqty" integer, "assettypeid" integer, "assettypename" text, "certificatenotext" text, "consignmentclientid" integer, "consignmentclientname" text, "destroyeddate" date, "destructioncertificateid" integer, "weight" numeric, "signedtext" text, "trafficlightid" integer, "destructioncertificatestatusname" text, "destructioncertificatestatusid" integer, "salesorderno" integer);
CREATE FUNCTION dbo.usp_GetDestructionCertificate_List(DBSearchText text DEFAULT NULL, AssetTypeID integer DEFAULT NULL,
        ConsignmentClientID integer DEFAULT NULL, DestroyedDateFrom date DEFAULT NULL, DestroyedDateTo date DEFAULT NULL,
        DestructionCertificateStatusID integer DEFAULT NULL, SalesOrderNo integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getdestructioncertificate_list_row" LANGUAGE sql STABLE AS $$
    SELECT t.assetqty, t.assettypeid, (SELECT x.assettypename FROM dbo.assettype x WHERE x.assettypeid = t.assettypeid),
           t.certificatenotext, t.consignmentclientid, (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.consignmentclientid),
           t.destroyeddate, t.destructioncertificateid, t.weight, t.signedtext,
           t.trafficlightid,
           (SELECT x.destructioncertificatestatusname FROM dbo.destructioncertificatestatus x
            WHERE x.destructioncertificatestatusid = t.destructioncertificatestatusid),
           t.destructioncertificatestatusid, t.salesorderno
    FROM dbo.destructioncertificate t
    WHERE ($1 IS NULL OR t.certificatenotext ILIKE '%' || $1 || '%')
      AND ($2 IS NULL OR t.assettypeid = $2)
      AND ($3 IS NULL OR t.consignmentclientid = $3)
      AND ($4 IS NULL OR t.destroyeddate >= $4)
      AND ($5 IS NULL OR t.destroyeddate <= $5)
      AND ($6 IS NULL OR t.destructioncertificatestatusid = $6)
      AND ($7 IS NULL OR t.salesorderno = $7)
    ORDER BY t.destructioncertificateid
$$;
