-- Transfer lists (Silos/PickList_*, PickListItem_*): stock items (cages, handling units, pallets)
-- listed to go from one warehouse to another. Open: items are added; Confirm: the list and its items are
-- Outbound; at the other end each item is Received (or comes Unexpected, or is marked Missing/Aborted), and
-- the list is Inbound once one has come; Complete: the received items stand at the list's destination and
-- the outbound ones left are Missing. Cancel ends an open list without items, Abort an open list with items
-- (as the details screen offers them). Each has its Undo. Messages starting with '*' are shown to the user.
-- 210_functions_silos.sql leaves these procedures to this file.

-- When a list was cancelled is text, as the screens read it (the generated table took it for a flag).
DO $$
BEGIN
    IF (SELECT c.data_type FROM information_schema.columns c WHERE c.table_schema = 'dbo' AND c.table_name = 'picklist'
        AND c.column_name = 'cancelledtext') = 'boolean' THEN
        ALTER TABLE dbo.picklist ALTER COLUMN cancelledtext DROP DEFAULT, ALTER COLUMN cancelledtext DROP NOT NULL,
            ALTER COLUMN cancelledtext TYPE text USING NULL;
    END IF;
END $$;

-- A list's status, and its counts, from its flags and items.
CREATE FUNCTION dbo.picklist_calctotals(picklistid integer) RETURNS void LANGUAGE sql AS $$
    UPDATE dbo.picklist p SET
        pickliststatusname = CASE WHEN p.iscancelled THEN 'Cancelled' WHEN p.isaborted THEN 'Aborted' WHEN p.iscomplete THEN 'Complete'
            WHEN p.confirmedtext IS NULL THEN 'Open' WHEN r.received THEN 'Inbound' ELSE 'Outbound' END,
        isopen = p.confirmedtext IS NULL AND NOT (p.iscancelled OR p.isaborted OR p.iscomplete),
        isoutbound = p.confirmedtext IS NOT NULL AND NOT (p.iscancelled OR p.isaborted OR p.iscomplete OR r.received),
        isinbound = p.confirmedtext IS NOT NULL AND NOT (p.iscancelled OR p.isaborted OR p.iscomplete) AND r.received,
        isnotcomplete = NOT p.iscomplete, isnotcancelled = NOT p.iscancelled, isnotaborted = NOT p.isaborted, islocked = false,
        haspicklistitem = EXISTS (SELECT 1 FROM dbo.picklistitem i WHERE i.picklistid = p.picklistid),
        picklistitem_stockcagecount = (SELECT count(*)::int FROM dbo.picklistitem i WHERE i.picklistid = p.picklistid AND i.isstockcage),
        picklistitem_handlingunitcount = (SELECT count(*)::int FROM dbo.picklistitem i WHERE i.picklistid = p.picklistid AND i.ishandlingunit),
        picklistitem_deliverypalletcount = (SELECT count(*)::int FROM dbo.picklistitem i WHERE i.picklistid = p.picklistid AND i.isdeliverypallet),
        picklistitem_dispatchpalletcount = (SELECT count(*)::int FROM dbo.picklistitem i WHERE i.picklistid = p.picklistid AND i.isdispatchpallet),
        lastupdatedtext = to_char(localtimestamp, 'DD/MM/YYYY HH24:MI')
    FROM (SELECT EXISTS (SELECT 1 FROM dbo.picklistitem i WHERE i.picklistid = $1 AND i.picklistitemstatusid IN (2, 3)) AS received) r
    WHERE p.picklistid = $1;
    UPDATE dbo.picklistitem i SET isaborted = coalesce(i.picklistitemstatusid = 5, false),
        ismissing = coalesce(i.picklistitemstatusid = 4, false), isoutbound = coalesce(i.picklistitemstatusid = 1, false)
    WHERE i.picklistid = $1;
$$;

-- The list of that ID, refused unless it is open (IsOpen) or confirmed and not ended (IsOutbound).
CREATE FUNCTION dbo.picklist_check(picklistid integer, isopen boolean, isoutbound boolean) RETURNS dbo.picklist LANGUAGE plpgsql AS $$
DECLARE p dbo.picklist;
BEGIN
    PERFORM dbo.picklist_calctotals($1);
    SELECT * INTO p FROM dbo.picklist x WHERE x.picklistid = $1;
    IF p.picklistid IS NULL THEN
        RAISE EXCEPTION '*Transfer List % does not exist', $1;
    END IF;
    IF NOT ((coalesce($2, false) AND p.isopen) OR (coalesce($3, false) AND (p.isoutbound OR p.isinbound))) THEN
        RAISE EXCEPTION '*Transfer List % is %', coalesce(p.picklistref, p.picklistid::text), p.pickliststatusname;
    END IF;
    RETURN p;
END $$;

-- Adds (or changes) an item of a list by its name; the item's ID comes back.
CREATE FUNCTION dbo.picklistitem_save(picklistid integer, picklistitemid integer, itemstocklocationname text) RETURNS integer
LANGUAGE plpgsql AS $$
DECLARE s dbo.stocklocation; v_id integer := nullif($2, 0);
BEGIN
    SELECT * INTO s FROM dbo.stocklocation x WHERE upper(x.stocklocationname) = upper(btrim($3)) AND x.stocklocationtypeid IN (2, 3, 7, 8);
    IF s.stocklocationid IS NULL THEN
        RAISE EXCEPTION '*Stock item ''%'' does not exist', $3;
    END IF;
    IF EXISTS (SELECT 1 FROM dbo.picklistitem i WHERE i.picklistid = $1 AND i.itemstocklocationid = s.stocklocationid
               AND i.picklistitemid IS DISTINCT FROM $2) THEN
        RAISE EXCEPTION '*''%'' is already on this Transfer List', s.stocklocationname;
    END IF;
    IF v_id IS NULL THEN
        INSERT INTO dbo.picklistitem AS i (picklistid) VALUES ($1) RETURNING i.picklistitemid INTO v_id;
    END IF;
    UPDATE dbo.picklistitem i SET itemstocklocationid = s.stocklocationid, itemstocklocationname = s.stocklocationname,
        fromstocklocationname = (SELECT p.stocklocationname FROM dbo.stocklocation p WHERE p.stocklocationid = s.parentstocklocationid),
        isstockcage = s.stocklocationtypeid = 3, ishandlingunit = s.stocklocationtypeid = 7, isdeliverypallet = s.stocklocationtypeid = 2,
        isdispatchpallet = s.stocklocationtypeid = 8, isunexpected = false, picklistitemstatusid = NULL, salesorderid = s.salesorderid,
        lastupdatedtext = to_char(localtimestamp, 'DD/MM/YYYY HH24:MI')
    WHERE i.picklistitemid = v_id;
    PERFORM dbo.picklist_calctotals($1);
    RETURN v_id;
END $$;

CREATE FUNCTION dbo.usp_SavePickListItem(picklistid integer DEFAULT NULL, INOUT picklistitemid integer DEFAULT NULL,
        itemstocklocationname text DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
    PERFORM dbo.picklist_check($1, true, false);
    picklistitemid := dbo.picklistitem_save($1, $2, $3);
END $$;

CREATE FUNCTION dbo.usp_ProcessPickList_Confirm(picklistid integer DEFAULT NULL, undo boolean DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    IF coalesce($2, false) THEN
        PERFORM dbo.picklist_check($1, false, true);
        IF EXISTS (SELECT 1 FROM dbo.picklistitem i WHERE i.picklistid = $1 AND i.picklistitemstatusid IN (2, 3)) THEN
            RAISE EXCEPTION '*Items of this Transfer List have been received already';
        END IF;
        UPDATE dbo.picklistitem i SET picklistitemstatusid = NULL WHERE i.picklistid = $1;
        UPDATE dbo.picklist p SET confirmedtext = NULL WHERE p.picklistid = $1;
    ELSE
        PERFORM dbo.picklist_check($1, true, false);
        IF NOT EXISTS (SELECT 1 FROM dbo.picklistitem i WHERE i.picklistid = $1) THEN
            RAISE EXCEPTION '*The Transfer List has no items to confirm';
        END IF;
        UPDATE dbo.picklistitem i SET picklistitemstatusid = 1 WHERE i.picklistid = $1;
        UPDATE dbo.picklist p SET confirmedtext = to_char(localtimestamp, 'DD/MM/YYYY HH24:MI') WHERE p.picklistid = $1;
    END IF;
    PERFORM dbo.picklist_calctotals($1);
END $$;

-- An item arrives: the listed one of that name is Received, else (IsUnexpected) it is added Unexpected.
CREATE FUNCTION dbo.usp_ProcessPickListItem_Received(itemstocklocationname text DEFAULT NULL, INOUT picklistitemid integer DEFAULT NULL,
        isunexpected boolean DEFAULT NULL, picklistid integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
DECLARE v_id integer;
BEGIN
    PERFORM dbo.picklist_check($4, false, true);
    SELECT i.picklistitemid INTO v_id FROM dbo.picklistitem i
    WHERE i.picklistid = $4 AND upper(i.itemstocklocationname) = upper(btrim($1));
    IF v_id IS NULL THEN
        IF NOT coalesce($3, false) THEN
            RAISE EXCEPTION '*''%'' is not on this Transfer List', $1;
        END IF;
        v_id := dbo.picklistitem_save($4, NULL, $1);
        UPDATE dbo.picklistitem i SET picklistitemstatusid = 3, isunexpected = true WHERE i.picklistitemid = v_id;
    ELSIF (SELECT i.picklistitemstatusid FROM dbo.picklistitem i WHERE i.picklistitemid = v_id) IN (2, 3) THEN
        RAISE EXCEPTION '*''%'' has been received already', $1;
    ELSE
        UPDATE dbo.picklistitem i SET picklistitemstatusid = 2 WHERE i.picklistitemid = v_id;
    END IF;
    picklistitemid := v_id;
    PERFORM dbo.picklist_calctotals($4);
END $$;

-- An item of a confirmed list is set Missing or Aborted (Undo: Outbound again).
CREATE FUNCTION dbo.picklistitem_status(picklistitemid integer, undo boolean, statusid integer) RETURNS void LANGUAGE plpgsql AS $$
DECLARE v_list integer := (SELECT i.picklistid FROM dbo.picklistitem i WHERE i.picklistitemid = $1);
BEGIN
    PERFORM dbo.picklist_check(v_list, false, true);
    UPDATE dbo.picklistitem i SET picklistitemstatusid = CASE WHEN coalesce($2, false) THEN 1 ELSE $3 END
    WHERE i.picklistitemid = $1 AND i.picklistitemstatusid = CASE WHEN coalesce($2, false) THEN $3 ELSE 1 END;
    IF NOT FOUND THEN
        RAISE EXCEPTION '*Only an Outbound item can be set %', (SELECT s.picklistitemstatusname FROM dbo.picklistitemstatus s WHERE s.picklistitemstatusid = $3);
    END IF;
    PERFORM dbo.picklist_calctotals(v_list);
END $$;

CREATE FUNCTION dbo.usp_ProcessPickListItem_Missing(picklistitemid integer DEFAULT NULL, undo boolean DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$ SELECT dbo.picklistitem_status($1, $2, 4) $$;
CREATE FUNCTION dbo.usp_ProcessPickListItem_Abort(picklistitemid integer DEFAULT NULL, undo boolean DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$ SELECT dbo.picklistitem_status($1, $2, 5) $$;

-- Completes a confirmed list: received and unexpected items move to its destination, the rest go Missing.
-- Undo: the list is Outbound again and its moved items go back where they came from.
CREATE FUNCTION dbo.usp_ProcessPickList_Complete(picklistid integer DEFAULT NULL, undo boolean DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE p dbo.picklist; i record;
BEGIN
    SELECT * INTO p FROM dbo.picklist x WHERE x.picklistid = $1;
    IF coalesce($2, false) THEN
        IF NOT coalesce(p.iscomplete, false) THEN
            RAISE EXCEPTION '*Transfer List % is not complete', coalesce(p.picklistref, $1::text);
        END IF;
        FOR i IN SELECT x.itemstocklocationid, m.fromstocklocationstocklocationid, m.fromlocationid FROM dbo.picklistitem x
                 JOIN dbo.stocklocationmovement m ON m.picklistid = $1 AND m.itemstocklocationid = x.itemstocklocationid
                 WHERE x.picklistid = $1 AND x.picklistitemstatusid IN (2, 3) LOOP
            PERFORM dbo.stocklocation_move(i.fromstocklocationstocklocationid, i.itemstocklocationid, NULL, i.fromlocationid);
        END LOOP;
        DELETE FROM dbo.stocklocationmovement m WHERE m.picklistid = $1;
        UPDATE dbo.picklistitem x SET picklistitemstatusid = 1 WHERE x.picklistid = $1 AND x.picklistitemstatusid = 4;
        UPDATE dbo.picklist x SET iscomplete = false, completedtext = NULL WHERE x.picklistid = $1;
    ELSE
        p := dbo.picklist_check($1, false, true);
        IF NOT EXISTS (SELECT 1 FROM dbo.picklistitem x WHERE x.picklistid = $1 AND x.picklistitemstatusid IN (2, 3)) THEN
            RAISE EXCEPTION '*No items of Transfer List % have been received', coalesce(p.picklistref, $1::text);
        END IF;
        FOR i IN SELECT x.itemstocklocationid FROM dbo.picklistitem x WHERE x.picklistid = $1 AND x.picklistitemstatusid IN (2, 3) LOOP
            PERFORM dbo.stocklocation_move(p.tostocklocationid, i.itemstocklocationid, NULL, p.tolocationid, $1);
        END LOOP;
        UPDATE dbo.picklistitem x SET picklistitemstatusid = 4 WHERE x.picklistid = $1 AND x.picklistitemstatusid = 1;
        UPDATE dbo.picklist x SET iscomplete = true, completedtext = to_char(localtimestamp, 'DD/MM/YYYY HH24:MI') WHERE x.picklistid = $1;
    END IF;
    PERFORM dbo.picklist_calctotals($1);
END $$;

CREATE FUNCTION dbo.usp_ProcessPickList_Cancel(picklistid integer DEFAULT NULL, undo boolean DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    IF coalesce($2, false) THEN
        IF NOT (SELECT coalesce(p.iscancelled, false) FROM dbo.picklist p WHERE p.picklistid = $1) THEN
            RAISE EXCEPTION '*Transfer List % is not cancelled', $1;
        END IF;
    ELSE
        PERFORM dbo.picklist_check($1, true, false);
    END IF;
    UPDATE dbo.picklist p SET iscancelled = NOT coalesce($2, false),
        cancelledtext = CASE WHEN coalesce($2, false) THEN NULL ELSE to_char(localtimestamp, 'DD/MM/YYYY HH24:MI') END
    WHERE p.picklistid = $1;
    PERFORM dbo.picklist_calctotals($1);
END $$;

CREATE FUNCTION dbo.usp_ProcessPickList_Abort(picklistid integer DEFAULT NULL, undo boolean DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
    IF coalesce($2, false) THEN
        IF NOT (SELECT coalesce(p.isaborted, false) FROM dbo.picklist p WHERE p.picklistid = $1) THEN
            RAISE EXCEPTION '*Transfer List % is not aborted', $1;
        END IF;
        UPDATE dbo.picklistitem i SET picklistitemstatusid = CASE WHEN p.confirmedtext IS NULL THEN NULL ELSE 1 END
        FROM dbo.picklist p WHERE p.picklistid = $1 AND i.picklistid = $1 AND i.picklistitemstatusid = 5;
    ELSE
        PERFORM dbo.picklist_check($1, true, true);
        IF NOT EXISTS (SELECT 1 FROM dbo.picklistitem i WHERE i.picklistid = $1) THEN
            RAISE EXCEPTION '*The Transfer List has no items: cancel it instead';
        END IF;
        UPDATE dbo.picklistitem i SET picklistitemstatusid = 5 WHERE i.picklistid = $1;
    END IF;
    UPDATE dbo.picklist p SET isaborted = NOT coalesce($2, false),
        abortedtext = CASE WHEN coalesce($2, false) THEN NULL ELSE to_char(localtimestamp, 'DD/MM/YYYY HH24:MI') END
    WHERE p.picklistid = $1;
    PERFORM dbo.picklist_calctotals($1);
END $$;

-- A new or changed list (its reference "TL<id>"), with its status.
CREATE FUNCTION dbo.usp_SavePickList(INOUT picklistid integer DEFAULT NULL, fromlocationid integer DEFAULT NULL,
        tolocationid integer DEFAULT NULL, fromstocklocationid integer DEFAULT NULL, notes text DEFAULT NULL,
        tostocklocationid integer DEFAULT NULL, vehiclereg text DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
    IF coalesce($1, 0) = 0 THEN
        INSERT INTO dbo.picklist AS p (pickdate, addedtext) VALUES (current_date, to_char(localtimestamp, 'DD/MM/YYYY HH24:MI'))
        RETURNING p.picklistid INTO usp_SavePickList.picklistid;
    ELSIF (SELECT p.iscancelled OR p.isaborted OR p.iscomplete FROM dbo.picklist p WHERE p.picklistid = $1) THEN
        RAISE EXCEPTION '*A completed, cancelled or aborted Transfer List cannot be changed';
    END IF;
    UPDATE dbo.picklist p SET fromlocationid = $2, tolocationid = $3, fromstocklocationid = $4, notes = $5, tostocklocationid = $6,
        vehiclereg = $7, picklistref = 'TL' || p.picklistid
    WHERE p.picklistid = usp_SavePickList.picklistid;
    PERFORM dbo.picklist_calctotals(usp_SavePickList.picklistid);
END $$;

-- Adding an item asks first when assets in it are on an outstanding dispatch order: their count.
CREATE TYPE dbo.usp_getpicklistitem_dispatchorderstocklocation_row AS (itemstocklocationname text, alldispatchorderassetcount integer);
CREATE FUNCTION dbo.usp_GetPickListItem_DispatchOrderStockLocation(itemstocklocationname text DEFAULT NULL)
RETURNS SETOF dbo.usp_getpicklistitem_dispatchorderstocklocation_row LANGUAGE sql STABLE AS $$
    SELECT s.stocklocationname, (SELECT count(*)::int FROM dbo.asset a
            WHERE a.isinstock AND a.dispatchorderid IS NOT NULL AND (a.stockcagestocklocationid = s.stocklocationid
                OR a.dispatchpalletstocklocationid = s.stocklocationid OR a.stockcagestocklocationid IN
                    (SELECT c.stocklocationid FROM dbo.stocklocation c WHERE c.parentstocklocationid = s.stocklocationid)))
    FROM dbo.stocklocation s
    WHERE upper(s.stocklocationname) = upper(btrim($1)) AND s.stocklocationtypeid IN (2, 3, 7, 8)
$$;
