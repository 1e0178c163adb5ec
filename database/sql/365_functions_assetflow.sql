-- The asset flow (issue 18), written by hand: a service contract's save sets what its service type makes it
-- (Service Contract Details shows its Service Steps tab for a Triage Refurbishment contract; check-in, processing
-- and Add Stock Cage's contract list read the same flags, its client and its names). 210_functions_silos.sql leaves these procedures to this file.

CREATE FUNCTION dbo.usp_SaveServiceContract(assettypeid integer DEFAULT NULL, clientid integer DEFAULT NULL, isactive boolean DEFAULT NULL,
        notes text DEFAULT NULL, INOUT servicecontractid integer DEFAULT NULL, servicecontractname text DEFAULT NULL,
        servicetypeid integer DEFAULT NULL, isdefault boolean DEFAULT NULL, storeafterdays integer DEFAULT NULL, isallassetmodel boolean DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF coalesce($5, 0) = 0 THEN
        INSERT INTO dbo.servicecontract AS t (assettypeid, clientid, isactive, notes, servicecontractname, servicetypeid, isdefault, storeafterdays, isallassetmodel)
        VALUES ($1, $2, coalesce($3, false), $4, $6, $7, coalesce($8, false), $9, coalesce($10, false))
        RETURNING t.servicecontractid INTO usp_SaveServiceContract.servicecontractid;
    ELSE
        UPDATE dbo.servicecontract AS t SET assettypeid = $1, clientid = $2, isactive = coalesce($3, false), notes = $4, servicecontractname = $6,
            servicetypeid = $7, isdefault = coalesce($8, false), storeafterdays = $9, isallassetmodel = coalesce($10, false)
        WHERE t.servicecontractid = $5;
    END IF;
    UPDATE dbo.servicecontract AS t SET isdisposal = y.servicetypename = 'Disposal',
        isrepatriation = y.servicetypename = 'Repatriation', istriagerefurbishment = y.servicetypename = 'Triage Refurbishment',
        isquarantine = y.servicetypename = 'Quarantine' OR y.isquarantine, isstorage = y.servicetypename = 'Storage' OR y.isstorage,
        isnotquarantine = NOT (y.servicetypename = 'Quarantine' OR y.isquarantine), isnotrepatriation = y.servicetypename <> 'Repatriation',
        consignmentclientid = t.clientid, servicecontractfullname = t.servicecontractname,
        servicecontractnamewithdefault = t.servicecontractname || CASE WHEN t.isdefault THEN ' (Default)' ELSE '' END
    FROM dbo.servicetype y WHERE y.servicetypeid = t.servicetypeid AND t.servicecontractid = usp_SaveServiceContract.servicecontractid;
END $$;

-- What each asset status stands for (Add Stock Cage lists the statuses of assets in stock, and opens its failure
-- category for a critical fail with a warranty and its service contract unless the status is "service contract
-- required"); idempotent, by the statuses' names.
UPDATE dbo.assetstatus s SET
    isallinstock = s.assetstatusname IN ('Checked In', 'Critical Fail Out Of Warranty', 'Critical Fail In Warranty',
        'Critical Fail Unknown Warranty', 'Visual Test Complete', 'Functional Test Complete', 'Processing Complete', 'Destruction Approved',
        'Repat Asset', 'Load Test Complete', 'Cleaning Check Complete', 'Checked In Photo Req', 'Critical Fail Non Warranty',
        'Checked In Service Contract Req', 'Foreign Asset'),
    isnotcomposite = true,
    isallcriticalfailwithwarranty = s.assetstatusname IN ('Critical Fail Out Of Warranty', 'Critical Fail In Warranty', 'Critical Fail Unknown Warranty'),
    ischeckedinservicecontractreq = s.assetstatusname = 'Checked In Service Contract Req',
    isallrepatasset = s.assetstatusname = 'Repat Asset';
