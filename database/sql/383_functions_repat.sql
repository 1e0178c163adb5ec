-- Repat asset actions (Import Repat Assets Action File, RepatAssetAction.Editor; Repat Asset Imports), written by
-- hand: the Yes/No answers the screens offer are flagged, and an action keeps whether its assets belong to the owner
-- (the commit in 256 gives them to the owner then), its short text, when it was added and its import status
-- (Pending until committed). 210_functions_silos.sql leaves this procedure to this file.

UPDATE dbo.ynanswer a SET isyes = (a.ynanswername = 'Yes'), isno = (a.ynanswername = 'No')
WHERE a.isyes IS DISTINCT FROM (a.ynanswername = 'Yes') OR a.isno IS DISTINCT FROM (a.ynanswername = 'No');

CREATE FUNCTION dbo.usp_SaveRepatAssetAction(ActionText text DEFAULT NULL, OwnerClientID integer DEFAULT NULL,
        INOUT RepatAssetActionID integer DEFAULT NULL, ClaimOwnershipYNAnswerID integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
DECLARE
    v_yes boolean := (SELECT a.isyes FROM dbo.ynanswer a WHERE a.ynanswerid = $4);
BEGIN
    IF $3 IS NULL OR $3 = 0 THEN
        INSERT INTO dbo.repatassetaction AS t (actiontext, ownerclientid, claimownershipynanswerid, addedtext, importstatusid, trafficlightid)
        VALUES ($1, $2, $4, to_char(localtimestamp, 'DD/MM/YYYY HH24:MI'), 1, 2)
        RETURNING t.repatassetactionid INTO usp_SaveRepatAssetAction.RepatAssetActionID;
    ELSE
        UPDATE dbo.repatassetaction t SET actiontext = $1, ownerclientid = $2, claimownershipynanswerid = $4 WHERE t.repatassetactionid = $3;
    END IF;
    UPDATE dbo.repatassetaction t SET claimownershipynanswer_isyes = coalesce(v_yes, false),
        claimownershipynanswer_isno = NOT coalesce(v_yes, true), shortactiontext = left($1, 50)
    WHERE t.repatassetactionid = usp_SaveRepatAssetAction.RepatAssetActionID;
END $$;

-- RepatAssetAction.Details checks its title, "Repat Assets Action Import", as its security group; the Admin and
-- System roles have full access to it as to every group.
INSERT INTO dbo.DBSecurityGroup (SecurityGroupID, SecurityGroupName, AdminName, IsSystem, IsUniversalFullAccess, IsUserConfigurable)
VALUES (1383, 'Repat Assets Action Import', 'RepatAssetsActionImport', false, false, true)
ON CONFLICT (SecurityGroupID) DO NOTHING;
INSERT INTO dbo.DBUserRoleSecurity (UserRoleID, SecurityGroupID, PermissionTypeID)
SELECT r.UserRoleID, 1383, 1 FROM dbo.DBUserRole r WHERE r.UserRoleID IN (1, 2)
ON CONFLICT (UserRoleID, SecurityGroupID) DO NOTHING;

-- The action as its details screen reads it: whether its assets belong to the owner as Yes/No flags.
CREATE TYPE dbo."usp_getrepatassetaction_row" AS ("actiontext" text, "hasrepatassetactionimport_invalidimport" boolean, "hasrepatassetactionimport_validimport" boolean, "ownerclientid" integer, "repatassetactionid" integer, "repatassetactionimport_invalidcount" integer, "repatassetactionimport_validcount" integer, "ownerclientname" text, "claimownershipynanswer_isyes" boolean, "claimownershipynanswerid" integer, "claimownershipynanswer_isno" boolean, "claimownershipynanswername" text, "salesorderlinechangelogcount" integer, "commitedtext" text);
CREATE FUNCTION dbo.usp_GetRepatAssetAction(RepatAssetActionID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getrepatassetaction_row" LANGUAGE sql STABLE AS $$
    SELECT t.actiontext, coalesce(t.hasrepatassetactionimport_invalidimport, false), coalesce(t.hasrepatassetactionimport_validimport, false),
           t.ownerclientid, t.repatassetactionid, coalesce(t.repatassetactionimport_invalidcount, 0), coalesce(t.repatassetactionimport_validcount, 0),
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.ownerclientid),
           coalesce(y.isyes, false), t.claimownershipynanswerid, coalesce(y.isno, false), y.ynanswername,
           (SELECT count(*)::int FROM dbo.salesorderline l WHERE l.repatassetactionid = t.repatassetactionid), t.commitedtext
    FROM dbo.repatassetaction t LEFT JOIN dbo.ynanswer y ON y.ynanswerid = t.claimownershipynanswerid
    WHERE ($1 IS NULL OR t.repatassetactionid = $1)
    ORDER BY t.repatassetactionid
$$;
