-- The client report files (job 178 ClientReportGenerator, queued by the Report Files screen): the refresh makes
-- each client's report file rows of last month, the pending list gives those still to be made.

-- Silos/ReportFile_Refresh: one active row per report type of last month for each consignment client with lines
-- checked in that month, where none is yet.
CREATE FUNCTION dbo.usp_ProcessReportFile_Refresh()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE v_from date := (date_trunc('month', current_date) - interval '1 month')::date; n integer;
BEGIN
    INSERT INTO dbo.ReportFile (ClientID, ClientRef, ReportTypeID, IsMonth, IsWeek, FromDate, ToDate, DateRangeText, IsActive, IsNotActive,
                                HasFileRef, LastUpdatedDateTime)
    SELECT c.ClientID, coalesce(c.ClientRef, c.ClientName), t.ReportTypeID, true, false, v_from, (v_from + interval '1 month - 1 day')::date,
           to_char(v_from, 'FMMonth YYYY'), true, false, false, localtimestamp
    FROM dbo.Client c CROSS JOIN dbo.ReportType t
    WHERE EXISTS (SELECT 1 FROM dbo.SalesOrderLine l WHERE l.ConsignmentClientID = c.ClientID
                  AND l.CheckedInDate BETWEEN v_from AND (v_from + interval '1 month - 1 day')::date)
      AND NOT EXISTS (SELECT 1 FROM dbo.ReportFile r WHERE r.ClientID = c.ClientID AND r.ReportTypeID = t.ReportTypeID
                      AND r.IsMonth AND r.FromDate = v_from);
    GET DIAGNOSTICS n = ROW_COUNT;
    RAISE NOTICE '% report file(s) added', n;
END $$;

-- Silos/ReportFile_Pending: the active report files that have no file yet.
CREATE TYPE dbo."usp_getreportfile_pending_row" AS ("clientid" integer, "clientref" text, "fromdate" date, "reportfileid" integer, "reporttypeid" integer, "reporttypename" text, "todate" date, "daterangetext" text, "ismonth" boolean);
CREATE FUNCTION dbo.usp_GetReportFile_Pending()
RETURNS SETOF dbo.usp_getreportfile_pending_row LANGUAGE sql STABLE AS $$
    SELECT r.ClientID, r.ClientRef, r.FromDate, r.ReportFileID, r.ReportTypeID,
           (SELECT t.ReportTypeName FROM dbo.ReportType t WHERE t.ReportTypeID = r.ReportTypeID), r.ToDate, r.DateRangeText, coalesce(r.IsMonth, false)
    FROM dbo.ReportFile r
    WHERE coalesce(r.IsActive, false) AND r.FileRefID IS NULL
    ORDER BY r.ReportFileID
$$;
