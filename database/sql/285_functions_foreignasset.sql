-- Foreign assets (screens SalesOrderLine_ForeignAssetPendingSummary/PendingBreakdown/ConfirmedSummary.List,
-- ForeignAssetActionImport.Details and the e-mail jobs they queue), written by hand. A consignment order line
-- in stock is a foreign asset when its match type says so (Foreign Asset Pending 4 / Confirmed 10) or it is
-- flagged foreign (check-in marks them). It is pending while
-- its foreign asset status (Enums.ForeignAssetStatus) is up to Decision In Progress (4), confirmed from
-- Originator Email Not Sent (5) on or with match type 10; the originator is the owner client.
-- 210_functions_silos.sql leaves these procedures to this file.

ALTER TABLE dbo.foreignassetstatus ADD COLUMN IF NOT EXISTS foreignassetstatusname text;
INSERT INTO dbo.foreignassetstatus (foreignassetstatusid, foreignassetstatusname) VALUES
    (1, 'Consignment Email Not Sent'), (2, 'Consignment Email Sent'), (3, 'Consignment Import In Progress'),
    (4, 'Consignment Decision In Progress'), (5, 'Originator Email Not Sent'), (6, 'Originator Email Sent'),
    (7, 'Originator Notification Expired'), (8, 'Approved For Destruction'), (9, 'Approved For Dispatch')
ON CONFLICT (foreignassetstatusid) DO NOTHING;

-- The staged rows of an action file (ExcelImport_ForeignAssetAction.Editor bulk-copies them in the file's case).
ALTER TABLE dbo.foreignassetactionimport
    ADD COLUMN IF NOT EXISTS "RowNo" integer,
    ADD COLUMN IF NOT EXISTS "AssetSerialNo" varchar(25),
    ADD COLUMN IF NOT EXISTS "ActionText" varchar(1000),
    ADD COLUMN IF NOT EXISTS "IsValid" boolean,
    ADD COLUMN IF NOT EXISTS "ErrorMessage" varchar(1000),
    ADD COLUMN IF NOT EXISTS "ConsignmentClientID" integer;

CREATE FUNCTION dbo.ForeignAsset_OwnerClientID(l dbo.salesorderline)
RETURNS integer LANGUAGE sql STABLE AS $$
    SELECT coalesce(l.originatorclientid, l.ownerclientid, (SELECT a.ownerclientid FROM dbo.asset a WHERE a.assetid = l.assetid))
$$;

-- 'P' pending, 'C' confirmed, NULL not a foreign asset in stock.
CREATE FUNCTION dbo.ForeignAsset_State(l dbo.salesorderline)
RETURNS text LANGUAGE sql STABLE AS $$
    SELECT CASE
        WHEN l.checkedindate IS NULL OR l.destroyeddate IS NOT NULL OR l.dispatcheddate IS NOT NULL OR coalesce(l.isdestroyed, false)
            THEN NULL
        WHEN l.assetmatchtypeid = 11 THEN NULL -- decided not foreign (Added At Check In Ex Foreign Asset)
        WHEN NOT (coalesce(l.assetmatchtypeid IN (4, 10), false) OR coalesce(l.isforeignasset, false)) THEN NULL
        WHEN l.assetmatchtypeid = 10 OR coalesce(l.foreignassetstatusid, 1) >= 5 THEN 'C'
        ELSE 'P' END
$$;

CREATE FUNCTION dbo.ForeignAsset_HasRecipient(clientid integer)
RETURNS boolean LANGUAGE sql STABLE AS $$
    SELECT EXISTS (SELECT 1 FROM dbo.contact c WHERE c.clientid = $1 AND coalesce(c.isactive, true)
                   AND c.isforeignassetrecipient AND nullif(btrim(c.emailaddress), '') IS NOT NULL)
$$;

-- Keeps the client's action import counts (read by Client_ImportCount) in step with its staged rows.
CREATE FUNCTION dbo.ForeignAssetActionImport_Count(clientid integer)
RETURNS void LANGUAGE sql AS $$
    UPDATE dbo.client c SET foreignassetactionimport_validcount = n.valid, foreignassetactionimport_invalidcount = n.invalid,
        hasforeignassetactionimport_validimport = n.valid > 0, hasforeignassetactionimport_invalidimport = n.invalid > 0,
        hasnoforeignassetactionimport = n.valid + n.invalid = 0
    FROM (SELECT count(*) FILTER (WHERE i."IsValid")::int AS valid, count(*) FILTER (WHERE NOT coalesce(i."IsValid", false))::int AS invalid
          FROM dbo.foreignassetactionimport i WHERE i."ConsignmentClientID" = $1) n
    WHERE c.clientid = $1;
$$;

CREATE TYPE dbo."usp_getsalesorderline_foreignassetpendingsummarylist_row" AS ("consignmentclientid" integer, "consignmentclientname" text, "foreignassetpendingcount" integer, "consignmentdecisioninprogresscount" integer, "consignmentemailnotsentcount" integer, "consignmentemailsentcount" integer, "consignmentimportinprogresscount" integer, "hasconsignmentdecisioninprogress" boolean, "hasconsignmentemailnotsent" boolean, "hasconsignmentimportinprogress" boolean, "isimportable" boolean, "hasnoactiveforeignassetrecipient" boolean, "hasactiveforeignassetrecipient" boolean);
CREATE FUNCTION dbo.usp_GetSalesOrderLine_ForeignAssetPendingSummaryList(ConsignmentClientID integer DEFAULT NULL,
        HasConsignmentEmailNotSent boolean DEFAULT NULL, HasActiveForeignAssetRecipient boolean DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_foreignassetpendingsummarylist_row" LANGUAGE sql STABLE AS $$
    SELECT s.consignmentclientid, s.clientname, s.pending, s.decision, s.notsent, s.sent, s.import,
           s.decision > 0, s.notsent > 0, s.import > 0, s.import = 0, NOT s.recipient, s.recipient
    FROM (SELECT l.consignmentclientid, c.clientname, count(*)::int AS pending,
                 count(*) FILTER (WHERE l.foreignassetstatusid = 4)::int AS decision,
                 count(*) FILTER (WHERE coalesce(l.foreignassetstatusid, 1) = 1)::int AS notsent,
                 count(*) FILTER (WHERE l.foreignassetstatusid = 2)::int AS sent,
                 (SELECT count(*) FROM dbo.foreignassetactionimport i WHERE i."ConsignmentClientID" = l.consignmentclientid)::int AS import,
                 dbo.ForeignAsset_HasRecipient(l.consignmentclientid) AS recipient
          FROM dbo.salesorderline l JOIN dbo.client c ON c.clientid = l.consignmentclientid
          WHERE dbo.ForeignAsset_State(l) = 'P' AND ($1 IS NULL OR l.consignmentclientid = $1)
          GROUP BY l.consignmentclientid, c.clientname) s
    WHERE (NOT coalesce($2, false) OR s.notsent > 0) AND (NOT coalesce($3, false) OR s.recipient)
    ORDER BY s.clientname
$$;

CREATE TYPE dbo."usp_getsalesorderline_foreignassetpendinglist_row" AS ("assetmodelname" text, "assetserialno" text, "assettypename" text, "badgeclientname" text, "compositedeliverydate" date, "consignmentclientname" text, "foreignassetconsignmentclientemailsentdatetime" timestamp, "foreignassetstatusname" text, "labelclientname" text, "locationname" text, "manufacturername" text, "manufacturerserialno" text, "manufactureyear" integer, "moduleserialno" text, "originatorclientname" text, "salesorderlineid" integer, "salesorderno" integer, "assetid" integer, "assettypeid" integer, "consignmentclientid" integer, "foreignassetstatusid" integer, "locationid" integer, "salesorderid" integer, "trafficlightid" integer);
CREATE FUNCTION dbo.usp_GetSalesOrderLine_ForeignAssetPendingList(AssetSerialNo text DEFAULT NULL, AssetTypeID integer DEFAULT NULL,
        ConsignmentClientID integer DEFAULT NULL, LocationID integer DEFAULT NULL, SalesOrderID integer DEFAULT NULL,
        ForeignAssetStatusID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_foreignassetpendinglist_row" LANGUAGE sql STABLE AS $$
    SELECT coalesce(l.assetmodelname, (SELECT m.assetmodelname FROM dbo.assetmodel m WHERE m.assetmodelid = l.assetmodelid)),
           l.assetserialno,
           coalesce(l.assettypename, (SELECT t.assettypename FROM dbo.assettype t WHERE t.assettypeid = l.assettypeid)),
           (SELECT c.clientname FROM dbo.client c WHERE c.clientid = l.badgeclientid), coalesce(l.compositedeliverydate, l.checkedindate),
           (SELECT c.clientname FROM dbo.client c WHERE c.clientid = l.consignmentclientid), l.foreignassetconsignmentclientemailsentdatetime,
           (SELECT s.foreignassetstatusname FROM dbo.foreignassetstatus s WHERE s.foreignassetstatusid = coalesce(l.foreignassetstatusid, 1)),
           (SELECT c.clientname FROM dbo.client c WHERE c.clientid = l.labelclientid),
           (SELECT x.locationname FROM dbo.location x WHERE x.locationid = l.locationid),
           (SELECT m.manufacturername FROM dbo.manufacturer m WHERE m.manufacturerid = l.manufacturerid),
           coalesce(l.manufacturerserialno, a.manufacturerserialno), l.manufactureyear, coalesce(l.moduleserialno, a.moduleserialno),
           (SELECT c.clientname FROM dbo.client c WHERE c.clientid = dbo.ForeignAsset_OwnerClientID(l)),
           l.salesorderlineid, (SELECT o.salesorderno FROM dbo.salesorder o WHERE o.salesorderid = l.salesorderid),
           l.assetid, l.assettypeid, l.consignmentclientid, coalesce(l.foreignassetstatusid, 1), l.locationid, l.salesorderid, l.trafficlightid
    FROM dbo.salesorderline l LEFT JOIN dbo.asset a ON a.assetid = l.assetid -- its serial numbers are its asset's
    WHERE dbo.ForeignAsset_State(l) = 'P'
      AND ($1 IS NULL OR upper(l.assetserialno) = upper($1)) AND ($2 IS NULL OR l.assettypeid = $2)
      AND ($3 IS NULL OR l.consignmentclientid = $3) AND ($4 IS NULL OR l.locationid = $4)
      AND ($5 IS NULL OR l.salesorderid = $5) AND ($6 IS NULL OR coalesce(l.foreignassetstatusid, 1) = $6)
    ORDER BY l.salesorderlineid
$$;

CREATE TYPE dbo."usp_getsalesorderline_foreignassetconfirmedsummarylist_row" AS ("foreignassetconfirmedcount" integer, "originatorclientid" integer, "originatorclientname" text, "originatoremailnotsentcount" integer, "originatoremailsentcount" integer, "hasoriginatoremailnotsent" boolean, "approvedfordestructioncount" integer, "approvedfordispatchcount" integer, "hasoriginatoremailsent" boolean, "originatordaysexpiredcount" integer, "hasnoactiveforeignassetrecipient" boolean, "hasactiveforeignassetrecipient" boolean);
CREATE FUNCTION dbo.usp_GetSalesOrderLine_ForeignAssetConfirmedSummaryList(OriginatorClientID integer DEFAULT NULL,
        HasOriginatorEmailNotSent boolean DEFAULT NULL, HasActiveForeignAssetRecipient boolean DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_foreignassetconfirmedsummarylist_row" LANGUAGE sql STABLE AS $$
    SELECT s.confirmed, s.originatorclientid, s.clientname, s.notsent, s.sent, s.notsent > 0, s.destruction, s.dispatch,
           s.sent > 0, s.expired, NOT s.recipient, s.recipient
    FROM (SELECT dbo.ForeignAsset_OwnerClientID(l) AS originatorclientid, c.clientname, count(*)::int AS confirmed,
                 count(*) FILTER (WHERE coalesce(l.foreignassetstatusid, 5) <= 5)::int AS notsent,
                 count(*) FILTER (WHERE l.foreignassetstatusid = 6)::int AS sent,
                 count(*) FILTER (WHERE l.foreignassetstatusid = 7)::int AS expired,
                 count(*) FILTER (WHERE l.foreignassetstatusid = 8 OR coalesce(l.isdestructionapproved, false))::int AS destruction,
                 count(*) FILTER (WHERE l.foreignassetstatusid = 9 OR coalesce(l.isdispatchapproved, false))::int AS dispatch,
                 dbo.ForeignAsset_HasRecipient(dbo.ForeignAsset_OwnerClientID(l)) AS recipient
          FROM dbo.salesorderline l JOIN dbo.client c ON c.clientid = dbo.ForeignAsset_OwnerClientID(l)
          WHERE dbo.ForeignAsset_State(l) = 'C' AND ($1 IS NULL OR dbo.ForeignAsset_OwnerClientID(l) = $1)
          GROUP BY 1, c.clientname) s
    WHERE (NOT coalesce($2, false) OR s.notsent > 0) AND (NOT coalesce($3, false) OR s.recipient)
    ORDER BY s.clientname
$$;

CREATE FUNCTION dbo.usp_ProcessSalesOrderLine_ForeignAssetConsignmentClientEmailSent(SalesOrderLineID integer DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$
    UPDATE dbo.salesorderline l SET foreignassetstatusid = 2, foreignassetconsignmentclientemailsentdatetime = localtimestamp
    WHERE l.salesorderlineid = $1 AND coalesce(l.foreignassetstatusid, 1) <= 2;
$$;

CREATE FUNCTION dbo.usp_ProcessSalesOrderLine_ForeignAssetOriginatorClientEmailSent(SalesOrderLineID integer DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$
    UPDATE dbo.salesorderline l SET foreignassetstatusid = 6, foreignassetoriginatorclientemailsentdatetime = localtimestamp
    WHERE l.salesorderlineid = $1 AND coalesce(l.foreignassetstatusid, 5) <= 6;
$$;

-- The active foreign asset notification contacts of a client.
CREATE TYPE dbo."usp_getforeignasset_consignmentrecipientlist_row" AS ("consignmentclientid" integer, "displayname" text, "emailaddress" text, "isbcc" boolean, "iscc" boolean, "isexternal" boolean);
CREATE FUNCTION dbo.usp_GetForeignAsset_ConsignmentRecipientList(ConsignmentClientID integer DEFAULT NULL, IsExternal boolean DEFAULT NULL)
RETURNS SETOF dbo."usp_getforeignasset_consignmentrecipientlist_row" LANGUAGE sql STABLE AS $$
    SELECT c.clientid, coalesce(c.contactname, btrim(concat(c.firstname, ' ', c.lastname))), c.emailaddress, false, coalesce(c.iscc, false), true
    FROM dbo.contact c
    WHERE c.clientid = $1 AND coalesce(c.isactive, true) AND c.isforeignassetrecipient AND nullif(btrim(c.emailaddress), '') IS NOT NULL
    ORDER BY c.contactid
$$;

CREATE TYPE dbo."usp_getforeignasset_originatorrecipientlist_row" AS ("displayname" text, "emailaddress" text, "isbcc" boolean, "iscc" boolean, "originatorclientid" integer, "isexternal" boolean);
CREATE FUNCTION dbo.usp_GetForeignAsset_OriginatorRecipientList(OriginatorClientID integer DEFAULT NULL, IsExternal boolean DEFAULT NULL)
RETURNS SETOF dbo."usp_getforeignasset_originatorrecipientlist_row" LANGUAGE sql STABLE AS $$
    SELECT r.displayname, r.emailaddress, r.isbcc, r.iscc, r.consignmentclientid, r.isexternal
    FROM dbo.usp_GetForeignAsset_ConsignmentRecipientList($1, $2) r
$$;

CREATE FUNCTION dbo.usp_ProcessForeignAssetActionImport_Delete(ConsignmentClientID integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    DELETE FROM dbo.foreignassetactionimport i WHERE i."ConsignmentClientID" = $1;
    PERFORM dbo.ForeignAssetActionImport_Count($1);
END $$;

CREATE FUNCTION dbo.usp_ProcessForeignAssetActionImport_DeleteInvalid(ConsignmentClientID integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    DELETE FROM dbo.foreignassetactionimport i WHERE i."ConsignmentClientID" = $1 AND NOT coalesce(i."IsValid", false);
    PERFORM dbo.ForeignAssetActionImport_Count($1);
END $$;

-- A row is valid when it has a serial number given once in the file, naming a pending foreign asset of the
-- client, and an action text.
CREATE FUNCTION dbo.usp_ProcessForeignAssetActionImport_Validate(ConsignmentClientID integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    UPDATE dbo.foreignassetactionimport i SET "AssetSerialNo" = nullif(btrim(i."AssetSerialNo"), ''),
        "ActionText" = nullif(btrim(i."ActionText"), '')
    WHERE i."ConsignmentClientID" = $1;
    UPDATE dbo.foreignassetactionimport i SET "ErrorMessage" = CASE
        WHEN i."AssetSerialNo" IS NULL THEN 'The serial number is required'
        WHEN i."ActionText" IS NULL THEN 'The action text is required'
        WHEN (SELECT count(*) FROM dbo.foreignassetactionimport d WHERE d."ConsignmentClientID" = $1
              AND upper(d."AssetSerialNo") = upper(i."AssetSerialNo")) > 1 THEN 'The serial number is in the file more than once'
        WHEN NOT EXISTS (SELECT 1 FROM dbo.salesorderline l WHERE upper(l.assetserialno) = upper(i."AssetSerialNo")
                         AND l.consignmentclientid = $1 AND dbo.ForeignAsset_State(l) = 'P')
            THEN 'The serial number is not a pending foreign asset of this client'
        END
    WHERE i."ConsignmentClientID" = $1;
    UPDATE dbo.foreignassetactionimport i SET "IsValid" = i."ErrorMessage" IS NULL WHERE i."ConsignmentClientID" = $1;
    PERFORM dbo.ForeignAssetActionImport_Count($1);
END $$;

CREATE TYPE dbo."usp_getforeignassetaction_validimport_row" AS ("actiontext" text, "assetserialno" text, "rowno" integer, "consignmentclientid" integer, "importforeignassetactionid" integer);
CREATE FUNCTION dbo.usp_GetForeignAssetAction_ValidImport(ConsignmentClientID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getforeignassetaction_validimport_row" LANGUAGE sql STABLE AS $$
    SELECT i."ActionText", i."AssetSerialNo", i."RowNo", i."ConsignmentClientID", i.foreignassetactionimportid
    FROM dbo.foreignassetactionimport i
    WHERE i."ConsignmentClientID" = $1 AND i."IsValid"
    ORDER BY i."RowNo"
$$;

CREATE TYPE dbo."usp_getforeignassetaction_invalidimport_row" AS ("actiontext" text, "assetserialno" text, "rowno" integer, "consignmentclientid" integer, "importforeignassetactionid" integer, "errormessage" text, "shorterrormessage" text);
CREATE FUNCTION dbo.usp_GetForeignAssetAction_InvalidImport(ConsignmentClientID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getforeignassetaction_invalidimport_row" LANGUAGE sql STABLE AS $$
    SELECT i."ActionText", i."AssetSerialNo", i."RowNo", i."ConsignmentClientID", i.foreignassetactionimportid,
           i."ErrorMessage", left(i."ErrorMessage", 100)
    FROM dbo.foreignassetactionimport i
    WHERE i."ConsignmentClientID" = $1 AND NOT coalesce(i."IsValid", false)
    ORDER BY i."RowNo"
$$;

-- The valid rows' action texts go on the client's pending foreign assets, whose decision is then in progress; each
-- distinct text of the client is a ForeignAssetAction row, whose id is the lines' action text id.
CREATE FUNCTION dbo.usp_ProcessForeignAssetAction_Commit(ConsignmentClientID integer DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    IF EXISTS (SELECT 1 FROM dbo.foreignassetactionimport i WHERE i."ConsignmentClientID" = $1 AND NOT coalesce(i."IsValid", false)) THEN
        RAISE EXCEPTION '*All invalid rows must be resolved or discarded before Action Text can be added to the Asset(s)';
    END IF;
    INSERT INTO dbo.foreignassetaction (consignmentclientid, actiontext)
    SELECT DISTINCT $1, i."ActionText" FROM dbo.foreignassetactionimport i
    WHERE i."ConsignmentClientID" = $1 AND i."IsValid"
      AND NOT EXISTS (SELECT 1 FROM dbo.foreignassetaction x WHERE x.consignmentclientid = $1 AND x.actiontext = i."ActionText");
    UPDATE dbo.salesorderline l SET foreignassetactiontext = i."ActionText", foreignassetactionfulltext = i."ActionText",
        shortforeignassetactiontext = left(i."ActionText", 50), foreignassetstatusid = 4,
        foreignassetactiontextid = (SELECT min(x.foreignassetactionid) FROM dbo.foreignassetaction x
                                    WHERE x.consignmentclientid = $1 AND x.actiontext = i."ActionText")
    FROM dbo.foreignassetactionimport i
    WHERE i."ConsignmentClientID" = $1 AND i."IsValid" AND upper(l.assetserialno) = upper(i."AssetSerialNo")
      AND l.consignmentclientid = $1 AND dbo.ForeignAsset_State(l) = 'P';
    DELETE FROM dbo.foreignassetactionimport i WHERE i."ConsignmentClientID" = $1;
    PERFORM dbo.ForeignAssetActionImport_Count($1);
END $$;

-- Foreign Assets (Dispatch and Destruction): the confirmed foreign assets counted per originator, consignment
-- client and asset type.
CREATE TYPE dbo."usp_getsalesorderline_foreignassetdispatchdestructionlist_row" AS ("approvedfordispatchcount" integer, "assettypeid" integer, "assettypename" text, "consignmentclientid" integer, "consignmentclientname" text, "originatorclientid" integer, "originatorclientname" text, "originatoremailsentcount" integer, "hasdropdown" boolean, "originatordaysexpiredcount" integer);
CREATE FUNCTION dbo.usp_GetSalesOrderLine_ForeignAssetDispatchDestructionList(OriginatorClientID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_foreignassetdispatchdestructionlist_row" LANGUAGE sql STABLE AS $$
    SELECT g.dispatch, g.assettypeid, (SELECT t.assettypename FROM dbo.assettype t WHERE t.assettypeid = g.assettypeid),
           g.consignmentclientid, (SELECT c.clientname FROM dbo.client c WHERE c.clientid = g.consignmentclientid),
           g.originatorclientid, (SELECT c.clientname FROM dbo.client c WHERE c.clientid = g.originatorclientid), g.sent, true, g.expired
    FROM (SELECT dbo.ForeignAsset_OwnerClientID(l) AS originatorclientid, l.consignmentclientid, l.assettypeid,
                 count(*) FILTER (WHERE l.foreignassetstatusid = 9 OR coalesce(l.isdispatchapproved, false))::int AS dispatch,
                 count(*) FILTER (WHERE l.foreignassetstatusid = 6)::int AS sent,
                 count(*) FILTER (WHERE l.foreignassetstatusid = 7)::int AS expired
          FROM dbo.salesorderline l
          WHERE dbo.ForeignAsset_State(l) = 'C' AND ($1 IS NULL OR dbo.ForeignAsset_OwnerClientID(l) = $1)
          GROUP BY 1, 2, 3) g
    ORDER BY 7, 5, 3
$$;
