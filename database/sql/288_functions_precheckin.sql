-- Asset Pre Check In (screens AssetPreCheckIn.Details/Editor, AssetPreCheckInItem.Editor), written by hand:
-- the items of a client's packets.
-- 210_functions_silos.sql leaves these procedures to this file.

CREATE TYPE dbo."usp_getassetprecheckinitem_list_row" AS ("assetprecheckinid" integer, "assetprecheckinitemid" integer, "assetserialno" text, "workreqatcheckinynanswer" text, "consignmentclientid" integer);
CREATE FUNCTION dbo.usp_GetAssetPreCheckInItem_List(ConsignmentClientID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getassetprecheckinitem_list_row" LANGUAGE sql STABLE AS $$
    SELECT i.assetprecheckinid, i.assetprecheckinitemid, i.assetserialno,
           (SELECT y.ynanswername FROM dbo.ynanswer y WHERE y.ynanswerid = i.workreqatcheckinynanswerid), p.consignmentclientid
    FROM dbo.assetprecheckinitem i JOIN dbo.assetprecheckin p ON p.assetprecheckinid = i.assetprecheckinid
    WHERE $1 IS NULL OR p.consignmentclientid = $1
    ORDER BY i.assetprecheckinid, i.assetprecheckinitemid
$$;
