-- Data Admin's Nominal Codes (Silos/NominalCode): the list names each code by its code and name
-- ("4000 - Sales"), as the debit and credit line types' Nominal Code drop-down shows it.
-- 210_functions_silos.sql leaves this procedure to this file.

CREATE FUNCTION dbo."usp_getnominalcode"("isactive" boolean DEFAULT NULL)
RETURNS SETOF dbo."usp_getnominalcode_row" LANGUAGE sql STABLE AS $$
    SELECT t."isactive",
           t."lastupdatedtext",
           t."nominalcode",
           t."nominalcodeid",
           t."nominalname",
           concat_ws(' - ', t."nominalcode", t."nominalname")
    FROM dbo."nominalcode" t
    WHERE (NOT coalesce($1, false) OR t."isactive")
    ORDER BY t."nominalcodeid"
$$;

-- A service contract (Silos/ServiceContract) takes its asset type's Check In Photo Applicable? flag as
-- IsAssetTypeCheckInPhotoReq, by which Contract Settings offers Photo Required at Check In?, and its Module Serial No,
-- SIM and Gas Regulator flags (Contract Settings' boxes); it counts its items (active ones), valid models and model
-- groups (the tabs' captions) and its quarantine item import's valid and invalid rows (a removal when its rows remove);
-- it has order lines, assignments and processed steps when they exist. Its reference is SC and its number, at least three
-- digits ("SC001", as the service steps report names its file).
-- 210_functions_silos.sql leaves this procedure to this file.
CREATE FUNCTION dbo."usp_getservicecontract"("servicecontractid" integer DEFAULT NULL)
RETURNS SETOF dbo."usp_getservicecontract_row" LANGUAGE sql STABLE AS $$
    SELECT t."assettypeid",
           (SELECT x."assettypename" FROM dbo."assettype" x WHERE x."assettypeid" = t."assettypeid"),
           t."clientid",
           t."isactive",
           t."notes",
           t."servicecontractid",
           t."servicecontractname",
           t."servicetypeid",
           (SELECT x."servicetypename" FROM dbo."servicetype" x WHERE x."servicetypeid" = t."servicetypeid"),
           (SELECT count(*)::int FROM dbo."serviceitem" x WHERE x."servicecontractid" = t."servicecontractid"),
           t."servicecontractfullname",
           (SELECT x."clientname" FROM dbo."client" x WHERE x."clientid" = t."clientid"),
           t."istriagerefurbishment",
           t."ismoduleserialnoreq",
           coalesce(y."hasmoduleserialno", false),
           t."isconfirmed",
           t."confirmedtext",
           t."servicecontractstatusname",
           t."trafficlightid",
           t."ispending",
           (SELECT count(*)::int FROM dbo."salesorderline" x WHERE x."servicecontractid" = t."servicecontractid"),
           EXISTS (SELECT 1 FROM dbo."salesorderline" x WHERE x."servicecontractid" = t."servicecontractid"),
           t."isdefault",
           t."isdisposal",
           t."isautodestructionapprovedoncheckin",
           t."storeafterdays",
           t."ismanufacturerserialnoreq",
           coalesce(t."servicecontractref", 'SC' || to_char(t."servicecontractid", 'FM9999999000')),
           t."isassetmodelreq",
           EXISTS (SELECT 1 FROM dbo."assetserviceitem" s JOIN dbo."serviceitem" x ON x."serviceitemid" = s."serviceitemid"
                   WHERE x."servicecontractid" = t."servicecontractid" AND s."processeddatetime" IS NOT NULL),
           EXISTS (SELECT 1 FROM dbo."servicecontractassignment" x WHERE x."servicecontractid" = t."servicecontractid"),
           t."ischeckinphotoreq",
           y."ischeckinphotoreq",
           t."isbadgeclientreq",
           t."islabelclientreq",
           t."isquarantine",
           t."isstorage",
           i.total > 0,
           i.invalid,
           i.valid,
           i.invalid > 0,
           i.total = 0,
           i.valid > 0,
           (SELECT count(*)::int FROM dbo."servicecontractfile" x WHERE x."servicecontractid" = t."servicecontractid"),
           i.remove,
           (SELECT count(*)::int FROM dbo."servicecontractassignment" x WHERE x."servicecontractid" = t."servicecontractid"),
           t."ismanufacturerreq",
           t."ismanufactureyearreq",
           EXISTS (SELECT 1 FROM dbo."servicecontractitem" x WHERE x."servicecontractid" = t."servicecontractid"),
           (SELECT count(*)::int FROM dbo."servicecontractitem" x WHERE x."servicecontractid" = t."servicecontractid" AND x."isactive"),
           (SELECT count(*)::int FROM dbo."servicecontractmodel" x WHERE x."servicecontractid" = t."servicecontractid"),
           (SELECT count(*)::int FROM dbo."modelgroup" x WHERE x."servicecontractid" = t."servicecontractid"),
           t."isallassetmodel",
           t."isdestructionapprovalduringprocessing",
           t."isrepatriation",
           t."isautodestructionapprovedonrepatallownerexpired",
           t."iscannibaliseparts",
           t."isinservicetesting",
           t."issimrecoveryatdestruction",
           t."isrhd",
           coalesce(y."hassim", false),
           t."isusecase4",
           coalesce(y."isgasregulator" OR y."assettypename" = 'Gas Regulator', false)
    FROM dbo."servicecontract" t
    LEFT JOIN dbo."assettype" y ON y."assettypeid" = t."assettypeid"
    CROSS JOIN LATERAL (SELECT count(*)::int AS total, count(*) FILTER (WHERE m."IsValid")::int AS valid, count(*) FILTER (WHERE NOT m."IsValid")::int AS invalid,
                               coalesce(bool_or(m."IsRemove"), false) AS remove
                        FROM dbo."servicecontractitemimport" m WHERE m."ServiceContractID" = t."servicecontractid") i
    WHERE ($1 IS NULL OR t."servicecontractid" = $1)
    ORDER BY t."servicecontractid"
$$;
