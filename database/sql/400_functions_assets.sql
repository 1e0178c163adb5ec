-- Assets, written by hand: pre-check-in items (their packet's client, tracking code and return
-- reason, Pending until the serial is checked in, then Checked In with the line's return reason and work flag),
-- the Pre Check In Summary and its full list and export, and an order line's audit trail (Asset Details).
-- 210_functions_silos.sql leaves these procedures to this file. A processed step records who processed it (241).

ALTER TABLE dbo.assetserviceitem ADD COLUMN IF NOT EXISTS processedbyuid integer;

-- An item of a packet (AssetPreCheckInItem.Editor): it takes its packet's client, tracking code and return reason.
CREATE FUNCTION dbo.usp_SaveAssetPreCheckInItem(assetprecheckinid integer DEFAULT NULL, INOUT assetprecheckinitemid integer DEFAULT NULL,
        assetserialno text DEFAULT NULL, workreqatcheckinynanswerid integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
    IF coalesce($2, 0) = 0 THEN
        INSERT INTO dbo.assetprecheckinitem AS t (assetprecheckinid, hasunusedprecheckinitem, assetprecheckinstatusid, filterassetprecheckinstatusid,
                trafficlightid, addedbyuid, addedbyuserdisplayname, addeddatetime)
        VALUES ($1, true, 2, 2, 2, dbo.fn_CurrentDBUserID(), (SELECT u.displayname FROM dbo.dbuser u WHERE u.dbuserid = dbo.fn_CurrentDBUserID()),
                localtimestamp) -- 2: Pending
        RETURNING t.assetprecheckinitemid INTO usp_SaveAssetPreCheckInItem.assetprecheckinitemid;
    END IF;
    UPDATE dbo.assetprecheckinitem t SET assetprecheckinid = $1, assetserialno = btrim($3), workreqatcheckinynanswerid = $4,
        workreqatcheckinynanswer = y.ynanswername, workreqatcheckinynanswerisyes = y.ynanswername IS NOT DISTINCT FROM 'Yes',
        consignmentclientid = p.consignmentclientid, trackingcode = p.trackingcode, returnreasonid = p.returnreasonid
    FROM dbo.assetprecheckin p LEFT JOIN dbo.ynanswer y ON y.ynanswerid = $4
    WHERE p.assetprecheckinid = $1 AND t.assetprecheckinitemid = usp_SaveAssetPreCheckInItem.assetprecheckinitemid;
    IF NOT FOUND THEN
        RAISE EXCEPTION '*The pre check in packet % does not exist', $1;
    END IF;
END $$;

-- Check-in (220) of a serial with an unused pre-check-in item of the order's client: the line takes the item's return
-- reason, packet tracking code and work answer (a Yes needs more work), the item becomes Checked In.
CREATE FUNCTION dbo.assetprecheckinitem_checkin(salesorderlineid integer) RETURNS void LANGUAGE plpgsql AS $$
DECLARE i record;
BEGIN
    SELECT p.* INTO i FROM dbo.assetprecheckinitem p JOIN dbo.salesorderline l ON upper(p.assetserialno) = upper(l.assetserialno)
    WHERE l.salesorderlineid = $1 AND p.hasunusedprecheckinitem AND (l.consignmentclientid IS NULL OR p.consignmentclientid = l.consignmentclientid)
    ORDER BY p.assetprecheckinitemid DESC LIMIT 1;
    IF NOT FOUND THEN RETURN; END IF;
    UPDATE dbo.salesorderline l SET returnreasonid = i.returnreasonid, workreqatcheckinynanswerid = i.workreqatcheckinynanswerid, trackingcode = i.trackingcode,
        moreworkreqynanswerid = CASE WHEN i.workreqatcheckinynanswerisyes THEN i.workreqatcheckinynanswerid ELSE l.moreworkreqynanswerid END
    WHERE l.salesorderlineid = $1;
    UPDATE dbo.asset a SET returnreasonid = i.returnreasonid FROM dbo.salesorderline l WHERE l.salesorderlineid = $1 AND a.assetid = l.assetid;
    UPDATE dbo.assetprecheckinitem p SET hasunusedprecheckinitem = false, assetprecheckinstatusid = 1, filterassetprecheckinstatusid = 1,
        trafficlightid = 1, assetid = l.assetid, hassalesorderlineid = l.salesorderlineid, assettypeid = l.assettypeid, assetmodelid = l.assetmodelid,
        checkedinbyuid = l.processedbyuid, checkedindatetime = l.checkedindatetime,
        checkedinbyuserdisplayname = (SELECT u.displayname FROM dbo.dbuser u WHERE u.dbuserid = l.processedbyuid)
    FROM dbo.salesorderline l WHERE l.salesorderlineid = $1 AND p.assetprecheckinitemid = i.assetprecheckinitemid;
END $$;

-- Check-in's look-up of a serial: the unused pre-check-in item of the client.
CREATE TYPE dbo."usp_getassetprecheckinitem_search_row" AS ("assetserialno" text, "consignmentclientid" integer, "hasunusedprecheckinitem" boolean, "parentassetinstanceid" integer, "returnreasonid" integer, "returnreasonname" text, "workreqatcheckinynanswerisyes" boolean);
CREATE FUNCTION dbo.usp_GetAssetPreCheckInItem_Search(assetserialno text DEFAULT NULL, consignmentclientid integer DEFAULT NULL, parentassetinstanceid integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getassetprecheckinitem_search_row" LANGUAGE sql STABLE AS $$
    SELECT t.assetserialno, t.consignmentclientid, t.hasunusedprecheckinitem, t.parentassetinstanceid, t.returnreasonid,
           (SELECT x.returnreasonname FROM dbo.returnreason x WHERE x.returnreasonid = t.returnreasonid), t.workreqatcheckinynanswerisyes
    FROM dbo.assetprecheckinitem t
    WHERE upper(t.assetserialno) = upper(btrim($1)) AND t.hasunusedprecheckinitem AND ($2 IS NULL OR t.consignmentclientid = $2)
    ORDER BY t.assetprecheckinitemid
$$;

-- Pre Check In Summary: the items added in the dates, counted by status.
CREATE TYPE dbo."usp_getassetprecheckinitem_summarylist_row" AS ("assetprecheckinitemcount" integer, "assetprecheckinstatusid" integer, "assetprecheckinstatusname" text);
CREATE FUNCTION dbo.usp_GetAssetPreCheckInItem_SummaryList(addedfromdate date DEFAULT NULL, addedtodate date DEFAULT NULL)
RETURNS SETOF dbo."usp_getassetprecheckinitem_summarylist_row" LANGUAGE sql STABLE AS $$
    SELECT count(*)::int, s.assetprecheckinstatusid, s.assetprecheckinstatusname
    FROM dbo.assetprecheckinitem t JOIN dbo.assetprecheckinstatus s ON s.assetprecheckinstatusid = t.assetprecheckinstatusid
    WHERE ($1 IS NULL OR t.addeddatetime::date >= $1) AND ($2 IS NULL OR t.addeddatetime::date <= $2)
    GROUP BY s.assetprecheckinstatusid, s.assetprecheckinstatusname
    ORDER BY s.assetprecheckinstatusid
$$;

-- Pre Checked In Assets (the summary's >>) and its export: the items on the screen's filters.
CREATE TYPE dbo."usp_getassetprecheckinitem_fulllist_row" AS ("addedbyuid" integer, "addedbyuserdisplayname" text, "addeddatetime" timestamp, "assetmodelid" integer, "assetmodelname" text, "assetprecheckinitemid" integer, "assetprecheckinstatusname" text, "assetserialno" text, "assettypeid" integer, "assettypename" text, "checkedinbyuid" integer, "checkedinbyuserdisplayname" text, "checkedindatetime" timestamp, "consignmentclientid" integer, "consignmentclientname" text, "returnreasonid" integer, "returnreasonname" text, "trackingcode" text, "trafficlightid" integer, "workreqatcheckinisyes" boolean, "assetid" integer, "filterassetprecheckinstatusid" integer, "hassalesorderlineid" integer);
CREATE FUNCTION dbo.usp_GetAssetPreCheckInItem_FullList(addedfromdate date DEFAULT NULL, addedtodate date DEFAULT NULL, checkedinfromdate date DEFAULT NULL,
        checkedintodate date DEFAULT NULL, addedbyuid integer DEFAULT NULL, assetmodelid integer DEFAULT NULL, assetserialno text DEFAULT NULL,
        assettypeid integer DEFAULT NULL, checkedinbyuid integer DEFAULT NULL, consignmentclientid integer DEFAULT NULL, returnreasonid integer DEFAULT NULL,
        trackingcode text DEFAULT NULL, filterassetprecheckinstatusid integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getassetprecheckinitem_fulllist_row" LANGUAGE sql STABLE AS $$
    SELECT t.addedbyuid, t.addedbyuserdisplayname, t.addeddatetime, t.assetmodelid,
           (SELECT x.assetmodelname FROM dbo.assetmodel x WHERE x.assetmodelid = t.assetmodelid), t.assetprecheckinitemid,
           (SELECT x.assetprecheckinstatusname FROM dbo.assetprecheckinstatus x WHERE x.assetprecheckinstatusid = t.assetprecheckinstatusid),
           t.assetserialno, t.assettypeid, (SELECT x.assettypename FROM dbo.assettype x WHERE x.assettypeid = t.assettypeid),
           t.checkedinbyuid, t.checkedinbyuserdisplayname, t.checkedindatetime, t.consignmentclientid,
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.consignmentclientid), t.returnreasonid,
           (SELECT x.returnreasonname FROM dbo.returnreason x WHERE x.returnreasonid = t.returnreasonid), t.trackingcode, t.trafficlightid,
           t.workreqatcheckinynanswerisyes, t.assetid, t.filterassetprecheckinstatusid, t.hassalesorderlineid
    FROM dbo.assetprecheckinitem t
    WHERE ($1 IS NULL OR t.addeddatetime::date >= $1) AND ($2 IS NULL OR t.addeddatetime::date <= $2)
      AND ($3 IS NULL OR t.checkedindatetime::date >= $3) AND ($4 IS NULL OR t.checkedindatetime::date <= $4)
      AND ($5 IS NULL OR t.addedbyuid = $5) AND ($6 IS NULL OR t.assetmodelid = $6) AND ($7 IS NULL OR upper(t.assetserialno) = upper(btrim($7)))
      AND ($8 IS NULL OR t.assettypeid = $8) AND ($9 IS NULL OR t.checkedinbyuid = $9) AND ($10 IS NULL OR t.consignmentclientid = $10)
      AND ($11 IS NULL OR t.returnreasonid = $11) AND ($12 IS NULL OR upper(t.trackingcode) = upper(btrim($12)))
      AND ($13 IS NULL OR t.assetprecheckinstatusid = $13)
    ORDER BY t.assetprecheckinitemid
$$;

CREATE TYPE dbo."usp_getassetprecheckinitem_exportlist_row" AS ("addedbyuid" integer, "addedbyuserdisplayname" text, "addeddatetime" timestamp, "assetmodelid" integer, "assetmodelname" text, "assetprecheckinitemid" integer, "assetprecheckinstatusname" text, "assetserialno" text, "assettypeid" integer, "assettypename" text, "checkedinbyuid" integer, "checkedinbyuserdisplayname" text, "checkedindatetime" timestamp, "consignmentclientid" integer, "consignmentclientname" text, "returnreasonid" integer, "returnreasonname" text, "trackingcode" text, "trafficlightid" integer, "workreqatcheckinisyes" boolean, "filterassetprecheckinstatusid" integer);
CREATE FUNCTION dbo.usp_GetAssetPreCheckInItem_ExportList(addedfromdate date DEFAULT NULL, addedtodate date DEFAULT NULL, checkedinfromdate date DEFAULT NULL,
        checkedintodate date DEFAULT NULL, addedbyuid integer DEFAULT NULL, assetmodelid integer DEFAULT NULL, assetserialno text DEFAULT NULL,
        assettypeid integer DEFAULT NULL, checkedinbyuid integer DEFAULT NULL, consignmentclientid integer DEFAULT NULL, returnreasonid integer DEFAULT NULL,
        trackingcode text DEFAULT NULL, filterassetprecheckinstatusid integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getassetprecheckinitem_exportlist_row" LANGUAGE sql STABLE AS $$
    SELECT f.addedbyuid, f.addedbyuserdisplayname, f.addeddatetime, f.assetmodelid, f.assetmodelname, f.assetprecheckinitemid,
           f.assetprecheckinstatusname, f.assetserialno, f.assettypeid, f.assettypename, f.checkedinbyuid, f.checkedinbyuserdisplayname,
           f.checkedindatetime, f.consignmentclientid, f.consignmentclientname, f.returnreasonid, f.returnreasonname, f.trackingcode,
           f.trafficlightid, f.workreqatcheckinisyes, f.filterassetprecheckinstatusid
    FROM dbo.usp_GetAssetPreCheckInItem_FullList($1, $2, $3, $4, $5, $6, $7, $8, $9, $10, $11, $12, $13) f
$$;

-- Asset Details' Audit Trail (Silos/SalesOrderLine_AuditTrail): the asset's lines' events, oldest first: the check-in
-- (by whom, with its photo and order), each processed step (its result and notes), the dispatch.
CREATE TYPE dbo."usp_getsalesorderline_audittrail_row" AS ("auditname" text, "audittext" text, "salesorderlineid" integer, "assetserviceitemid" integer, "salesorderno" integer, "weighbridgeticketname" text, "assetid" integer, "clientid" integer, "filerefid" integer, "hasfilerefid" integer, "hasdestructioncertificateid" integer, "destructioncertificateid" integer, "hasdropdown" boolean, "shortnotes" text, "hasnotes" boolean, "hassalesorderlinefileid" integer, "salesorderlinefileid" integer, "dispatchorderid" integer, "hasdispatchorderid" integer, "hassalesorderid" integer, "salesorderid" integer, "hasservicecontractid" integer, "servicecontractid" integer, "hasreverserepairchildassetid" integer, "hasreverserepairparentassetid" integer, "reverserepairchildassetid" integer, "reverserepairparentassetid" integer, "hasrepatassetactionid" integer, "repatassetactionid" integer);
CREATE FUNCTION dbo.usp_GetSalesOrderLine_AuditTrail(salesorderlineid integer DEFAULT NULL, assetid integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_audittrail_row" LANGUAGE sql STABLE AS $$
    SELECT e.auditname, e.audittext, l.salesorderlineid, e.assetserviceitemid, coalesce(l.salesorderno, o.salesorderno, o.salesorderid),
           coalesce(l.weighbridgeticketname, o.weighbridgeticketname), l.assetid, l.consignmentclientid, e.filerefid, CASE WHEN e.filerefid IS NOT NULL THEN 1 END, NULL::integer, NULL::integer,
           true, left(e.notes, 50), nullif(btrim(e.notes), '') IS NOT NULL, NULL::integer, NULL::integer, e.dispatchorderid,
           CASE WHEN e.dispatchorderid IS NOT NULL THEN 1 END, CASE WHEN l.salesorderid IS NOT NULL THEN 1 END, l.salesorderid,
           CASE WHEN l.servicecontractid IS NOT NULL THEN 1 END, l.servicecontractid, NULL::integer, NULL::integer, NULL::integer, NULL::integer,
           NULL::integer, NULL::integer
    FROM dbo.salesorderline l LEFT JOIN dbo.salesorder o ON o.salesorderid = l.salesorderid
    CROSS JOIN LATERAL (
        SELECT l.checkedindatetime AS at, 0 AS n, 'Checked In ' || to_char(l.checkedindatetime, 'DD/MM/YYYY HH24:MI') AS auditname,
               (SELECT u.displayname FROM dbo.dbuser u WHERE u.dbuserid = l.processedbyuid) AS audittext, NULL::integer AS assetserviceitemid,
               l.filerefid, NULL::text AS notes, NULL::integer AS dispatchorderid
        WHERE l.checkedindatetime IS NOT NULL
        UNION ALL
        SELECT s.processeddatetime, s.assetserviceitemid, s.serviceitemfullname || ': ' || coalesce(s.assetserviceitemstatusname, 'Processed') || ' '
                   || to_char(s.processeddatetime, 'DD/MM/YYYY HH24:MI'),
               (SELECT u.displayname FROM dbo.dbuser u WHERE u.dbuserid = s.processedbyuid), s.assetserviceitemid, NULL, s.serviceitemnotes, NULL
        FROM dbo.assetserviceitem s WHERE s.salesorderlineid = l.salesorderlineid AND s.processeddatetime IS NOT NULL
        UNION ALL
        SELECT l.dispatcheddate, 0, 'Dispatched ' || to_char(l.dispatcheddate, 'DD/MM/YYYY'), NULL, NULL, NULL, NULL, l.dispatchorderid
        WHERE l.dispatcheddate IS NOT NULL) e
    WHERE ($1 IS NULL OR l.salesorderlineid = $1) AND ($2 IS NULL OR l.assetid = $2) AND coalesce($1, $2) IS NOT NULL
    ORDER BY e.at, e.n
$$;
