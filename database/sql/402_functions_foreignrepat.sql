-- Orders, foreign assets and repatriation, written by hand: the order summary e-mails' recipients,
-- the foreign and repat decision screens' lists. 210_functions_silos.sql leaves these procedures to this file.

-- Silos/SalesOrder_ConsignmentRecipientList / _OriginatorRecipientList: the active Consignment Summary Report
-- Recipient contacts (with an e-mail address) of the order's consignment client, or of its originator client.
CREATE TYPE dbo."usp_getsalesorder_consignmentrecipientlist_row" AS ("displayname" text, "emailaddress" text, "iscc" boolean, "salesorderid" integer);
CREATE FUNCTION dbo.usp_GetSalesOrder_ConsignmentRecipientList(SalesOrderID integer DEFAULT NULL, IsOriginator boolean DEFAULT false)
RETURNS SETOF dbo."usp_getsalesorder_consignmentrecipientlist_row" LANGUAGE sql STABLE AS $$
    SELECT coalesce(c.contactname, btrim(concat(c.firstname, ' ', c.lastname))), c.emailaddress, c.iscc, o.salesorderid
    FROM dbo.salesorder o
    JOIN dbo.contact c ON c.clientid = CASE WHEN $2 THEN o.originatorclientid ELSE o.consignmentclientid END
    WHERE o.salesorderid = $1 AND c.isconsignmentsummaryrecipient AND c.isactive AND nullif(btrim(c.emailaddress), '') IS NOT NULL
    ORDER BY c.contactid
$$;

CREATE TYPE dbo."usp_getsalesorder_originatorrecipientlist_row" AS ("displayname" text, "emailaddress" text, "iscc" boolean, "salesorderid" integer);
CREATE FUNCTION dbo.usp_GetSalesOrder_OriginatorRecipientList(SalesOrderID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorder_originatorrecipientlist_row" LANGUAGE sql STABLE AS $$
    SELECT r.displayname, r.emailaddress, r.iscc, r.salesorderid FROM dbo.usp_GetSalesOrder_ConsignmentRecipientList($1, true) r
$$;

-- The foreign decisions' flags the decision screen reads (Enums.ForeignAssetDecision): Owned By Consignment Client
-- takes a service contract, Repatriation a suggested owner.
UPDATE dbo.foreignassetdecision d SET isownedbyconsignmentclient = d.foreignassetdecisionid = 1, isrepatriation = d.foreignassetdecisionid = 2;
-- Likewise the repat decisions (Enums.RepatAssetDecision): Transfer takes a service contract.
UPDATE dbo.repatassetdecision d SET istransfer = d.repatassetdecisionid = 3;

-- Foreign Assets (Decision): a client's foreign assets in decision are its pending ones whose action file is
-- committed (ForeignAssetStatus 4); the screen's filters select among them (the composite badge/label client
-- is the badge client, else the label client).
CREATE FUNCTION dbo.ForeignAsset_IsInDecision(l dbo.salesorderline, AssetModelID integer, AssetTypeID integer, ClientID integer,
        ForeignAssetActionTextID integer, CompositeBadgeLabelClientID integer)
RETURNS boolean LANGUAGE sql STABLE AS $$
    SELECT l.consignmentclientid = $4 AND l.foreignassetstatusid = 4 AND dbo.ForeignAsset_State(l) = 'P'
       AND ($2 IS NULL OR l.assetmodelid = $2) AND ($3 IS NULL OR l.assettypeid = $3)
       AND ($5 IS NULL OR l.foreignassetactiontextid = $5) AND ($6 IS NULL OR coalesce(l.badgeclientid, l.labelclientid) = $6)
$$;

CREATE TYPE dbo."usp_getassettype_foreignassetdecisioninprogress_row" AS ("assettypefullname" text, "assettypeid" integer, "clientid" integer);
CREATE FUNCTION dbo.usp_GetAssetType_ForeignAssetDecisionInProgress(ClientID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getassettype_foreignassetdecisioninprogress_row" LANGUAGE sql STABLE AS $$
    SELECT t.assettypename || ' (' || count(*) || ')', t.assettypeid, $1
    FROM dbo.salesorderline l JOIN dbo.assettype t ON t.assettypeid = l.assettypeid
    WHERE dbo.ForeignAsset_IsInDecision(l, NULL, NULL, $1, NULL, NULL)
    GROUP BY t.assettypeid, t.assettypename ORDER BY t.assettypename
$$;

CREATE TYPE dbo."usp_getassetmodel_foreignassetdecisioninprogress_row" AS ("assetmodelfullname" text, "assetmodelid" integer, "assettypeid" integer, "clientid" integer);
CREATE FUNCTION dbo.usp_GetAssetModel_ForeignAssetDecisionInProgress(AssetTypeID integer DEFAULT NULL, ClientID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getassetmodel_foreignassetdecisioninprogress_row" LANGUAGE sql STABLE AS $$
    SELECT m.assetmodelname || ' (' || count(*) || ')', m.assetmodelid, $1, $2
    FROM dbo.salesorderline l JOIN dbo.assetmodel m ON m.assetmodelid = l.assetmodelid
    WHERE dbo.ForeignAsset_IsInDecision(l, NULL, $1, $2, NULL, NULL)
    GROUP BY m.assetmodelid, m.assetmodelname ORDER BY m.assetmodelname
$$;

CREATE TYPE dbo."usp_getsalesorderline_foreignassetactiontext_row" AS ("foreignassetactiontextid" integer, "assettypeid" integer, "filterassetmodelid" integer, "foreignassetactionfulltext" text, "clientid" integer);
CREATE FUNCTION dbo.usp_GetSalesOrderLine_ForeignAssetActionText(AssetTypeID integer DEFAULT NULL, FilterAssetModelID integer DEFAULT NULL,
        ClientID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_foreignassetactiontext_row" LANGUAGE sql STABLE AS $$
    SELECT l.foreignassetactiontextid, $1, $2, min(l.foreignassetactionfulltext) || ' (' || count(*) || ')', $3
    FROM dbo.salesorderline l
    WHERE dbo.ForeignAsset_IsInDecision(l, $2, $1, $3, NULL, NULL) AND l.foreignassetactiontextid IS NOT NULL
    GROUP BY l.foreignassetactiontextid ORDER BY 4
$$;

CREATE TYPE dbo."usp_getsalesorderline_foreignassetdecisioninprogresslist_row" AS ("assetmodelid" integer, "assetmodelname" text, "assetserialno" text, "assettypeid" integer, "assettypename" text, "badgeclientname" text, "consignmentclientid" integer, "foreignassetactiontext" text, "foreignassetactiontextid" integer, "isselected" boolean, "labelclientname" text, "manufacturername" text, "salesorderlineid" integer, "servicecontractid" integer, "shortforeignassetactiontext" text, "suggestedservicecontractid" integer, "compositebadgelabelclientid" integer);
CREATE FUNCTION dbo.usp_GetSalesOrderLine_ForeignAssetDecisionInProgressList(AssetModelID integer DEFAULT NULL, AssetTypeID integer DEFAULT NULL,
        ConsignmentClientID integer DEFAULT NULL, ForeignAssetActionTextID integer DEFAULT NULL, CompositeBadgeLabelClientID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_foreignassetdecisioninprogresslist_row" LANGUAGE sql STABLE AS $$
    SELECT l.assetmodelid, (SELECT m.assetmodelname FROM dbo.assetmodel m WHERE m.assetmodelid = l.assetmodelid), l.assetserialno,
           l.assettypeid, (SELECT t.assettypename FROM dbo.assettype t WHERE t.assettypeid = l.assettypeid),
           (SELECT c.clientname FROM dbo.client c WHERE c.clientid = l.badgeclientid), l.consignmentclientid,
           l.foreignassetactiontext, l.foreignassetactiontextid, false,
           (SELECT c.clientname FROM dbo.client c WHERE c.clientid = l.labelclientid),
           (SELECT m.manufacturername FROM dbo.manufacturer m WHERE m.manufacturerid = l.manufacturerid),
           l.salesorderlineid, l.servicecontractid, l.shortforeignassetactiontext, l.servicecontractid, coalesce(l.badgeclientid, l.labelclientid)
    FROM dbo.salesorderline l
    WHERE dbo.ForeignAsset_IsInDecision(l, $1, $2, $3, $4, $5)
    ORDER BY l.salesorderlineid
$$;

-- Foreign Decision Review: the lines a foreign decision was taken on, by the screen's filters (Last Foreign
-- Decision: the user's last batch).
CREATE TYPE dbo."usp_getsalesorderline_foreignassetdecisionreviewlist_row" AS ("assetid" integer, "assetmatchtypename" text, "assetmodelid" integer, "assetmodelname" text, "assetserialno" text, "assetstatusid" integer, "assetstatusname" text, "assettypeid" integer, "assettypename" text, "consignmentclientid" integer, "consignmentclientname" text, "decisiontext" text, "foreignassetactiontext" text, "foreignassetdecisionbyuid" integer, "foreignassetdecisiondate" date, "foreignassetdecisionid" integer, "foreignassetdecisionname" text, "islastforeignassetdecision" boolean, "locationid" integer, "salesorderlineid" integer, "servicecontractid" integer, "servicecontractname" text, "suggestedownerclientname" text, "trafficlightid" integer, "locationname" text, "badgeclientname" text, "labelclientname" text, "manufacturername" text);
CREATE FUNCTION dbo.usp_GetSalesOrderLine_ForeignAssetDecisionReviewList(AssetModelID integer DEFAULT NULL, AssetSerialNo text DEFAULT NULL,
        AssetStatusID integer DEFAULT NULL, AssetTypeID integer DEFAULT NULL, ConsignmentClientID integer DEFAULT NULL,
        ForeignAssetDecisionByUID integer DEFAULT NULL, ForeignAssetDecisionDate date DEFAULT NULL, ForeignAssetDecisionID integer DEFAULT NULL,
        IsLastForeignAssetDecision boolean DEFAULT NULL, LocationID integer DEFAULT NULL, ServiceContractID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_foreignassetdecisionreviewlist_row" LANGUAGE sql STABLE AS $$
    SELECT t.assetid, (SELECT x.assetmatchtypename FROM dbo.assetmatchtype x WHERE x.assetmatchtypeid = t.assetmatchtypeid),
           t.assetmodelid, (SELECT x.assetmodelname FROM dbo.assetmodel x WHERE x.assetmodelid = t.assetmodelid), t.assetserialno,
           a.assetstatusid, (SELECT x.assetstatusname FROM dbo.assetstatus x WHERE x.assetstatusid = a.assetstatusid),
           t.assettypeid, (SELECT x.assettypename FROM dbo.assettype x WHERE x.assettypeid = t.assettypeid),
           t.consignmentclientid, (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.consignmentclientid),
           t.decisiontext, t.foreignassetactiontext, t.foreignassetdecisionbyuid, t.foreignassetdecisiondate,
           t.foreignassetdecisionid, d.foreignassetdecisionname, t.islastforeignassetdecision, t.locationid, t.salesorderlineid,
           t.servicecontractid, (SELECT x.servicecontractname FROM dbo.servicecontract x WHERE x.servicecontractid = t.servicecontractid),
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.suggestedownerclientid), t.trafficlightid,
           (SELECT x.locationname FROM dbo.location x WHERE x.locationid = t.locationid),
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.badgeclientid),
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.labelclientid),
           (SELECT x.manufacturername FROM dbo.manufacturer x WHERE x.manufacturerid = t.manufacturerid)
    FROM dbo.salesorderline t
    JOIN dbo.foreignassetdecision d ON d.foreignassetdecisionid = t.foreignassetdecisionid
    LEFT JOIN dbo.asset a ON a.assetid = t.assetid
    WHERE ($1 IS NULL OR t.assetmodelid = $1) AND ($2 IS NULL OR upper(t.assetserialno) = upper($2))
      AND ($3 IS NULL OR a.assetstatusid = $3) AND ($4 IS NULL OR t.assettypeid = $4) AND ($5 IS NULL OR t.consignmentclientid = $5)
      AND ($6 IS NULL OR t.foreignassetdecisionbyuid = $6) AND ($7 IS NULL OR t.foreignassetdecisiondate = $7)
      AND ($8 IS NULL OR t.foreignassetdecisionid = $8) AND (NOT coalesce($9, false) OR t.islastforeignassetdecision)
      AND ($10 IS NULL OR t.locationid = $10) AND ($11 IS NULL OR t.servicecontractid = $11)
    ORDER BY t.salesorderlineid
$$;

-- Repat Assets (Decision): an owner's repat lines in decision are those its committed repat action file gave it
-- (RepatAssetStatus Owner Decision In Progress 7, or Owner Import In Progress 8), the action's text their action
-- text; the screen's filters select among them. A line's service contract (a Transfer's) is the owner's for its
-- asset type, from the list its Service Contract column offers, the default first.
CREATE FUNCTION dbo.RepatAsset_IsInDecision(l dbo.salesorderline, AssetModelID integer, AssetTypeID integer, ClientID integer,
        RepatAssetActionTextID integer, ConsignmentClientID integer)
RETURNS boolean LANGUAGE sql STABLE AS $$
    SELECT l.repatassetstatusid IN (7, 8)
       AND $4 IN (l.compositeownerclientid, (SELECT a.ownerclientid FROM dbo.repatassetaction a WHERE a.repatassetactionid = l.repatassetactionid))
       AND ($2 IS NULL OR l.assetmodelid = $2) AND ($3 IS NULL OR l.assettypeid = $3)
       AND ($5 IS NULL OR l.repatassetactiontextid = $5) AND ($6 IS NULL OR l.consignmentclientid = $6)
$$;

CREATE TYPE dbo."usp_getassettype_repatassetdecisioninprogress_row" AS ("assettypefullname" text, "assettypeid" integer, "clientid" integer);
CREATE FUNCTION dbo.usp_GetAssetType_RepatAssetDecisionInProgress(ClientID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getassettype_repatassetdecisioninprogress_row" LANGUAGE sql STABLE AS $$
    SELECT t.assettypename || ' (' || count(*) || ')', t.assettypeid, $1
    FROM dbo.salesorderline l JOIN dbo.assettype t ON t.assettypeid = l.assettypeid
    WHERE dbo.RepatAsset_IsInDecision(l, NULL, NULL, $1, NULL, NULL)
    GROUP BY t.assettypeid, t.assettypename ORDER BY t.assettypename
$$;

CREATE TYPE dbo."usp_getassetmodel_repatassetdecisioninprogress_row" AS ("assetmodelfullname" text, "assetmodelid" integer, "assettypeid" integer, "clientid" integer);
CREATE FUNCTION dbo.usp_GetAssetModel_RepatAssetDecisionInProgress(AssetTypeID integer DEFAULT NULL, ClientID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getassetmodel_repatassetdecisioninprogress_row" LANGUAGE sql STABLE AS $$
    SELECT m.assetmodelname || ' (' || count(*) || ')', m.assetmodelid, $1, $2
    FROM dbo.salesorderline l JOIN dbo.assetmodel m ON m.assetmodelid = l.assetmodelid
    WHERE dbo.RepatAsset_IsInDecision(l, NULL, $1, $2, NULL, NULL)
    GROUP BY m.assetmodelid, m.assetmodelname ORDER BY m.assetmodelname
$$;

CREATE TYPE dbo."usp_getconsignmentclient_repatassetdecisioninprogress_row" AS ("clientid" integer, "consignmentclientfullname" text, "consignmentclientid" integer);
CREATE FUNCTION dbo.usp_GetConsignmentClient_RepatAssetDecisionInProgress(ClientID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getconsignmentclient_repatassetdecisioninprogress_row" LANGUAGE sql STABLE AS $$
    SELECT $1, c.clientname || ' (' || count(*) || ')', c.clientid
    FROM dbo.salesorderline l JOIN dbo.client c ON c.clientid = l.consignmentclientid
    WHERE dbo.RepatAsset_IsInDecision(l, NULL, NULL, $1, NULL, NULL)
    GROUP BY c.clientid, c.clientname ORDER BY c.clientname
$$;

CREATE TYPE dbo."usp_getsalesorderline_repatassetactiontext_row" AS ("clientid" integer, "filterassetmodelid" integer, "repatassetactiontextid" integer, "repatassetactionfulltext" text, "filterassettypeid" integer);
CREATE FUNCTION dbo.usp_GetSalesOrderLine_RepatAssetActionText(ClientID integer DEFAULT NULL, FilterAssetModelID integer DEFAULT NULL,
        FilterAssetTypeID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_repatassetactiontext_row" LANGUAGE sql STABLE AS $$
    SELECT $1, $2, l.repatassetactiontextid, min(l.repatassetactionfulltext) || ' (' || count(*) || ')', $3
    FROM dbo.salesorderline l
    WHERE dbo.RepatAsset_IsInDecision(l, $2, $3, $1, NULL, NULL) AND l.repatassetactiontextid IS NOT NULL
    GROUP BY l.repatassetactiontextid ORDER BY 4
$$;

CREATE TYPE dbo."usp_getsalesorderline_repatassetdecisioninprogresslist_row" AS ("assetmatchtypename" text, "assetmodelid" integer, "assetmodelname" text, "assetserialno" text, "assettypeid" integer, "assettypename" text, "badgeclientname" text, "consignmentclientid" integer, "consignmentclientname" text, "isselected" boolean, "labelclientname" text, "manufacturername" text, "ownerclientid" integer, "repatassetactiontext" text, "repatassetactiontextid" integer, "salesorderlineid" integer, "servicecontractid" integer, "servicecontractname" text, "shortrepatassetactiontext" text, "suggestedservicecontractid" integer);
CREATE FUNCTION dbo.usp_GetSalesOrderLine_RepatAssetDecisionInProgressList(AssetModelID integer DEFAULT NULL, AssetTypeID integer DEFAULT NULL,
        ClientID integer DEFAULT NULL, RepatAssetActionTextID integer DEFAULT NULL, ConsignmentClientID integer DEFAULT NULL,
        OwnerClientID integer DEFAULT NULL, SalesOrderID integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getsalesorderline_repatassetdecisioninprogresslist_row" LANGUAGE sql STABLE AS $$
    SELECT (SELECT x.assetmatchtypename FROM dbo.assetmatchtype x WHERE x.assetmatchtypeid = t.assetmatchtypeid),
           t.assetmodelid, (SELECT x.assetmodelname FROM dbo.assetmodel x WHERE x.assetmodelid = t.assetmodelid), t.assetserialno,
           t.assettypeid, (SELECT x.assettypename FROM dbo.assettype x WHERE x.assettypeid = t.assettypeid),
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.badgeclientid),
           t.consignmentclientid, (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.consignmentclientid), false,
           (SELECT x.clientname FROM dbo.client x WHERE x.clientid = t.labelclientid),
           (SELECT x.manufacturername FROM dbo.manufacturer x WHERE x.manufacturerid = t.manufacturerid),
           t.ownerclientid, t.repatassetactiontext, t.repatassetactiontextid, t.salesorderlineid, c.servicecontractid,
           (SELECT x.servicecontractname FROM dbo.servicecontract x WHERE x.servicecontractid = t.servicecontractid),
           t.shortrepatassetactiontext, c.servicecontractid
    FROM dbo.salesorderline t
    LEFT JOIN LATERAL (SELECT x.servicecontractid FROM dbo.usp_GetServiceContract_SimpleList($3, t.assettypeid, NULL, NULL, true, false, true, true) x
        ORDER BY (SELECT s.isdefault FROM dbo.servicecontract s WHERE s.servicecontractid = x.servicecontractid) DESC NULLS LAST LIMIT 1) c ON true
    WHERE dbo.RepatAsset_IsInDecision(t, $1, $2, $3, $4, $5) AND ($6 IS NULL OR t.ownerclientid = $6) AND ($7 IS NULL OR t.salesorderid = $7)
    ORDER BY t.salesorderlineid
$$;
