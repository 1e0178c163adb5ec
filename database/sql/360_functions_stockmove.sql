-- Move Asset to Stock Cage (SalesOrderLine_StockLayerStockLocationID.Editor, opened from Uncaged Assets and the
-- asset screens), written by hand: the line and its asset as they stand, where the asset stands now (its layer,
-- else its cage, else its delivery pallet) and what holds that place; flags the screen reads as booleans are
-- never NULL. 210_functions_silos.sql leaves this procedure to this file.

CREATE TYPE dbo."usp_getsalesorderline_stocklayerstocklocationeditor_row" AS ("assetmodelname" text, "assetserialno" text, "assetstatusname" text, "assettypename" text, "deliverypalletstocklocationid" integer, "deliverypalletstocklocationname" text, "isnoofcapsreq" boolean, "noofcaps" integer, "salesorderlineid" integer, "servicecontractfullname" text, "trafficlightid" integer, "consignmentclientname" text, "assetid" integer, "hascheckinphoto" boolean, "dispatchorderid" integer, "hasdispatchorderid" boolean, "criticalfailurecategoryname" text, "isconveyor" boolean, "isdispatchlayer" boolean, "stocklocationfullname" text, "parentstocklocationfullname" text, "modelgroupname" text, "compositeownerclientname" text, "returnreasonname" text, "cleanatcheckinynanswerid" integer, "repairatcheckinynanswerid" integer, "reverserepairynanswerid" integer, "iscleanatcheckinreq" boolean, "isrepairatcheckinreq" boolean, "isreverserepairreq" boolean, "reverserepairparentassetinstanceid" integer, "assetinstanceid" integer, "locationid" integer, "isreverserepairchildassetreq" boolean, "workreqatcheckinynanswerid_isyes" boolean, "workflowtypename" text, "workflowtypetrafficlightid" integer, "moreworkreqynanswerid" integer, "workreqatcheckinynanswerid" integer, "workreqatcheckinynanswerid_isno" boolean, "isgasregulator" boolean);
CREATE FUNCTION dbo.usp_GetSalesOrderLine_StockLayerStockLocationEditor(SalesOrderLineID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_stocklayerstocklocationeditor_row" LANGUAGE sql STABLE AS $$
    SELECT (SELECT x.assetmodelname FROM dbo.assetmodel x WHERE x.assetmodelid = coalesce(l.assetmodelid, a.assetmodelid)),
           l.assetserialno, (SELECT x.assetstatusname FROM dbo.assetstatus x WHERE x.assetstatusid = coalesce(a.assetstatusid, l.assetstatusid)),
           (SELECT x.assettypename FROM dbo.assettype x WHERE x.assettypeid = coalesce(l.assettypeid, a.assettypeid)),
           l.deliverypalletstocklocationid, dbo.stocklocation_fullname(l.deliverypalletstocklocationid), coalesce(l.isnoofcapsreq, false),
           l.noofcaps, l.salesorderlineid, (SELECT x.servicecontractname FROM dbo.servicecontract x WHERE x.servicecontractid = coalesce(l.servicecontractid, a.servicecontractid)),
           l.trafficlightid, (SELECT x.clientname FROM dbo.client x WHERE x.clientid = l.consignmentclientid), l.assetid,
           coalesce(l.hascheckinphoto, false), l.dispatchorderid, l.dispatchorderid IS NOT NULL,
           (SELECT x.failurecategoryname FROM dbo.failurecategory x WHERE x.failurecategoryid = l.criticalfailurecategoryid),
           coalesce(l.isconveyor, false), coalesce(l.isdispatchlayer, false), dbo.stocklocation_fullname(p.place),
           (SELECT dbo.stocklocation_fullname(s.parentstocklocationid) FROM dbo.stocklocation s
             WHERE s.stocklocationid = coalesce(l.stockcagestocklocationid, a.stockcagestocklocationid)),
           (SELECT x.modelgroupname FROM dbo.modelgroup x WHERE x.modelgroupid = coalesce(l.modelgroupid, a.modelgroupid)),
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = coalesce(l.compositeownerclientid, a.ownerclientid)),
           (SELECT x.returnreasonname FROM dbo.returnreason x WHERE x.returnreasonid = coalesce(l.returnreasonid, a.returnreasonid)),
           l.cleanatcheckinynanswerid, l.repairatcheckinynanswerid, l.reverserepairynanswerid, coalesce(l.iscleanatcheckinreq, false),
           coalesce(l.isrepairatcheckinreq, false), coalesce(l.isreverserepairreq, false), l.reverserepairparentassetinstanceid,
           l.assetinstanceid, dbo.StockReport_LocationID(l), coalesce(l.isreverserepairchildassetreq, false),
           coalesce((SELECT y.isyes FROM dbo.ynanswer y WHERE y.ynanswerid = l.workreqatcheckinynanswerid), false),
           (SELECT x.workflowtypename FROM dbo.workflowtype x WHERE x.workflowtypeid = coalesce(l.workflowtypeid, a.workflowtypeid)),
           l.workflowtypetrafficlightid, l.moreworkreqynanswerid, l.workreqatcheckinynanswerid,
           coalesce((SELECT y.isno FROM dbo.ynanswer y WHERE y.ynanswerid = l.workreqatcheckinynanswerid), false),
           coalesce(l.isgasregulator, false)
    FROM dbo.salesorderline l LEFT JOIN dbo.asset a ON a.assetid = l.assetid
         CROSS JOIN LATERAL (SELECT coalesce(l.stocklayerstocklocationid, a.stocklayerstocklocationid, l.stockcagestocklocationid,
                                             a.stockcagestocklocationid, l.deliverypalletstocklocationid) AS place) p
    WHERE ($1 IS NULL OR l.salesorderlineid = $1)
    ORDER BY l.salesorderlineid
$$;

-- The move itself: the line takes the cage and layer named (and the answers given) and leaves the conveyor, then its CalcTotals (241) puts
-- the asset there (a Movement row, the cage recounted) or refuses a layer the cage lacks or a complete one.
CREATE FUNCTION dbo.usp_ProcessSalesOrderLine_StockLayerStockLocationID(INOUT SalesOrderLineID integer DEFAULT NULL,
        StockCageStockLocationName text DEFAULT NULL, StockLayerStockLocationName text DEFAULT NULL, NoOfCaps integer DEFAULT NULL,
        CleanAtCheckInYNAnswerID integer DEFAULT NULL, RepairAtCheckInYNAnswerID integer DEFAULT NULL, ReverseRepairYNAnswerID integer DEFAULT NULL,
        MoreWorkReqYNAnswerID integer DEFAULT NULL, WebUID integer DEFAULT NULL, ScreenConveyorModeID integer DEFAULT NULL,
        ScreenDeliveryPalletStockLocationID integer DEFAULT NULL, ScreenDispatchOrderID integer DEFAULT NULL,
        ScreenStockCageStockLocationID integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
    UPDATE dbo.salesorderline AS t SET stockcagestocklocationname = coalesce(nullif(btrim($2), ''), t.stockcagestocklocationname),
        stocklayerstocklocationname = coalesce(nullif(btrim($3), ''), t.stocklayerstocklocationname), noofcaps = coalesce($4, t.noofcaps),
        cleanatcheckinynanswerid = coalesce($5, t.cleanatcheckinynanswerid), repairatcheckinynanswerid = coalesce($6, t.repairatcheckinynanswerid),
        reverserepairynanswerid = coalesce($7, t.reverserepairynanswerid), moreworkreqynanswerid = coalesce($8, t.moreworkreqynanswerid),
        isconveyor = CASE WHEN nullif(btrim($2), '') IS NOT NULL THEN false ELSE t.isconveyor END -- a line given a cage leaves the conveyor
    WHERE t.salesorderlineid = $1;
    IF NOT FOUND THEN
        RAISE EXCEPTION '*The consignment order line % does not exist', $1;
    END IF;
    PERFORM dbo.usp_ProcessSalesOrderLine_CalcTotals($1);
END $$;
