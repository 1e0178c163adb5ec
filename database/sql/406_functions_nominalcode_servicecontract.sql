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
-- IsAssetTypeCheckInPhotoReq, by which Contract Settings offers Photo Required at Check In?; it counts its items (active
-- ones), valid models and model groups (the tabs' captions).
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
           t."hasmoduleserialno",
           t."isconfirmed",
           t."confirmedtext",
           t."servicecontractstatusname",
           t."trafficlightid",
           t."ispending",
           (SELECT count(*)::int FROM dbo."salesorderline" x WHERE x."servicecontractid" = t."servicecontractid"),
           t."hassalesorderline",
           t."isdefault",
           t."isdisposal",
           t."isautodestructionapprovedoncheckin",
           t."storeafterdays",
           t."ismanufacturerserialnoreq",
           t."servicecontractref",
           t."isassetmodelreq",
           t."hasprocessedassetserviceitem",
           t."hasservicecontractassignment",
           t."ischeckinphotoreq",
           (SELECT x."ischeckinphotoreq" FROM dbo."assettype" x WHERE x."assettypeid" = t."assettypeid"),
           t."isbadgeclientreq",
           t."islabelclientreq",
           t."isquarantine",
           t."isstorage",
           t."hasservicecontractitemimport",
           t."servicecontractitemimport_invalidcount",
           t."servicecontractitemimport_validcount",
           t."hasinvalidimport",
           t."hasnoservicecontractitemimport",
           t."hasvalidimport",
           (SELECT count(*)::int FROM dbo."servicecontractfile" x WHERE x."servicecontractid" = t."servicecontractid"),
           t."hasservicecontractitemimport_remove",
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
           t."hassim",
           t."isusecase4",
           t."isgasregulator"
    FROM dbo."servicecontract" t
    WHERE ($1 IS NULL OR t."servicecontractid" = $1)
    ORDER BY t."servicecontractid"
$$;
