-- Stock locations, stocktakes and the conveyor: saves that write what their lists read.
-- 210_functions_silos.sql leaves these procedures to this file.

-- Silos/ConveyorLaneOwnerClient: an owner's lane records who added it and when (Conveyor Settings' Owner Lanes, Added).
CREATE FUNCTION dbo."usp_saveconveyorlaneownerclient"("conveyorlaneid" integer DEFAULT NULL, INOUT "conveyorlaneownerclientid" integer DEFAULT NULL, "ownerclientid" integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $2 IS NULL OR $2 = 0 THEN
        INSERT INTO dbo."conveyorlaneownerclient" AS t ("conveyorlaneid", "ownerclientid", "addedtext") VALUES ($1, $3, dbo.SavedByText())
        RETURNING t."conveyorlaneownerclientid" INTO "usp_saveconveyorlaneownerclient"."conveyorlaneownerclientid";
    ELSE
        UPDATE dbo."conveyorlaneownerclient" AS t SET "conveyorlaneid" = $1, "ownerclientid" = $3 WHERE t."conveyorlaneownerclientid" = $2;
    END IF;
END $$;
