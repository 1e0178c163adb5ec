-- Background jobs (GALROREN/Common/Jobs, run through JobManager.Execute): the procedures they call, in
-- their plainest working form. 210_functions_silos.sql has no function for these.

-- Silos/DBUser_DeleteIsNotVerified (job DBUser_DeleteIsNotVerified, DBScheduleJobDef 688): removes the users
-- whose e-mail address was never verified once the verify request has expired (Config.VerifyRequestExpiryMins
-- after they were added). A user who has logged in or trusted a device is kept. The count goes back as an
-- information message (PRINT), which the job adds to its event log notes.
CREATE FUNCTION dbo.usp_Permissions_ProcessDBUser_DeleteIsNotVerified()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE deleted integer;
BEGIN
    DELETE FROM dbo.DBUser u
    WHERE u.IsNotVerified
      AND u.AddedDateTime < localtimestamp - make_interval(mins => coalesce((SELECT c.VerifyRequestExpiryMins FROM dbo.Config c ORDER BY c.ConfigID LIMIT 1), 0))
      AND NOT EXISTS (SELECT 1 FROM dbo.LoginSession s WHERE s.DBUserID = u.DBUserID)
      AND NOT EXISTS (SELECT 1 FROM dbo.TwoFactorDevice d WHERE d.DBUserID = u.DBUserID);
    GET DIAGNOSTICS deleted = ROW_COUNT;
    RAISE NOTICE '% unverified user(s) deleted', deleted;
END $$;
