-- Dispatch columns and refusals written by hand: the Dispatch Loads status filter's composite value
-- and the check that picking names a dispatch pallet (and layer) that exists (256).

-- The load status filter's composite value (Enums.DispatchLoadStatus.AllOpen), which Dispatch Loads preselects at -1
-- (234 applies it).
INSERT INTO dbo.dispatchloadstatus (dispatchloadstatusid, dispatchloadstatusname) VALUES (-1, 'All Open')
ON CONFLICT (dispatchloadstatusid) DO NOTHING;

-- Pick Asset and Pick Whole Stock Cage (256): the pallet (and layer) typed must exist at the location, as check-in
-- refuses an unknown stock cage (220).
CREATE FUNCTION dbo.DispatchPallet_Check(PalletName text, LocationID integer, LayerName text DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE
    v_id integer;
BEGIN
    SELECT p.stocklocationid INTO v_id FROM dbo.stocklocation p
    WHERE p.stocklocationtypeid = 8 AND upper(p.stocklocationname) = upper(btrim($1)) AND ($2 IS NULL OR p.locationid = $2);
    IF v_id IS NULL THEN
        RAISE EXCEPTION '*Dispatch Pallet ''%'' does not exist', coalesce(btrim($1), '');
    END IF;
    IF $3 IS NOT NULL AND NOT EXISTS (SELECT 1 FROM dbo.stocklocation y WHERE y.parentstocklocationid = v_id
                                      AND y.stocklocationtypeid = 9 AND y.stocklocationname = btrim($3)) THEN
        RAISE EXCEPTION '*Dispatch Pallet ''%'' has no layer ''%''', upper(btrim($1)), btrim($3);
    END IF;
END $$;
