-- The last ExecProc jobs' procedures (error log retry 279, operative processing 544/554, check-in modes 555,
-- conveyor output 756) and the all-owner repatriation recipients (job 643), in their plainest working form.

-- Silos/ErrorLog_Retry (job 279): a SQL call that failed (SQL Exception 1, SQL Timeout 15) and then succeeded on
-- its retry (SQL Retry Success 12, logged for the same event and user later that day) is no error: its failure
-- entries take the retry's type, so the error lists no longer show them.
CREATE FUNCTION dbo.usp_System_ProcessErrorLog_Retry()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE n integer;
BEGIN
    UPDATE dbo.ErrorLog e SET ErrorTypeID = 12
    WHERE e.ErrorTypeID IN (1, 15)
      AND EXISTS (SELECT 1 FROM dbo.ErrorLog r WHERE r.ErrorTypeID = 12 AND r.EventName = e.EventName AND r.UserName = e.UserName
                  AND r.ErrorDateTime >= e.ErrorDateTime AND r.ErrorDateTime::date = e.ErrorDateTime::date);
    GET DIAGNOSTICS n = ROW_COUNT;
    RAISE NOTICE '% error(s) succeeded on retry', n;
END $$;

-- Silos/SalesOrderLine_OperativeProcessingRefresh (job 544) and _OperativeProcessingCalc (job 554): the Operative
-- Processing list's columns of each checked-in line: the operative who processed it (ProcessedByUID, set at
-- check-in), their initials and role, when, and where the line stands. The refresh does every line, the calc
-- the lines not done yet.
CREATE FUNCTION dbo.OperativeProcessing_Calc(isall boolean)
RETURNS integer LANGUAGE plpgsql AS $$
DECLARE n integer;
BEGIN
    UPDATE dbo.SalesOrderLine l SET ProcessedUserInitials = u.UserInitials, UserRoleID = u.UserRoleID,
           UserRoleName = (SELECT r.UserRoleName FROM dbo.DBUserRole r WHERE r.UserRoleID = u.UserRoleID),
           ProcessedDateTime = coalesce(l.CheckedInDateTime, l.CheckedInDate::timestamp),
           OperativeProcessingStatusName = CASE WHEN l.IsDestroyed THEN 'Destroyed' WHEN l.DispatchedDate IS NOT NULL THEN 'Dispatched'
                                                WHEN coalesce(l.HasProcessingComplete, false) THEN 'Processing Complete' ELSE 'Checked In' END
    FROM dbo.DBUser u
    WHERE u.DBUserID = l.ProcessedByUID AND l.CheckedInDate IS NOT NULL AND (isall OR l.ProcessedUserInitials IS NULL);
    GET DIAGNOSTICS n = ROW_COUNT;
    RETURN n;
END $$;

CREATE FUNCTION dbo.usp_ProcessSalesOrderLine_OperativeProcessingRefresh()
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    RAISE NOTICE '% line(s) refreshed', dbo.OperativeProcessing_Calc(true);
END $$;

CREATE FUNCTION dbo.usp_ProcessSalesOrderLine_OperativeProcessingCalc()
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    RAISE NOTICE '% line(s) calculated', dbo.OperativeProcessing_Calc(false);
END $$;

-- Silos/SalesOrderMode_Overnight (job 555): a check-in mode (disposal check-in and destroy, triage check-in and
-- process, no check-in photo, gas regulator check-in; SalesOrderMode_Update sets them on a delivery pallet) lasts
-- the day: overnight every delivery pallet goes back to the normal check-in.
CREATE FUNCTION dbo.usp_ProcessSalesOrderMode_Overnight()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE n integer;
BEGIN
    UPDATE dbo.StockLocation s SET IsDisposalCheckInAndDestroy = false, IsTriageCheckInAndProcess = false,
           IsNotCheckInPhotoReq = false, IsGasRegulatorCheckIn = false
    WHERE s.StockLocationTypeID = 2
      AND (s.IsDisposalCheckInAndDestroy OR s.IsTriageCheckInAndProcess OR s.IsNotCheckInPhotoReq OR s.IsGasRegulatorCheckIn);
    GET DIAGNOSTICS n = ROW_COUNT;
    RAISE NOTICE '% delivery pallet(s) back to the normal check-in', n;
END $$;

-- Silos/ConveyorOutput_Refresh (job 756; Conveyor Settings' Conveyor Output tab lists the rows and gives each a
-- lane): for each conveyor mode that outputs into stock cages, one row per stock cage holding assets in stock,
-- with what its assets have in common and their count. A cage keeps the lane it was given.
CREATE FUNCTION dbo.usp_ProcessConveyorOutput_Refresh()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE n integer;
BEGIN
    CREATE TEMP TABLE conveyoroutput_lanes ON COMMIT DROP AS
        SELECT o.ConveyorModeID, o.StockCageStockLocationID, o.ConveyorLaneID FROM dbo.ConveyorOutput o WHERE o.ConveyorLaneID IS NOT NULL;
    DELETE FROM dbo.ConveyorOutput;
    INSERT INTO dbo.ConveyorOutput (ConveyorModeID, StockCageStockLocationID, FullStockCageStockLocationName, AssetCount, AssetModelName,
           AssetStatusName, AssetTypeName, ConsignmentClientName, OwnerClientName, ReturnReasonName, ServiceContractName, ModelGroupName,
           FailureCategoryName, WorkflowTypeName, DispatchOrderID, DispatchOrderNo, ConveyorLaneID, TrafficLightID)
    SELECT m.ConveyorModeID, c.cage, (SELECT s.StockLocationName FROM dbo.StockLocation s WHERE s.StockLocationID = c.cage), c.assets,
           (SELECT x.AssetModelName FROM dbo.AssetModel x WHERE x.AssetModelID = c.modelid AND c.models = 1),
           (SELECT x.AssetStatusName FROM dbo.AssetStatus x WHERE x.AssetStatusID = c.statusid AND c.statuses = 1),
           (SELECT x.AssetTypeName FROM dbo.AssetType x WHERE x.AssetTypeID = c.typeid AND c.types = 1),
           (SELECT x.ClientName FROM dbo.Client x WHERE x.ClientID = c.clientid AND c.clients = 1),
           (SELECT x.ClientName FROM dbo.Client x WHERE x.ClientID = c.ownerid AND c.owners = 1),
           (SELECT x.ReturnReasonName FROM dbo.ReturnReason x WHERE x.ReturnReasonID = c.reasonid AND c.reasons = 1),
           (SELECT x.ServiceContractName FROM dbo.ServiceContract x WHERE x.ServiceContractID = c.contractid AND c.contracts = 1),
           (SELECT x.ModelGroupName FROM dbo.ModelGroup x WHERE x.ModelGroupID = c.groupid AND c.groups = 1),
           (SELECT x.FailureCategoryName FROM dbo.FailureCategory x WHERE x.FailureCategoryID = c.failureid AND c.failures = 1),
           (SELECT x.WorkflowTypeName FROM dbo.WorkflowType x WHERE x.WorkflowTypeID = c.workflowid AND c.workflows = 1),
           CASE WHEN c.orders = 1 THEN c.orderid END,
           (SELECT coalesce(x.DispatchOrderNo, x.DispatchOrderID) FROM dbo.DispatchOrder x WHERE x.DispatchOrderID = c.orderid AND c.orders = 1),
           (SELECT k.ConveyorLaneID FROM conveyoroutput_lanes k WHERE k.ConveyorModeID = m.ConveyorModeID AND k.StockCageStockLocationID = c.cage),
           2
    FROM dbo.ConveyorMode m
    CROSS JOIN (SELECT a.StockCageStockLocationID AS cage, count(*)::int AS assets,
                       min(a.AssetModelID) AS modelid, count(DISTINCT a.AssetModelID) AS models,
                       min(a.AssetStatusID) AS statusid, count(DISTINCT a.AssetStatusID) AS statuses,
                       min(a.AssetTypeID) AS typeid, count(DISTINCT a.AssetTypeID) AS types,
                       min(a.ConsignmentClientID) AS clientid, count(DISTINCT a.ConsignmentClientID) AS clients,
                       min(coalesce(a.CompositeOwnerClientID, a.OwnerClientID)) AS ownerid,
                       count(DISTINCT coalesce(a.CompositeOwnerClientID, a.OwnerClientID)) AS owners,
                       min(a.ReturnReasonID) AS reasonid, count(DISTINCT a.ReturnReasonID) AS reasons,
                       min(a.ServiceContractID) AS contractid, count(DISTINCT a.ServiceContractID) AS contracts,
                       min(a.ModelGroupID) AS groupid, count(DISTINCT a.ModelGroupID) AS groups,
                       min(a.FailureCategoryID) AS failureid, count(DISTINCT a.FailureCategoryID) AS failures,
                       min(a.WorkflowTypeID) AS workflowid, count(DISTINCT a.WorkflowTypeID) AS workflows,
                       min(a.DispatchOrderID) AS orderid, count(DISTINCT a.DispatchOrderID) AS orders
                FROM dbo.Asset a WHERE a.IsInStock AND a.StockCageStockLocationID IS NOT NULL
                GROUP BY a.StockCageStockLocationID) c
    WHERE m.IsConveyorOutput
    ORDER BY m.ConveyorModeID, c.cage;
    UPDATE dbo.ConveyorOutput o SET ID = o.ConveyorOutputID WHERE o.ID IS DISTINCT FROM o.ConveyorOutputID;
    SELECT count(DISTINCT o.StockCageStockLocationID) INTO n FROM dbo.ConveyorOutput o;
    RAISE NOTICE '% stock cage(s) for the conveyor output', n;
END $$;

-- Silos/ConveyorOutput: the rows of a conveyor mode (and cage); its Save gives a row (ID) its lane.
CREATE TYPE dbo."usp_getconveyoroutput_row" AS ("assetcount" integer, "assetmodelname" text, "assetstatusname" text, "assettypename" text, "consignmentclientname" text, "conveyorlaneid" integer, "failurecategoryname" text, "id" integer, "modelgroupname" text, "ownerclientname" text, "returnreasonname" text, "servicecontractname" text, "stockcagestocklocationid" integer, "stockcagestocklocationname" text, "dispatchorderno" integer, "conveyormodeid" integer, "trafficlightid" integer, "workflowtypename" text);
CREATE FUNCTION dbo.usp_GetConveyorOutput(StockCageStockLocationID integer DEFAULT NULL, ConveyorModeID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getconveyoroutput_row" LANGUAGE sql STABLE AS $$
    SELECT t.AssetCount, t.AssetModelName, t.AssetStatusName, t.AssetTypeName, t.ConsignmentClientName, t.ConveyorLaneID,
           t.FailureCategoryName, t.ID, t.ModelGroupName, t.OwnerClientName, t.ReturnReasonName, t.ServiceContractName,
           t.StockCageStockLocationID, t.FullStockCageStockLocationName, t.DispatchOrderNo, t.ConveyorModeID, t.TrafficLightID, t.WorkflowTypeName
    FROM dbo.ConveyorOutput t
    WHERE ($1 IS NULL OR t.StockCageStockLocationID = $1) AND ($2 IS NULL OR t.ConveyorModeID = $2)
    ORDER BY t.ConveyorOutputID
$$;

CREATE FUNCTION dbo.usp_SaveConveyorOutput(ConveyorLaneID integer DEFAULT NULL, INOUT ID integer DEFAULT NULL)
LANGUAGE sql AS $$
    UPDATE dbo.ConveyorOutput t SET ConveyorLaneID = $1 WHERE t.ID = $2 RETURNING t.ID
$$;

-- Silos/SalesOrderLine_RepatAllOwnerEmailList (job RepatAssetAllOwnersEmailer, DBScheduleJobDef 643): the
-- repatriation lines waiting for the all-owner (industry list) e-mail, RepatAssetStatus AllOwnerEmailNotSent
-- (4), not yet sent, with the names and serial numbers the CSV attachment shows, as the repatriation list (322) gives them.
CREATE FUNCTION dbo.usp_GetSalesOrderLine_RepatAllOwnerEmailList()
RETURNS TABLE (SalesOrderLineID integer, AssetSerialNo text, AssetTypeName text, ManufacturerName text,
               AssetModelName text, ManufactureYear integer, BadgeClientName text, LabelClientName text,
               ManufacturerSerialNo text, ModuleSerialNo text, CompositeDeliveryDate date, SalesOrderNo integer,
               ConsignmentClientName text, OriginatorClientName text)
LANGUAGE sql STABLE AS $$
    SELECT l.SalesOrderLineID, l.AssetSerialNo, l.AssetTypeName, l.ManufacturerName, l.AssetModelName,
           l.ManufactureYear, l.BadgeClientName, l.LabelClientName, l.ManufacturerSerialNo, l.ModuleSerialNo,
           l.CompositeDeliveryDate, l.SalesOrderNo, l.ConsignmentClientName, l.OriginatorClientName
    FROM dbo.usp_GetSalesOrderLine_RepatList(RepatAssetStatusID => 4) l
    WHERE l.RepatAllOwnerEmailSentDateTime IS NULL
    ORDER BY l.SalesOrderLineID
$$;

-- Silos/RepatAssetAllOwner_RecipientList (job 643, the industry list): the list's own rows (RepatAssetAllOwner), the
-- active contacts of every client marked all-owner recipients (external, each blind-copied) and the
-- Config.RepatAssetCCEmailAddress (internal, the mail's To); IsExternal: the external only. The copy address is seeded where
-- none is set, so the list is never empty.
UPDATE dbo.Config SET RepatAssetCCEmailAddress = coalesce(nullif(RepatAssetCCEmailAddress, ''), 'repatriation@localhost');

CREATE TYPE dbo."usp_getrepatassetallowner_recipientlist_row" AS ("emailaddress" text, "isbcc" boolean, "iscc" boolean, "displayname" text, "isexternal" boolean);
CREATE FUNCTION dbo.usp_GetRepatAssetAllOwner_RecipientList(IsExternal boolean DEFAULT NULL)
RETURNS SETOF dbo."usp_getrepatassetallowner_recipientlist_row" LANGUAGE sql STABLE AS $$
    SELECT r.EmailAddress, r.IsBCC, r.IsCC, r.DisplayName, r.IsExternal FROM dbo.RepatAssetAllOwner r
    WHERE r.EmailAddress IS NOT NULL AND ($1 IS NULL OR NOT $1 OR r.IsExternal)
    UNION ALL
    SELECT k.EmailAddress, true, false, coalesce(k.ContactName, trim(coalesce(k.FirstName, '') || ' ' || coalesce(k.LastName, ''))), true
    FROM dbo.Contact k WHERE k.IsRepatAssetAllOwnerRecipient AND k.IsActive AND k.EmailAddress IS NOT NULL
    UNION ALL
    SELECT f.RepatAssetCCEmailAddress, false, false, f.RepatAssetCCEmailAddress, false
    FROM dbo.Config f WHERE nullif(f.RepatAssetCCEmailAddress, '') IS NOT NULL AND NOT coalesce($1, false)
$$;

-- Silos/SalesOrderLineFile_Import (job 250 AssetCheckInFileImport, after it stored the conveyor's photos of each
-- check-in as AssetCheckInFile rows): a checked-in line with no check-in photo takes the first photo of its
-- completed conveyor check-in, as a photo taken later would (usp_ProcessSalesOrderLine_CheckInPhoto).
CREATE FUNCTION dbo.usp_ProcessSalesOrderLineFile_Import()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE f record; n integer := 0;
BEGIN
    FOR f IN SELECT DISTINCT ON (c.SalesOrderLineID) c.SalesOrderLineID, x.FileRefID
             FROM dbo.AssetCheckIn c JOIN dbo.AssetCheckInFile x ON x.AssetCheckInID = c.AssetCheckInID
             JOIN dbo.SalesOrderLine l ON l.SalesOrderLineID = c.SalesOrderLineID
             WHERE c.IsComplete AND l.FileRefID IS NULL
             ORDER BY c.SalesOrderLineID, x.AssetCheckInFileID LOOP
        PERFORM dbo.usp_ProcessSalesOrderLine_CheckInPhoto(filerefid => f.FileRefID, salesorderlineid => f.SalesOrderLineID);
        n := n + 1;
    END LOOP;
    RAISE NOTICE '% check-in photo(s) imported', n;
END $$;

-- Silos/SalesOrderLine_SalesOrderLineInvoiceStatusID (ClientInvoiceEmailer, once the invoice is sent): each order
-- line of the invoice's lines (same order and asset) is Fully Invoiced (3) when every invoice line of it is on a
-- sent invoice, else Partially Invoiced (2).
ALTER TABLE dbo.SalesOrderLine ADD COLUMN IF NOT EXISTS SalesOrderLineInvoiceStatusID integer;
CREATE FUNCTION dbo.usp_ProcessSalesOrderLine_SalesOrderLineInvoiceStatusID(ClientInvoiceID integer DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$
    UPDATE dbo.SalesOrderLine l SET ClientInvoiceID = $1, SalesOrderLineInvoiceStatusID = s.id,
           SalesOrderLineInvoiceStatusName = CASE s.id WHEN 3 THEN 'Fully Invoiced' ELSE 'Partially Invoiced' END
    FROM (SELECT o.SalesOrderLineID,
                 CASE WHEN bool_and(coalesce(i.IsInvoiceSent, false)) THEN 3 ELSE 2 END AS id
          FROM dbo.SalesOrderLine o
          JOIN dbo.ClientInvoiceLine k ON k.SalesOrderID = o.SalesOrderID AND (k.AssetID = o.AssetID OR k.AssetSerialNo = o.AssetSerialNo)
          LEFT JOIN dbo.ClientInvoice i ON i.ClientInvoiceID = k.ClientInvoiceID
          WHERE EXISTS (SELECT 1 FROM dbo.ClientInvoiceLine x WHERE x.ClientInvoiceID = $1 AND x.SalesOrderID = o.SalesOrderID
                        AND (x.AssetID = o.AssetID OR x.AssetSerialNo = o.AssetSerialNo))
          GROUP BY o.SalesOrderLineID) s
    WHERE l.SalesOrderLineID = s.SalesOrderLineID
$$;

-- Silos/Contact_RepatAssetAllOwnerRecipientList (Repat Assets' Industry List Recipients): the contacts job 643 mails.
CREATE TYPE dbo."usp_getcontact_repatassetallownerrecipientlist_row" AS ("clientname" text, "contactname" text, "emailaddress" text, "contactid" integer, "clientid" integer);
CREATE FUNCTION dbo.usp_GetContact_RepatAssetAllOwnerRecipientList()
RETURNS SETOF dbo."usp_getcontact_repatassetallownerrecipientlist_row" LANGUAGE sql STABLE AS $$
    SELECT (SELECT c.ClientName FROM dbo.Client c WHERE c.ClientID = k.ClientID),
           coalesce(k.ContactName, trim(coalesce(k.FirstName, '') || ' ' || coalesce(k.LastName, ''))), k.EmailAddress, k.ContactID, k.ClientID
    FROM dbo.Contact k WHERE k.IsRepatAssetAllOwnerRecipient AND k.IsActive AND k.EmailAddress IS NOT NULL
    ORDER BY k.ContactID
$$;
