-- The client reports (Reporting → Client Summary Report, Client Processing Report, Operative Activity's
-- processing export, and the client report files job 178 that exports the same lists), written from their
-- Silos' parameters and Fields. 210_functions_silos.sql leaves these procedures to this file.

-- The result of a consignment line's processing step of one type (service item types 1 Visual Test,
-- 2 Functional Test, 3 Packing, 4 Load Test, 5 Cleaning Check): its last processed step's result as
-- Pass, Pass After Repair, Fail or Critical Fail; NULL while no step of that type is processed.
CREATE FUNCTION dbo.report_step(salesorderlineid integer, serviceitemtypeid integer) RETURNS text LANGUAGE sql STABLE AS $$
    SELECT CASE WHEN s.assetserviceitemstatusname ILIKE 'Critical Fail%' THEN 'Critical Fail'
                WHEN s.assetserviceitemstatusname ILIKE '%Fail%' THEN 'Fail'
                WHEN s.assetserviceitemstatusname = 'Pass After Repair' THEN 'Pass After Repair' ELSE 'Pass' END
    FROM dbo.assetserviceitem s
    WHERE s.salesorderlineid = $1 AND s.serviceitemtypeid = $2 AND s.processeddatetime IS NOT NULL
    ORDER BY s.processeddatetime DESC, s.assetserviceitemid DESC LIMIT 1
$$;

-- Each consignment line as the client reports read it: its order, asset, service contract and type, the
-- asset's status, where it is, its processing steps' results, and its outcome for the client:
--   Awaiting Check In (not checked in yet), Transferred, Scrap (destruction approved or destroyed, or a
--   disposal contract's processed asset), Return To Manufacturer (on a dispatch order to a manufacturer),
--   Refurbished (a triage refurbishment contract's processed or dispatched asset), Return To Other Party
--   (dispatched elsewhere, or a repatriation contract's processed asset), else WIP;
-- and its stage in it: Waiting Processing / Waiting Decision (WIP), Waiting / Destroyed (Scrap),
-- Outstanding / Dispatched (the others).
CREATE FUNCTION dbo.report_lines()
RETURNS TABLE (salesorderlineid integer, salesorderid integer, salesorderno integer, consignmentclientid integer,
        consignmentclientname text, assetid integer, assetserialno text, assettypeid integer, assettypename text,
        assetmodelid integer, assetmodelname text, manufacturername text, manufactureyear integer, servicecontractid integer,
        servicecontractname text, servicetypeid integer, servicetypename text, checkedindate date,
        actualdeliverydatetime timestamp, ischargeable boolean, assetstatusid integer, assetstatusname text,
        assetmatchtypeid integer, assetmatchtypename text, noofcaps integer, isinstock boolean, isinstorage boolean,
        hascheckinphoto boolean, checkinphotodate date, ischeckinphotoreq boolean, destroyeddate date,
        destructioncertificateno text, dispatcheddate date, dispatchorderno integer, dispatchordernotext text,
        dispatchtoclientname text, dispatchtofulladdress text, hasprocessingcomplete boolean, processingcompletedate date,
        lastprocesseddate date, criticalfailnotes text, criticalfailurecategoryname text, stockcagename text,
        stocklayername text, handlingunitname text, instocklocationname text, stockcageresortdate date,
        foreignassetdecisiondatetime timestamp, isforeignasset boolean, processedbyuid integer, processeduserinitials text,
        processeddatetime timestamp, userroleid integer, userrolename text,
        outcome text, stage text, visualtest text, functionaltest text, packing text, loadtest text, cleaningcheck text)
LANGUAGE sql STABLE AS $$
    SELECT x.*, CASE WHEN x.outcome = 'WIP' THEN CASE WHEN x.hasprocessingcomplete THEN 'Waiting Decision' ELSE 'Waiting Processing' END
                     WHEN x.outcome = 'Scrap' THEN CASE WHEN x.assetstatusid = 6 THEN 'Destroyed' ELSE 'Waiting' END
                     WHEN x.outcome IN ('Awaiting Check In', 'Transferred') THEN NULL
                     WHEN x.dispatcheddate IS NOT NULL OR x.assetstatusid = 7 THEN 'Dispatched' ELSE 'Outstanding' END,
           dbo.report_step(x.salesorderlineid, 1), dbo.report_step(x.salesorderlineid, 2), dbo.report_step(x.salesorderlineid, 3),
           dbo.report_step(x.salesorderlineid, 4), dbo.report_step(x.salesorderlineid, 5)
    FROM (SELECT l.salesorderlineid, l.salesorderid, o.salesorderno, l.consignmentclientid, cc.clientname, l.assetid,
                 l.assetserialno, l.assettypeid, t.assettypename, l.assetmodelid, m.assetmodelname, mf.manufacturername,
                 l.manufactureyear, l.servicecontractid, sc.servicecontractname, sc.servicetypeid, st.servicetypename,
                 l.checkedindate, o.actualdeliverydatetime, coalesce(o.ischargeable, false), s.assetstatusid, s.assetstatusname,
                 l.assetmatchtypeid, mt.assetmatchtypename, l.noofcaps, coalesce(l.isinstock, false), coalesce(l.isinstorage, false),
                 l.filerefid IS NOT NULL, l.checkinphotodate, coalesce(l.ischeckinphotoreq, false),
                 CASE WHEN s.assetstatusid = 6 THEN l.destroyeddate END,
                 (SELECT coalesce(d.certificatenotext, d.certificateno::text) FROM dbo.destructioncertificate d WHERE d.destructioncertificateid = l.destructioncertificateid),
                 l.dispatcheddate, dord.dispatchorderno, dord.dispatchordernotext, dc.clientname, dord.dispatchtofulladdress,
                 coalesce(l.hasprocessingcomplete, false) AS hasprocessingcomplete, CASE WHEN l.hasprocessingcomplete THEN l.processeddatetime::date END,
                 a.lastprocesseddate,
                 (SELECT string_agg(i.serviceitemnotes, '; ') FROM dbo.assetserviceitem i
                  WHERE i.salesorderlineid = l.salesorderlineid AND i.assetserviceitemstatusname ILIKE 'Critical Fail%'),
                 (SELECT f.failurecategoryname FROM dbo.assetserviceitem i JOIN dbo.failurecategory f
                      ON f.failurecategoryid = i.failurecategoryid OR (i.failurecategoryid IS NULL AND f.compositefailurecode = i.compositefailurecode)
                  WHERE i.salesorderlineid = l.salesorderlineid AND i.assetserviceitemstatusname ILIKE 'Critical Fail%' LIMIT 1),
                 dbo.stocklocation_fullname(l.stockcagestocklocationid), dbo.stocklocation_fullname(l.stocklayerstocklocationid),
                 l.handlingunitstocklocationname, CASE WHEN l.isinstock THEN dbo.stocklocation_fullname(l.stocklayerstocklocationid) END, l.stockcageresortdate,
                 l.foreignassetdecisiondatetime, coalesce(l.assetmatchtypeid IN (3, 4, 10), false), l.processedbyuid, u.userinitials,
                 coalesce(l.processeddatetime, l.checkedindatetime, l.checkedindate::timestamp), u.userroleid, r.userrolename,
                 CASE WHEN l.checkedindate IS NULL THEN 'Awaiting Check In'
                      WHEN s.assetstatusid = 17 THEN 'Transferred'
                      WHEN s.assetstatusid IN (6, 18) OR coalesce(l.isdestructionapproved, false)
                           OR (sc.servicetypeid = 1 AND l.hasprocessingcomplete) THEN 'Scrap'
                      WHEN coalesce(dc.ismanufacturer, false) THEN 'Return To Manufacturer'
                      WHEN sc.servicetypeid = 3 AND (l.hasprocessingcomplete OR l.dispatcheddate IS NOT NULL) THEN 'Refurbished'
                      WHEN l.dispatcheddate IS NOT NULL OR s.assetstatusid IN (7, 8)
                           OR (sc.servicetypeid = 2 AND l.hasprocessingcomplete) THEN 'Return To Other Party'
                      ELSE 'WIP' END AS outcome
          FROM dbo.salesorderline l
              LEFT JOIN dbo.salesorder o ON o.salesorderid = l.salesorderid
              LEFT JOIN dbo.asset a ON a.assetid = l.assetid
              LEFT JOIN dbo.assetstatus s ON s.assetstatusid = coalesce(a.assetstatusid, l.assetstatusid)
              LEFT JOIN dbo.client cc ON cc.clientid = l.consignmentclientid
              LEFT JOIN dbo.assettype t ON t.assettypeid = l.assettypeid
              LEFT JOIN dbo.assetmodel m ON m.assetmodelid = l.assetmodelid
              LEFT JOIN dbo.manufacturer mf ON mf.manufacturerid = l.manufacturerid
              LEFT JOIN dbo.assetmatchtype mt ON mt.assetmatchtypeid = l.assetmatchtypeid
              LEFT JOIN dbo.servicecontract sc ON sc.servicecontractid = l.servicecontractid
              LEFT JOIN dbo.servicetype st ON st.servicetypeid = sc.servicetypeid
              LEFT JOIN dbo.dispatchorder dord ON dord.dispatchorderid = coalesce(l.dispatchorderid, a.dispatchorderid)
              LEFT JOIN dbo.client dc ON dc.clientid = dord.dispatchtoclientid
              LEFT JOIN dbo.dbuser u ON u.dbuserid = l.processedbyuid
              LEFT JOIN dbo.dbuserrole r ON r.userroleid = u.userroleid) x
$$;

-- Silos/SalesOrderLine_Summary_ReportList (Client Summary Report, its summary CSV; report files 6 and 9): per
-- asset type and model, the client's lines by outcome and stage, each with its share of all of them
-- (a fraction). The check-in dates pick the checked-in lines, the arrival dates the lines by their
-- order's delivery.
CREATE TYPE dbo.usp_getsalesorderline_summary_reportlist_row AS (assetmodelid integer, assetmodelname text, assettypeid integer, assettypename text, consignmentarrivedwaitingcheckincount integer, consignmentclientid integer, refurbisheddispatchedcount integer, refurbishedlocationcount integer, refurbishedoutstandingcount integer, returntomanufacturerdispatchedcount integer, returntomanufacturerlocationcount integer, returntomanufactureroutstandingcount integer, returntootherpartydispatchedcount integer, returntootherpartyoutstandingcount integer, scrapdestroyedcount integer, scrapwaitingcount integer, totalconsignmentarrivedpercentage numeric, totalcount integer, totalrefurbishedcount integer, totalrefurbishedpercentage numeric, totalreturntomanufacturercount integer, totalreturntomanufacturerpercentage numeric, totalreturntootherpartycount integer, totalreturntootherpartypercentage numeric, totalscrapcount integer, totalscrappercentage numeric, totalwipcount integer, totalwippercentage numeric, wipwaitingdecisioncount integer, wipwaitingprocessingcount integer, totaltransferredpercentage numeric, transferredcount integer, filtersalesorderid integer, filterservicecontractid integer, filterservicetypeid integer, checkinphotocount integer, checkedinphotoreqcount integer, checkedinphotoreqpercentage numeric, checkedinservicecontractreqpercentage numeric, checkedinservicecontractreqcount integer, instocknotinstoragecount integer, instoragecount integer);
CREATE FUNCTION dbo.usp_GetSalesOrderLine_Summary_ReportList(assetmodelid integer DEFAULT NULL, assettypeid integer DEFAULT NULL,
        consignmentclientid integer DEFAULT NULL, actualdeliverydatefrom date DEFAULT NULL, actualdeliverydateto date DEFAULT NULL,
        checkedindatefrom date DEFAULT NULL, checkedindateto date DEFAULT NULL, filtersalesorderid integer DEFAULT NULL,
        filterservicecontractid integer DEFAULT NULL, filterservicetypeid integer DEFAULT NULL)
RETURNS SETOF dbo.usp_getsalesorderline_summary_reportlist_row LANGUAGE sql STABLE AS $$
    SELECT g.assetmodelid, g.assetmodelname, g.assettypeid, g.assettypename, g.awaiting, $3,
           g.refd, g.refl, g.refo, g.rtmd, g.rtml, g.rtmo, g.rtopd, g.rtopo, g.scrapd, g.scrapw,
           g.awaiting::numeric / g.total, g.total, g.refd + g.refo, (g.refd + g.refo)::numeric / g.total,
           g.rtmd + g.rtmo, (g.rtmd + g.rtmo)::numeric / g.total, g.rtopd + g.rtopo, (g.rtopd + g.rtopo)::numeric / g.total,
           g.scrapd + g.scrapw, (g.scrapd + g.scrapw)::numeric / g.total, g.wipd + g.wipp, (g.wipd + g.wipp)::numeric / g.total,
           g.wipd, g.wipp, g.transferred::numeric / g.total, g.transferred, $8, $9, $10, g.photo, g.photoreq,
           g.photoreq::numeric / g.total, g.contractreq::numeric / g.total, g.contractreq, g.instocknotstored, g.stored
    FROM (SELECT x.assetmodelid, x.assetmodelname, x.assettypeid, x.assettypename, count(*)::int AS total,
                 count(*) FILTER (WHERE x.outcome = 'Awaiting Check In')::int AS awaiting,
                 count(*) FILTER (WHERE x.outcome = 'Refurbished' AND x.stage = 'Dispatched')::int AS refd,
                 count(*) FILTER (WHERE x.outcome = 'Refurbished' AND x.stage = 'Outstanding')::int AS refo,
                 count(*) FILTER (WHERE x.outcome = 'Refurbished' AND x.stage = 'Outstanding' AND x.isinstock)::int AS refl,
                 count(*) FILTER (WHERE x.outcome = 'Return To Manufacturer' AND x.stage = 'Dispatched')::int AS rtmd,
                 count(*) FILTER (WHERE x.outcome = 'Return To Manufacturer' AND x.stage = 'Outstanding')::int AS rtmo,
                 count(*) FILTER (WHERE x.outcome = 'Return To Manufacturer' AND x.stage = 'Outstanding' AND x.isinstock)::int AS rtml,
                 count(*) FILTER (WHERE x.outcome = 'Return To Other Party' AND x.stage = 'Dispatched')::int AS rtopd,
                 count(*) FILTER (WHERE x.outcome = 'Return To Other Party' AND x.stage = 'Outstanding')::int AS rtopo,
                 count(*) FILTER (WHERE x.outcome = 'Scrap' AND x.stage = 'Destroyed')::int AS scrapd,
                 count(*) FILTER (WHERE x.outcome = 'Scrap' AND x.stage = 'Waiting')::int AS scrapw,
                 count(*) FILTER (WHERE x.stage = 'Waiting Decision')::int AS wipd,
                 count(*) FILTER (WHERE x.stage = 'Waiting Processing')::int AS wipp,
                 count(*) FILTER (WHERE x.outcome = 'Transferred')::int AS transferred,
                 count(*) FILTER (WHERE x.hascheckinphoto)::int AS photo,
                 count(*) FILTER (WHERE x.ischeckinphotoreq AND x.checkedindate IS NOT NULL)::int AS photoreq,
                 count(*) FILTER (WHERE x.servicecontractid IS NULL AND x.checkedindate IS NOT NULL)::int AS contractreq,
                 count(*) FILTER (WHERE x.isinstock AND NOT x.isinstorage)::int AS instocknotstored,
                 count(*) FILTER (WHERE x.isinstorage)::int AS stored
          FROM dbo.report_lines() x
          WHERE x.consignmentclientid = $3 AND ($1 IS NULL OR x.assetmodelid = $1) AND ($2 IS NULL OR x.assettypeid = $2)
            AND ($4 IS NULL OR x.actualdeliverydatetime >= $4) AND ($5 IS NULL OR x.actualdeliverydatetime < $5 + 1)
            AND ($6 IS NULL OR x.checkedindate >= $6) AND ($7 IS NULL OR x.checkedindate <= $7)
            AND ($8 IS NULL OR x.salesorderid = $8) AND ($9 IS NULL OR x.servicecontractid = $9) AND ($10 IS NULL OR x.servicetypeid = $10)
          GROUP BY x.assetmodelid, x.assetmodelname, x.assettypeid, x.assettypename) g
    ORDER BY g.assettypename, g.assetmodelname
$$;

-- Silos/SalesOrderLine_ReportList (Client Summary Report's asset breakdown CSV; report files 7 and 10): the
-- client's lines one by one, with the same filters, outcome and stage.
CREATE TYPE dbo.usp_getsalesorderline_reportlist_row AS (consignmentclientid integer, salesorderid integer, assetreportstatusname text, salesorderno integer, assetmodelname text, assetserialno text, assetstatusname text, checkedindate date, assettypename text, destroyeddate date, dispatcheddate date, dispatchordernotext text, isinstorage boolean, servicecontractname text, assetmodelid integer, assettypeid integer, assetmatchtypename text, isfunctionaltestcriticalfail boolean, isfunctionaltestfail boolean, isfunctionaltestpass boolean, isfunctionaltestpassafterrepair boolean, isloadtestcriticalfail boolean, isloadtestfail boolean, isloadtestpass boolean, isloadtestpassafterrepair boolean, ispackingcriticalfail boolean, ispackingfail boolean, ispackingpass boolean, ispackingpassafterrepair boolean, isvisualtestcriticalfail boolean, isvisualtestfail boolean, isvisualtestpass boolean, isvisualtestpassafterrepair boolean, noofcaps integer, servicecontractid integer, compositeprocessingcompletedate date, actualdeliverydate date, transferfromoriginatorclientname text, transferfromsalesorderno text, transfertosalesorderno text, dispatchtoclientname text, dispatchtoclientshortaddress text, lastprocesseddate date, manufacturername text, servicetypename text, assetreportoutcomename text, originatorclientname text, servicetypeid integer, hasprocessingcomplete boolean, criticalfailserviceitemnotes text, hasfunctionaltestcomplete boolean, hasloadtestcomplete boolean, haspackingcomplete boolean, hasvisualtestcomplete boolean, hascleaningcheckcomplete boolean, iscleaningcheckcriticalfail boolean, iscleaningcheckfail boolean, iscleaningcheckpass boolean, iscleaningcheckpassafterrepair boolean, hascheckinphoto boolean, criticalfailurecategoryname text, isallinstockandnotinstorage boolean, dispatchlayerstocklocationname text, dispatchpalletstocklocationname text, instockhandlingunitstocklocationname text, instocklocationname text, instockstockcagestocklocationname text, instockstocklayerstocklocationname text, instockstocklocationstocklocationname text);
CREATE FUNCTION dbo.usp_GetSalesOrderLine_ReportList(consignmentclientid integer DEFAULT NULL, salesorderid integer DEFAULT NULL,
        assetmodelid integer DEFAULT NULL, assettypeid integer DEFAULT NULL, servicecontractid integer DEFAULT NULL,
        actualdeliverydatefrom date DEFAULT NULL, actualdeliverydateto date DEFAULT NULL, checkedindatefrom date DEFAULT NULL,
        checkedindateto date DEFAULT NULL, servicetypeid integer DEFAULT NULL)
RETURNS SETOF dbo.usp_getsalesorderline_reportlist_row LANGUAGE sql STABLE AS $$
    SELECT x.consignmentclientid, x.salesorderid, concat_ws(' ', x.outcome, x.stage), x.salesorderno, x.assetmodelname,
           x.assetserialno, x.assetstatusname, x.checkedindate, x.assettypename, x.destroyeddate, x.dispatcheddate,
           x.dispatchordernotext, x.isinstorage, x.servicecontractname, x.assetmodelid, x.assettypeid, x.assetmatchtypename,
           x.functionaltest = 'Critical Fail', x.functionaltest = 'Fail', x.functionaltest = 'Pass', x.functionaltest = 'Pass After Repair',
           x.loadtest = 'Critical Fail', x.loadtest = 'Fail', x.loadtest = 'Pass', x.loadtest = 'Pass After Repair',
           x.packing = 'Critical Fail', x.packing = 'Fail', x.packing = 'Pass', x.packing = 'Pass After Repair',
           x.visualtest = 'Critical Fail', x.visualtest = 'Fail', x.visualtest = 'Pass', x.visualtest = 'Pass After Repair',
           x.noofcaps, x.servicecontractid, x.processingcompletedate, x.actualdeliverydatetime::date, NULL::text, NULL::text, NULL::text,
           x.dispatchtoclientname, x.dispatchtofulladdress, x.lastprocesseddate, x.manufacturername, x.servicetypename, x.outcome,
           NULL::text, x.servicetypeid, x.hasprocessingcomplete AND x.criticalfailurecategoryname IS NULL, x.criticalfailnotes,
           x.functionaltest IS NOT NULL, x.loadtest IS NOT NULL, x.packing IS NOT NULL, x.visualtest IS NOT NULL, x.cleaningcheck IS NOT NULL,
           x.cleaningcheck = 'Critical Fail', x.cleaningcheck = 'Fail', x.cleaningcheck = 'Pass', x.cleaningcheck = 'Pass After Repair',
           x.hascheckinphoto, x.criticalfailurecategoryname, x.isinstock AND NOT x.isinstorage, NULL::text, NULL::text, x.handlingunitname,
           w.locationname, x.stockcagename, x.stocklayername, w.placename
    FROM dbo.report_lines() x -- an asset in stock: the site (Location) and warehouse place its cage stands in (in a handling unit, the unit's place)
    LEFT JOIN LATERAL (SELECT (SELECT o.locationname FROM dbo.location o WHERE o.locationid = coalesce(c.locationid, l.locationid)) AS locationname,
                              CASE WHEN p.stocklocationtypeid = 7 THEN (SELECT q.stocklocationname FROM dbo.stocklocation q
                                                                        WHERE q.stocklocationid = p.parentstocklocationid)
                                   ELSE p.stocklocationname END AS placename
                       FROM dbo.salesorderline l JOIN dbo.stocklocation c ON c.stocklocationid = l.stockcagestocklocationid
                       LEFT JOIN dbo.stocklocation p ON p.stocklocationid = c.parentstocklocationid
                       WHERE l.salesorderlineid = x.salesorderlineid AND x.isinstock) w ON true
    WHERE x.consignmentclientid = $1 AND ($2 IS NULL OR x.salesorderid = $2) AND ($3 IS NULL OR x.assetmodelid = $3)
      AND ($4 IS NULL OR x.assettypeid = $4) AND ($5 IS NULL OR x.servicecontractid = $5)
      AND ($6 IS NULL OR x.actualdeliverydatetime >= $6) AND ($7 IS NULL OR x.actualdeliverydatetime < $7 + 1)
      AND ($8 IS NULL OR x.checkedindate >= $8) AND ($9 IS NULL OR x.checkedindate <= $9) AND ($10 IS NULL OR x.servicetypeid = $10)
    ORDER BY x.salesorderno, x.assetserialno
$$;

-- Silos/SalesOrderLine_ProcessingSummaryList (Client Processing Report, its summary CSV; report file 2): per
-- asset type, model and service contract, the client's lines checked in in the period and their
-- processing: each step type's results, caps, photos, processing complete, critical fails, destroyed,
-- dispatched before processing was complete.
CREATE TYPE dbo.usp_getsalesorderline_processingsummarylist_row AS (assetmodelid integer, assetmodelname text, assettypeid integer, assettypename text, consignmentclientid integer, processingcompletestocklocationcount integer, servicecontractid integer, totalfunctionaltestcompletecount integer, totalfunctionaltestcriticalfailcount integer, totalfunctionaltestfailcount integer, totalfunctionaltestpassafterrepaircount integer, totalfunctionaltestpasscount integer, totalloadtestcompletecount integer, totalloadtestcriticalfailcount integer, totalloadtestfailcount integer, totalloadtestpassafterrepaircount integer, totalloadtestpasscount integer, totalnoofcaps text, totalpackingtestcompletecount integer, totalpackingtestcriticalfailcount integer, totalpackingtestfailcount integer, totalpackingtestpassafterrepaircount integer, totalpackingtestpasscount integer, totalvisualtestcompletecount integer, totalvisualtestcriticalfailcount integer, totalvisualtestfailcount integer, totalvisualtestpassafterrepaircount integer, totalvisualtestpasscount integer, totalcheckedinassetcount integer, servicetypeid integer, criticalfailcount integer, dispatchedortransferredbeforeprocessingcompletecount integer, processingcompletecount integer, totalcheckinphotocount integer, totaldestroyedforeignassetcount integer, totaldestroyednonforeignassetcount integer, totalcleaningchecktestcompletecount integer, totalcleaningchecktestcriticalfailcount integer, totalcleaningchecktestfailcount integer, totalcleaningchecktestpassafterrepaircount integer, totalcleaningchecktestpasscount integer, totaladdedatcheckinexforeignassetcount integer, totalforeignassetconfirmedcount integer, totaloriginalforeignassetcount integer, totalallcheckedinexceptforeignasset text, totalstocktakeassetcount integer, totaldispatchpickcount integer, totalcleanatcheckincount integer, totalrepairatcheckincount integer, totalreverserepaircount integer);
CREATE FUNCTION dbo.usp_GetSalesOrderLine_ProcessingSummaryList(datefrom date DEFAULT NULL, dateto date DEFAULT NULL,
        assetmodelid integer DEFAULT NULL, assettypeid integer DEFAULT NULL, consignmentclientid integer DEFAULT NULL,
        servicecontractid integer DEFAULT NULL, servicetypeid integer DEFAULT NULL)
RETURNS SETOF dbo.usp_getsalesorderline_processingsummarylist_row LANGUAGE sql STABLE AS $$
    SELECT x.assetmodelid, x.assetmodelname, x.assettypeid, x.assettypename, $5,
           count(*) FILTER (WHERE x.hasprocessingcomplete AND x.isinstock)::int, x.servicecontractid,
           count(x.functionaltest)::int, count(*) FILTER (WHERE x.functionaltest = 'Critical Fail')::int,
           count(*) FILTER (WHERE x.functionaltest = 'Fail')::int, count(*) FILTER (WHERE x.functionaltest = 'Pass After Repair')::int,
           count(*) FILTER (WHERE x.functionaltest = 'Pass')::int,
           count(x.loadtest)::int, count(*) FILTER (WHERE x.loadtest = 'Critical Fail')::int,
           count(*) FILTER (WHERE x.loadtest = 'Fail')::int, count(*) FILTER (WHERE x.loadtest = 'Pass After Repair')::int,
           count(*) FILTER (WHERE x.loadtest = 'Pass')::int, coalesce(sum(x.noofcaps), 0)::text,
           count(x.packing)::int, count(*) FILTER (WHERE x.packing = 'Critical Fail')::int,
           count(*) FILTER (WHERE x.packing = 'Fail')::int, count(*) FILTER (WHERE x.packing = 'Pass After Repair')::int,
           count(*) FILTER (WHERE x.packing = 'Pass')::int,
           count(x.visualtest)::int, count(*) FILTER (WHERE x.visualtest = 'Critical Fail')::int,
           count(*) FILTER (WHERE x.visualtest = 'Fail')::int, count(*) FILTER (WHERE x.visualtest = 'Pass After Repair')::int,
           count(*) FILTER (WHERE x.visualtest = 'Pass')::int,
           count(*)::int, x.servicetypeid, count(x.criticalfailnotes)::int,
           count(*) FILTER (WHERE NOT x.hasprocessingcomplete AND (x.dispatcheddate IS NOT NULL OR x.outcome = 'Transferred'))::int,
           count(*) FILTER (WHERE x.hasprocessingcomplete)::int, count(*) FILTER (WHERE x.hascheckinphoto)::int,
           count(*) FILTER (WHERE x.assetstatusid = 6 AND x.isforeignasset)::int, count(*) FILTER (WHERE x.assetstatusid = 6 AND NOT x.isforeignasset)::int,
           count(x.cleaningcheck)::int, count(*) FILTER (WHERE x.cleaningcheck = 'Critical Fail')::int,
           count(*) FILTER (WHERE x.cleaningcheck = 'Fail')::int, count(*) FILTER (WHERE x.cleaningcheck = 'Pass After Repair')::int,
           count(*) FILTER (WHERE x.cleaningcheck = 'Pass')::int,
           count(*) FILTER (WHERE x.assetmatchtypeid = 11)::int, count(*) FILTER (WHERE x.assetmatchtypeid = 10)::int,
           count(*) FILTER (WHERE x.assetmatchtypeid IN (3, 4))::int, count(*) FILTER (WHERE NOT x.isforeignasset)::text,
           count(x.stockcageresortdate)::int, count(x.dispatchorderno)::int,
           count(*) FILTER (WHERE x.salesorderlineid IN (SELECT l.salesorderlineid FROM dbo.salesorderline l JOIN dbo.ynanswer y
               ON y.ynanswerid = l.cleanatcheckinynanswerid AND y.ynanswername = 'Yes'))::int,
           count(*) FILTER (WHERE x.salesorderlineid IN (SELECT l.salesorderlineid FROM dbo.salesorderline l JOIN dbo.ynanswer y
               ON y.ynanswerid = l.repairatcheckinynanswerid AND y.ynanswername = 'Yes'))::int,
           count(*) FILTER (WHERE x.salesorderlineid IN (SELECT l.salesorderlineid FROM dbo.salesorderline l JOIN dbo.ynanswer y
               ON y.ynanswerid = l.reverserepairynanswerid AND y.ynanswername = 'Yes'))::int
    FROM dbo.report_lines() x
    WHERE x.checkedindate IS NOT NULL AND ($1 IS NULL OR x.checkedindate >= $1) AND ($2 IS NULL OR x.checkedindate <= $2)
      AND ($3 IS NULL OR x.assetmodelid = $3) AND ($4 IS NULL OR x.assettypeid = $4) AND x.consignmentclientid = $5
      AND ($6 IS NULL OR x.servicecontractid = $6) AND ($7 IS NULL OR x.servicetypeid = $7)
    GROUP BY x.assettypeid, x.assettypename, x.assetmodelid, x.assetmodelname, x.servicecontractid, x.servicetypeid
    ORDER BY x.assettypename, x.assetmodelname
$$;

-- Silos/SalesOrderLine_ProcessingCheckedInList (checked-in breakdown CSV; report file 3): the client's lines
-- checked in in the period.
CREATE TYPE dbo.usp_getsalesorderline_processingcheckedinlist_row AS (assetmatchtypename text, assetmodelid integer, assetmodelname text, assetserialno text, assettypeid integer, assettypename text, checkedindate date, consignmentclientid integer, noofcaps integer, salesorderno integer, servicecontractid integer, servicecontractname text, assetreportstatusname text, actualdeliverydatetime timestamp, ischargeable boolean, servicetypeid integer, servicetypename text, handlingunitstocklocationname text, stockcagestocklocationname text, stocklayerstocklocationname text, cleanatcheckinynanswername text, repairatcheckinynanswername text, reverserepairchildassetserialno text, reverserepairparentassetserialno text);
CREATE FUNCTION dbo.usp_GetSalesOrderLine_ProcessingCheckedInList(datefrom date DEFAULT NULL, dateto date DEFAULT NULL,
        assetmodelid integer DEFAULT NULL, assettypeid integer DEFAULT NULL, consignmentclientid integer DEFAULT NULL,
        servicecontractid integer DEFAULT NULL, servicetypeid integer DEFAULT NULL)
RETURNS SETOF dbo.usp_getsalesorderline_processingcheckedinlist_row LANGUAGE sql STABLE AS $$
    SELECT x.assetmatchtypename, x.assetmodelid, x.assetmodelname, x.assetserialno, x.assettypeid, x.assettypename, x.checkedindate,
           x.consignmentclientid, x.noofcaps, x.salesorderno, x.servicecontractid, x.servicecontractname,
           concat_ws(' ', x.outcome, x.stage), x.actualdeliverydatetime, x.ischargeable, x.servicetypeid, x.servicetypename,
           x.handlingunitname, x.stockcagename, x.stocklayername, NULL::text, NULL::text, NULL::text, NULL::text
    FROM dbo.report_lines() x
    WHERE x.checkedindate IS NOT NULL AND ($1 IS NULL OR x.checkedindate >= $1) AND ($2 IS NULL OR x.checkedindate <= $2)
      AND ($3 IS NULL OR x.assetmodelid = $3) AND ($4 IS NULL OR x.assettypeid = $4) AND x.consignmentclientid = $5
      AND ($6 IS NULL OR x.servicecontractid = $6) AND ($7 IS NULL OR x.servicetypeid = $7)
    ORDER BY x.checkedindate, x.assetserialno
$$;

-- Silos/SalesOrderLine_ProcessingCheckInPhotoList (check-in photo breakdown CSV; report file 1): the client's
-- lines whose check-in photo was taken in the period.
CREATE TYPE dbo.usp_getsalesorderline_processingcheckinphotolist_row AS (assetmodelid integer, assetmodelname text, assetserialno text, assettypeid integer, assettypename text, checkinphotodate date, consignmentclientid integer, salesorderno integer, servicecontractid integer, servicecontractname text, servicetypeid integer, servicetypename text, assetmatchtypename text);
CREATE FUNCTION dbo.usp_GetSalesOrderLine_ProcessingCheckInPhotoList(datefrom date DEFAULT NULL, dateto date DEFAULT NULL,
        assetmodelid integer DEFAULT NULL, assettypeid integer DEFAULT NULL, consignmentclientid integer DEFAULT NULL,
        servicecontractid integer DEFAULT NULL, servicetypeid integer DEFAULT NULL)
RETURNS SETOF dbo.usp_getsalesorderline_processingcheckinphotolist_row LANGUAGE sql STABLE AS $$
    SELECT x.assetmodelid, x.assetmodelname, x.assetserialno, x.assettypeid, x.assettypename, coalesce(x.checkinphotodate, x.checkedindate),
           x.consignmentclientid, x.salesorderno, x.servicecontractid, x.servicecontractname, x.servicetypeid, x.servicetypename,
           x.assetmatchtypename
    FROM dbo.report_lines() x
    WHERE x.hascheckinphoto AND ($1 IS NULL OR coalesce(x.checkinphotodate, x.checkedindate) >= $1)
      AND ($2 IS NULL OR coalesce(x.checkinphotodate, x.checkedindate) <= $2)
      AND ($3 IS NULL OR x.assetmodelid = $3) AND ($4 IS NULL OR x.assettypeid = $4) AND x.consignmentclientid = $5
      AND ($6 IS NULL OR x.servicecontractid = $6) AND ($7 IS NULL OR x.servicetypeid = $7)
    ORDER BY 6, x.assetserialno
$$;

-- Silos/SalesOrderLine_ProcessingStocktakeAssetList (stock cage re-sort breakdown CSV; report file 8): the
-- client's lines re-sorted into a stock cage in the period.
CREATE TYPE dbo.usp_getsalesorderline_processingstocktakeassetlist_row AS (assetmodelid integer, assetmodelname text, assetreportstatusname text, assetserialno text, assettypeid integer, assettypename text, consignmentclientid integer, salesorderno integer, servicecontractid integer, servicecontractname text, servicetypeid integer, servicetypename text, stockcageresortdate date);
CREATE FUNCTION dbo.usp_GetSalesOrderLine_ProcessingStocktakeAssetList(datefrom date DEFAULT NULL, dateto date DEFAULT NULL,
        assetmodelid integer DEFAULT NULL, assettypeid integer DEFAULT NULL, consignmentclientid integer DEFAULT NULL,
        servicecontractid integer DEFAULT NULL, servicetypeid integer DEFAULT NULL)
RETURNS SETOF dbo.usp_getsalesorderline_processingstocktakeassetlist_row LANGUAGE sql STABLE AS $$
    SELECT x.assetmodelid, x.assetmodelname, concat_ws(' ', x.outcome, x.stage), x.assetserialno, x.assettypeid, x.assettypename,
           x.consignmentclientid, x.salesorderno, x.servicecontractid, x.servicecontractname, x.servicetypeid, x.servicetypename,
           x.stockcageresortdate
    FROM dbo.report_lines() x
    WHERE x.stockcageresortdate IS NOT NULL AND ($1 IS NULL OR x.stockcageresortdate >= $1) AND ($2 IS NULL OR x.stockcageresortdate <= $2)
      AND ($3 IS NULL OR x.assetmodelid = $3) AND ($4 IS NULL OR x.assettypeid = $4) AND x.consignmentclientid = $5
      AND ($6 IS NULL OR x.servicecontractid = $6) AND ($7 IS NULL OR x.servicetypeid = $7)
    ORDER BY x.stockcageresortdate, x.assetserialno
$$;

-- Silos/SalesOrderLine_ProcessingList (processing breakdown CSV; report file 4): the client's lines checked in
-- in the period with their steps' results, outcome and where they went.
CREATE TYPE dbo.usp_getsalesorderline_processinglist_row AS (assetmodelid integer, assetmodelname text, assetserialno text, assettypeid integer, assettypename text, consignmentclientid integer, destroyeddate date, dispatcheddate date, dispatchordernotext text, salesorderno integer, servicecontractid integer, servicecontractname text, isfunctionaltestcriticalfail boolean, isfunctionaltestfail boolean, isfunctionaltestpass boolean, isfunctionaltestpassafterrepair boolean, isloadtestcriticalfail boolean, isloadtestfail boolean, isloadtestpass boolean, isloadtestpassafterrepair boolean, ispackingcriticalfail boolean, ispackingfail boolean, ispackingpass boolean, ispackingpassafterrepair boolean, isvisualtestcriticalfail boolean, isvisualtestfail boolean, isvisualtestpass boolean, isvisualtestpassafterrepair boolean, assetreportstatusname text, compositeprocessingcompletedate date, transferfromoriginatorclientname text, transferfromsalesorderno text, transfertosalesorderno text, servicetypeid integer, servicetypename text, hasprocessingcomplete boolean, hasfunctionaltestcomplete boolean, hasloadtestcomplete boolean, haspackingcomplete boolean, hasvisualtestcomplete boolean, hascleaningcheckcomplete boolean, iscleaningcheckcriticalfail boolean, iscleaningcheckfail boolean, iscleaningcheckpass boolean, iscleaningcheckpassafterrepair boolean, criticalfailurecategoryname text, dispatchlayerstocklocationname text, dispatchpalletstocklocationname text, instockhandlingunitstocklocationname text, instockstockcagestocklocationname text, instockstocklayerstocklocationname text);
CREATE FUNCTION dbo.usp_GetSalesOrderLine_ProcessingList(datefrom date DEFAULT NULL, dateto date DEFAULT NULL,
        assetmodelid integer DEFAULT NULL, assettypeid integer DEFAULT NULL, consignmentclientid integer DEFAULT NULL,
        servicecontractid integer DEFAULT NULL, servicetypeid integer DEFAULT NULL)
RETURNS SETOF dbo.usp_getsalesorderline_processinglist_row LANGUAGE sql STABLE AS $$
    SELECT x.assetmodelid, x.assetmodelname, x.assetserialno, x.assettypeid, x.assettypename, x.consignmentclientid, x.destroyeddate,
           x.dispatcheddate, x.dispatchordernotext, x.salesorderno, x.servicecontractid, x.servicecontractname,
           x.functionaltest = 'Critical Fail', x.functionaltest = 'Fail', x.functionaltest = 'Pass', x.functionaltest = 'Pass After Repair',
           x.loadtest = 'Critical Fail', x.loadtest = 'Fail', x.loadtest = 'Pass', x.loadtest = 'Pass After Repair',
           x.packing = 'Critical Fail', x.packing = 'Fail', x.packing = 'Pass', x.packing = 'Pass After Repair',
           x.visualtest = 'Critical Fail', x.visualtest = 'Fail', x.visualtest = 'Pass', x.visualtest = 'Pass After Repair',
           concat_ws(' ', x.outcome, x.stage), x.processingcompletedate, NULL::text, NULL::text, NULL::text, x.servicetypeid,
           x.servicetypename, x.hasprocessingcomplete AND x.criticalfailurecategoryname IS NULL, x.functionaltest IS NOT NULL, x.loadtest IS NOT NULL, x.packing IS NOT NULL,
           x.visualtest IS NOT NULL, x.cleaningcheck IS NOT NULL, x.cleaningcheck = 'Critical Fail', x.cleaningcheck = 'Fail',
           x.cleaningcheck = 'Pass', x.cleaningcheck = 'Pass After Repair', x.criticalfailurecategoryname, NULL::text, NULL::text,
           x.handlingunitname, x.stockcagename, x.stocklayername
    FROM dbo.report_lines() x
    WHERE x.checkedindate IS NOT NULL AND ($1 IS NULL OR x.checkedindate >= $1) AND ($2 IS NULL OR x.checkedindate <= $2)
      AND ($3 IS NULL OR x.assetmodelid = $3) AND ($4 IS NULL OR x.assettypeid = $4) AND x.consignmentclientid = $5
      AND ($6 IS NULL OR x.servicecontractid = $6) AND ($7 IS NULL OR x.servicetypeid = $7)
    ORDER BY x.checkedindate, x.assetserialno
$$;

-- Silos/SalesOrderLine_ProcessingForeignAssetDecisionList (foreign asset decision breakdown CSV): the client's
-- foreign assets decided in the period.
CREATE TYPE dbo.usp_getsalesorderline_processingforeignassetdecisionlist_row AS (assetmatchtypename text, assetmodelid integer, assetmodelname text, assetreportstatusname text, assetserialno text, assettypeid integer, assettypename text, consignmentclientid integer, foreignassetdecisiondatetime timestamp, handlingunitstocklocationname text, salesorderno integer, servicecontractid integer, servicecontractname text, servicetypeid integer, servicetypename text, stocklayerstocklocationfullname text);
CREATE FUNCTION dbo.usp_GetSalesOrderLine_ProcessingForeignAssetDecisionList(datefrom date DEFAULT NULL, dateto date DEFAULT NULL,
        assetmodelid integer DEFAULT NULL, assettypeid integer DEFAULT NULL, consignmentclientid integer DEFAULT NULL,
        servicecontractid integer DEFAULT NULL, servicetypeid integer DEFAULT NULL)
RETURNS SETOF dbo.usp_getsalesorderline_processingforeignassetdecisionlist_row LANGUAGE sql STABLE AS $$
    SELECT x.assetmatchtypename, x.assetmodelid, x.assetmodelname, concat_ws(' ', x.outcome, x.stage), x.assetserialno, x.assettypeid,
           x.assettypename, x.consignmentclientid, x.foreignassetdecisiondatetime, x.handlingunitname, x.salesorderno,
           x.servicecontractid, x.servicecontractname, x.servicetypeid, x.servicetypename, x.stocklayername
    FROM dbo.report_lines() x
    WHERE x.foreignassetdecisiondatetime IS NOT NULL AND ($1 IS NULL OR x.foreignassetdecisiondatetime >= $1)
      AND ($2 IS NULL OR x.foreignassetdecisiondatetime < $2 + 1)
      AND ($3 IS NULL OR x.assetmodelid = $3) AND ($4 IS NULL OR x.assettypeid = $4) AND x.consignmentclientid = $5
      AND ($6 IS NULL OR x.servicecontractid = $6) AND ($7 IS NULL OR x.servicetypeid = $7)
    ORDER BY x.foreignassetdecisiondatetime, x.assetserialno
$$;

-- Silos/SalesOrderLine_ProcessingDestructionList (destruction breakdown CSV; report file 5): the client's assets
-- destroyed in the period, with their certificate.
CREATE TYPE dbo.usp_getsalesorderline_processingdestructionlist_row AS (assetmodelid integer, assetmodelname text, assettypeid integer, assettypename text, consignmentclientid integer, destroyeddate date, servicecontractid integer, assetserialno text, salesorderno integer, servicecontractname text, assetreportstatusname text, servicetypeid integer, servicetypename text, destructioncertificateno text, isforeignasset boolean);
CREATE FUNCTION dbo.usp_GetSalesOrderLine_ProcessingDestructionList(datefrom timestamp DEFAULT NULL, dateto timestamp DEFAULT NULL,
        assetmodelid integer DEFAULT NULL, assettypeid integer DEFAULT NULL, consignmentclientid integer DEFAULT NULL,
        servicecontractid integer DEFAULT NULL, servicetypeid integer DEFAULT NULL)
RETURNS SETOF dbo.usp_getsalesorderline_processingdestructionlist_row LANGUAGE sql STABLE AS $$
    SELECT x.assetmodelid, x.assetmodelname, x.assettypeid, x.assettypename, x.consignmentclientid, x.destroyeddate, x.servicecontractid,
           x.assetserialno, x.salesorderno, x.servicecontractname, concat_ws(' ', x.outcome, x.stage), x.servicetypeid, x.servicetypename,
           x.destructioncertificateno, x.isforeignasset
    FROM dbo.report_lines() x
    WHERE x.destroyeddate IS NOT NULL AND ($1 IS NULL OR x.destroyeddate >= $1::date) AND ($2 IS NULL OR x.destroyeddate <= $2::date)
      AND ($3 IS NULL OR x.assetmodelid = $3) AND ($4 IS NULL OR x.assettypeid = $4) AND x.consignmentclientid = $5
      AND ($6 IS NULL OR x.servicecontractid = $6) AND ($7 IS NULL OR x.servicetypeid = $7)
    ORDER BY x.destroyeddate, x.assetserialno
$$;

-- Silos/SalesOrderLine_OperativeProcessingList (Operative Activity's processing CSV): the lines the operatives
-- checked in in the period, one by one, with what became of them; filters as the activity totals'.
CREATE TYPE dbo.usp_getsalesorderline_operativeprocessinglist_row AS (assetmodelid integer, assetmodelname text, assetserialno text, assettypeid integer, assettypename text, consignmentclientid integer, consignmentclientname text, noofcaps integer, operativeprocessingstatusname text, processedbyuid integer, processeddatetime timestamp, processeduserinitials text, servicecontractid integer, servicecontractname text, userroleid integer, userrolename text, assetstatusname text, dispatcheddate date, dispatchorderno integer, dispatchtoclientname text, dispatchtofulladdress text, servicetypename text);
CREATE FUNCTION dbo.usp_GetSalesOrderLine_OperativeProcessingList(datefrom date DEFAULT NULL, dateto date DEFAULT NULL,
        assetmodelid integer DEFAULT NULL, assettypeid integer DEFAULT NULL, consignmentclientid integer DEFAULT NULL,
        processedbyuid integer DEFAULT NULL, servicecontractid integer DEFAULT NULL, userroleid integer DEFAULT NULL)
RETURNS SETOF dbo.usp_getsalesorderline_operativeprocessinglist_row LANGUAGE sql STABLE AS $$
    SELECT x.assetmodelid, x.assetmodelname, x.assetserialno, x.assettypeid, x.assettypename, x.consignmentclientid,
           x.consignmentclientname, x.noofcaps,
           CASE WHEN x.hasprocessingcomplete THEN 'Processing Complete' WHEN x.visualtest IS NOT NULL OR x.functionaltest IS NOT NULL
                     OR x.packing IS NOT NULL OR x.loadtest IS NOT NULL OR x.cleaningcheck IS NOT NULL THEN 'Processing Started'
                ELSE 'Checked In' END,
           x.processedbyuid, x.processeddatetime, x.processeduserinitials, x.servicecontractid, x.servicecontractname, x.userroleid,
           x.userrolename, x.assetstatusname, x.dispatcheddate, x.dispatchorderno, x.dispatchtoclientname, x.dispatchtofulladdress,
           x.servicetypename
    FROM dbo.report_lines() x
    WHERE x.checkedindate IS NOT NULL AND ($1 IS NULL OR x.checkedindate >= $1) AND ($2 IS NULL OR x.checkedindate <= $2)
      AND ($3 IS NULL OR x.assetmodelid = $3) AND ($4 IS NULL OR x.assettypeid = $4) AND ($5 IS NULL OR x.consignmentclientid = $5)
      AND ($6 IS NULL OR x.processedbyuid = $6) AND ($7 IS NULL OR x.servicecontractid = $7) AND ($8 IS NULL OR x.userroleid = $8)
    ORDER BY x.checkedindate DESC, x.processeduserinitials, x.assetserialno
$$;
