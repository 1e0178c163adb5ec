-- Lookup rows the code names by number: each member of an enum of 002 Constants/Enums.vb whose name is an
-- entity table of 200_tables_silos.sql, as (<Entity>ID, <Entity>Name[, AdminName]); composite filter values
-- (negative numbers) are not rows. Generated with those files; safe to run again (ON CONFLICT DO NOTHING).

INSERT INTO dbo."assetstatus" ("assetstatusid", "assetstatusname") VALUES
    (1, 'Order Cancelled'),
    (2, 'Order Open'),
    (3, 'Order Confirmed'),
    (4, 'Order Delivered'),
    (5, 'Missing'),
    (6, 'Destroyed'),
    (7, 'Dispatched'),
    (8, 'Dispatch Approved'),
    (9, 'Checked In'),
    (10, 'Critical Fail Out Of Warranty'),
    (11, 'Critical Fail In Warranty'),
    (12, 'Critical Fail Unknown Warranty'),
    (13, 'Visual Test Complete'),
    (14, 'Functional Test Complete'),
    (15, 'Processing Complete'),
    (17, 'Transferred'),
    (18, 'Destruction Approved'),
    (20, 'Repat Asset'),
    (22, 'Load Test Complete'),
    (23, 'Cleaning Check Complete'),
    (24, 'Checked In Photo Req'),
    (25, 'Critical Fail Non Warranty'),
    (26, 'Checked In Service Contract Req'),
    (27, 'Foreign Asset'),
    (28, 'Order Scheduled')
ON CONFLICT ("assetstatusid") DO NOTHING;
DO $$ BEGIN PERFORM setval(pg_get_serial_sequence('dbo."assetstatus"', 'assetstatusid'), (SELECT max("assetstatusid") FROM dbo."assetstatus")); END $$;

INSERT INTO dbo."approvalmethod" ("approvalmethodid", "approvalmethodname") VALUES
    (1, 'Email'),
    (2, 'Phone'),
    (3, 'Web'),
    (4, 'Other')
ON CONFLICT ("approvalmethodid") DO NOTHING;
DO $$ BEGIN PERFORM setval(pg_get_serial_sequence('dbo."approvalmethod"', 'approvalmethodid'), (SELECT max("approvalmethodid") FROM dbo."approvalmethod")); END $$;

INSERT INTO dbo."assetmatchtype" ("assetmatchtypeid", "assetmatchtypename") VALUES
    (1, 'Expected Asset'),
    (2, 'Additional Asset'),
    (3, 'Foreign Asset Open Order'),
    (4, 'Foreign Asset Pending'),
    (5, 'Missing'),
    (6, 'Not Checked In'),
    (7, 'Added At Check In Client Asset'),
    (8, 'Added At Check In No Foreign Asset'),
    (9, 'Added At Check In Badge Label'),
    (10, 'Foreign Asset Confirmed'),
    (11, 'Added At Check In Ex Foreign Asset'),
    (12, 'Transferred To')
ON CONFLICT ("assetmatchtypeid") DO NOTHING;
DO $$ BEGIN PERFORM setval(pg_get_serial_sequence('dbo."assetmatchtype"', 'assetmatchtypeid'), (SELECT max("assetmatchtypeid") FROM dbo."assetmatchtype")); END $$;

INSERT INTO dbo."assetmodel" ("assetmodelid", "assetmodelname") VALUES
    (3000, 'Domestic Regulator')
ON CONFLICT ("assetmodelid") DO NOTHING;
DO $$ BEGIN PERFORM setval(pg_get_serial_sequence('dbo."assetmodel"', 'assetmodelid'), (SELECT max("assetmodelid") FROM dbo."assetmodel")); END $$;

INSERT INTO dbo."assetprecheckinstatus" ("assetprecheckinstatusid", "assetprecheckinstatusname") VALUES
    (1, 'Checked In'),
    (2, 'Pending'),
    (3, 'Overdue'),
    (4, 'Missing'),
    (5, 'Expired'),
    (6, 'Superseded')
ON CONFLICT ("assetprecheckinstatusid") DO NOTHING;
DO $$ BEGIN PERFORM setval(pg_get_serial_sequence('dbo."assetprecheckinstatus"', 'assetprecheckinstatusid'), (SELECT max("assetprecheckinstatusid") FROM dbo."assetprecheckinstatus")); END $$;

INSERT INTO dbo."assettype" ("assettypeid", "assettypename") VALUES
    (1, 'Gas Meter'),
    (2, 'Gas Regulator'),
    (3, 'Electricity Meter'),
    (4, 'Comms Hub'),
    (5, 'IHD'),
    (7, 'AMR'),
    (8, 'Water Meter')
ON CONFLICT ("assettypeid") DO NOTHING;
DO $$ BEGIN PERFORM setval(pg_get_serial_sequence('dbo."assettype"', 'assettypeid'), (SELECT max("assettypeid") FROM dbo."assettype")); END $$;

INSERT INTO dbo."clienttype" ("clienttypeid", "clienttypename") VALUES
    (1, 'Owner'),
    (2, 'Manufacturer'),
    (4, 'Installer'),
    (5, 'Other')
ON CONFLICT ("clienttypeid") DO NOTHING;
DO $$ BEGIN PERFORM setval(pg_get_serial_sequence('dbo."clienttype"', 'clienttypeid'), (SELECT max("clienttypeid") FROM dbo."clienttype")); END $$;

INSERT INTO dbo."conveyorstatus" ("conveyorstatusid", "conveyorstatusname") VALUES
    (1, 'Success'),
    (2, 'Warning')
ON CONFLICT ("conveyorstatusid") DO NOTHING;
DO $$ BEGIN PERFORM setval(pg_get_serial_sequence('dbo."conveyorstatus"', 'conveyorstatusid'), (SELECT max("conveyorstatusid") FROM dbo."conveyorstatus")); END $$;

INSERT INTO dbo."clientinvoicegrouptype" ("clientinvoicegrouptypeid", "clientinvoicegrouptypename") VALUES
    (1, 'General Invoicing'),
    (2, 'Invoice Group'),
    (3, 'Separate'),
    (4, 'Manual')
ON CONFLICT ("clientinvoicegrouptypeid") DO NOTHING;
DO $$ BEGIN PERFORM setval(pg_get_serial_sequence('dbo."clientinvoicegrouptype"', 'clientinvoicegrouptypeid'), (SELECT max("clientinvoicegrouptypeid") FROM dbo."clientinvoicegrouptype")); END $$;

INSERT INTO dbo."clientpricereviewstatus" ("clientpricereviewstatusid", "clientpricereviewstatusname") VALUES
    (1, 'Not Due'),
    (2, 'Next Review Due'),
    (3, 'Next Review Overdue'),
    (4, 'Never Reviewed')
ON CONFLICT ("clientpricereviewstatusid") DO NOTHING;
DO $$ BEGIN PERFORM setval(pg_get_serial_sequence('dbo."clientpricereviewstatus"', 'clientpricereviewstatusid'), (SELECT max("clientpricereviewstatusid") FROM dbo."clientpricereviewstatus")); END $$;

INSERT INTO dbo."destructioncertificatestatus" ("destructioncertificatestatusid", "destructioncertificatestatusname") VALUES
    (1, 'Unsigned'),
    (2, 'Signed Pending File'),
    (3, 'Signed')
ON CONFLICT ("destructioncertificatestatusid") DO NOTHING;
DO $$ BEGIN PERFORM setval(pg_get_serial_sequence('dbo."destructioncertificatestatus"', 'destructioncertificatestatusid'), (SELECT max("destructioncertificatestatusid") FROM dbo."destructioncertificatestatus")); END $$;

INSERT INTO dbo."dispatchapprovedstatus" ("dispatchapprovedstatusid", "dispatchapprovedstatusname") VALUES
    (1, 'Dispatch Approved'),
    (2, 'On Pallet'),
    (3, 'On Load'),
    (4, 'Dispatched'),
    (5, 'On Another Order'),
    (6, 'Invalid Pallet')
ON CONFLICT ("dispatchapprovedstatusid") DO NOTHING;
DO $$ BEGIN PERFORM setval(pg_get_serial_sequence('dbo."dispatchapprovedstatus"', 'dispatchapprovedstatusid'), (SELECT max("dispatchapprovedstatusid") FROM dbo."dispatchapprovedstatus")); END $$;

INSERT INTO dbo."dispatchloadstatus" ("dispatchloadstatusid", "dispatchloadstatusname") VALUES
    (1, 'Open'),
    (2, 'Pallets Assigned'),
    (3, 'Dispatched'),
    (4, 'Cancelled')
ON CONFLICT ("dispatchloadstatusid") DO NOTHING;
DO $$ BEGIN PERFORM setval(pg_get_serial_sequence('dbo."dispatchloadstatus"', 'dispatchloadstatusid'), (SELECT max("dispatchloadstatusid") FROM dbo."dispatchloadstatus")); END $$;

INSERT INTO dbo."dispatchorderstatus" ("dispatchorderstatusid", "dispatchorderstatusname") VALUES
    (1, 'Open'),
    (2, 'Complete'),
    (3, 'Cancelled'),
    (4, 'Available To Process'),
    (5, 'Picking Complete')
ON CONFLICT ("dispatchorderstatusid") DO NOTHING;
DO $$ BEGIN PERFORM setval(pg_get_serial_sequence('dbo."dispatchorderstatus"', 'dispatchorderstatusid'), (SELECT max("dispatchorderstatusid") FROM dbo."dispatchorderstatus")); END $$;

INSERT INTO dbo."dispatchordertype" ("dispatchordertypeid", "dispatchordertypename") VALUES
    (2, 'Repeat')
ON CONFLICT ("dispatchordertypeid") DO NOTHING;
DO $$ BEGIN PERFORM setval(pg_get_serial_sequence('dbo."dispatchordertype"', 'dispatchordertypeid'), (SELECT max("dispatchordertypeid") FROM dbo."dispatchordertype")); END $$;

INSERT INTO dbo."foreignassetdecision" ("foreignassetdecisionid", "foreignassetdecisionname") VALUES
    (1, 'Owned By Consignment Client'),
    (2, 'Repatriation'),
    (3, 'Foreign Asset Confirmed')
ON CONFLICT ("foreignassetdecisionid") DO NOTHING;
DO $$ BEGIN PERFORM setval(pg_get_serial_sequence('dbo."foreignassetdecision"', 'foreignassetdecisionid'), (SELECT max("foreignassetdecisionid") FROM dbo."foreignassetdecision")); END $$;

INSERT INTO dbo."failuretype" ("failuretypeid", "failuretypename") VALUES
    (1, 'Critical'),
    (2, 'Non Critical')
ON CONFLICT ("failuretypeid") DO NOTHING;
DO $$ BEGIN PERFORM setval(pg_get_serial_sequence('dbo."failuretype"', 'failuretypeid'), (SELECT max("failuretypeid") FROM dbo."failuretype")); END $$;

INSERT INTO dbo."hauliertype" ("hauliertypeid", "hauliertypename") VALUES
    (1, 'Internal'),
    (2, 'Sub Contract'),
    (3, 'Third Party')
ON CONFLICT ("hauliertypeid") DO NOTHING;
DO $$ BEGIN PERFORM setval(pg_get_serial_sequence('dbo."hauliertype"', 'hauliertypeid'), (SELECT max("hauliertypeid") FROM dbo."hauliertype")); END $$;

INSERT INTO dbo."hazardgroup" ("hazardgroupid", "hazardgroupname") VALUES
    (1, 'Non Hazardous'),
    (2, 'Hazardous Battery'),
    (3, 'Hazardous Mercury'),
    (4, 'Hazardous Other')
ON CONFLICT ("hazardgroupid") DO NOTHING;
DO $$ BEGIN PERFORM setval(pg_get_serial_sequence('dbo."hazardgroup"', 'hazardgroupid'), (SELECT max("hazardgroupid") FROM dbo."hazardgroup")); END $$;

INSERT INTO dbo."loadtype" ("loadtypeid", "loadtypename") VALUES
    (1, 'Delivery'),
    (2, 'Collection')
ON CONFLICT ("loadtypeid") DO NOTHING;
DO $$ BEGIN PERFORM setval(pg_get_serial_sequence('dbo."loadtype"', 'loadtypeid'), (SELECT max("loadtypeid") FROM dbo."loadtype")); END $$;

INSERT INTO dbo."invoicefrequency" ("invoicefrequencyid", "invoicefrequencyname") VALUES
    (1, 'Weekly'),
    (2, 'Monthly')
ON CONFLICT ("invoicefrequencyid") DO NOTHING;
DO $$ BEGIN PERFORM setval(pg_get_serial_sequence('dbo."invoicefrequency"', 'invoicefrequencyid'), (SELECT max("invoicefrequencyid") FROM dbo."invoicefrequency")); END $$;

INSERT INTO dbo."invoicelinetype" ("invoicelinetypeid", "invoicelinetypename") VALUES
    (1, 'Visual Inspection'),
    (2, 'Visual Repair'),
    (3, 'Visual Repair Major'),
    (4, 'Functional Processing'),
    (5, 'Functional Processing Reset'),
    (6, 'Functional Processing Software Update'),
    (7, 'Functional Processing Firmware Upgrade'),
    (8, 'Functional Processing SIM Recovery'),
    (9, 'Functional Processing SIM Replacement'),
    (10, 'Functional Repair'),
    (11, 'Functional Repair Major'),
    (12, 'Load Soundness Testing'),
    (13, 'Load Soundness Repair'),
    (14, 'Load Soundness Repair Major'),
    (15, 'Cleaning'),
    (16, 'Cleaning Painting'),
    (17, 'Cleaning Repair'),
    (18, 'Cleaning Repair Major'),
    (19, 'Paint Repair Boss'),
    (20, 'Paint Repair Cannister'),
    (21, 'Packing'),
    (22, 'Packing Repair'),
    (23, 'Cannibalisation During Processing'),
    (24, 'Palletisation At Processing'),
    (25, 'Destruction Per Asset'),
    (26, 'SIM Recovery At Destruction'),
    (27, 'Destruction Per KG'),
    (28, 'IST Maintenance Of Calibration Equipment'),
    (29, 'IST Environment Controlled Test Area'),
    (30, 'Resort And Palletisation For Dispatch'),
    (31, 'Resort And Palletisation For Stocktake'),
    (32, 'Resort And Palletisation For Audit'),
    (33, 'Reverse Repair At Check In'),
    (34, 'Warranty Failure Returns Processing'),
    (35, 'Quarantine Returns Processing'),
    (36, 'Foreign Asset Processing'),
    (37, 'Repatriation Processing'),
    (38, 'Asset Check In'),
    (39, 'Data Management And Reporting Per Asset'),
    (40, 'Caps Replaced'),
    (41, 'Asset Check In Photo Taken'),
    (42, 'Palletisation At Scan And Sort'),
    (43, 'Transferred'),
    (44, 'Data Management And Reporting Per Month'),
    (45, 'Monthly Fees'),
    (46, 'Storage Per Asset Per Week'),
    (47, 'Storage Per Pallet Per Week'),
    (48, 'RHD Per Pallet'),
    (49, 'Storage Per Asset Per Week Hazardous Battery And Destruction Approved'),
    (50, 'Storage Per Pallet Per Week Hazardous Battery And Destruction Approved'),
    (51, 'RHD Per Pallet Hazardous Battery And Destruction Approved'),
    (52, 'Transport Inbound Per Asset'),
    (53, 'Transport Outbound Per Asset'),
    (54, 'Transport Inbound Cost Plus Basis'),
    (55, 'Transport Outbound Cost Plus Basis'),
    (56, 'IST Calibration Of Meter'),
    (57, 'Packing Repair Major'),
    (58, 'Cleaned At Check In'),
    (59, 'Non Separation Repair At Check In'),
    (60, 'Resort And Palletisation For Dispatch Pallet Re Sort'),
    (61, 'Monthly Credit'),
    (62, 'Monthly Insurance Premium'),
    (63, 'Storage Per Asset Per Month'),
    (64, 'Storage Per Pallet Per Month'),
    (65, 'Storage Per Pallet Per Month Hazardous Battery And Destruction Approved'),
    (66, 'Storage Per Asset Per Month Hazardous Battery And Destruction Approved')
ON CONFLICT ("invoicelinetypeid") DO NOTHING;
DO $$ BEGIN PERFORM setval(pg_get_serial_sequence('dbo."invoicelinetype"', 'invoicelinetypeid'), (SELECT max("invoicelinetypeid") FROM dbo."invoicelinetype")); END $$;

INSERT INTO dbo."importstatus" ("importstatusid", "importstatusname") VALUES
    (1, 'Pending'),
    (2, 'Committed')
ON CONFLICT ("importstatusid") DO NOTHING;
DO $$ BEGIN PERFORM setval(pg_get_serial_sequence('dbo."importstatus"', 'importstatusid'), (SELECT max("importstatusid") FROM dbo."importstatus")); END $$;

INSERT INTO dbo."invoicetype" ("invoicetypeid", "invoicetypename") VALUES
    (1, 'Scan And Sort'),
    (2, 'Processing'),
    (3, 'Transport'),
    (4, 'Storage'),
    (5, 'Debit'),
    (6, 'Credit')
ON CONFLICT ("invoicetypeid") DO NOTHING;
DO $$ BEGIN PERFORM setval(pg_get_serial_sequence('dbo."invoicetype"', 'invoicetypeid'), (SELECT max("invoicetypeid") FROM dbo."invoicetype")); END $$;

INSERT INTO dbo."location" ("locationid", "locationname") VALUES
    (1, 'TORVILIO R'),
    (2, 'TORVILIO T'),
    (3, 'TORVILIO S'),
    (4, 'DORVORO'),
    (5, 'TORVILIO A'),
    (6, 'TORVILIO G'),
    (7, 'TORVILIO B'),
    (8, 'Coventry'),
    (9, 'Torvo Vo')
ON CONFLICT ("locationid") DO NOTHING;
DO $$ BEGIN PERFORM setval(pg_get_serial_sequence('dbo."location"', 'locationid'), (SELECT max("locationid") FROM dbo."location")); END $$;

INSERT INTO dbo."movementtype" ("movementtypeid", "movementtypename") VALUES
    (1, 'Checked In'),
    (2, 'Moved'),
    (3, 'Dispatched'),
    (4, 'Destroyed'),
    (5, 'Transferred In'),
    (6, 'Re Sorted'),
    (7, 'Transferred Out'),
    (9, 'Created'),
    (10, 'De Activated'),
    (11, 'Re Activated'),
    (12, 'Uncaged'),
    (13, 'Check In Moved From Conveyor')
ON CONFLICT ("movementtypeid") DO NOTHING;
DO $$ BEGIN PERFORM setval(pg_get_serial_sequence('dbo."movementtype"', 'movementtypeid'), (SELECT max("movementtypeid") FROM dbo."movementtype")); END $$;

INSERT INTO dbo."picklistitemstatus" ("picklistitemstatusid", "picklistitemstatusname") VALUES
    (1, 'Outbound'),
    (2, 'Received'),
    (3, 'Unexpected'),
    (4, 'Missing'),
    (5, 'Aborted')
ON CONFLICT ("picklistitemstatusid") DO NOTHING;
DO $$ BEGIN PERFORM setval(pg_get_serial_sequence('dbo."picklistitemstatus"', 'picklistitemstatusid'), (SELECT max("picklistitemstatusid") FROM dbo."picklistitemstatus")); END $$;

INSERT INTO dbo."pickliststatus" ("pickliststatusid", "pickliststatusname") VALUES
    (1, 'Open'),
    (2, 'Outbound'),
    (3, 'Inbound'),
    (4, 'Complete'),
    (5, 'Cancelled'),
    (6, 'Aborted')
ON CONFLICT ("pickliststatusid") DO NOTHING;
DO $$ BEGIN PERFORM setval(pg_get_serial_sequence('dbo."pickliststatus"', 'pickliststatusid'), (SELECT max("pickliststatusid") FROM dbo."pickliststatus")); END $$;

INSERT INTO dbo."repatassetdecision" ("repatassetdecisionid", "repatassetdecisionname") VALUES
    (1, 'Dispatch Required'),
    (2, 'Destruction Approved'),
    (3, 'Transfer')
ON CONFLICT ("repatassetdecisionid") DO NOTHING;
DO $$ BEGIN PERFORM setval(pg_get_serial_sequence('dbo."repatassetdecision"', 'repatassetdecisionid'), (SELECT max("repatassetdecisionid") FROM dbo."repatassetdecision")); END $$;

INSERT INTO dbo."reporttype" ("reporttypeid", "reporttypename") VALUES
    (1, 'Sales Order Line Check In Photo Breakdown'),
    (2, 'Sales Order Line Processing Summary'),
    (3, 'Sales Order Line Checked In Breakdown'),
    (4, 'Sales Order Line Processing Breakdown'),
    (5, 'Sales Order Line Destruction Breakdown'),
    (6, 'Sales Order Line Asset Summary'),
    (7, 'Sales Order Line Asset Breakdown'),
    (8, 'Sales Order Line Stock Cage Re Sort Breakdown'),
    (9, 'Sales Order Line Abbreviated Summary'),
    (10, 'Sales Order Line Abbreviated Breakdown'),
    (11, 'Asset Storage'),
    (12, 'Asset Storage Summary')
ON CONFLICT ("reporttypeid") DO NOTHING;
DO $$ BEGIN PERFORM setval(pg_get_serial_sequence('dbo."reporttype"', 'reporttypeid'), (SELECT max("reporttypeid") FROM dbo."reporttype")); END $$;

-- Unknown (Enums.ReturnReason.Unknown) is offered wherever a reason is chosen; Return Reasons locks its name and Active.
INSERT INTO dbo."returnreason" ("returnreasonid", "returnreasonname", "isactive") VALUES
    (3, 'Unknown', true)
ON CONFLICT ("returnreasonid") DO NOTHING;
DO $$ BEGIN PERFORM setval(pg_get_serial_sequence('dbo."returnreason"', 'returnreasonid'), (SELECT max("returnreasonid") FROM dbo."returnreason")); END $$;

INSERT INTO dbo."salesorderloadstatus" ("salesorderloadstatusid", "salesorderloadstatusname") VALUES
    (1, 'Open'),
    (2, 'Scheduled'),
    (3, 'Delivered Partial'),
    (4, 'Delivered'),
    (5, 'Complete'),
    (6, 'Cancelled')
ON CONFLICT ("salesorderloadstatusid") DO NOTHING;
DO $$ BEGIN PERFORM setval(pg_get_serial_sequence('dbo."salesorderloadstatus"', 'salesorderloadstatusid'), (SELECT max("salesorderloadstatusid") FROM dbo."salesorderloadstatus")); END $$;

INSERT INTO dbo."salesorderstatus" ("salesorderstatusid", "salesorderstatusname") VALUES
    (1, 'Open'),
    (2, 'Confirmed'),
    (3, 'Delivered'),
    (4, 'Check In Complete'),
    (5, 'Check In Pending'),
    (6, 'Processed'),
    (7, 'Cancelled'),
    (8, 'Check In Partial'),
    (9, 'Order Complete'),
    (10, 'Transferred'),
    (11, 'Scheduled'),
    (12, 'Fully Invoiced')
ON CONFLICT ("salesorderstatusid") DO NOTHING;
DO $$ BEGIN PERFORM setval(pg_get_serial_sequence('dbo."salesorderstatus"', 'salesorderstatusid'), (SELECT max("salesorderstatusid") FROM dbo."salesorderstatus")); END $$;

INSERT INTO dbo."salesordertype" ("salesordertypeid", "salesordertypename") VALUES
    (1, 'Incoming'),
    (2, 'Foreign Asset Transfer'),
    (3, 'Service Contract Transfer'),
    (4, 'Repatriation Transfer'),
    (5, 'Quarantine Transfer Add'),
    (6, 'Quarantine Transfer Remove'),
    (7, 'Invalid Service Contract Transfer')
ON CONFLICT ("salesordertypeid") DO NOTHING;
DO $$ BEGIN PERFORM setval(pg_get_serial_sequence('dbo."salesordertype"', 'salesordertypeid'), (SELECT max("salesordertypeid") FROM dbo."salesordertype")); END $$;

INSERT INTO dbo."serviceitemtype" ("serviceitemtypeid", "serviceitemtypename") VALUES
    (1, 'Visual Test'),
    (2, 'Functional Test'),
    (3, 'Packing'),
    (4, 'Load Test'),
    (5, 'Cleaning Check')
ON CONFLICT ("serviceitemtypeid") DO NOTHING;
DO $$ BEGIN PERFORM setval(pg_get_serial_sequence('dbo."serviceitemtype"', 'serviceitemtypeid'), (SELECT max("serviceitemtypeid") FROM dbo."serviceitemtype")); END $$;

INSERT INTO dbo."assetserviceitemstatus" ("assetserviceitemstatusid", "assetserviceitemstatusname") VALUES
    (1, 'Pass'),
    (2, 'Pass After Repair'),
    (3, 'Critical Fail Repair Req'),
    (4, 'Critical Fail'),
    (5, 'Non Critical Fail'),
    (9, 'SIMIMEI No Req'),
    (10, 'Cannibalise Parts Req')
ON CONFLICT ("assetserviceitemstatusid") DO NOTHING;
DO $$ BEGIN PERFORM setval(pg_get_serial_sequence('dbo."assetserviceitemstatus"', 'assetserviceitemstatusid'), (SELECT max("assetserviceitemstatusid") FROM dbo."assetserviceitemstatus")); END $$;

INSERT INTO dbo."servicetype" ("servicetypeid", "servicetypename") VALUES
    (1, 'Disposal'),
    (2, 'Repatriation'),
    (3, 'Triage Refurbishment'),
    (4, 'Quarantine'),
    (5, 'Storage'),
    (6, 'Forwarding')
ON CONFLICT ("servicetypeid") DO NOTHING;
DO $$ BEGIN PERFORM setval(pg_get_serial_sequence('dbo."servicetype"', 'servicetypeid'), (SELECT max("servicetypeid") FROM dbo."servicetype")); END $$;

INSERT INTO dbo."smartmetergroup" ("smartmetergroupid", "smartmetergroupname") VALUES
    (1, 'SMETS1'),
    (2, 'SMETS2'),
    (3, 'Non SMETS')
ON CONFLICT ("smartmetergroupid") DO NOTHING;
DO $$ BEGIN PERFORM setval(pg_get_serial_sequence('dbo."smartmetergroup"', 'smartmetergroupid'), (SELECT max("smartmetergroupid") FROM dbo."smartmetergroup")); END $$;

INSERT INTO dbo."stocklocationstatus" ("stocklocationstatusid", "stocklocationstatusname") VALUES
    (1, 'Check In Pending'),
    (2, 'Check In Partial'),
    (3, 'Complete'),
    (4, 'Empty'),
    (5, 'In Use'),
    (6, 'Not Active'),
    (7, 'Closed'),
    (8, 'Dispatched'),
    (9, 'On Load'),
    (10, 'On Current Dispatch Order'),
    (11, 'On Another Dispatch Order')
ON CONFLICT ("stocklocationstatusid") DO NOTHING;
DO $$ BEGIN PERFORM setval(pg_get_serial_sequence('dbo."stocklocationstatus"', 'stocklocationstatusid'), (SELECT max("stocklocationstatusid") FROM dbo."stocklocationstatus")); END $$;

INSERT INTO dbo."stocklocationtype" ("stocklocationtypeid", "stocklocationtypename") VALUES
    (1, 'Stock Location'),
    (2, 'Delivery Pallet'),
    (3, 'Stock Cage'),
    (4, 'Stock Layer'),
    (5, 'Delivery Area'),
    (6, 'Conveyor'),
    (7, 'Handling Unit'),
    (8, 'Dispatch Pallet'),
    (9, 'Dispatch Layer')
ON CONFLICT ("stocklocationtypeid") DO NOTHING;
DO $$ BEGIN PERFORM setval(pg_get_serial_sequence('dbo."stocklocationtype"', 'stocklocationtypeid'), (SELECT max("stocklocationtypeid") FROM dbo."stocklocationtype")); END $$;

INSERT INTO dbo."stocktakeitemstatus" ("stocktakeitemstatusid", "stocktakeitemstatusname") VALUES
    (1, 'Expected'),
    (2, 'Unexpected'),
    (3, 'Missing'),
    (4, 'Unrecognised'),
    (5, 'Duplicate'),
    (6, 'Pending'),
    (7, 'Expected In Different HU'),
    (8, 'Pending In Unexpected HU'),
    (9, 'Expected In Unexpected HU'),
    (10, 'Missing From Unexpected HU'),
    (11, 'Missing In Missing HU'),
    (12, 'Pending In Pending HU'),
    (13, 'Pending In Asset Audit'),
    (14, 'Unexpected In Asset Audit'),
    (15, 'Expected In Asset Audit'),
    (16, 'Missing In Asset Audit'),
    (17, 'Expected Invalid Asset'),
    (18, 'Missing Invalid Asset'),
    (19, 'Pending Invalid Asset')
ON CONFLICT ("stocktakeitemstatusid") DO NOTHING;
DO $$ BEGIN PERFORM setval(pg_get_serial_sequence('dbo."stocktakeitemstatus"', 'stocktakeitemstatusid'), (SELECT max("stocktakeitemstatusid") FROM dbo."stocktakeitemstatus")); END $$;

INSERT INTO dbo."stocktakestatus" ("stocktakestatusid", "stocktakestatusname") VALUES
    (1, 'Open'),
    (2, 'Complete'),
    (3, 'Cancelled')
ON CONFLICT ("stocktakestatusid") DO NOTHING;
DO $$ BEGIN PERFORM setval(pg_get_serial_sequence('dbo."stocktakestatus"', 'stocktakestatusid'), (SELECT max("stocktakestatusid") FROM dbo."stocktakestatus")); END $$;

INSERT INTO dbo."stocktaketype" ("stocktaketypeid", "stocktaketypename") VALUES
    (1, 'Stock Location'),
    (2, 'Stock Cage Asset With Resort'),
    (3, 'Stock Cage Asset Without Resort'),
    (4, 'Asset Audit'),
    (5, 'Dispatch Pallet Assets With Re Sort')
ON CONFLICT ("stocktaketypeid") DO NOTHING;
DO $$ BEGIN PERFORM setval(pg_get_serial_sequence('dbo."stocktaketype"', 'stocktaketypeid'), (SELECT max("stocktaketypeid") FROM dbo."stocktaketype")); END $$;

-- The colours TrafficLightHelper reads: hex without the leading #.
INSERT INTO dbo."trafficlight" ("trafficlightid", "trafficlightname", "adminname", "backcolorhex", "forecolorhex") VALUES
    (1, 'Green', 'Green', '00B050', 'FFFFFF'),
    (2, 'Amber', 'Amber', 'FFC000', '000000'),
    (3, 'Red', 'Red', 'FF0000', 'FFFFFF'),
    (4, 'Blue', 'Blue', '0070C0', 'FFFFFF'),
    (5, 'Yellow', 'Yellow', 'FFFF00', '000000'),
    (6, 'White', 'White', 'FFFFFF', '000000'),
    (7, 'Grey', 'Grey', 'C0C0C0', '000000'),
    (8, 'Dark Grey', 'DarkGrey', '808080', 'FFFFFF'),
    (9, 'Purple', 'Purple', '7030A0', 'FFFFFF'),
    (10, 'Brown', 'Brown', '996633', 'FFFFFF'),
    (11, 'Black', 'Black', '000000', 'FFFFFF'),
    (12, 'Greyed Out', 'GreyedOut', 'ECECEC', '808080'),
    (13, 'Cyan', 'Cyan', '00FFFF', '000000'),
    (14, 'Light Purple', 'LightPurple', 'CC99FF', '000000'),
    (15, 'Dark Blue', 'DarkBlue', '002060', 'FFFFFF'),
    (16, 'Teal', 'Teal', '008080', 'FFFFFF'),
    (17, 'Dark Green', 'DarkGreen', '006100', 'FFFFFF'),
    (18, 'Magenta', 'Magenta', 'FF00FF', 'FFFFFF'),
    (19, 'Salmon', 'Salmon', 'FA8072', '000000'),
    (20, 'Pink', 'Pink', 'FFC0CB', '000000'),
    (21, 'Orange', 'Orange', 'FF8000', '000000'),
    (22, 'Royal Blue', 'RoyalBlue', '4169E1', 'FFFFFF'),
    (23, 'Dark Brown', 'DarkBrown', '5C4033', 'FFFFFF'),
    (24, 'Light Green', 'LightGreen', '90EE90', '000000'),
    (25, 'Dark Purple', 'DarkPurple', '4B0082', 'FFFFFF'),
    (26, 'Pale Blue', 'PaleBlue', 'DDEBF7', '000000'),
    (27, 'Turquoise', 'Turquoise', '40E0D0', '000000'),
    (28, 'Light Cyan', 'LightCyan', 'E0FFFF', '000000'),
    (29, 'Light Turquoise', 'LightTurquoise', 'AFEEEE', '000000'),
    (30, 'Light Brown', 'LightBrown', 'C4A484', '000000'),
    (31, 'Light Blue', 'LightBlue', 'ADD8E6', '000000')
ON CONFLICT ("trafficlightid") DO UPDATE SET "backcolorhex" = COALESCE(dbo."trafficlight"."backcolorhex", EXCLUDED."backcolorhex"),
    "forecolorhex" = COALESCE(dbo."trafficlight"."forecolorhex", EXCLUDED."forecolorhex");
DO $$ BEGIN PERFORM setval(pg_get_serial_sequence('dbo."trafficlight"', 'trafficlightid'), (SELECT max("trafficlightid") FROM dbo."trafficlight")); END $$;

INSERT INTO dbo."workflowtype" ("workflowtypeid", "workflowtypename") VALUES
    (1, 'Consignment Asset'),
    (2, 'Repat Asset'),
    (3, 'Foreign Asset'),
    (4, 'Internal'),
    (5, 'Dispatch Pallet')
ON CONFLICT ("workflowtypeid") DO NOTHING;
DO $$ BEGIN PERFORM setval(pg_get_serial_sequence('dbo."workflowtype"', 'workflowtypeid'), (SELECT max("workflowtypeid") FROM dbo."workflowtype")); END $$;

INSERT INTO dbo."vattype" ("vattypeid", "vattypename") VALUES
    (1, 'Standard')
ON CONFLICT ("vattypeid") DO NOTHING;
DO $$ BEGIN PERFORM setval(pg_get_serial_sequence('dbo."vattype"', 'vattypeid'), (SELECT max("vattypeid") FROM dbo."vattype")); END $$;

INSERT INTO dbo."ynanswer" ("ynanswerid", "ynanswername") VALUES
    (1, 'Pass'),
    (2, 'Fail'),
    (3, 'Fail Critical'),
    (4, 'Yes'),
    (5, 'No')
ON CONFLICT ("ynanswerid") DO NOTHING;
DO $$ BEGIN PERFORM setval(pg_get_serial_sequence('dbo."ynanswer"', 'ynanswerid'), (SELECT max("ynanswerid") FROM dbo."ynanswer")); END $$;

