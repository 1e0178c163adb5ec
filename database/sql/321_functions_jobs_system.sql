-- The system jobs' procedures (ExecProc jobs of GALROREN/Common/Jobs run by the scheduler): logs kept 90
-- days, orphan rows, the config flags and statistics. Each says what it did as an information message.

-- Silos/ErrorLog_Overnight: error log rows older than 90 days go.
CREATE FUNCTION dbo.usp_System_ProcessErrorLog_Overnight()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE n integer;
BEGIN
    DELETE FROM dbo.ErrorLog e WHERE e.ErrorDateTime < localtimestamp - interval '90 days';
    GET DIAGNOSTICS n = ROW_COUNT;
    RAISE NOTICE '% error log row(s) older than 90 days deleted', n;
END $$;

-- Silos/EventLog_Overnight: event log rows older than 90 days go, with the scheduler's tasks of that age.
CREATE FUNCTION dbo.usp_System_ProcessEventLog_Overnight()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE n integer;
BEGIN
    DELETE FROM dbo.DBScheduleJobQueue q WHERE q.ScheduleDateTime < localtimestamp - interval '90 days';
    DELETE FROM dbo.EventLog e WHERE e.StartLocalDateTime < localtimestamp - interval '90 days';
    GET DIAGNOSTICS n = ROW_COUNT;
    RAISE NOTICE '% event log row(s) older than 90 days deleted', n;
END $$;

-- Silos/LoginSession_Overnight: the sessions of days gone by go.
CREATE FUNCTION dbo.usp_System_ProcessLoginSession_Overnight()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE n integer;
BEGIN
    DELETE FROM dbo.LoginSession s WHERE s.AddedDateTime < current_date;
    GET DIAGNOSTICS n = ROW_COUNT;
    RAISE NOTICE '% login session(s) of earlier days deleted', n;
END $$;

-- Silos/Config_SetIsFullValbeTroClientAssetImport and _ReSet...: the next ValbeTro client asset import is
-- a full one, or not.
CREATE FUNCTION dbo.usp_System_ProcessConfig_SetIsFullValbeTroClientAssetImport()
RETURNS void LANGUAGE sql AS $$
    UPDATE dbo.Config SET IsFullValbeTroClientAssetImport = true
$$;

CREATE FUNCTION dbo.usp_System_ProcessConfig_ReSetIsFullValbeTroClientAssetImport()
RETURNS void LANGUAGE sql AS $$
    UPDATE dbo.Config SET IsFullValbeTroClientAssetImport = false
$$;

-- Silos/RefreshIndexes: fresh planner statistics for every table (as their owner).
CREATE FUNCTION dbo.usp_Admin_ProcessRefreshIndexes()
RETURNS void LANGUAGE plpgsql SECURITY DEFINER SET search_path = dbo, public AS $$
DECLARE t record; n integer := 0;
BEGIN
    FOR t IN SELECT c.relname FROM pg_class c JOIN pg_namespace s ON s.oid = c.relnamespace
             WHERE s.nspname = 'dbo' AND c.relkind = 'r' LOOP
        EXECUTE format('ANALYZE dbo.%I', t.relname);
        n := n + 1;
    END LOOP;
    RAISE NOTICE '% table(s) analysed', n;
END $$;

-- The WHERE text "no integer column named *<key> of another table holds t.<key>": the rows of a table
-- that nothing points to.
CREATE FUNCTION dbo.fn_NotReferenced(tablename text, keyname text)
RETURNS text LANGUAGE sql STABLE AS $$
    SELECT coalesce(string_agg(format('NOT EXISTS (SELECT 1 FROM dbo.%I x WHERE x.%I = t.%I)', c.table_name, c.column_name, lower(keyname)), ' AND '), 'true')
    FROM information_schema.columns c
    JOIN information_schema.tables b ON b.table_schema = c.table_schema AND b.table_name = c.table_name AND b.table_type = 'BASE TABLE'
    WHERE c.table_schema = 'dbo' AND c.table_name <> lower(tablename) AND c.data_type = 'integer' AND c.column_name LIKE '%' || lower(keyname)
$$;

-- Silos/FileRef_OrphanList (job 595 deletes these and their blobs): the file references no row points to.
CREATE TYPE dbo."usp_getfileref_orphanlist_row" AS ("filerefid" integer, "filesubtypeadminname" text, "fileextension" text, "filename" text);
CREATE FUNCTION dbo.usp_GetFileRef_OrphanList()
RETURNS SETOF dbo.usp_getfileref_orphanlist_row LANGUAGE plpgsql STABLE AS $$
BEGIN
    RETURN QUERY EXECUTE 'SELECT t.FileRefID, t.FileSubTypeAdminName, t.FileExtension, t.FileName FROM dbo.FileRef t WHERE '
                         || dbo.fn_NotReferenced('FileRef', 'FileRefID') || ' ORDER BY t.FileRefID';
END $$;

-- Silos/Address_DeleteOrphans: the addresses no row points to go.
CREATE FUNCTION dbo.usp_ProcessAddress_DeleteOrphans()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE n integer;
BEGIN
    EXECUTE 'DELETE FROM dbo.Address t WHERE ' || dbo.fn_NotReferenced('Address', 'AddressID');
    GET DIAGNOSTICS n = ROW_COUNT;
    RAISE NOTICE '% orphan address(es) deleted', n;
END $$;
