-- Foreign assets confirmed (job ForeignAssetOriginatorClientEmailer, SalesOrderLine_ForeignAssetConfirmedDispatch.List):
-- the lines at the originator's stage (285's ForeignAsset_State 'C'), of the originator (owner) client given.
-- 210_functions_silos.sql leaves this procedure to this file.
CREATE TYPE dbo."usp_getsalesorderline_foreignassetconfirmedlist_row" AS ("assetid" integer, "assetmodelname" text, "assetserialno" text, "assettypeid" integer, "assettypename" text, "badgeclientname" text, "compositedeliverydate" date, "consignmentclientid" integer, "consignmentclientname" text, "labelclientname" text, "locationid" integer, "manufacturername" text, "originatorclientid" integer, "salesorderid" integer, "salesorderlineid" integer, "trafficlightid" integer, "manufactureyear" integer, "salesorderno" integer, "foreignassetstatusid" integer, "foreignassetstatusname" text, "destructionapproveddatetime" timestamp, "dispatchapproveddatetime" timestamp, "foreignassetoriginatorclientemailsentdatetime" timestamp, "moduleserialno" text, "manufacturerserialno" text, "originatorclientname" text, "locationname" text);
CREATE FUNCTION dbo.usp_GetSalesOrderLine_ForeignAssetConfirmedList(AssetSerialNo text DEFAULT NULL, AssetTypeID integer DEFAULT NULL,
        ConsignmentClientID integer DEFAULT NULL, LocationID integer DEFAULT NULL, OriginatorClientID integer DEFAULT NULL,
        SalesOrderID integer DEFAULT NULL, ForeignAssetStatusID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_foreignassetconfirmedlist_row" LANGUAGE sql STABLE AS $$
    SELECT l.assetid, l.assetmodelname, l.assetserialno, l.assettypeid, l.assettypename,
           (SELECT c.clientname FROM dbo.client c WHERE c.clientid = l.badgeclientid), coalesce(l.compositedeliverydate, l.checkedindate),
           l.consignmentclientid, (SELECT c.clientname FROM dbo.client c WHERE c.clientid = l.consignmentclientid),
           (SELECT c.clientname FROM dbo.client c WHERE c.clientid = l.labelclientid), l.locationid, l.manufacturername,
           dbo.ForeignAsset_OwnerClientID(l), l.salesorderid, l.salesorderlineid, l.trafficlightid, l.manufactureyear,
           (SELECT o.salesorderno FROM dbo.salesorder o WHERE o.salesorderid = l.salesorderid), l.foreignassetstatusid,
           (SELECT s.foreignassetstatusname FROM dbo.foreignassetstatus s WHERE s.foreignassetstatusid = l.foreignassetstatusid),
           l.destructionapproveddatetime, l.dispatchapproveddatetime, l.foreignassetoriginatorclientemailsentdatetime,
           coalesce(l.moduleserialno, a.moduleserialno), coalesce(l.manufacturerserialno, a.manufacturerserialno),
           (SELECT c.clientname FROM dbo.client c WHERE c.clientid = dbo.ForeignAsset_OwnerClientID(l)),
           (SELECT x.locationname FROM dbo.location x WHERE x.locationid = l.locationid)
    FROM dbo.salesorderline l LEFT JOIN dbo.asset a ON a.assetid = l.assetid -- its serial numbers are its asset's
    WHERE dbo.ForeignAsset_State(l) = 'C'
      AND ($1 IS NULL OR upper(l.assetserialno) = upper($1)) AND ($2 IS NULL OR l.assettypeid = $2)
      AND ($3 IS NULL OR l.consignmentclientid = $3) AND ($4 IS NULL OR l.locationid = $4)
      AND ($5 IS NULL OR dbo.ForeignAsset_OwnerClientID(l) = $5) AND ($6 IS NULL OR l.salesorderid = $6)
      AND ($7 IS NULL OR l.foreignassetstatusid = $7)
    ORDER BY l.salesorderlineid
$$;
