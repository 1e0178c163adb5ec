-- The conveyor (screens Config_ConveyorMode.Details, SalesOrderLine_Conveyor.List, AssetCheckIn.List,
-- ConveyorAsset.List, and the conveyor web service stand-in stubs/ConveyorWebService): the procedures that
-- read the conveyor mode with its flags, check in an asset sent by the conveyor, re-sort an asset to a lane,
-- list and empty the conveyor. Written by hand because they join several tables; 210_functions_silos.sql
-- leaves these procedures to this file. Seed rows: the modes of Enums.ConveyorMode, the Error status of
-- Enums.ConveyorStatus, and four lanes (error, unknown owner, other owner, other stock cage parameters).

-- Remote server 6: the conveyor web service (WebServiceHelper.GetRootURL, ExpireAllCache; the API Testing
-- screen's calls). Points at this machine's stand-in (stubs/ConveyorWebService); setup.sh keeps host and
-- port current (--conveyor-host/--conveyor-port).
INSERT INTO dbo.RemoteServerType (ServerTypeID, ServerTypeName) VALUES (6, 'Web Service')
ON CONFLICT (ServerTypeID) DO NOTHING;
INSERT INTO dbo.RemoteServer (RemoteServerID, ServerTypeID, AdminName, DisplayName, ServerName, Port, IsSecure, IsSystem)
VALUES (6, 6, 'WebService', 'Conveyor Web Service', :'conveyor_host', (:'conveyor_port')::integer, false, true)
ON CONFLICT (RemoteServerID) DO UPDATE SET ServerName = EXCLUDED.ServerName, Port = EXCLUDED.Port;

INSERT INTO dbo."conveyormode" ("conveyormodeid", "modename", "ischeckin", "ispostcheckinresort", "isstocktakeresort", "isdispatchpick", "isdispatchpalletresort", "isconveyoroutput") VALUES
    (1, 'Check In', true, false, false, false, false, false),
    (2, 'Post Check In Re-Sort', false, true, false, false, false, true),
    (3, 'Stocktake Re-Sort', false, false, true, false, false, true),
    (4, 'Dispatch Pick', false, false, false, true, false, true),
    (5, 'Dispatch Pallet Re-Sort', false, false, false, false, true, true)
ON CONFLICT ("conveyormodeid") DO NOTHING;
DO $$ BEGIN PERFORM setval(pg_get_serial_sequence('dbo."conveyormode"', 'conveyormodeid'), (SELECT max("conveyormodeid") FROM dbo."conveyormode")); END $$;

INSERT INTO dbo."conveyorstatus" ("conveyorstatusid", "conveyorstatusname") VALUES (3, 'Error')
ON CONFLICT ("conveyorstatusid") DO NOTHING;

INSERT INTO dbo."conveyorlane" ("conveyorlaneid", "laneno", "iserror", "isunknownowner", "isotherowner", "isotheroutput") VALUES
    (1, '1', true, false, false, false),
    (2, '2', false, true, false, false),
    (3, '3', false, false, true, false),
    (4, '4', false, false, false, true)
ON CONFLICT ("conveyorlaneid") DO NOTHING;
DO $$ BEGIN PERFORM setval(pg_get_serial_sequence('dbo."conveyorlane"', 'conveyorlaneid'), (SELECT max("conveyorlaneid") FROM dbo."conveyorlane")); END $$;

-- A lane for its editor (ConveyorLane.Editor reads the lane number as a number).
CREATE TYPE dbo."usp_getconveyorlane_row" AS ("conveyorlaneid" integer, "laneno" integer, "iserror" boolean, "isotheroutput" boolean, "isotherowner" boolean, "isworkreqatcheckin" boolean, "isunknownowner" boolean, "isdisposal" boolean, "isforeignassetorunknown" boolean, "isquarantineorstorage" boolean, "istriagerefubishment" boolean, "isthn" boolean);
CREATE FUNCTION dbo."usp_getconveyorlane"("conveyorlaneid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getconveyorlane_row" LANGUAGE sql STABLE AS $$
    SELECT t."conveyorlaneid", t."laneno"::integer, t."iserror", t."isotheroutput", t."isotherowner", t."isworkreqatcheckin",
           t."isunknownowner", t."isdisposal", t."isforeignassetorunknown", t."isquarantineorstorage", t."istriagerefubishment", t."isthn"
    FROM dbo."conveyorlane" t
    WHERE ($1 IS NULL OR t."conveyorlaneid" = $1)
    ORDER BY t."conveyorlaneid"
$$;

-- The colours of the traffic lights the API Testing screen and the API call lists show (green, amber, red,
-- blue, yellow), where the lookup rows have none yet.
UPDATE dbo."trafficlight" AS t SET "backcolorhex" = v.b, "forecolorhex" = v.f
FROM (VALUES (1, '00B050', 'FFFFFF'), (2, 'FFC000', '000000'), (3, 'FF0000', 'FFFFFF'), (4, '0070C0', 'FFFFFF'), (5, 'FFFF00', '000000')) AS v (id, b, f)
WHERE t."trafficlightid" = v.id AND t."backcolorhex" IS NULL;

-- The settings row with the flags and name of its mode, the number of lanes and owner lanes, and the
-- stocktake, stocktake ref and stock cage (or dispatch pallet) of each re-sort place it keeps.
CREATE TYPE dbo."usp_getconfig_conveyormode_row" AS ("conveyormodeid" integer, "ischeckin" boolean, "ispostcheckinresort" boolean, "configid" integer, "deliverypalletstocklocationname" text, "postcheckinstockcagestocklocationname" text, "conveyorlanecount" integer, "conveyorlaneownerclientcount" integer, "conveyormodename" text, "dispatchpickdispatchorderid" integer, "dispatchpickstockcagestocklocationid" integer, "isdispatchpick" boolean, "isstocktakeresort" boolean, "stocktakeresortstocktakeid" integer, "dispatchpickstockcagestocklocationname" text, "postcheckinresortstocktakeid" integer, "postcheckinresortstocktakeref" text, "stocktakeresortstocktakeref" text, "postcheckinstocktakestocklocationid" integer, "stocktakeresortstocktakestocklocationid" integer, "stocktakeresortstockcagestocklocationname" text, "dispatchpalletresortdispatchpalletname" text, "dispatchpalletresortstocktakeid" integer, "dispatchpalletresortstocktakeref" text, "dispatchpalletresortstocktakestocklocationid" integer, "isdispatchpalletresort" boolean, "isthn" boolean);
CREATE FUNCTION dbo."usp_getconfig_conveyormode"("configid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getconfig_conveyormode_row" LANGUAGE sql STABLE AS $$
    SELECT t."conveyormodeid", coalesce(m."ischeckin", false), coalesce(m."ispostcheckinresort", false), t."configid",
           t."deliverypalletstocklocationname", pl."stocklocationname",
           (SELECT count(*)::int FROM dbo."conveyorlane"), (SELECT count(*)::int FROM dbo."conveyorlaneownerclient"),
           m."modename", t."dispatchpickdispatchorderid", t."dispatchpickstockcagestocklocationid",
           coalesce(m."isdispatchpick", false), coalesce(m."isstocktakeresort", false), sl."stocktakeid",
           (SELECT x."locationname" FROM dbo."location" x WHERE x."locationid" = t."dispatchpickstockcagestocklocationid"), pl."stocktakeid",
           (SELECT x."stocktakeref" FROM dbo."stocktake" x WHERE x."stocktakeid" = pl."stocktakeid"),
           (SELECT x."stocktakeref" FROM dbo."stocktake" x WHERE x."stocktakeid" = sl."stocktakeid"),
           t."postcheckinstocktakestocklocationid", t."stocktakeresortstocktakestocklocationid",
           sl."stocklocationname", dl."stocklocationname", dl."stocktakeid",
           (SELECT x."stocktakeref" FROM dbo."stocktake" x WHERE x."stocktakeid" = dl."stocktakeid"),
           t."dispatchpalletresortstocktakestocklocationid", coalesce(m."isdispatchpalletresort", false), t."isthn"
    FROM dbo."config" t
    LEFT JOIN dbo."conveyormode" m ON m."conveyormodeid" = t."conveyormodeid"
    LEFT JOIN dbo."stocktakestocklocation" pl ON pl."stocktakestocklocationid" = t."postcheckinstocktakestocklocationid"
    LEFT JOIN dbo."stocktakestocklocation" sl ON sl."stocktakestocklocationid" = t."stocktakeresortstocktakestocklocationid"
    LEFT JOIN dbo."stocktakestocklocation" dl ON dl."stocktakestocklocationid" = t."dispatchpalletresortstocktakestocklocationid"
    WHERE ($1 IS NULL OR t."configid" = $1)
    ORDER BY t."configid"
$$;

-- Conveyor Settings' Save: the mode and its places; a check-in delivery pallet must be a known delivery pallet.
CREATE FUNCTION dbo."usp_processconfig_conveyormodeid"("conveyormodeid" integer DEFAULT NULL, "deliverypalletstocklocationname" text DEFAULT NULL, INOUT "configid" integer DEFAULT NULL, "dispatchpickdispatchorderid" integer DEFAULT NULL, "dispatchpickstockcagestocklocationid" integer DEFAULT NULL, "stocktakeresortstocktakestocklocationid" integer DEFAULT NULL, "postcheckinstocktakestocklocationid" integer DEFAULT NULL, "dispatchpalletresortstocktakestocklocationid" integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF nullif(btrim($2), '') IS NOT NULL AND NOT EXISTS (SELECT 1 FROM dbo."stocklocation" p
            WHERE p."stocklocationtypeid" = 2 AND upper(p."stocklocationname") = upper(btrim($2))) THEN
        RAISE EXCEPTION '*Delivery Pallet ''%'' does not exist', btrim($2);
    END IF;
    IF $3 IS NULL OR $3 = 0 THEN
        "usp_processconfig_conveyormodeid"."configid" := (SELECT min(c."configid") FROM dbo."config" c);
    END IF;
    IF $3 IS NULL OR $3 = 0 THEN
        INSERT INTO dbo."config" AS t ("conveyormodeid", "deliverypalletstocklocationname", "dispatchpickdispatchorderid", "dispatchpickstockcagestocklocationid", "stocktakeresortstocktakestocklocationid", "postcheckinstocktakestocklocationid", "dispatchpalletresortstocktakestocklocationid") VALUES ($1, $2, $4, $5, $6, $7, $8) RETURNING t."configid" INTO "usp_processconfig_conveyormodeid"."configid";
    ELSE
        UPDATE dbo."config" AS t SET "conveyormodeid" = $1, "deliverypalletstocklocationname" = $2, "dispatchpickdispatchorderid" = $4, "dispatchpickstockcagestocklocationid" = $5, "stocktakeresortstocktakestocklocationid" = $6, "postcheckinstocktakestocklocationid" = $7, "dispatchpalletresortstocktakestocklocationid" = $8 WHERE t."configid" = $3;
    END IF;
END $$;

-- What the conveyor web service reads of the settings: the mode by id and name, the check-in pallet.
CREATE TYPE dbo."usp_getconfig_conveyorwebdetails_row" AS ("configid" integer, "stocktakefullname" text, "stocktakeid" integer, "stocktakestocklocationid" integer, "stocklocationname" text, "conveyormodename" text, "dispatchpickstockcagestocklocationid" integer, "dispatchpickdispatchorderid" integer, "dispatchpickstockcagestocklocationname" text, "dispatchpickdispatchordernotext" text, "conveyormodeid" integer, "deliverypalletstocklocationid" integer, "deliverypalletstocklocationname" text);
CREATE FUNCTION dbo."usp_getconfig_conveyorwebdetails"("configid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getconfig_conveyorwebdetails_row" LANGUAGE sql STABLE AS $$
    SELECT t."configid", t."stocktakefullname", t."stocktakeid", t."stocktakestocklocationid", t."stocklocationname",
           m."modename", t."dispatchpickstockcagestocklocationid", t."dispatchpickdispatchorderid",
           (SELECT x."locationname" FROM dbo."location" x WHERE x."locationid" = t."dispatchpickstockcagestocklocationid"), t."dispatchpickdispatchordernotext", t."conveyormodeid",
           t."deliverypalletstocklocationid", t."deliverypalletstocklocationname"
    FROM dbo."config" t
    LEFT JOIN dbo."conveyormode" m ON m."conveyormodeid" = t."conveyormodeid"
    WHERE ($1 IS NULL OR t."configid" = $1)
    ORDER BY t."configid"
$$;

-- The lane an asset goes to. Checking in: its owner's lane, else the unknown owner lane (no owner), else
-- the other owner lane. Re-sorting: the lane of the stock cage parameters of the mode for the asset's stock
-- cage, else the other stock cage parameters lane. NULL when no such lane is set up.
CREATE FUNCTION dbo.fn_ConveyorLaneNo(AssetID integer, ConveyorModeID integer, IsCheckIn boolean)
RETURNS text LANGUAGE plpgsql STABLE AS $$
DECLARE
    v_owner integer;
    v_cage integer;
    v_lane text;
BEGIN
    SELECT coalesce(a.OwnerClientID, a.CompositeOwnerClientID), a.StockCageStockLocationID INTO v_owner, v_cage
    FROM dbo.Asset a WHERE a.AssetID = fn_ConveyorLaneNo.AssetID;
    IF fn_ConveyorLaneNo.IsCheckIn THEN
        SELECT l.LaneNo INTO v_lane FROM dbo.ConveyorLaneOwnerClient o JOIN dbo.ConveyorLane l ON l.ConveyorLaneID = o.ConveyorLaneID
        WHERE o.OwnerClientID = v_owner ORDER BY o.ConveyorLaneOwnerClientID LIMIT 1;
        IF v_lane IS NULL THEN
            SELECT l.LaneNo INTO v_lane FROM dbo.ConveyorLane l
            WHERE (v_owner IS NULL AND l.IsUnknownOwner) OR (v_owner IS NOT NULL AND l.IsOtherOwner)
            ORDER BY l.ConveyorLaneID LIMIT 1;
        END IF;
    ELSE
        SELECT l.LaneNo INTO v_lane FROM dbo.ConveyorOutput o JOIN dbo.ConveyorLane l ON l.ConveyorLaneID = o.ConveyorLaneID
        WHERE o.ConveyorModeID = fn_ConveyorLaneNo.ConveyorModeID AND o.StockCageStockLocationID = v_cage LIMIT 1;
        IF v_lane IS NULL THEN
            SELECT l.LaneNo INTO v_lane FROM dbo.ConveyorLane l WHERE l.IsOtherOutput ORDER BY l.ConveyorLaneID LIMIT 1;
        END IF;
    END IF;
    RETURN v_lane;
END $$;

-- The outcome columns of an API call (AssetCheckIn or ConveyorAsset row): status Success, Warning or
-- Error (Enums.ConveyorStatus) with its traffic light (green, amber, red) and the messages cut short.
CREATE FUNCTION dbo.fn_ConveyorStatusID(ErrorMessage text, WarningMessage text)
RETURNS integer LANGUAGE sql IMMUTABLE AS $$
    SELECT CASE WHEN $1 IS NOT NULL THEN 3 WHEN $2 IS NOT NULL THEN 2 ELSE 1 END
$$;

-- Checks in the asset of an AssetCheckIn row (saved by usp_SaveAssetCheckIn from the conveyor's call):
-- in Check In mode the asset is checked in through usp_ProcessSalesOrderLine_CheckIn onto the configured
-- delivery pallet (refused when it is no known delivery pallet; its order's expected line where there is one) with the
-- manufacturer and model (and the model's type) the row names, found by name, its line is put on the conveyor, and the row gets the lane it goes to; otherwise the row gets the error and the error lane.
-- Called again on a row checked in (AssetCheckInFileImport, once its photos are stored), it marks it complete.
CREATE FUNCTION dbo.usp_ProcessAssetCheckIn_Complete(INOUT AssetCheckinID integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
DECLARE
    r dbo.AssetCheckIn;
    v_mode dbo.ConveyorMode;
    v_pallet text;
    v_palletid integer;
    v_orderid integer;
    v_lineid integer;
    v_assetid integer;
    v_lane text;
    v_error text;
    v_warning text;
    v_status integer;
    v_model record;
BEGIN
    SELECT * INTO r FROM dbo.AssetCheckIn c WHERE c.AssetCheckInID = usp_ProcessAssetCheckIn_Complete.AssetCheckinID;
    IF NOT FOUND THEN
        RAISE EXCEPTION '*The asset check in % does not exist', usp_ProcessAssetCheckIn_Complete.AssetCheckinID;
    END IF;
    IF r.SalesOrderLineID IS NOT NULL THEN  -- checked in: AssetCheckInFileImport has stored its photos
        UPDATE dbo.AssetCheckIn c SET IsComplete = true WHERE c.AssetCheckInID = r.AssetCheckInID;
        RETURN;
    END IF;
    SELECT m.* INTO v_mode FROM dbo.Config c JOIN dbo.ConveyorMode m ON m.ConveyorModeID = c.ConveyorModeID ORDER BY c.ConfigID LIMIT 1;
    SELECT c.DeliveryPalletStockLocationName INTO v_pallet FROM dbo.Config c ORDER BY c.ConfigID LIMIT 1;
    SELECT p.StockLocationID, p.SalesOrderID INTO v_palletid, v_orderid FROM dbo.StockLocation p
    WHERE p.StockLocationTypeID = 2 AND upper(p.StockLocationName) = upper(btrim(v_pallet));

    IF NOT coalesce(v_mode.IsCheckIn, false) THEN
        v_error := 'The conveyor is not in Check In mode';
    ELSIF btrim(coalesce(r.AssetSerialNo, '')) = '' THEN
        v_error := 'An asset serial number is required';
    ELSIF v_palletid IS NULL THEN
        v_error := 'Delivery Pallet ' || coalesce(btrim(v_pallet), '') || ' does not exist';
    ELSE
        IF EXISTS (SELECT 1 FROM dbo.SalesOrderLine l WHERE l.IsConveyor AND upper(l.AssetSerialNo) = upper(btrim(r.AssetSerialNo))) THEN
            v_warning := 'Asset Serial No ' || btrim(r.AssetSerialNo) || ' was already on the conveyor';
            UPDATE dbo.SalesOrderLine l SET IsConveyor = false WHERE l.IsConveyor AND upper(l.AssetSerialNo) = upper(btrim(r.AssetSerialNo));
        END IF;
        SELECT m.SalesOrderLineID INTO v_lineid FROM dbo.usp_GetSalesOrderLine_AssetMatchTypeID(r.AssetSerialNo, SalesOrderID => v_orderid) m;
        SELECT m.AssetModelID, m.AssetTypeID INTO v_model FROM dbo.AssetModel m
        WHERE upper(m.AssetModelName) = upper(btrim(r.AssetModel)) ORDER BY m.AssetModelID LIMIT 1;
        v_lineid := dbo.usp_ProcessSalesOrderLine_CheckIn(AssetSerialNo => r.AssetSerialNo, ModuleSerialNo => r.ModuleSerialNo,
            ManufacturerID => (SELECT m.ManufacturerID FROM dbo.Manufacturer m WHERE upper(m.ManufacturerName) = upper(btrim(r.Manufacturer)) ORDER BY m.ManufacturerID LIMIT 1),
            AssetModelID => v_model.AssetModelID, AssetTypeID => v_model.AssetTypeID,
            ManufactureYear => r.ManufactureYear, ManufacturerSerialNo => r.ManufacturerSerialNo,
            AssetCheckInID => r.AssetCheckInID, WebUID => r.WebUID, SalesOrderID => v_orderid,
            DeliveryPalletStockLocationID => v_palletid, SalesOrderLineID => v_lineid);
        SELECT l.AssetID INTO v_assetid FROM dbo.SalesOrderLine l WHERE l.SalesOrderLineID = v_lineid;
        PERFORM dbo.usp_ProcessSalesOrderLine_CalcTotals(salesorderlineid => v_lineid); -- its status, order no, arrival date and owner, as the check-in screen's totals
        v_lane := dbo.fn_ConveyorLaneNo(v_assetid, v_mode.ConveyorModeID, true); -- by the owner the totals gave it
        IF v_lane IS NULL THEN
            v_error := 'No conveyor lane is set up for Asset Serial No ' || btrim(r.AssetSerialNo);
        END IF;
        UPDATE dbo.SalesOrderLine l SET IsConveyor = true, CheckedInDateTime = localtimestamp, WebUID = r.WebUID,
            ConveyorStockLocationName = 'Lane ' || coalesce(v_lane, '?')
        WHERE l.SalesOrderLineID = v_lineid;
    END IF;

    IF v_error IS NOT NULL THEN
        SELECT l.LaneNo INTO v_lane FROM dbo.ConveyorLane l WHERE l.IsError ORDER BY l.ConveyorLaneID LIMIT 1;
    END IF;
    v_status := dbo.fn_ConveyorStatusID(v_error, v_warning);
    UPDATE dbo.AssetCheckIn c SET LaneNo = v_lane, ErrorMessage = v_error, WarningMessage = v_warning,
        ShortErrorMessage = left(v_error, 50), ShortWarningMessage = left(v_warning, 50),
        SalesOrderLineID = v_lineid, AddedDateTime = coalesce(c.AddedDateTime, localtimestamp),
        DeliveryPalletStockLocationName = v_pallet, FilterConveyorStatusID = v_status, IsNotSuccess = v_status <> 1,
        ConveyorStatusName = (SELECT s.ConveyorStatusName FROM dbo.ConveyorStatus s WHERE s.ConveyorStatusID = v_status),
        TrafficLightID = CASE v_status WHEN 1 THEN 1 WHEN 2 THEN 2 ELSE 3 END,
        AssetModelID = a.AssetModelID, AssetTypeID = a.AssetTypeID, BadgeClientID = a.BadgeClientID, LabelClientID = a.LabelClientID
    FROM (SELECT 1) x LEFT JOIN dbo.Asset a ON a.AssetID = v_assetid
    WHERE c.AssetCheckInID = r.AssetCheckInID;
END $$;

-- Re-sorts an asset: records the call as a ConveyorAsset row (returned through ConveyorAssetID) with the
-- lane the asset goes to, or with the error and the error lane when the conveyor is in Check In mode or
-- the serial number is not known.
CREATE FUNCTION dbo.usp_ProcessConveyorLane_ByAssetSerialNo(AssetSerialNo text DEFAULT NULL, UniqueIdentifier text DEFAULT NULL,
        INOUT ConveyorAssetID integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
DECLARE
    v_mode dbo.ConveyorMode;
    v_assetid integer;
    v_lane text;
    v_error text;
    v_status integer;
BEGIN
    SELECT m.* INTO v_mode FROM dbo.Config c JOIN dbo.ConveyorMode m ON m.ConveyorModeID = c.ConveyorModeID ORDER BY c.ConfigID LIMIT 1;
    SELECT a.AssetID INTO v_assetid FROM dbo.Asset a
    WHERE upper(a.AssetSerialNo) = upper(btrim($1)) ORDER BY a.AssetID DESC LIMIT 1;
    IF v_mode.ConveyorModeID IS NULL OR v_mode.IsCheckIn THEN
        v_error := 'The conveyor is not in a Re-Sort mode';
    ELSIF v_assetid IS NULL THEN
        v_error := 'Asset Serial No ' || coalesce(btrim($1), '') || ' was not found';
    ELSE
        v_lane := dbo.fn_ConveyorLaneNo(v_assetid, v_mode.ConveyorModeID, false);
        IF v_lane IS NULL THEN
            v_error := 'No conveyor lane is set up for Asset Serial No ' || btrim($1);
        END IF;
    END IF;
    IF v_error IS NOT NULL THEN
        SELECT l.LaneNo INTO v_lane FROM dbo.ConveyorLane l WHERE l.IsError ORDER BY l.ConveyorLaneID LIMIT 1;
    END IF;
    v_status := dbo.fn_ConveyorStatusID(v_error, NULL);
    INSERT INTO dbo.ConveyorAsset AS c (AddedDateTime, AssetSerialNo, UniqueIdentifier, ModeName, LaneNo, ErrorMessage,
            ShortErrorMessage, FilterConveyorStatusID, IsNotSuccess, ConveyorStatusName, TrafficLightID)
    VALUES (localtimestamp, btrim($1), $2, v_mode.ModeName, v_lane, v_error, left(v_error, 50), v_status, v_status <> 1,
            (SELECT s.ConveyorStatusName FROM dbo.ConveyorStatus s WHERE s.ConveyorStatusID = v_status),
            CASE v_status WHEN 1 THEN 1 ELSE 3 END)
    RETURNING c.ConveyorAssetID INTO usp_ProcessConveyorLane_ByAssetSerialNo.ConveyorAssetID;
END $$;

-- The Check In and Re-Sort API calls of the dates given (the day of Date To included), whose serial number
-- or unique identifier holds the search text, of the status and the other filters given.
CREATE TYPE dbo."usp_getassetcheckin_list_row" AS ("addeddatetime" timestamp, "assetcheckinid" integer, "assetmodelid" integer, "assetserialno" text, "assettypename" text, "badge" text, "badgeclientid" integer, "deliverypalletstocklocationname" text, "label" text, "labelclientid" integer, "manufacturerserialno" text, "manufactureyear" integer, "moduleserialno" text, "uniqueidentifier" text, "assettypeid" integer, "trafficlightid" integer, "isnotsuccess" boolean, "assetmodel" text, "manufacturer" text, "shorterrormessage" text, "shortwarningmessage" text, "salesorderid" integer, "laneno" text, "conveyorstatusname" text, "filterconveyorstatusid" integer, "hasattachedasset" boolean);
CREATE FUNCTION dbo."usp_getassetcheckin_list"("datefrom" date DEFAULT NULL, "dateto" date DEFAULT NULL, "assetmodelid" integer DEFAULT NULL, "badgeclientid" integer DEFAULT NULL, "labelclientid" integer DEFAULT NULL, "dbsearchtext" text DEFAULT NULL, "assettypeid" integer DEFAULT NULL, "salesorderid" integer DEFAULT NULL, "filterconveyorstatusid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getassetcheckin_list_row" LANGUAGE sql STABLE AS $$
    SELECT t."addeddatetime",
           t."assetcheckinid",
           t."assetmodelid",
           t."assetserialno",
           (SELECT x."assettypename" FROM dbo."assettype" x WHERE x."assettypeid" = t."assettypeid"),
           t."badge",
           t."badgeclientid",
           t."deliverypalletstocklocationname",
           t."label",
           t."labelclientid",
           t."manufacturerserialno",
           t."manufactureyear",
           t."moduleserialno",
           t."uniqueidentifier",
           t."assettypeid",
           t."trafficlightid",
           t."isnotsuccess",
           t."assetmodel",
           t."manufacturer",
           t."shorterrormessage",
           t."shortwarningmessage",
           t."salesorderid",
           t."laneno",
           t."conveyorstatusname",
           t."filterconveyorstatusid",
           t."hasattachedasset"
    FROM dbo."assetcheckin" t
    WHERE ($1 IS NULL OR t."addeddatetime" >= $1) AND ($2 IS NULL OR t."addeddatetime" < $2 + 1)
      AND ($3 IS NULL OR t."assetmodelid" = $3) AND ($4 IS NULL OR t."badgeclientid" = $4) AND ($5 IS NULL OR t."labelclientid" = $5)
      AND ($6 IS NULL OR upper(t."assetserialno") LIKE '%' || upper($6) || '%' OR upper(t."uniqueidentifier") LIKE '%' || upper($6) || '%')
      AND ($7 IS NULL OR t."assettypeid" = $7) AND ($8 IS NULL OR t."salesorderid" = $8) AND ($9 IS NULL OR t."filterconveyorstatusid" = $9)
    ORDER BY t."assetcheckinid"
$$;

CREATE TYPE dbo."usp_getconveyorasset_list_row" AS ("addeddatetime" timestamp, "assetserialno" text, "conveyorassetid" integer, "conveyorstatusname" text, "filterconveyorstatusid" integer, "isnotsuccess" boolean, "laneno" text, "modename" text, "shorterrormessage" text, "shortwarningmessage" text, "trafficlightid" integer, "uniqueidentifier" text);
CREATE FUNCTION dbo."usp_getconveyorasset_list"("datefrom" date DEFAULT NULL, "dateto" date DEFAULT NULL, "dbsearchtext" text DEFAULT NULL, "filterconveyorstatusid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getconveyorasset_list_row" LANGUAGE sql STABLE AS $$
    SELECT t."addeddatetime",
           t."assetserialno",
           t."conveyorassetid",
           t."conveyorstatusname",
           t."filterconveyorstatusid",
           t."isnotsuccess",
           t."laneno",
           t."modename",
           t."shorterrormessage",
           left(t."warningmessage", 50), -- as the short error message
           t."trafficlightid",
           t."uniqueidentifier"
    FROM dbo."conveyorasset" t
    WHERE ($1 IS NULL OR t."addeddatetime" >= $1) AND ($2 IS NULL OR t."addeddatetime" < $2 + 1)
      AND ($3 IS NULL OR upper(t."assetserialno") LIKE '%' || upper($3) || '%' OR upper(t."uniqueidentifier") LIKE '%' || upper($3) || '%')
      AND ($4 IS NULL OR t."filterconveyorstatusid" = $4)
    ORDER BY t."conveyorassetid"
$$;

-- The lines on the conveyor (checked in from it and not yet emptied off it).
CREATE TYPE dbo."usp_getsalesorderline_conveyorlist_row" AS ("assetmatchtypename" text, "assetmodelid" integer, "assetmodelname" text, "assetserialno" text, "assetstatusname" text, "assettypeid" integer, "assettypename" text, "badgeclientname" text, "compositedeliverydate" date, "consignmentclientname" text, "labelclientname" text, "manufacturerid" integer, "manufacturername" text, "servicecontractname" text, "trafficlightid" integer, "salesorderlineid" integer, "deliverypalletstocklocationname" text, "checkedindatetime" timestamp, "assetid" integer, "conveyorstocklocationname" text, "modelgroupname" text, "compositeownerclientname" text);
CREATE FUNCTION dbo."usp_getsalesorderline_conveyorlist"("assetmodelid" integer DEFAULT NULL, "assetserialno" text DEFAULT NULL, "assettypeid" integer DEFAULT NULL, "manufacturerid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_conveyorlist_row" LANGUAGE sql STABLE AS $$
    SELECT (SELECT x."assetmatchtypename" FROM dbo."assetmatchtype" x WHERE x."assetmatchtypeid" = t."assetmatchtypeid"),
           t."assetmodelid", t."assetmodelname", t."assetserialno",
           (SELECT x."assetstatusname" FROM dbo."assetstatus" x WHERE x."assetstatusid" = t."assetstatusid"),
           t."assettypeid", t."assettypename", (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."badgeclientid"), t."compositedeliverydate",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."consignmentclientid"),
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."labelclientid"), t."manufacturerid", t."manufacturername",
           (SELECT x."servicecontractname" FROM dbo."servicecontract" x WHERE x."servicecontractid" = t."servicecontractid"),
           t."trafficlightid", t."salesorderlineid",
           dbo.stocklocation_fullname(t."deliverypalletstocklocationid"),
           t."checkedindatetime", t."assetid", t."conveyorstocklocationname",
           (SELECT x."modelgroupname" FROM dbo."modelgroup" x WHERE x."modelgroupid" = t."modelgroupid"),
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."compositeownerclientid")
    FROM dbo."salesorderline" t
    WHERE t."isconveyor"
      AND ($1 IS NULL OR t."assetmodelid" = $1)
      AND ($2 IS NULL OR upper(t."assetserialno") = upper($2))
      AND ($3 IS NULL OR t."assettypeid" = $3)
      AND ($4 IS NULL OR t."manufacturerid" = $4)
    ORDER BY t."salesorderlineid"
$$;

-- Empties the conveyor: every line on it is taken off.
CREATE FUNCTION dbo.usp_ProcessSalesOrderLine_ClearConveyor()
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    UPDATE dbo.SalesOrderLine l SET IsConveyor = false WHERE l.IsConveyor;
END $$;
