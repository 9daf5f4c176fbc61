-- Business procedures of the entities A to O, part 1: shared helpers and the Process procedures (stock
-- movements and current stock, bonded pick lists, client balances and statements, WooCommerce client
-- staging), and the two bonded stock Gets that aggregate movements. The other Gets, the Saves and the
-- Deletes follow in 21_functions_a_o.sql.

-- Helpers (fn_, kept across runs: CREATE OR REPLACE) -----------------------------------------------------

-- A product's name as lists show it: producer, name and vintage.
CREATE OR REPLACE FUNCTION fn_productfullname(p_productid int) RETURNS varchar
LANGUAGE sql STABLE AS $$
  SELECT concat_ws(' ', nullif(pr.producername, 'OUR'), p.productname, p.vintage::text)::varchar
  FROM product p LEFT JOIN producer pr ON pr.producerid = p.producerid WHERE p.productid = p_productid
$$;

-- A product's stock held, split by the age of the receipts (incoming movements) it came from, newest first, so
-- that the bands add up to the stock held (Aged Stock and the product's details).
CREATE OR REPLACE FUNCTION fn_product_agedstock(p_productid int)
RETURNS TABLE (age120days numeric, age30days numeric, age365days numeric, age60days numeric, age90days numeric, ageolderdays numeric)
LANGUAGE sql STABLE AS $$
  SELECT sum(mv.qty) FILTER (WHERE mv.movementdatetime >= localtimestamp - interval '120 days' AND mv.movementdatetime < localtimestamp - interval '90 days') AS age120days,
    sum(mv.qty) FILTER (WHERE mv.movementdatetime >= localtimestamp - interval '30 days') AS age30days,
    sum(mv.qty) FILTER (WHERE mv.movementdatetime >= localtimestamp - interval '365 days' AND mv.movementdatetime < localtimestamp - interval '120 days') AS age365days,
    sum(mv.qty) FILTER (WHERE mv.movementdatetime >= localtimestamp - interval '60 days' AND mv.movementdatetime < localtimestamp - interval '30 days') AS age60days,
    sum(mv.qty) FILTER (WHERE mv.movementdatetime >= localtimestamp - interval '90 days' AND mv.movementdatetime < localtimestamp - interval '60 days') AS age90days,
    sum(mv.qty) FILTER (WHERE mv.movementdatetime < localtimestamp - interval '365 days') AS ageolderdays
  FROM (SELECT r.movementdatetime, least(r.itemqty, greatest(coalesce((SELECT sum(cs.stockqty) FROM currentstock cs WHERE cs.productid = p_productid), 0)
          - sum(r.itemqty) OVER (ORDER BY r.movementdatetime DESC, r.movementid DESC) + r.itemqty, 0)) AS qty
        FROM movement r WHERE r.productid = p_productid AND r.itemqty > 0) mv
$$;

-- The invoiced value of a client's sales orders (invoiced = has an invoice date, not cancelled).
CREATE OR REPLACE FUNCTION fn_client_invoicedamt(p_clientid int) RETURNS numeric
LANGUAGE sql STABLE AS $$
  SELECT coalesce(sum(coalesce(s.nettotalincvat, 0)), 0) FROM salesorder s
  WHERE s.clientid = p_clientid AND s.invoicedate IS NOT NULL AND coalesce(s.orderstatusid, 0) <> 8
$$;

-- A client's balance: invoiced sales less receipts, plus payments made to the client.
CREATE OR REPLACE FUNCTION fn_client_balance(p_clientid int) RETURNS numeric
LANGUAGE sql STABLE AS $$
  SELECT fn_client_invoicedamt(p_clientid)
    - coalesce((SELECT sum(CASE WHEN coalesce(r.ispayment, false) THEN -r.receiptamt ELSE r.receiptamt END)
                FROM clientreceipt r WHERE r.clientid = p_clientid), 0)
$$;

-- What is still unpaid on one invoiced sales order.
CREATE OR REPLACE FUNCTION fn_salesorder_unallocatedamt(p_salesorderid int) RETURNS numeric
LANGUAGE sql STABLE AS $$
  SELECT coalesce(s.nettotalincvat, 0)
    - coalesce((SELECT sum(c.allocatedamt) FROM clientreceiptreconciliation c WHERE c.salesorderid = s.salesorderid), 0)
  FROM salesorder s WHERE s.salesorderid = p_salesorderid
$$;

-- What an order's delivery method costs for its items, exc VAT, by the method's cost type: Item, each line's
-- quantity at the method's cost per item of its product type; Batch, shipping for the first case of 12 and each
-- subsequent case, with packing for each full case and for the last case by its items (up to 1, 3, 6 or 12);
-- Band, the cost of the smallest bottle band that holds the order's item count; Flat, the flat cost.
CREATE OR REPLACE FUNCTION fn_salesorder_calcdeliverycost(p_salesorderid int) RETURNS numeric
LANGUAGE sql STABLE AS $$
  SELECT CASE d.deliverycosttypeid
    WHEN 1 THEN (SELECT coalesce(sum(coalesce(l.itemqty, 0) * coalesce(c.itemcost, 0)), 0) FROM salesorderline l
                 LEFT JOIN product p ON p.productid = l.productid
                 LEFT JOIN deliveryitemcost c ON c.deliverymethodid = d.deliverymethodid
                   AND c.producttypeid = coalesce(l.producttypeid, p.producttypeid)
                 WHERE l.salesorderid = s.salesorderid)
    WHEN 2 THEN CASE WHEN q.n > 0 THEN coalesce(d.shippingcostfirstbatch, 0) + (ceil(q.n / 12) - 1) * coalesce(d.shippingcostsubsequentbatch, 0)
                  + floor(q.n / 12) * coalesce(d.packingcostupto12item, 0)
                  + CASE WHEN mod(q.n, 12) = 0 THEN 0 WHEN mod(q.n, 12) <= 1 THEN coalesce(d.packingcostupto1item, 0)
                         WHEN mod(q.n, 12) <= 3 THEN coalesce(d.packingcostupto3item, 0)
                         WHEN mod(q.n, 12) <= 6 THEN coalesce(d.packingcostupto6item, 0)
                         ELSE coalesce(d.packingcostupto12item, 0) END
                ELSE 0 END
    WHEN 3 THEN (SELECT b.bandcost FROM deliverybandcost b WHERE b.deliverymethodid = d.deliverymethodid AND b.maxitemqty >= q.n
                 ORDER BY b.maxitemqty LIMIT 1)
    WHEN 4 THEN d.flatcost END
  FROM salesorder s
  JOIN deliverymethod d ON d.deliverymethodid = s.deliverymethodid
  CROSS JOIN LATERAL (SELECT coalesce(sum(l.itemqty), 0) AS n FROM salesorderline l WHERE l.salesorderid = s.salesorderid) q
  WHERE s.salesorderid = p_salesorderid
$$;

-- What is still unallocated of one receipt (or refund, whose allocations to credit notes are negative).
CREATE OR REPLACE FUNCTION fn_clientreceipt_unallocatedamt(p_clientreceiptid int) RETURNS numeric
LANGUAGE sql STABLE AS $$
  SELECT coalesce(r.receiptamt, 0) - CASE WHEN coalesce(r.ispayment, false) THEN -1 ELSE 1 END
    * coalesce((SELECT sum(c.allocatedamt) FROM clientreceiptreconciliation c WHERE c.clientreceiptid = r.clientreceiptid), 0)
  FROM clientreceipt r WHERE r.clientreceiptid = p_clientreceiptid
$$;

CREATE OR REPLACE FUNCTION fn_client_unallocatedinvoiceamt(p_clientid int) RETURNS numeric
LANGUAGE sql STABLE AS $$
  SELECT coalesce(sum(fn_salesorder_unallocatedamt(s.salesorderid)), 0) FROM salesorder s
  WHERE s.clientid = p_clientid AND s.invoicedate IS NOT NULL AND coalesce(s.orderstatusid, 0) <> 8
$$;

CREATE OR REPLACE FUNCTION fn_client_unallocatedreceiptamt(p_clientid int) RETURNS numeric
LANGUAGE sql STABLE AS $$
  -- A refund counts against the receipts.
  SELECT coalesce(sum(CASE WHEN coalesce(r.ispayment, false) THEN -1 ELSE 1 END * fn_clientreceipt_unallocatedamt(r.clientreceiptid)), 0)
  FROM clientreceipt r WHERE r.clientid = p_clientid
$$;

-- A client's key contact (the key contact first, then any active contact).
CREATE OR REPLACE FUNCTION fn_client_keycontactid(p_clientid int) RETURNS int
LANGUAGE sql STABLE AS $$
  SELECT contactid FROM contact WHERE clientid = p_clientid AND coalesce(isactive, true)
  ORDER BY coalesce(iskeycontact, false) DESC, contactid LIMIT 1
$$;

CREATE OR REPLACE FUNCTION fn_client_mainaddressid(p_clientid int, p_isdelivery boolean) RETURNS int
LANGUAGE sql STABLE AS $$
  SELECT addressid FROM address WHERE clientid = p_clientid AND salesorderid IS NULL
  ORDER BY CASE WHEN p_isdelivery THEN coalesce(ismaindeliveryaddress, false) ELSE coalesce(ismaininvoiceaddress, false) END DESC,
    addressid LIMIT 1
$$;

CREATE OR REPLACE FUNCTION fn_contactname(p_contactid int) RETURNS varchar
LANGUAGE sql STABLE AS $$
  SELECT nullif(concat_ws(' ', firstname, lastname), '')::varchar FROM contact WHERE contactid = p_contactid
$$;

CREATE OR REPLACE FUNCTION fn_addresstext(p_addressid int) RETURNS varchar
LANGUAGE sql STABLE AS $$
  SELECT concat_ws(', ', nullif(address1, ''), nullif(address2, ''), nullif(address3, ''), nullif(town, ''),
    nullif(county, ''), nullif(postcode, ''), nullif(country, ''))::varchar FROM address WHERE addressid = p_addressid
$$;

-- Current stock of a product: by stock type and optionally location, client and rotation.
CREATE OR REPLACE FUNCTION fn_stockqty(p_productid int, p_stocktypeid int DEFAULT NULL, p_locationid int DEFAULT NULL,
  p_clientid int DEFAULT NULL, p_rotationno varchar DEFAULT NULL) RETURNS numeric
LANGUAGE sql STABLE AS $$
  SELECT coalesce(sum(c.stockqty), 0) FROM currentstock c LEFT JOIN stocklocation sl ON sl.stocklocationid = c.stocklocationid
  WHERE c.productid = p_productid AND (p_stocktypeid IS NULL OR c.stocktypeid = p_stocktypeid)
    AND (p_locationid IS NULL OR sl.locationid = p_locationid) AND (p_clientid IS NULL OR c.clientid = p_clientid)
    AND (p_rotationno IS NULL OR c.rotationno = p_rotationno)
$$;

-- Days since a product (optionally for one client) was last sold.
CREATE OR REPLACE FUNCTION fn_dayssincelastsale(p_productid int, p_clientid int DEFAULT NULL) RETURNS int
LANGUAGE sql STABLE AS $$
  SELECT (current_date - max(s.orderdatetime)::date)::int FROM salesorderline l JOIN salesorder s ON s.salesorderid = l.salesorderid
  WHERE l.productid = p_productid AND (p_clientid IS NULL OR s.clientid = p_clientid) AND coalesce(s.orderstatusid, 0) <> 8
$$;

-- The stock location that stock of a location goes to when none is named.
CREATE OR REPLACE FUNCTION fn_location_stocklocationid(p_locationid int) RETURNS int
LANGUAGE sql STABLE AS $$
  SELECT coalesce((SELECT defaultstocklocationid FROM location WHERE locationid = p_locationid),
    (SELECT min(stocklocationid) FROM stocklocation WHERE locationid = p_locationid))
$$;

-- The stock location of a location where a product's stock of a kind (stock type, client) lies: the one
-- holding the most of it, or the location's default when it holds none.
CREATE OR REPLACE FUNCTION fn_stock_stocklocationid(p_productid int, p_locationid int, p_stocktypeid int, p_clientid int DEFAULT NULL)
RETURNS int LANGUAGE sql STABLE AS $$
  SELECT coalesce((SELECT cs.stocklocationid FROM currentstock cs JOIN stocklocation sl ON sl.stocklocationid = cs.stocklocationid
    WHERE cs.productid = p_productid AND sl.locationid = p_locationid AND cs.stocktypeid = p_stocktypeid AND cs.clientid IS NOT DISTINCT FROM p_clientid
    GROUP BY cs.stocklocationid HAVING sum(cs.stockqty) > 0 ORDER BY sum(cs.stockqty) DESC, cs.stocklocationid LIMIT 1),
    fn_location_stocklocationid(p_locationid))
$$;

-- The rotation no. a product's stock of a kind (stock type, client) is held under at a stock location: the holding
-- that covers the quantity first.
CREATE OR REPLACE FUNCTION fn_stock_rotationno(p_productid int, p_stocklocationid int, p_stocktypeid int, p_clientid int, p_qty numeric)
RETURNS varchar LANGUAGE sql STABLE AS $$
  SELECT rotationno FROM currentstock WHERE productid = p_productid AND stocklocationid = p_stocklocationid
    AND stocktypeid = p_stocktypeid AND clientid IS NOT DISTINCT FROM p_clientid AND stockqty > 0
  ORDER BY stockqty >= p_qty DESC, currentstockid LIMIT 1
$$;

-- The stock location a sales order line is dispatched from: its own, or where its stock lies in its dispatch depot.
CREATE OR REPLACE FUNCTION fn_salesorderline_stocklocationid(p_salesorderlineid int) RETURNS int
LANGUAGE sql STABLE AS $$
  SELECT coalesce(l.defaultdispatchstocklocationid, fn_stock_stocklocationid(l.productid, coalesce(l.dispatchlocationid, s.dispatchlocationid),
    coalesce(s.stocktypeid, 1), CASE WHEN s.stocktypeid IN (2, 5) THEN s.sellingclientid END))
  FROM salesorderline l JOIN salesorder s ON s.salesorderid = l.salesorderid WHERE l.salesorderlineid = p_salesorderlineid
$$;

-- Records one stock movement (signed quantity: in > 0, out < 0) and keeps current stock and the product's
-- location stock in step. An outward movement may not take the stock below zero unless p_allownegative.
CREATE OR REPLACE FUNCTION fn_movement_add(p_movementtypeid int, p_productid int, p_stocklocationid int, p_stocktypeid int,
  p_itemqty numeric, p_clientid int DEFAULT NULL, p_rotationno varchar DEFAULT NULL, p_notes varchar DEFAULT NULL,
  p_salesorderid int DEFAULT NULL, p_salesorderlineid int DEFAULT NULL, p_purchaseorderid int DEFAULT NULL,
  p_purchaseorderlineid int DEFAULT NULL, p_bondedpicklistid int DEFAULT NULL, p_creditsalesorderid int DEFAULT NULL,
  p_allownegative boolean DEFAULT false) RETURNS int
LANGUAGE plpgsql AS $$
DECLARE v_locationid int; v_id int; v_cs int; v_qty numeric;
BEGIN
  IF p_productid IS NULL OR p_stocklocationid IS NULL OR coalesce(p_itemqty, 0) = 0 THEN
    RAISE EXCEPTION '*Product, stock location and a quantity are required';
  END IF;
  SELECT locationid INTO v_locationid FROM stocklocation WHERE stocklocationid = p_stocklocationid;
  IF NOT FOUND THEN
    RAISE EXCEPTION '*The stock location (%) does not exist', p_stocklocationid;
  END IF;
  SELECT currentstockid, stockqty INTO v_cs, v_qty FROM currentstock
  WHERE productid = p_productid AND stocklocationid = p_stocklocationid AND stocktypeid = coalesce(p_stocktypeid, 1)
    AND clientid IS NOT DISTINCT FROM p_clientid AND rotationno IS NOT DISTINCT FROM nullif(p_rotationno, '')
  FOR UPDATE;
  IF p_itemqty < 0 AND NOT p_allownegative AND coalesce(v_qty, 0) + p_itemqty < 0 THEN
    RAISE EXCEPTION '*There is not enough stock of % at % (% in stock, % needed)', fn_productfullname(p_productid),
      (SELECT stocklocationname FROM stocklocation WHERE stocklocationid = p_stocklocationid), coalesce(v_qty, 0)::numeric(19,2),
      (-p_itemqty)::numeric(19,2);
  END IF;
  INSERT INTO movement (movementtypeid, productid, stocklocationid, locationid, stocktypeid, clientid, itemqty, rotationno,
    salesorderid, salesorderlineid, purchaseorderid, purchaseorderlineid, bondedpicklistid, creditsalesorderid, notes, addedbyuid)
  VALUES (p_movementtypeid, p_productid, p_stocklocationid, v_locationid, coalesce(p_stocktypeid, 1), p_clientid, p_itemqty,
    nullif(p_rotationno, ''), p_salesorderid, p_salesorderlineid, p_purchaseorderid, p_purchaseorderlineid, p_bondedpicklistid,
    p_creditsalesorderid, p_notes, fn_currentdbuserid())
  RETURNING movementid INTO v_id;
  IF v_cs IS NULL THEN
    INSERT INTO currentstock (clientid, productid, rotationno, stocklocationid, stockqty, stocktypeid)
    VALUES (p_clientid, p_productid, nullif(p_rotationno, ''), p_stocklocationid, p_itemqty, coalesce(p_stocktypeid, 1));
  ELSE
    UPDATE currentstock SET stockqty = stockqty + p_itemqty, updateddatetime = localtimestamp WHERE currentstockid = v_cs;
  END IF;
  UPDATE productlocation SET stockqty = stockqty + p_itemqty
  WHERE productid = p_productid AND locationid = v_locationid AND stocktypeid IS NOT DISTINCT FROM coalesce(p_stocktypeid, 1);
  IF NOT FOUND THEN
    INSERT INTO productlocation (productid, locationid, stocktypeid, stockqty) VALUES (p_productid, v_locationid, coalesce(p_stocktypeid, 1), p_itemqty);
  END IF;
  RETURN v_id;
END $$;

-- Process procedures -------------------------------------------------------------------------------------

-- Copies an address into a new address of the same client or sales order (not a main address); the new
-- key is reported.
CREATE FUNCTION usp_processaddress_copy(p_addressid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE v_id int;
BEGIN
  INSERT INTO address (address1, address2, address3, clientid, country, county, ismaindeliveryaddress, ismaininvoiceaddress,
    postcode, salesorderid, town)
  SELECT address1, address2, address3, clientid, country, county, false, false, postcode, salesorderid, town
  FROM address WHERE addressid = p_addressid RETURNING addressid INTO v_id;
  IF v_id IS NULL THEN
    RAISE EXCEPTION '*The address could not be found';
  END IF;
  RAISE NOTICE 'Address copied (new address %)', v_id;
END $$;

-- Deletes addresses that belong to nothing: no client, no sales order, and used by no order or supplier.
CREATE FUNCTION usp_processaddress_deleteorphans()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE n int;
BEGIN
  DELETE FROM address a WHERE a.clientid IS NULL AND a.salesorderid IS NULL
    AND NOT EXISTS (SELECT 1 FROM salesorder s WHERE a.addressid IN (s.deliveryaddressid, s.invoiceaddressid))
    AND NOT EXISTS (SELECT 1 FROM supplier s WHERE s.mainaddressid = a.addressid);
  GET DIAGNOSTICS n = ROW_COUNT;
  RAISE NOTICE '% orphan address(es) deleted', n;
END $$;

-- Bonded pick lists: each Process confirms the list once and moves its items' stock.
CREATE OR REPLACE FUNCTION fn_bondedpicklist_confirm(p_bondedpicklistid int, p_typeids int[]) RETURNS bondedpicklist
LANGUAGE plpgsql AS $$
DECLARE b bondedpicklist;
BEGIN
  SELECT * INTO b FROM bondedpicklist WHERE bondedpicklistid = p_bondedpicklistid FOR UPDATE;
  IF NOT FOUND THEN
    RAISE EXCEPTION '*The bonded pick list could not be found';
  END IF;
  IF b.confirmedbyuid IS NOT NULL OR b.confirmeddatetime IS NOT NULL THEN
    RAISE EXCEPTION '*Bonded pick list % has already been confirmed', p_bondedpicklistid;
  END IF;
  IF NOT (b.bondedpicklisttypeid = ANY (p_typeids)) THEN
    RAISE EXCEPTION '*Bonded pick list % is not of the right type for this action', p_bondedpicklistid;
  END IF;
  IF NOT EXISTS (SELECT 1 FROM bondedpicklistitem WHERE bondedpicklistid = p_bondedpicklistid AND coalesce(actualitemqty, 0) <> 0) THEN
    RAISE EXCEPTION '*Bonded pick list % has no items with a quantity', p_bondedpicklistid;
  END IF;
  UPDATE bondedpicklist SET confirmedbyuid = fn_currentdbuserid(), confirmeddatetime = localtimestamp
  WHERE bondedpicklistid = p_bondedpicklistid;
  RETURN b;
END $$;

-- Moves every item of a bonded pick list: out of its from stock location (type p_outtype, stock type
-- p_fromstocktype) and, when p_intype is given, into its to stock location (stock type p_tostocktype).
CREATE OR REPLACE FUNCTION fn_bondedpicklist_move(b bondedpicklist, p_outtype int, p_fromstocktype int, p_intype int,
  p_tostocktype int, p_isclient boolean) RETURNS int
LANGUAGE plpgsql AS $$
DECLARE i record; n int := 0; v_to int; v_client int;
BEGIN
  v_client := CASE WHEN p_isclient THEN b.clientid END;
  FOR i IN SELECT * FROM bondedpicklistitem WHERE bondedpicklistid = b.bondedpicklistid AND coalesce(actualitemqty, 0) <> 0 LOOP
    PERFORM fn_movement_add(p_outtype, i.productid,
      coalesce(i.fromstocklocationid, fn_location_stocklocationid(b.fromlocationid)), p_fromstocktype, -i.actualitemqty, v_client,
      i.fromrotationno, i.notes, p_purchaseorderlineid => i.purchaseorderlineid, p_salesorderlineid => i.salesorderlineid,
      p_bondedpicklistid => b.bondedpicklistid);
    IF p_intype IS NOT NULL THEN
      v_to := coalesce(i.tostocklocationid, fn_location_stocklocationid(coalesce(b.tolocationid, b.fromlocationid)));
      IF v_to IS NULL THEN
        RAISE EXCEPTION '*Item % of bonded pick list % has no stock location to move to', i.bondedpicklistitemid, b.bondedpicklistid;
      END IF;
      PERFORM fn_movement_add(p_intype, coalesce(i.toproductid, i.productid), v_to, p_tostocktype,
        coalesce(nullif(i.toitemqty, 0), i.actualitemqty), v_client, coalesce(nullif(i.torotationno, ''), i.fromrotationno), i.notes,
        p_purchaseorderlineid => i.purchaseorderlineid, p_salesorderlineid => i.salesorderlineid, p_bondedpicklistid => b.bondedpicklistid);
    END IF;
    n := n + 1;
  END LOOP;
  RETURN n;
END $$;

-- CBS Bonded Redemption: the client's bonded stock leaves the bond.
CREATE FUNCTION usp_processbondedpicklist_clientbondedredemption(p_bondedpicklistid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE b bondedpicklist; n int;
BEGIN
  b := fn_bondedpicklist_confirm(p_bondedpicklistid, ARRAY[7]);
  n := fn_bondedpicklist_move(b, 21, 5, NULL, NULL, true);
  RAISE NOTICE 'Bonded pick list % confirmed: % item(s) redeemed', p_bondedpicklistid, n;
END $$;

-- CBS Transfer: the client's bonded stock moves to another bonded location.
CREATE FUNCTION usp_processbondedpicklist_clientbondedtransfer(p_bondedpicklistid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE b bondedpicklist; n int;
BEGIN
  b := fn_bondedpicklist_confirm(p_bondedpicklistid, ARRAY[5]);
  n := fn_bondedpicklist_move(b, 24, 5, 25, 5, true);
  RAISE NOTICE 'Bonded pick list % confirmed: % item(s) transferred', p_bondedpicklistid, n;
END $$;

-- CBS Duty Payment: the client's bonded stock becomes duty paid, and a duty-only sales order charges the
-- client the duty (excise rate of the product's excise code per litre of alcohol).
CREATE FUNCTION usp_processbondedpicklist_clientdutyonlysale(p_bondedpicklistid int DEFAULT NULL, INOUT p_salesorderid int DEFAULT NULL)
LANGUAGE plpgsql AS $$
DECLARE b bondedpicklist; n int;
BEGIN
  b := fn_bondedpicklist_confirm(p_bondedpicklistid, ARRAY[6]);
  IF b.clientid IS NULL THEN
    RAISE EXCEPTION '*Bonded pick list % has no client', p_bondedpicklistid;
  END IF;
  INSERT INTO salesorder (clientid, clienttypeid, stocktypeid, orderstatusid, salebyuid, salelocationid, dispatchlocationid,
    relatedpicklistid, orderdatetime, invoiceaddressid, confirmeddatetime, confirmedbyuid, invoicedate, invoiceduedate)
  SELECT c.clientid, c.clienttypeid, 4, 4, fn_currentdbuserid(), b.fromlocationid, b.fromlocationid, NULL, localtimestamp,
    fn_client_mainaddressid(c.clientid, false), localtimestamp, fn_currentdbuserid(), current_date,
    CASE WHEN c.creditfromtypeid = 2 THEN (date_trunc('month', current_date) + interval '1 month - 1 day')::date ELSE current_date END + coalesce(c.creditdays, 0)
  FROM client c WHERE c.clientid = b.clientid RETURNING salesorderid INTO p_salesorderid;
  INSERT INTO salesorderline (salesorderid, clientid, productid, producttypeid, itemqty, requestedqty, itemprice, itemlistprice,
    relatedpurchaseorderlineid, notes)
  SELECT p_salesorderid, b.clientid, i.productid, p.producttypeid, i.actualitemqty, i.actualitemqty,
    round(coalesce(e.exciserate, 0) * coalesce(p.productvolume, 0) * coalesce(p.productstrength, 0), 2),
    round(coalesce(e.exciserate, 0) * coalesce(p.productvolume, 0) * coalesce(p.productstrength, 0), 2),
    i.purchaseorderlineid, 'Duty for bonded pick list ' || b.bondedpicklistid
  FROM bondedpicklistitem i JOIN product p ON p.productid = i.productid
  LEFT JOIN LATERAL (SELECT x.exciserate FROM excisecode x WHERE x.producttypeid = p.producttypeid
                     AND (x.productcategoryid IS NULL OR x.productcategoryid = p.productcategoryid)
                     ORDER BY x.productcategoryid NULLS LAST LIMIT 1) e ON true
  WHERE i.bondedpicklistid = b.bondedpicklistid AND coalesce(i.actualitemqty, 0) <> 0;
  UPDATE bondedpicklist SET relatedsalesorderid = p_salesorderid WHERE bondedpicklistid = b.bondedpicklistid;
  IF to_regprocedure('usp_processsalesorder_calctotals(integer)') IS NOT NULL THEN
    PERFORM usp_processsalesorderline_calctotals(p_salesorderid => p_salesorderid);
    PERFORM usp_processsalesorder_calctotals(p_salesorderid => p_salesorderid);
  END IF;
  UPDATE client SET clientbalance = fn_client_balance(clientid) WHERE clientid = b.clientid;
  n := fn_bondedpicklist_move(b, 28, 5, 29, 2, true);
  RAISE NOTICE 'Bonded pick list % confirmed: % item(s) duty paid on sales order %', p_bondedpicklistid, n, p_salesorderid;
END $$;

-- CBS Duty Paid Redemption: the client's duty paid stock leaves the bond.
CREATE FUNCTION usp_processbondedpicklist_clientdutypaidredemption(p_bondedpicklistid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE b bondedpicklist; n int;
BEGIN
  b := fn_bondedpicklist_confirm(p_bondedpicklistid, ARRAY[8]);
  n := fn_bondedpicklist_move(b, 23, 2, NULL, NULL, true);
  RAISE NOTICE 'Bonded pick list % confirmed: % item(s) redeemed', p_bondedpicklistid, n;
END $$;

-- BS Transfer: our bonded stock moves between locations.
CREATE FUNCTION usp_processbondedpicklist_ourbondedtransfer(p_bondedpicklistid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE b bondedpicklist; n int;
BEGIN
  b := fn_bondedpicklist_confirm(p_bondedpicklistid, ARRAY[1]);
  n := fn_bondedpicklist_move(b, 27, 3, 26, 3, false);
  RAISE NOTICE 'Bonded pick list % confirmed: % item(s) transferred', p_bondedpicklistid, n;
END $$;

-- BS Bottling: bonded stock of one product is bottled into another (To Product, To Qty), the bottling and
-- other costs staying on the items.
CREATE FUNCTION usp_processbondedpicklist_ourbottling(p_bondedpicklistid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE b bondedpicklist; n int;
BEGIN
  b := fn_bondedpicklist_confirm(p_bondedpicklistid, ARRAY[9]);
  IF EXISTS (SELECT 1 FROM bondedpicklistitem WHERE bondedpicklistid = p_bondedpicklistid AND coalesce(actualitemqty, 0) <> 0
             AND (toproductid IS NULL OR coalesce(toitemqty, 0) = 0)) THEN
    RAISE EXCEPTION '*Every item to bottle needs a To Product and a To Qty';
  END IF;
  n := fn_bondedpicklist_move(b, 31, 3, 32, 3, false);
  RAISE NOTICE 'Bonded pick list % confirmed: % item(s) bottled', p_bondedpicklistid, n;
END $$;

-- BS Duty Payment: our bonded stock becomes duty paid, and a duty-only purchase order (to the duty
-- supplier of the location) records the duty owed.
CREATE FUNCTION usp_processbondedpicklist_ourdutyonlypurchase(p_bondedpicklistid int DEFAULT NULL, INOUT p_purchaseorderid int DEFAULT NULL)
LANGUAGE plpgsql AS $$
DECLARE b bondedpicklist; n int;
BEGIN
  b := fn_bondedpicklist_confirm(p_bondedpicklistid, ARRAY[2]);
  INSERT INTO purchaseorder (supplierid, stocktypeid, orderstatusid, purchasebyuid, deliverylocationid, currencyid, exchangerate,
    adminnote, orderdatetime)
  SELECT l.supplierid, 4, 4, fn_currentdbuserid(), b.fromlocationid, 1, 1, 'Duty for bonded pick list ' || b.bondedpicklistid,
    localtimestamp
  FROM (SELECT b.fromlocationid) x LEFT JOIN location l ON l.locationid = x.fromlocationid
  RETURNING purchaseorderid INTO p_purchaseorderid;
  INSERT INTO purchaseorderline (purchaseorderid, productid, itemqty, batchsize, batchprice, stocktypeid, isdutypaid, notes,
    deliverylocationid, supplierid)
  SELECT p_purchaseorderid, i.productid, i.actualitemqty, 1,
    round(coalesce(e.exciserate, 0) * coalesce(p.productvolume, 0) * coalesce(p.productstrength, 0), 2), 4, true,
    'Bonded pick list ' || b.bondedpicklistid, b.fromlocationid, (SELECT supplierid FROM purchaseorder WHERE purchaseorderid = p_purchaseorderid)
  FROM bondedpicklistitem i JOIN product p ON p.productid = i.productid
  LEFT JOIN LATERAL (SELECT x.exciserate FROM excisecode x WHERE x.producttypeid = p.producttypeid
                     AND (x.productcategoryid IS NULL OR x.productcategoryid = p.productcategoryid)
                     ORDER BY x.productcategoryid NULLS LAST LIMIT 1) e ON true
  WHERE i.bondedpicklistid = b.bondedpicklistid AND coalesce(i.actualitemqty, 0) <> 0;
  UPDATE bondedpicklist SET relatedpurchaseorderid = p_purchaseorderid WHERE bondedpicklistid = b.bondedpicklistid;
  IF to_regprocedure('usp_processpurchaseorder_calctotals(integer, integer)') IS NOT NULL THEN
    PERFORM usp_processpurchaseorderline_calctotals(p_purchaseorderid => p_purchaseorderid);
    PERFORM usp_processpurchaseorder_calctotals(p_purchaseorderid => p_purchaseorderid);
  END IF;
  n := fn_bondedpicklist_move(b, 28, 3, 29, 1, false);
  RAISE NOTICE 'Bonded pick list % confirmed: % item(s) duty paid on purchase order %', p_bondedpicklistid, n, p_purchaseorderid;
END $$;

-- BS Duty Paid Redemption: our duty paid stock held in bond leaves it (into the to stock location when one
-- is named on the item).
CREATE FUNCTION usp_processbondedpicklist_ourdutypaidredemption(p_bondedpicklistid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE b bondedpicklist; i record; n int := 0;
BEGIN
  b := fn_bondedpicklist_confirm(p_bondedpicklistid, ARRAY[4]);
  FOR i IN SELECT * FROM bondedpicklistitem WHERE bondedpicklistid = b.bondedpicklistid AND coalesce(actualitemqty, 0) <> 0 LOOP
    PERFORM fn_movement_add(28, i.productid, coalesce(i.fromstocklocationid, fn_location_stocklocationid(b.fromlocationid)), 1,
      -i.actualitemqty, NULL, i.fromrotationno, i.notes, p_purchaseorderlineid => i.purchaseorderlineid, p_bondedpicklistid => b.bondedpicklistid);
    -- into the item's to stock location, or else the To Depot's default one
    IF coalesce(i.tostocklocationid, fn_location_stocklocationid(b.tolocationid)) IS NOT NULL THEN
      PERFORM fn_movement_add(29, i.productid, coalesce(i.tostocklocationid, fn_location_stocklocationid(b.tolocationid)), 1, i.actualitemqty, NULL, i.torotationno, i.notes,
        p_purchaseorderlineid => i.purchaseorderlineid, p_bondedpicklistid => b.bondedpicklistid);
    END IF;
    n := n + 1;
  END LOOP;
  RAISE NOTICE 'Bonded pick list % confirmed: % item(s) redeemed', p_bondedpicklistid, n;
END $$;

-- Moves the bonded stock of a purchase order line held at one location and rotation number to a new
-- location and/or rotation number: our stock and the clients' stock alike.
CREATE FUNCTION usp_processbondedstock_multi(p_locationid int DEFAULT NULL, p_newlocationid int DEFAULT NULL,
  p_newrotationno varchar DEFAULT NULL, p_purchaseorderlineid int DEFAULT NULL, p_rotationno varchar DEFAULT NULL,
  p_productid int DEFAULT NULL, p_currentclientstockqty int DEFAULT NULL, p_currentstockqty int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE r record; n int := 0; v_to int;
BEGIN
  IF p_newlocationid IS NULL AND coalesce(p_newrotationno, '') = '' THEN
    RAISE EXCEPTION '*A new location or a new rotation number is required';
  END IF;
  v_to := fn_location_stocklocationid(coalesce(p_newlocationid, p_locationid));
  IF v_to IS NULL THEN
    RAISE EXCEPTION '*The new location has no stock location';
  END IF;
  -- a client's stock is moved per sales order line, which its movements carry
  FOR r IN SELECT m.productid, m.stocklocationid, m.stocktypeid, m.clientid, m.rotationno,
             sl.salesorderid, sl.salesorderlineid, sum(m.itemqty) AS qty
           FROM movement m LEFT JOIN salesorderline sl ON sl.salesorderlineid = m.salesorderlineid AND m.clientid IS NOT NULL
           WHERE m.purchaseorderlineid = p_purchaseorderlineid AND m.locationid = p_locationid
             AND m.rotationno IS NOT DISTINCT FROM nullif(p_rotationno, '') AND (p_productid IS NULL OR m.productid = p_productid)
             AND m.stocktypeid IN (3, 5)
           GROUP BY m.productid, m.stocklocationid, m.stocktypeid, m.clientid, m.rotationno, sl.salesorderid, sl.salesorderlineid HAVING sum(m.itemqty) > 0 LOOP
    PERFORM fn_movement_add(27, r.productid, r.stocklocationid, r.stocktypeid, -r.qty, r.clientid, r.rotationno, 'Bonded stock moved', r.salesorderid, r.salesorderlineid,
      p_purchaseorderlineid => p_purchaseorderlineid);
    PERFORM fn_movement_add(26, r.productid, v_to, r.stocktypeid, r.qty, r.clientid, coalesce(nullif(p_newrotationno, ''), r.rotationno),
      'Bonded stock moved', r.salesorderid, r.salesorderlineid,
      p_purchaseorderlineid => p_purchaseorderlineid);
    n := n + 1;
  END LOOP;
  IF n = 0 THEN
    RAISE EXCEPTION '*There is no bonded stock of this purchase order line at that location and rotation number';
  END IF;
  RAISE NOTICE 'Bonded stock moved (% holding(s))', n;
END $$;

-- Rebuilds the bonded sale summary: one row per bonded or broking bonded sales order line with the stock
-- the client still holds from it.
CREATE FUNCTION usp_processbondedstocksalesummary_populate()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE n int;
BEGIN
  DELETE FROM bondedstocksalesummary;
  INSERT INTO bondedstocksalesummary (salesorderlineid, locationid, productid, clientid, rotationno, batchsize, itemqty, stockqty, hasstock)
  SELECT l.salesorderlineid, coalesce(w.locationid, l.dispatchlocationid, s.dispatchlocationid), l.productid, s.clientid,
    CASE WHEN w.locationid IS NULL THEN coalesce(l.dispatchrotationno, l.deliveryrotationno) ELSE w.rotationno END,
    l.batchsize, l.itemqty, coalesce(m.qty, 0), coalesce(m.qty, 0) > 0
  FROM salesorderline l JOIN salesorder s ON s.salesorderid = l.salesorderid
  LEFT JOIN (SELECT salesorderlineid, sum(itemqty) AS qty FROM movement WHERE stocktypeid = 5 AND clientid IS NOT NULL
             GROUP BY salesorderlineid) m ON m.salesorderlineid = l.salesorderlineid
  -- where the client's stock still in bond lies now (transfers move it); a line without stock shows its dispatch depot and rotation
  LEFT JOIN LATERAL (SELECT x.locationid, x.rotationno FROM movement x
                     WHERE x.salesorderlineid = l.salesorderlineid AND x.stocktypeid = 5 AND x.clientid IS NOT NULL
                     GROUP BY x.locationid, x.rotationno HAVING sum(x.itemqty) > 0 ORDER BY sum(x.itemqty) DESC LIMIT 1) w ON true
  WHERE s.stocktypeid IN (3, 5) AND coalesce(s.orderstatusid, 0) <> 8;
  GET DIAGNOSTICS n = ROW_COUNT;
  RAISE NOTICE '% bonded sale line(s) summarised', n;
END $$;

-- Recalculates the stock a client holds from one broking bonded sale line (every such line when none is
-- given).
CREATE FUNCTION usp_processbrokingbondedstock_calcstockqty(p_salesorderlineid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE r record; v_qty numeric; n int := 0;
BEGIN
  FOR r IN SELECT l.salesorderlineid FROM salesorderline l
           WHERE l.salesorderlineid = p_salesorderlineid
              OR (p_salesorderlineid IS NULL AND (l.salesorderlineid IN (SELECT salesorderlineid FROM brokingbondedstock)
                  OR l.salesorderlineid IN (SELECT salesorderlineid FROM bondedstocksalesummary))) LOOP
    SELECT coalesce(sum(itemqty), 0) INTO v_qty FROM movement WHERE salesorderlineid = r.salesorderlineid AND clientid IS NOT NULL
      AND stocktypeid = 5;
    UPDATE bondedstocksalesummary SET stockqty = v_qty, hasstock = v_qty > 0 WHERE salesorderlineid = r.salesorderlineid;
    IF NOT FOUND THEN
      INSERT INTO bondedstocksalesummary (salesorderlineid, locationid, productid, clientid, rotationno, batchsize, itemqty, stockqty, hasstock)
      SELECT l.salesorderlineid, coalesce(l.dispatchlocationid, s.dispatchlocationid), l.productid, s.clientid,
        coalesce(l.dispatchrotationno, l.deliveryrotationno), l.batchsize, l.itemqty, v_qty, v_qty > 0
      FROM salesorderline l JOIN salesorder s ON s.salesorderid = l.salesorderid WHERE l.salesorderlineid = r.salesorderlineid;
    END IF;
    n := n + 1;
  END LOOP;
  RAISE NOTICE 'Stock recalculated for % sale line(s)', n;
END $$;

-- Bonded stock of purchase order lines as it lies now: one row per line, location and rotation number,
-- with our stock and the clients' stock (the transfer screen sets a new location or rotation number).
CREATE FUNCTION usp_getbondedstocksummary(p_purchaseorderid int DEFAULT NULL, p_productid int DEFAULT NULL)
RETURNS TABLE ("CURRENTCLIENTSTOCKQTY" numeric, "CURRENTSTOCKQTY" numeric, "CURRENTTOTALSTOCKQTY" numeric, "ID" int,
  "LOCATIONID" int, "LOCATIONNAME" varchar, "NEWLOCATIONID" int, "NEWROTATIONNO" varchar,
  "ORIGINALPURCHASEQTY" numeric, "PRODUCTFULLNAME" varchar, "PRODUCTID" int, "PURCHASEORDERID" int,
  "PURCHASEORDERLINEID" int, "PURCHASEORDERLINENO" varchar, "ROTATIONNO" varchar)
LANGUAGE sql STABLE AS $$
  SELECT sum(m.itemqty) FILTER (WHERE m.stocktypeid = 5), coalesce(sum(m.itemqty) FILTER (WHERE m.stocktypeid = 3), 0),
    sum(m.itemqty), (row_number() OVER (ORDER BY m.purchaseorderlineid, m.locationid, m.rotationno))::int, m.locationid,
    l.locationname, NULL::int, NULL::varchar, pl.itemqty, fn_productfullname(m.productid), m.productid, pl.purchaseorderid,
    m.purchaseorderlineid, ('PO' || pl.purchaseorderid || '/' || m.purchaseorderlineid)::varchar, m.rotationno
  FROM movement m JOIN purchaseorderline pl ON pl.purchaseorderlineid = m.purchaseorderlineid
  LEFT JOIN location l ON l.locationid = m.locationid
  WHERE m.stocktypeid IN (3, 5) AND (p_purchaseorderid IS NULL OR pl.purchaseorderid = p_purchaseorderid)
    AND (p_productid IS NULL OR m.productid = p_productid)
  GROUP BY m.purchaseorderlineid, m.locationid, l.locationname, m.rotationno, m.productid, pl.itemqty, pl.purchaseorderid
  HAVING sum(m.itemqty) <> 0
  ORDER BY m.purchaseorderlineid, l.locationname, m.rotationno
$$;

-- Fills each region's continent, country, region and subregion from its chain of parents.
CREATE FUNCTION usp_processchildregion_refresh()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE n int;
BEGIN
  WITH RECURSIVE chain AS (
    SELECT r.regionid, r.regionid AS ancestorid, r.regiontypeid AS ancestortypeid, 0 AS depth FROM region r
    UNION ALL
    SELECT c.regionid, p.parentregionid, pp.regiontypeid, c.depth + 1
    FROM chain c JOIN region p ON p.regionid = c.ancestorid JOIN region pp ON pp.regionid = p.parentregionid
    WHERE c.depth < 10),
  a AS (SELECT regionid, max(ancestorid) FILTER (WHERE ancestortypeid = 2) AS continent,
          max(ancestorid) FILTER (WHERE ancestortypeid = 3) AS country, max(ancestorid) FILTER (WHERE ancestortypeid = 4) AS reg,
          max(ancestorid) FILTER (WHERE ancestortypeid = 5) AS subreg FROM chain GROUP BY regionid)
  UPDATE region r SET continentregionid = a.continent, countryregionid = a.country, regionregionid = a.reg,
    subregionregionid = a.subreg,
    -- A region without children keeps the child type usp_saveregion gave it.
    childregiontypeid = coalesce((SELECT min(c.regiontypeid) FROM region c WHERE c.parentregionid = r.regionid), r.childregiontypeid)
  FROM a WHERE a.regionid = r.regionid;
  GET DIAGNOSTICS n = ROW_COUNT;
  RAISE NOTICE '% region(s) refreshed', n;
END $$;

-- Adds a client in one step: the client, its main (delivery and invoice) address and its key contact; with
-- a sales order, the order is moved to the new client and its addresses.
CREATE FUNCTION usp_processclient_add(p_address1 varchar DEFAULT NULL, p_address2 varchar DEFAULT NULL,
  p_address3 varchar DEFAULT NULL, INOUT p_clientid int DEFAULT NULL, p_clientname varchar DEFAULT NULL,
  p_clienttypeid int DEFAULT NULL, p_country varchar DEFAULT NULL, p_county varchar DEFAULT NULL,
  p_emailaddress varchar DEFAULT NULL, p_firstname varchar DEFAULT NULL, p_homephone varchar DEFAULT NULL,
  p_lastname varchar DEFAULT NULL, p_mobilephone varchar DEFAULT NULL, p_officephone varchar DEFAULT NULL,
  p_postcode varchar DEFAULT NULL, p_titleid int DEFAULT NULL, p_town varchar DEFAULT NULL, p_iswwagency boolean DEFAULT NULL,
  p_salesorderid int DEFAULT NULL)
LANGUAGE plpgsql AS $$
DECLARE v_name varchar; v_addressid int;
BEGIN
  v_name := coalesce(nullif(trim(p_clientname), ''), nullif(trim(concat_ws(' ', p_firstname, p_lastname)), ''));
  IF v_name IS NULL THEN
    RAISE EXCEPTION '*Client Name (or the contact''s name) is required';
  END IF;
  IF p_clienttypeid IS NULL THEN
    RAISE EXCEPTION '*Client Type is required';
  END IF;
  INSERT INTO client (clientname, clientshortname, clienttypeid, isactive, isallowedsales, issentstatements, iswwagency,
    mainphone, creditfromtypeid, directdebitscheduletypeid, creditdays)
  VALUES (v_name, left(v_name, 30), p_clienttypeid, true, true, false, coalesce(p_iswwagency, false),
    coalesce(p_officephone, p_mobilephone, p_homephone), 1, 5, 0)
  RETURNING clientid INTO p_clientid;
  IF coalesce(p_address1, p_town, p_postcode) IS NOT NULL THEN
    INSERT INTO address (address1, address2, address3, clientid, country, county, ismaindeliveryaddress, ismaininvoiceaddress, postcode, town)
    VALUES (p_address1, p_address2, p_address3, p_clientid, p_country, p_county, true, true, p_postcode, p_town)
    RETURNING addressid INTO v_addressid;
  END IF;
  IF coalesce(p_firstname, p_lastname, p_emailaddress) IS NOT NULL THEN
    INSERT INTO contact (clientid, emailaddress, firstname, homephone, isactive, isinvoicecontact, iskeycontact, ispocontact,
      isstatementcontact, lastname, mobilephone, officephone, titleid)
    VALUES (p_clientid, p_emailaddress, p_firstname, p_homephone, true, true, true, false, true, p_lastname, p_mobilephone,
      p_officephone, p_titleid);
  END IF;
  IF p_salesorderid IS NOT NULL THEN
    UPDATE salesorder SET clientid = p_clientid, clienttypeid = p_clienttypeid,
      deliveryaddressid = coalesce(v_addressid, deliveryaddressid), invoiceaddressid = coalesce(v_addressid, invoiceaddressid),
      ordercontactid = fn_client_keycontactid(p_clientid)
    WHERE salesorderid = p_salesorderid;
    UPDATE salesorderline SET clientid = p_clientid, clienttypeid = p_clienttypeid WHERE salesorderid = p_salesorderid;
  END IF;
  RAISE NOTICE 'Client % added', v_name;
END $$;

-- Stores a client's balance (invoiced sales less receipts).
CREATE FUNCTION usp_processclient_calcbalance(p_clientid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE n int;
BEGIN
  UPDATE client SET clientbalance = fn_client_balance(clientid) WHERE p_clientid IS NULL OR clientid = p_clientid;
  GET DIAGNOSTICS n = ROW_COUNT;
  RAISE NOTICE '% client balance(s) calculated', n;
END $$;

-- A WooCommerce customer as a client: found by its WooCommerce customer id, else by a contact's e-mail
-- address, else added (client type Retail/first type, main address from the order's billing address).
CREATE FUNCTION usp_processclient_woocommerce(INOUT p_clientid int DEFAULT NULL, p_firstname varchar DEFAULT NULL,
  p_lastname varchar DEFAULT NULL, p_woocommercecustomerid int DEFAULT NULL, p_emailaddress varchar DEFAULT NULL,
  p_address1 varchar DEFAULT NULL, p_address2 varchar DEFAULT NULL, p_country varchar DEFAULT NULL, p_county varchar DEFAULT NULL,
  p_postcode varchar DEFAULT NULL, p_town varchar DEFAULT NULL)
LANGUAGE plpgsql AS $$
DECLARE v_name varchar; v_addressid int;
BEGIN
  IF coalesce(p_clientid, 0) = 0 AND coalesce(p_woocommercecustomerid, 0) <> 0 THEN
    SELECT clientid INTO p_clientid FROM client WHERE woocommercecustomerid = p_woocommercecustomerid ORDER BY clientid LIMIT 1;
  END IF;
  IF coalesce(p_clientid, 0) = 0 AND coalesce(p_emailaddress, '') <> '' THEN
    SELECT c.clientid INTO p_clientid FROM contact c JOIN client k ON k.clientid = c.clientid
    WHERE lower(c.emailaddress) = lower(p_emailaddress) AND k.clientid <> 1 ORDER BY c.clientid LIMIT 1;
  END IF;
  v_name := coalesce(nullif(trim(concat_ws(' ', p_firstname, p_lastname)), ''), p_emailaddress, 'WooCommerce customer');
  IF coalesce(p_clientid, 0) = 0 THEN
    INSERT INTO client (clientname, clientshortname, clienttypeid, isactive, isallowedsales, issentstatements, iswwagency,
      woocommercecustomerid, iswoocommerce, creditfromtypeid, directdebitscheduletypeid, creditdays)
    VALUES (v_name, left(v_name, 30), (SELECT min(clienttypeid) FROM clienttype), true, true, false, false,
      nullif(p_woocommercecustomerid, 0), true, 1, 5, 0)
    RETURNING clientid INTO p_clientid;
    INSERT INTO contact (clientid, emailaddress, firstname, lastname, isactive, isinvoicecontact, iskeycontact, isstatementcontact)
    VALUES (p_clientid, p_emailaddress, p_firstname, p_lastname, true, true, true, true);
    RAISE NOTICE 'Client % added from WooCommerce', v_name;
  ELSE
    UPDATE client SET woocommercecustomerid = coalesce(woocommercecustomerid, nullif(p_woocommercecustomerid, 0)), iswoocommerce = true
    WHERE clientid = p_clientid;
  END IF;
  IF coalesce(p_address1, p_postcode) IS NOT NULL THEN
    SELECT addressid INTO v_addressid FROM address WHERE clientid = p_clientid AND salesorderid IS NULL
      AND lower(coalesce(address1, '')) = lower(coalesce(p_address1, '')) AND lower(coalesce(postcode, '')) = lower(coalesce(p_postcode, ''));
    IF v_addressid IS NULL THEN
      INSERT INTO address (address1, address2, clientid, country, county, postcode, town, ismaindeliveryaddress, ismaininvoiceaddress)
      VALUES (p_address1, p_address2, p_clientid, p_country, p_county, p_postcode, p_town,
        NOT EXISTS (SELECT 1 FROM address WHERE clientid = p_clientid AND ismaindeliveryaddress),
        NOT EXISTS (SELECT 1 FROM address WHERE clientid = p_clientid AND ismaininvoiceaddress));
    END IF;
  END IF;
END $$;

CREATE FUNCTION usp_processclientinvoicesummary_markassent(p_clientinvoicesummaryid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  UPDATE clientinvoicesummary SET sentdatetime = localtimestamp WHERE clientinvoicesummaryid = p_clientinvoicesummaryid;
  IF NOT FOUND THEN
    RAISE EXCEPTION '*The invoice summary could not be found';
  END IF;
  RAISE NOTICE 'Invoice summary % marked as sent', p_clientinvoicesummaryid;
END $$;

-- Stores on every client price the days since the client last bought the product.
CREATE FUNCTION usp_processclientprice_dayssincelastsale()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE n int;
BEGIN
  UPDATE clientprice cp SET dayssincelastsale = fn_dayssincelastsale(cp.productid, cp.clientid);
  GET DIAGNOSTICS n = ROW_COUNT;
  RAISE NOTICE '% client price(s) updated', n;
END $$;

-- Sets a client's price for a product (adding the client price when there is none).
CREATE FUNCTION usp_processclientprice_insert(p_clientid int DEFAULT NULL, p_itemprice numeric DEFAULT NULL, p_productid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  IF p_clientid IS NULL OR p_productid IS NULL THEN
    RAISE EXCEPTION '*Client and Product are required';
  END IF;
  UPDATE clientprice SET itemprice = p_itemprice WHERE clientid = p_clientid AND productid = p_productid;
  IF NOT FOUND THEN
    INSERT INTO clientprice (clientid, productid, itemprice) VALUES (p_clientid, p_productid, p_itemprice);
    RAISE NOTICE 'Client price added';
  ELSE
    RAISE NOTICE 'Client price updated';
  END IF;
END $$;

-- Builds one statement: the client's unpaid invoices and unallocated receipts, the totals and the ageing
-- (by invoice date: current month, 30, 60, 90 days, older).
CREATE OR REPLACE FUNCTION fn_clientstatement_build(p_clientstatementid int) RETURNS void
LANGUAGE plpgsql AS $$
DECLARE v_clientid int; v_date date;
BEGIN
  SELECT clientid, coalesce(statementdatetime, localtimestamp)::date INTO v_clientid, v_date
  FROM clientstatement WHERE clientstatementid = p_clientstatementid;
  DELETE FROM clientstatementsalesorder WHERE clientstatementid = p_clientstatementid;
  DELETE FROM clientstatementreceipt WHERE clientstatementid = p_clientstatementid;
  INSERT INTO clientstatementsalesorder (clientstatementid, salesorderid, unallocatedamt)
  SELECT p_clientstatementid, s.salesorderid, fn_salesorder_unallocatedamt(s.salesorderid) FROM salesorder s
  WHERE s.clientid = v_clientid AND s.invoicedate IS NOT NULL AND coalesce(s.orderstatusid, 0) <> 8
    AND fn_salesorder_unallocatedamt(s.salesorderid) <> 0;
  INSERT INTO clientstatementreceipt (clientstatementid, clientreceiptid, unallocatedamt)
  SELECT p_clientstatementid, r.clientreceiptid, fn_clientreceipt_unallocatedamt(r.clientreceiptid) FROM clientreceipt r
  WHERE r.clientid = v_clientid AND fn_clientreceipt_unallocatedamt(r.clientreceiptid) <> 0;
  UPDATE clientstatement c SET
    saletotal = coalesce(x.sales, 0), receipttotal = coalesce(y.receipts, 0),
    statementbalance = coalesce(x.sales, 0) - coalesce(y.receipts, 0),
    agecurrent = coalesce(x.agecurrent, 0) - coalesce(y.receipts, 0), age30days = coalesce(x.age30, 0),
    age60days = coalesce(x.age60, 0), age90days = coalesce(x.age90, 0), ageolderdays = coalesce(x.ageolder, 0),
    clienttypeid = k.clienttypeid, accountmanageruid = k.accountmanageruid, directdebitscheduletypeid = k.directdebitscheduletypeid,
    lastsalelocationid = (SELECT s.salelocationid FROM salesorder s WHERE s.clientid = k.clientid AND s.woocommerceid IS NULL ORDER BY s.salesorderid DESC LIMIT 1)
  FROM client k,
    (SELECT sum(o.unallocatedamt) AS sales,
       sum(o.unallocatedamt) FILTER (WHERE v_date - s.invoicedate < 30) AS agecurrent,
       sum(o.unallocatedamt) FILTER (WHERE v_date - s.invoicedate BETWEEN 30 AND 59) AS age30,
       sum(o.unallocatedamt) FILTER (WHERE v_date - s.invoicedate BETWEEN 60 AND 89) AS age60,
       sum(o.unallocatedamt) FILTER (WHERE v_date - s.invoicedate BETWEEN 90 AND 119) AS age90,
       sum(o.unallocatedamt) FILTER (WHERE v_date - s.invoicedate >= 120) AS ageolder
     FROM clientstatementsalesorder o JOIN salesorder s ON s.salesorderid = o.salesorderid
     WHERE o.clientstatementid = p_clientstatementid) x,
    (SELECT sum(CASE WHEN coalesce(r.ispayment, false) THEN -o.unallocatedamt ELSE o.unallocatedamt END) AS receipts
     FROM clientstatementreceipt o JOIN clientreceipt r ON r.clientreceiptid = o.clientreceiptid
     WHERE o.clientstatementid = p_clientstatementid) y
  WHERE c.clientstatementid = p_clientstatementid AND k.clientid = c.clientid;
END $$;

-- Generates statements: for one client (a new statement), again for an existing statement, or (neither
-- given) a new statement for every active client that is sent statements and has an outstanding balance.
CREATE FUNCTION usp_processclientstatement_generate(p_clientid int DEFAULT NULL, INOUT p_clientstatementid int DEFAULT NULL)
LANGUAGE plpgsql AS $$
DECLARE r record; n int := 0;
BEGIN
  IF coalesce(p_clientstatementid, 0) <> 0 THEN
    IF NOT EXISTS (SELECT 1 FROM clientstatement WHERE clientstatementid = p_clientstatementid) THEN
      RAISE EXCEPTION '*The statement could not be found';
    END IF;
    UPDATE clientstatement SET statementdatetime = localtimestamp, sentdatetime = NULL WHERE clientstatementid = p_clientstatementid;
    PERFORM fn_clientstatement_build(p_clientstatementid);
    RAISE NOTICE 'Statement % regenerated', p_clientstatementid;
    RETURN;
  END IF;
  IF p_clientid IS NOT NULL THEN
    IF NOT EXISTS (SELECT 1 FROM client WHERE clientid = p_clientid) THEN
      RAISE EXCEPTION '*The client could not be found';
    END IF;
    INSERT INTO clientstatement (clientid, locationid, addedbyuid, statementdatetime)
    VALUES (p_clientid, (SELECT currentlocationid FROM dbuser WHERE dbuserid = fn_currentdbuserid()), fn_currentdbuserid(), localtimestamp)
    RETURNING clientstatementid INTO p_clientstatementid;
    PERFORM fn_clientstatement_build(p_clientstatementid);
    RAISE NOTICE 'Statement % generated', p_clientstatementid;
    RETURN;
  END IF;
  FOR r IN SELECT c.clientid FROM client c WHERE coalesce(c.isactive, false) AND coalesce(c.issentstatements, false)
             AND c.clientid <> 1 AND fn_client_balance(c.clientid) <> 0 ORDER BY c.clientid LOOP
    INSERT INTO clientstatement (clientid, locationid, addedbyuid, statementdatetime)
    VALUES (r.clientid, (SELECT currentlocationid FROM dbuser WHERE dbuserid = fn_currentdbuserid()), fn_currentdbuserid(), localtimestamp)
    RETURNING clientstatementid INTO p_clientstatementid;
    PERFORM fn_clientstatement_build(p_clientstatementid);
    n := n + 1;
  END LOOP;
  RAISE NOTICE '% statement(s) generated', n;
END $$;

CREATE FUNCTION usp_processclientstatement_markassent(p_clientstatementid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  UPDATE clientstatement SET sentdatetime = localtimestamp WHERE clientstatementid = p_clientstatementid;
  IF NOT FOUND THEN
    RAISE EXCEPTION '*The statement could not be found';
  END IF;
  RAISE NOTICE 'Statement % marked as sent', p_clientstatementid;
END $$;

CREATE FUNCTION usp_processclientstatement_notes(p_clientstatementid int DEFAULT NULL, p_notes varchar DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  UPDATE clientstatement SET notes = p_notes WHERE clientstatementid = p_clientstatementid;
  IF NOT FOUND THEN
    RAISE EXCEPTION '*The statement could not be found';
  END IF;
END $$;

CREATE FUNCTION usp_processconfig_iswebsiteactionnotification(p_iswebsiteactionnotification boolean DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  UPDATE config SET iswebsiteactionnotification = coalesce(p_iswebsiteactionnotification, false);
  RAISE NOTICE 'Website action notification %', CASE WHEN p_iswebsiteactionnotification THEN 'on' ELSE 'off' END;
END $$;

-- Masks personal data (names, e-mail addresses, phone numbers, addresses of clients and contacts) in a
-- database that is not the live one.
CREATE FUNCTION usp_processconfig_maskdata()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE n int; m int;
BEGIN
  IF coalesce((SELECT islivedatabase FROM config ORDER BY configid LIMIT 1), false) THEN
    RAISE EXCEPTION '*Data cannot be masked in the live database';
  END IF;
  UPDATE contact SET firstname = 'First' || contactid, lastname = 'Last' || contactid,
    emailaddress = CASE WHEN emailaddress IS NOT NULL THEN 'contact' || contactid || '@example.com' END,
    homephone = CASE WHEN homephone IS NOT NULL THEN '01000 000000' END, mobilephone = CASE WHEN mobilephone IS NOT NULL THEN '07000 000000' END,
    officephone = CASE WHEN officephone IS NOT NULL THEN '01000 000000' END;
  GET DIAGNOSTICS n = ROW_COUNT;
  UPDATE client SET clientname = 'Client ' || clientid, clientshortname = 'Client ' || clientid,
    mainphone = CASE WHEN mainphone IS NOT NULL THEN '01000 000000' END, vatno = NULL WHERE clientid <> 1;
  GET DIAGNOSTICS m = ROW_COUNT;
  UPDATE address SET address1 = addressid || ' Example Street', address2 = NULL, address3 = NULL;
  UPDATE salesorder SET address1 = salesorderid || ' Example Street', address2 = NULL, address3 = NULL,
    deliveryfirstname = CASE WHEN deliveryfirstname IS NOT NULL THEN 'First' END,
    deliverylastname = CASE WHEN deliverylastname IS NOT NULL THEN 'Last' END;
  RAISE NOTICE 'Data masked: % client(s), % contact(s)', m, n;
END $$;

-- A WooCommerce customer's contact on its client: found by e-mail address, else added.
CREATE FUNCTION usp_processcontact_woocommerce(p_clientid int DEFAULT NULL, INOUT p_contactid int DEFAULT NULL,
  p_emailaddress varchar DEFAULT NULL, p_firstname varchar DEFAULT NULL, p_lastname varchar DEFAULT NULL,
  p_mobilephone varchar DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF p_clientid IS NULL THEN
    RAISE EXCEPTION '*Client is required';
  END IF;
  IF coalesce(p_contactid, 0) = 0 THEN
    SELECT contactid INTO p_contactid FROM contact WHERE clientid = p_clientid
      AND (lower(emailaddress) = lower(p_emailaddress)
           OR (coalesce(p_emailaddress, '') = '' AND lower(firstname) = lower(p_firstname) AND lower(lastname) = lower(p_lastname)))
    ORDER BY contactid LIMIT 1;
  END IF;
  IF coalesce(p_contactid, 0) = 0 THEN
    INSERT INTO contact (clientid, emailaddress, firstname, lastname, mobilephone, isactive, isinvoicecontact, iskeycontact, isstatementcontact)
    VALUES (p_clientid, p_emailaddress, p_firstname, p_lastname, p_mobilephone, true, true,
      NOT EXISTS (SELECT 1 FROM contact WHERE clientid = p_clientid AND iskeycontact), false)
    RETURNING contactid INTO p_contactid;
  ELSE
    UPDATE contact SET mobilephone = coalesce(nullif(p_mobilephone, ''), mobilephone), isactive = true WHERE contactid = p_contactid;
  END IF;
END $$;

-- The signed-in user's own product list.
CREATE FUNCTION usp_processdbuserproduct_add(p_productid int DEFAULT NULL, p_isuserproduct boolean DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  IF p_productid IS NULL THEN
    RAISE EXCEPTION '*Product is required';
  END IF;
  IF coalesce(p_isuserproduct, true) THEN
    INSERT INTO dbuserproduct (dbuserid, productid) VALUES (fn_currentdbuserid(), p_productid) ON CONFLICT DO NOTHING;
  ELSE
    DELETE FROM dbuserproduct WHERE dbuserid = fn_currentdbuserid() AND productid = p_productid;
  END IF;
END $$;

CREATE FUNCTION usp_processdbuserproduct_clear()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE n int;
BEGIN
  DELETE FROM dbuserproduct WHERE dbuserid = fn_currentdbuserid();
  GET DIAGNOSTICS n = ROW_COUNT;
  RAISE NOTICE '% product(s) cleared from your list', n;
END $$;

-- Marks as current the movements since the last stock take count of their product and stock location;
-- earlier movements are history.
CREATE FUNCTION usp_processmovement_calciscurrent()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE n int;
BEGIN
  UPDATE movement m SET iscurrent = x.iscurrent
  FROM (SELECT m2.movementid, NOT EXISTS (SELECT 1 FROM movement s WHERE s.movementtypeid IN (9, 10) AND s.productid = m2.productid
                 AND s.stocklocationid = m2.stocklocationid AND s.movementid > m2.movementid) AS iscurrent FROM movement m2) x
  WHERE x.movementid = m.movementid AND m.iscurrent IS DISTINCT FROM x.iscurrent;
  GET DIAGNOSTICS n = ROW_COUNT;
  RAISE NOTICE '% movement(s) changed', n;
END $$;

-- Rebuilds current stock (and the products' location stock) from the movements, for everything or for the
-- client, location, product, purchase order or stock location given.
CREATE FUNCTION usp_processmovement_populatecurrentstock(p_clientid int DEFAULT NULL, p_locationid int DEFAULT NULL,
  p_productid int DEFAULT NULL, p_purchaseorderid int DEFAULT NULL, p_stocklocationid int DEFAULT NULL,
  p_isscheduled boolean DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE n int;
BEGIN
  CREATE TEMP TABLE IF NOT EXISTS tmp_scope (productid int) ON COMMIT DROP;
  DELETE FROM tmp_scope;
  INSERT INTO tmp_scope SELECT DISTINCT m.productid FROM movement m
  WHERE (p_clientid IS NULL OR m.clientid = p_clientid) AND (p_locationid IS NULL OR m.locationid = p_locationid)
    AND (p_productid IS NULL OR m.productid = p_productid) AND (p_purchaseorderid IS NULL OR m.purchaseorderid = p_purchaseorderid)
    AND (p_stocklocationid IS NULL OR m.stocklocationid = p_stocklocationid);
  DELETE FROM currentstock c USING tmp_scope s WHERE c.productid = s.productid;
  INSERT INTO currentstock (clientid, productid, rotationno, stocklocationid, stockqty, stocktypeid)
  SELECT m.clientid, m.productid, m.rotationno, m.stocklocationid, sum(m.itemqty), m.stocktypeid
  FROM movement m JOIN tmp_scope s ON s.productid = m.productid
  WHERE m.stocklocationid IS NOT NULL
  GROUP BY m.clientid, m.productid, m.rotationno, m.stocklocationid, m.stocktypeid HAVING sum(m.itemqty) <> 0;
  GET DIAGNOSTICS n = ROW_COUNT;
  UPDATE productlocation pl SET stockqty = 0 FROM tmp_scope s WHERE pl.productid = s.productid;
  INSERT INTO productlocation (productid, locationid, stocktypeid, stockqty)
  SELECT m.productid, m.locationid, m.stocktypeid, 0 FROM movement m JOIN tmp_scope s ON s.productid = m.productid
  WHERE m.locationid IS NOT NULL AND NOT EXISTS (SELECT 1 FROM productlocation pl WHERE pl.productid = m.productid
    AND pl.locationid = m.locationid AND pl.stocktypeid IS NOT DISTINCT FROM m.stocktypeid)
  GROUP BY m.productid, m.locationid, m.stocktypeid;
  UPDATE productlocation pl SET stockqty = x.qty
  FROM (SELECT m.productid, m.locationid, m.stocktypeid, sum(m.itemqty) AS qty FROM movement m JOIN tmp_scope s ON s.productid = m.productid
        GROUP BY m.productid, m.locationid, m.stocktypeid) x
  WHERE pl.productid = x.productid AND pl.locationid = x.locationid AND pl.stocktypeid IS NOT DISTINCT FROM x.stocktypeid;
  IF NOT coalesce(p_isscheduled, false) THEN
    RAISE NOTICE 'Current stock rebuilt: % holding(s)', n;
  END IF;
END $$;

-- The stock a sales order holds back: the undispatched quantity of every open sales order line of the
-- order's products, per dispatch location, stored as the products' allocated quantity.
CREATE FUNCTION usp_processmovement_populatesalesorderstock(p_salesorderid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  UPDATE productlocation pl SET allocatedqty = coalesce((
    SELECT sum(greatest(coalesce(l.itemqty, 0) - coalesce(l.dispatchedqty, 0), 0)) FROM salesorderline l
    JOIN salesorder s ON s.salesorderid = l.salesorderid
    WHERE l.productid = pl.productid AND coalesce(l.dispatchlocationid, s.dispatchlocationid) = pl.locationid
      AND coalesce(s.stocktypeid, 1) IS NOT DISTINCT FROM coalesce(pl.stocktypeid, 1) AND s.orderstatusid IN (1, 4, 5, 9)), 0)
  WHERE p_salesorderid IS NULL OR pl.productid IN (SELECT productid FROM salesorderline WHERE salesorderid = p_salesorderid);
END $$;

-- Sets a purchase order's status from what its lines have had delivered.
CREATE OR REPLACE FUNCTION fn_purchaseorder_deliverystatus(p_purchaseorderid int) RETURNS void
LANGUAGE plpgsql AS $$
DECLARE v_ordered numeric; v_delivered numeric;
BEGIN
  SELECT coalesce(sum(itemqty), 0), coalesce(sum(deliveryqty), 0) INTO v_ordered, v_delivered FROM purchaseorderline
  WHERE purchaseorderid = p_purchaseorderid;
  UPDATE purchaseorder SET orderstatusid = CASE WHEN v_delivered = 0 THEN orderstatusid WHEN v_delivered < v_ordered THEN 5
                                               WHEN v_delivered = v_ordered THEN 6 ELSE 7 END,
    lastdeliverydatetime = CASE WHEN v_delivered > 0 THEN localtimestamp ELSE lastdeliverydatetime END
  WHERE purchaseorderid = p_purchaseorderid AND coalesce(orderstatusid, 1) NOT IN (8, 10);
END $$;

-- True while an order awaits delivery, as Delivery Check-In takes it in: it is confirmed or partially
-- delivered (Purchase Details offers check-in only for confirmed orders not yet delivered or cancelled)
-- and a line has something outstanding.
CREATE OR REPLACE FUNCTION fn_purchaseorder_hasdeliverydue(p_purchaseorderid int) RETURNS boolean
LANGUAGE sql STABLE AS $$
  SELECT EXISTS (SELECT 1 FROM purchaseorder po JOIN purchaseorderline pl ON pl.purchaseorderid = po.purchaseorderid
                 WHERE po.purchaseorderid = p_purchaseorderid AND coalesce(po.orderstatusid, 1) IN (4, 5)
                   AND coalesce(pl.deliveryqty, 0) < coalesce(pl.itemqty, 0))
$$;

-- Books a purchase delivery: the delivered quantity into stock (faulty bottles as faulty stock), rejected
-- and undelivered quantities as credit lines, the line's delivered quantity and the order's status. With
-- no line given, every open line of the order (or of the supplier's orders scheduled in the date range,
-- at the delivery location) is delivered in full.
CREATE FUNCTION usp_processmovement_purchasestockdelivery(p_deliveryfromdate timestamp DEFAULT NULL,
  p_deliverylocationid int DEFAULT NULL, p_deliveryqty numeric DEFAULT NULL, p_deliveryrotationno varchar DEFAULT NULL,
  p_deliverystocklocationid int DEFAULT NULL, p_deliverytodate timestamp DEFAULT NULL, p_faultyqty numeric DEFAULT NULL,
  p_nondeliveryqty numeric DEFAULT NULL, p_notes varchar DEFAULT NULL, INOUT p_purchaseorderid int DEFAULT NULL,
  p_purchaseorderlineid int DEFAULT NULL, p_purchaseorderno int DEFAULT NULL, p_rejectqty numeric DEFAULT NULL,
  p_supplierid int DEFAULT NULL)
LANGUAGE plpgsql AS $$
DECLARE l record; v_sl int; v_qty numeric; n int := 0; v_po int;
BEGIN
  FOR l IN SELECT pl.*, po.supplierid AS posupplierid, coalesce(pl.stocktypeid, po.stocktypeid, 1) AS st,
                  coalesce(pl.deliverylocationid, po.deliverylocationid) AS loc, po.orderstatusid
           FROM purchaseorderline pl JOIN purchaseorder po ON po.purchaseorderid = pl.purchaseorderid
           WHERE (p_purchaseorderlineid IS NOT NULL AND pl.purchaseorderlineid = p_purchaseorderlineid)
              OR (p_purchaseorderlineid IS NULL
                  AND (coalesce(p_purchaseorderid, p_purchaseorderno) IS NULL OR po.purchaseorderid = coalesce(p_purchaseorderid, p_purchaseorderno))
                  AND (p_supplierid IS NULL OR po.supplierid = p_supplierid)
                  AND (p_deliverylocationid IS NULL OR coalesce(pl.deliverylocationid, po.deliverylocationid) = p_deliverylocationid)
                  AND (p_deliveryfromdate IS NULL OR po.scheduleddeliverydate >= p_deliveryfromdate::date)
                  AND (p_deliverytodate IS NULL OR po.scheduleddeliverydate <= p_deliverytodate::date)
                  AND coalesce(po.orderstatusid, 1) IN (4, 5) AND coalesce(pl.deliveryqty, 0) < coalesce(pl.itemqty, 0))
           ORDER BY pl.purchaseorderlineid LOOP
    IF l.orderstatusid IN (8, 10) THEN
      RAISE EXCEPTION '*Purchase order % is cancelled or invoiced', l.purchaseorderid;
    END IF;
    v_qty := CASE WHEN p_purchaseorderlineid IS NOT NULL THEN coalesce(p_deliveryqty, 0)
                  ELSE coalesce(l.itemqty, 0) - coalesce(l.deliveryqty, 0) END;
    v_sl := coalesce(p_deliverystocklocationid, l.defaultdeliverystocklocationid, fn_location_stocklocationid(l.loc));
    IF v_qty <> 0 THEN
      IF v_sl IS NULL THEN
        RAISE EXCEPTION '*A delivery stock location is required';
      END IF;
      PERFORM fn_movement_add(8, l.productid, v_sl, CASE WHEN l.st = 4 THEN 1 ELSE l.st END, v_qty, NULL,
        coalesce(nullif(p_deliveryrotationno, ''), l.deliveryrotationno), p_notes, p_purchaseorderid => l.purchaseorderid,
        p_purchaseorderlineid => l.purchaseorderlineid, p_allownegative => true);
    END IF;
    IF p_purchaseorderlineid IS NOT NULL AND coalesce(p_faultyqty, 0) <> 0 THEN
      PERFORM fn_movement_add(15, l.productid, v_sl, CASE WHEN l.st = 4 THEN 1 ELSE l.st END, p_faultyqty, NULL,
        coalesce(nullif(p_deliveryrotationno, ''), l.deliveryrotationno), coalesce(p_notes, 'Faulty on delivery'),
        p_purchaseorderid => l.purchaseorderid, p_purchaseorderlineid => l.purchaseorderlineid);
      v_qty := v_qty + p_faultyqty;
    END IF;
    IF p_purchaseorderlineid IS NOT NULL AND coalesce(p_rejectqty, 0) <> 0 THEN
      INSERT INTO purchaseordercreditline (purchaseorderid, purchaseorderlineid, productid, supplierid, stocktypeid, credittypeid,
        credititemqty, credititemprice, creditlineprice, notes)
      VALUES (l.purchaseorderid, l.purchaseorderlineid, l.productid, l.posupplierid, l.st, 1, p_rejectqty,
        round(coalesce(l.batchprice, 0) / greatest(coalesce(l.batchsize, 1), 1), 4),
        round(p_rejectqty * coalesce(l.batchprice, 0) / greatest(coalesce(l.batchsize, 1), 1), 2), coalesce(p_notes, 'Rejected on delivery'));
    END IF;
    IF p_purchaseorderlineid IS NOT NULL AND coalesce(p_nondeliveryqty, 0) <> 0 THEN
      INSERT INTO purchaseordercreditline (purchaseorderid, purchaseorderlineid, productid, supplierid, stocktypeid, credittypeid,
        credititemqty, credititemprice, creditlineprice, notes)
      VALUES (l.purchaseorderid, l.purchaseorderlineid, l.productid, l.posupplierid, l.st, 3, p_nondeliveryqty,
        round(coalesce(l.batchprice, 0) / greatest(coalesce(l.batchsize, 1), 1), 4),
        round(p_nondeliveryqty * coalesce(l.batchprice, 0) / greatest(coalesce(l.batchsize, 1), 1), 2), coalesce(p_notes, 'Not delivered'));
    END IF;
    UPDATE purchaseorderline SET deliveryqty = coalesce(deliveryqty, 0) + v_qty + CASE WHEN p_purchaseorderlineid IS NOT NULL
        THEN coalesce(p_rejectqty, 0) + coalesce(p_nondeliveryqty, 0) ELSE 0 END,
      deliveryrotationno = coalesce(nullif(p_deliveryrotationno, ''), deliveryrotationno)
    WHERE purchaseorderlineid = l.purchaseorderlineid;
    PERFORM fn_purchaseorder_deliverystatus(l.purchaseorderid);
    v_po := l.purchaseorderid;
    n := n + 1;
  END LOOP;
  IF n = 0 THEN
    RAISE EXCEPTION '*There is nothing to deliver';
  END IF;
  p_purchaseorderid := v_po;
  RAISE NOTICE '% purchase order line(s) delivered', n;
END $$;

-- Returns purchased stock to the supplier: the stock leaves, and a Stock Return credit line is raised.
CREATE FUNCTION usp_processmovement_purchasestockreturn(p_notes varchar DEFAULT NULL, p_purchaseorderlineid int DEFAULT NULL,
  p_returnqty numeric DEFAULT NULL, p_returnstocklocationid int DEFAULT NULL, p_rotationno varchar DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE l record;
BEGIN
  SELECT pl.*, po.supplierid AS posupplierid, coalesce(pl.stocktypeid, po.stocktypeid, 1) AS st,
         coalesce(pl.deliverylocationid, po.deliverylocationid) AS loc
  INTO l FROM purchaseorderline pl JOIN purchaseorder po ON po.purchaseorderid = pl.purchaseorderid
  WHERE pl.purchaseorderlineid = p_purchaseorderlineid;
  IF NOT FOUND THEN
    RAISE EXCEPTION '*The purchase order line could not be found';
  END IF;
  IF coalesce(p_returnqty, 0) <= 0 THEN
    RAISE EXCEPTION '*Return Qty must be more than zero';
  END IF;
  PERFORM fn_movement_add(18, l.productid, coalesce(p_returnstocklocationid, fn_location_stocklocationid(l.loc)),
    CASE WHEN l.st = 4 THEN 1 ELSE l.st END, -p_returnqty, NULL, coalesce(nullif(p_rotationno, ''), l.deliveryrotationno), p_notes,
    p_purchaseorderid => l.purchaseorderid, p_purchaseorderlineid => l.purchaseorderlineid);
  INSERT INTO purchaseordercreditline (purchaseorderid, purchaseorderlineid, productid, supplierid, stocktypeid, credittypeid,
    credititemqty, credititemprice, creditlineprice, notes)
  VALUES (l.purchaseorderid, l.purchaseorderlineid, l.productid, l.posupplierid, l.st, 2, p_returnqty,
    round(coalesce(l.batchprice, 0) / greatest(coalesce(l.batchsize, 1), 1), 4),
    round(p_returnqty * coalesce(l.batchprice, 0) / greatest(coalesce(l.batchsize, 1), 1), 2), coalesce(p_notes, 'Stock returned'));
  RAISE NOTICE '% returned to the supplier', p_returnqty::numeric(19,2);
END $$;

-- Warns (without changing anything) when a purchase return is more than was delivered or than is in stock.
CREATE FUNCTION usp_processmovement_purchasestockreturn_warning(p_purchaseorderlineid int DEFAULT NULL,
  p_returnqty numeric DEFAULT NULL, p_rotationno varchar DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE v_delivered numeric; v_returned numeric; v_stock numeric;
BEGIN
  SELECT coalesce(sum(itemqty), 0) INTO v_delivered FROM movement WHERE purchaseorderlineid = p_purchaseorderlineid
    AND movementtypeid IN (8, 15);
  SELECT coalesce(-sum(itemqty), 0) INTO v_returned FROM movement WHERE purchaseorderlineid = p_purchaseorderlineid AND movementtypeid = 18;
  SELECT coalesce(sum(itemqty), 0) INTO v_stock FROM movement WHERE purchaseorderlineid = p_purchaseorderlineid
    AND (coalesce(p_rotationno, '') = '' OR rotationno = p_rotationno);
  IF coalesce(p_returnqty, 0) + v_returned > v_delivered THEN
    RAISE EXCEPTION '*Warning: % would be returned in all, but only % was delivered', (p_returnqty + v_returned)::numeric(19,2), v_delivered::numeric(19,2);
  END IF;
  IF coalesce(p_returnqty, 0) > v_stock THEN
    RAISE EXCEPTION '*Warning: only % of this delivery is still in stock', v_stock::numeric(19,2);
  END IF;
END $$;

-- Sets a sales order's status from what its lines have had dispatched.
CREATE OR REPLACE FUNCTION fn_salesorder_dispatchstatus(p_salesorderid int) RETURNS void
LANGUAGE plpgsql AS $$
DECLARE v_ordered numeric; v_dispatched numeric;
BEGIN
  SELECT coalesce(sum(itemqty), 0), coalesce(sum(dispatchedqty), 0) INTO v_ordered, v_dispatched FROM salesorderline
  WHERE salesorderid = p_salesorderid;
  UPDATE salesorder SET orderstatusid = CASE WHEN v_dispatched = 0 THEN orderstatusid WHEN v_dispatched < v_ordered THEN 5
                                            WHEN v_dispatched = v_ordered THEN 6 ELSE 7 END,
    lastdispatchdatetime = CASE WHEN v_dispatched > 0 THEN localtimestamp ELSE lastdispatchdatetime END
  WHERE salesorderid = p_salesorderid AND coalesce(orderstatusid, 1) <> 8;
END $$;

-- Dispatches sold stock: the quantity leaves the dispatch stock location (client-owned broking stock is
-- taken from the client's holding), the line's dispatched quantity and the order's status follow. With no
-- line given, every line of the order is dispatched in full from the stock location where its stock lies (an
-- order with nothing left to dispatch, such as a return, is left as it is). A sale process is refused naming
-- every line short of stock.
CREATE FUNCTION usp_processmovement_salestockdispatch(p_dispatchqty numeric DEFAULT NULL, p_dispatchstocklocationid int DEFAULT NULL,
  p_issaleprocess boolean DEFAULT NULL, p_notes varchar DEFAULT NULL, INOUT p_salesorderid int DEFAULT NULL,
  p_salesorderlineid int DEFAULT NULL)
LANGUAGE plpgsql AS $$
DECLARE l record; v_qty numeric; v_sl int; n int := 0; v_short text;
BEGIN
  FOR l IN SELECT sl.*, s.orderstatusid, coalesce(s.stocktypeid, 1) AS st, s.clientid AS soclientid, s.sellingclientid,
                  coalesce(sl.dispatchlocationid, s.dispatchlocationid) AS loc, s.deliverylocationid
           FROM salesorderline sl JOIN salesorder s ON s.salesorderid = sl.salesorderid
           WHERE (p_salesorderlineid IS NOT NULL AND sl.salesorderlineid = p_salesorderlineid)
              OR (p_salesorderlineid IS NULL AND sl.salesorderid = p_salesorderid
                  AND coalesce(sl.dispatchedqty, 0) < coalesce(sl.itemqty, 0))
           ORDER BY sl.salesorderlineid LOOP
    IF l.orderstatusid = 8 THEN
      RAISE EXCEPTION '*Sales order % is cancelled', l.salesorderid;
    END IF;
    v_qty := CASE WHEN p_salesorderlineid IS NOT NULL THEN coalesce(p_dispatchqty, 0)
                  ELSE coalesce(l.itemqty, 0) - coalesce(l.dispatchedqty, 0) END;
    IF v_qty = 0 THEN CONTINUE; END IF;
    -- Duty-only lines and lines of a product type that is no stock item (a gift voucher) move no stock.
    IF l.st <> 4 AND coalesce((SELECT t.isstockitem FROM producttype t WHERE t.producttypeid = l.producttypeid), true) THEN
      v_sl := coalesce(p_dispatchstocklocationid, fn_salesorderline_stocklocationid(l.salesorderlineid));
      IF v_sl IS NULL THEN
        RAISE EXCEPTION '*A dispatch stock location is required';
      END IF;
      BEGIN
        PERFORM fn_movement_add(22, l.productid, v_sl, l.st, -v_qty, CASE WHEN l.st IN (2, 5) THEN l.sellingclientid END,
          -- a broking line takes the selling client's duty paid stock under the rotation no. it is held under
          coalesce(l.dispatchrotationno, CASE WHEN l.st = 2 THEN fn_stock_rotationno(l.productid, v_sl, 2, l.sellingclientid, v_qty) END), p_notes, p_salesorderid => l.salesorderid, p_salesorderlineid => l.salesorderlineid,
          p_purchaseorderlineid => l.relatedpurchaseorderlineid, p_allownegative => NOT coalesce(p_issaleprocess, false));
      EXCEPTION WHEN raise_exception THEN
        v_short := concat_ws(E'\n', v_short, SQLERRM);
        CONTINUE;
      END;
      IF l.st IN (3, 5) THEN
        -- bonded stock sold in bond stays in bond as the buying client's stock, at the order's delivery depot
        PERFORM fn_movement_add(25, l.productid, coalesce(fn_location_stocklocationid(nullif(l.deliverylocationid, l.loc)), v_sl), 5, v_qty, l.soclientid, l.dispatchrotationno, p_notes,
          p_salesorderid => l.salesorderid, p_salesorderlineid => l.salesorderlineid, p_purchaseorderlineid => l.relatedpurchaseorderlineid);
      END IF;
    END IF;
    UPDATE salesorderline SET dispatchedqty = coalesce(dispatchedqty, 0) + v_qty WHERE salesorderlineid = l.salesorderlineid;
    PERFORM fn_salesorder_dispatchstatus(l.salesorderid);
    p_salesorderid := l.salesorderid;
    n := n + 1;
  END LOOP;
  IF v_short IS NOT NULL THEN
    RAISE EXCEPTION '%', v_short;
  END IF;
  IF n = 0 AND p_salesorderlineid IS NOT NULL THEN
    RAISE EXCEPTION '*There is nothing to dispatch';
  END IF;
  RAISE NOTICE '% sales order line(s) dispatched', n;
END $$;

-- Takes back into stock what a sales order's Stock Return credit lines return (once per credit line).
CREATE FUNCTION usp_processmovement_salestockreturn(p_salesorderid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE c record; n int := 0; v_sl int;
BEGIN
  FOR c IN SELECT cl.*, coalesce(cl.dispatchlocationid, l.dispatchlocationid, s.dispatchlocationid) AS loc,
                  coalesce(cl.stocktypeid, s.stocktypeid, 1) AS st, l.defaultdispatchstocklocationid
           FROM salesordercreditline cl JOIN salesorder s ON s.salesorderid = cl.salesorderid
           LEFT JOIN salesorderline l ON l.salesorderlineid = cl.salesorderlineid
           WHERE cl.salesorderid = p_salesorderid AND cl.credittypeid = 2 AND coalesce(cl.credititemqty, 0) <> 0
             AND NOT EXISTS (SELECT 1 FROM movement m WHERE m.movementtypeid = 17 AND m.creditsalesorderid = cl.salesordercreditlineid) LOOP
    v_sl := coalesce(c.defaultdispatchstocklocationid, fn_location_stocklocationid(c.loc));
    IF v_sl IS NULL THEN
      RAISE EXCEPTION '*No stock location to return the stock to';
    END IF;
    PERFORM fn_movement_add(17, coalesce(c.productid, (SELECT productid FROM salesorderline WHERE salesorderlineid = c.salesorderlineid)),
      v_sl, CASE WHEN c.st = 4 THEN 1 ELSE c.st END, c.credititemqty, NULL, c.rotationno, coalesce(c.notes, 'Sale stock return'),
      p_salesorderid => p_salesorderid, p_salesorderlineid => c.salesorderlineid, p_creditsalesorderid => c.salesordercreditlineid);
    n := n + 1;
  END LOOP;
  RAISE NOTICE '% returned line(s) back in stock', n;
END $$;

CREATE OR REPLACE FUNCTION fn_movement_check(p_productid int, p_stocklocationid int, p_qty numeric) RETURNS void
LANGUAGE plpgsql AS $$
BEGIN
  IF p_productid IS NULL THEN RAISE EXCEPTION '*Product is required'; END IF;
  IF p_stocklocationid IS NULL THEN RAISE EXCEPTION '*Stock Location is required'; END IF;
  IF coalesce(p_qty, 0) <= 0 THEN RAISE EXCEPTION '*Stock Qty must be more than zero'; END IF;
END $$;

CREATE FUNCTION usp_processmovement_stockadd(p_clientid int DEFAULT NULL, p_notes varchar DEFAULT NULL, INOUT p_productid int DEFAULT NULL,
  p_stocklocationid int DEFAULT NULL, p_stockqty numeric DEFAULT NULL, p_stocktypeid int DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  PERFORM fn_movement_check(p_productid, p_stocklocationid, p_stockqty);
  PERFORM fn_movement_add(1, p_productid, p_stocklocationid, coalesce(p_stocktypeid, 1), p_stockqty, p_clientid, NULL, p_notes);
  RAISE NOTICE '% added to stock', p_stockqty::numeric(19,2);
END $$;

-- Sets the stock at a stock location to the counted quantity, recording the difference as a correction.
CREATE FUNCTION usp_processmovement_stockcorrection(p_actualqty numeric DEFAULT NULL, p_movementtypeid int DEFAULT NULL,
  p_notes varchar DEFAULT NULL, INOUT p_productid int DEFAULT NULL, p_stocklocationid int DEFAULT NULL)
LANGUAGE plpgsql AS $$
DECLARE v_st int; v_now numeric; v_rotationno varchar;
BEGIN
  IF p_productid IS NULL OR p_stocklocationid IS NULL OR p_actualqty IS NULL THEN
    RAISE EXCEPTION '*Product, Stock Location and Actual Qty are required';
  END IF;
  SELECT CASE WHEN l.locationtypeid = 3 THEN 3 ELSE 1 END INTO v_st
  FROM stocklocation s JOIN location l ON l.locationid = s.locationid WHERE s.stocklocationid = p_stocklocationid;
  -- the stock is corrected under the rotation no. it is held under
  SELECT coalesce(sum(stockqty), 0), (array_agg(rotationno ORDER BY stockqty DESC, currentstockid))[1] INTO v_now, v_rotationno
  FROM currentstock WHERE productid = p_productid AND stocklocationid = p_stocklocationid
    AND stocktypeid = coalesce(v_st, 1) AND clientid IS NULL;
  IF p_actualqty = v_now THEN
    RAISE NOTICE 'The stock is already %', v_now::numeric(19,2);
    RETURN;
  END IF;
  PERFORM fn_movement_add(coalesce(p_movementtypeid, 5), p_productid, p_stocklocationid, coalesce(v_st, 1), p_actualqty - v_now,
    NULL, v_rotationno, p_notes, p_allownegative => true);
  RAISE NOTICE 'Stock corrected from % to %', v_now::numeric(19,2), p_actualqty::numeric(19,2);
END $$;

CREATE FUNCTION usp_processmovement_stockmove(p_clientid int DEFAULT NULL, p_fromstocklocationid int DEFAULT NULL,
  p_notes varchar DEFAULT NULL, INOUT p_productid int DEFAULT NULL, p_stockqty numeric DEFAULT NULL, p_stocktypeid int DEFAULT NULL,
  p_tostocklocationid int DEFAULT NULL)
LANGUAGE plpgsql AS $$
DECLARE v_rotationno varchar;
BEGIN
  PERFORM fn_movement_check(p_productid, p_fromstocklocationid, p_stockqty);
  IF p_tostocklocationid IS NULL OR p_tostocklocationid = p_fromstocklocationid THEN
    RAISE EXCEPTION '*A different To Stock Location is required';
  END IF;
  -- the stock moves under the rotation no. it is held under
  v_rotationno := fn_stock_rotationno(p_productid, p_fromstocklocationid, coalesce(p_stocktypeid, 1), p_clientid, p_stockqty);
  PERFORM fn_movement_add(2, p_productid, p_fromstocklocationid, coalesce(p_stocktypeid, 1), -p_stockqty, p_clientid, v_rotationno, p_notes);
  PERFORM fn_movement_add(1, p_productid, p_tostocklocationid, coalesce(p_stocktypeid, 1), p_stockqty, p_clientid, v_rotationno, p_notes);
  RAISE NOTICE '% moved', p_stockqty::numeric(19,2);
END $$;

CREATE FUNCTION usp_processmovement_stockscrap(p_clientid int DEFAULT NULL, p_notes varchar DEFAULT NULL, INOUT p_productid int DEFAULT NULL,
  p_stocklocationid int DEFAULT NULL, p_stockqty numeric DEFAULT NULL, p_stocktypeid int DEFAULT NULL)
LANGUAGE plpgsql AS $$
DECLARE v_rotationno varchar;
BEGIN
  PERFORM fn_movement_check(p_productid, p_stocklocationid, p_stockqty);
  -- the stock is scrapped under the rotation no. it is held under
  v_rotationno := fn_stock_rotationno(p_productid, p_stocklocationid, coalesce(p_stocktypeid, 1), p_clientid, p_stockqty);
  PERFORM fn_movement_add(6, p_productid, p_stocklocationid, coalesce(p_stocktypeid, 1), -p_stockqty, p_clientid, v_rotationno, p_notes);
  RAISE NOTICE '% scrapped', p_stockqty::numeric(19,2);
END $$;

-- The pick grid of a bonded pick list: its items, and beside them every holding at the list's from
-- location that could be picked (our bonded stock by purchase order line and rotation number; for the
-- client pick lists, the client's stock by sale line), so that typing an Actual Qty adds an item.
CREATE FUNCTION usp_getbondedpicklistitem_list(p_dbsearchtext varchar DEFAULT NULL, p_bondedpicklistid int DEFAULT NULL,
  p_hasstock boolean DEFAULT NULL, p_isnotzero boolean DEFAULT NULL, p_producerid int DEFAULT NULL, p_productid int DEFAULT NULL,
  p_purchaseorderno int DEFAULT NULL, p_supplierid int DEFAULT NULL)
RETURNS TABLE ("ACTUALITEMQTY" numeric, "AVAILABLEPICKQTY" numeric, "BATCHPRICE" numeric, "BATCHQTY" numeric, "BATCHSIZE" int,
  "BONDEDPICKLISTID" int, "BONDEDPICKLISTITEMID" int, "BOTTLINGCOSTEXCVAT" numeric, "CLIENTPOREF" varchar,
  "DUTYPAIDITEMQTY" numeric, "DUTYUNPAIDITEMQTY" numeric, "FROMROTATIONNO" varchar, "FROMSTOCKLOCATIONID" int,
  "HASSTOCK" boolean, "ISNOTZERO" boolean, "ITEMPRICE" numeric, "MISCCOSTEXCVAT" numeric, "NOTES" varchar,
  "PRODUCERID" int, "PRODUCTFULLNAME" varchar, "PRODUCTID" int, "PRODUCTSTRENGTH" numeric,
  "PRODUCTVOLUME" numeric, "PURCHASEORDERLINEID" int, "PURCHASEORDERLINENOTEXT" varchar, "PURCHASEORDERNO" int,
  "SALESORDERLINEID" int, "SALESORDERLINENOTEXT" varchar, "SUPPLIERID" int, "SUPPLIERNAME" varchar,
  "TOITEMQTY" numeric, "TOPRODUCTFULLNAME" varchar, "TOPRODUCTID" int, "TOROTATIONNO" varchar,
  "TOSTOCKLOCATIONID" int, "TOSTOCKLOCATIONNAME" varchar, "TOTALSTOCKPRICE" numeric)
LANGUAGE sql STABLE AS $$
  WITH b AS (
    SELECT bl.*, CASE WHEN bl.bondedpicklisttypeid IN (5, 6, 7) THEN 5 WHEN bl.bondedpicklisttypeid = 8 THEN 2
                      WHEN bl.bondedpicklisttypeid = 4 THEN 1 ELSE 3 END AS st,
      bl.bondedpicklisttypeid IN (5, 6, 7, 8) AS isclient
    FROM bondedpicklist bl WHERE bl.bondedpicklistid = p_bondedpicklistid),
  h AS (
    SELECT m.productid, m.stocklocationid, m.rotationno, m.purchaseorderlineid,
      CASE WHEN b.isclient THEN m.salesorderlineid END AS salesorderlineid, sum(m.itemqty) AS qty
    FROM movement m JOIN b ON m.locationid = b.fromlocationid AND m.stocktypeid = b.st
      AND m.clientid IS NOT DISTINCT FROM CASE WHEN b.isclient THEN b.clientid END
    WHERE b.confirmeddatetime IS NULL
    GROUP BY m.productid, m.stocklocationid, m.rotationno, m.purchaseorderlineid, CASE WHEN b.isclient THEN m.salesorderlineid END
    HAVING sum(m.itemqty) > 0),
  r AS (
    SELECT i.bondedpicklistitemid, coalesce(i.productid, h.productid) AS productid,
      coalesce(i.fromstocklocationid, h.stocklocationid) AS fromstocklocationid, coalesce(i.fromrotationno, h.rotationno) AS fromrotationno,
      coalesce(i.purchaseorderlineid, h.purchaseorderlineid) AS purchaseorderlineid, coalesce(i.salesorderlineid, h.salesorderlineid) AS salesorderlineid,
      i.actualitemqty, i.bottlingcostexcvat, i.misccostexcvat, i.notes, i.toitemqty, i.toproductid, i.torotationno, i.tostocklocationid,
      coalesce(h.qty, 0) AS available
    FROM (SELECT * FROM bondedpicklistitem WHERE bondedpicklistid = p_bondedpicklistid) i
    FULL JOIN h ON h.productid = i.productid AND h.stocklocationid = i.fromstocklocationid
      AND h.rotationno IS NOT DISTINCT FROM i.fromrotationno AND h.purchaseorderlineid IS NOT DISTINCT FROM i.purchaseorderlineid
      AND h.salesorderlineid IS NOT DISTINCT FROM i.salesorderlineid)
  SELECT r.actualitemqty, r.available, coalesce(sl.itemprice * greatest(coalesce(pl.batchsize, 1), 1), pl.batchprice),
    r.actualitemqty / greatest(coalesce(pl.batchsize, 1), 1), pl.batchsize, p_bondedpicklistid, r.bondedpicklistitemid,
    r.bottlingcostexcvat, so.clientporef,
    -- duty paid: what a duty payment took out of bonded stock (a duty paid redemption moves duty paid stock and is not counted again)
    (SELECT -coalesce(sum(m.itemqty), 0) FROM movement m WHERE m.purchaseorderlineid = r.purchaseorderlineid AND m.productid = r.productid AND m.movementtypeid = 28
       AND m.stocktypeid IN (3, 5)),
    (SELECT coalesce(sum(m.itemqty), 0) FROM movement m WHERE m.purchaseorderlineid = r.purchaseorderlineid AND m.productid = r.productid AND m.stocktypeid IN (3, 5)),
    r.fromrotationno, r.fromstocklocationid, r.available > 0, coalesce(r.actualitemqty, 0) <> 0,
    coalesce(sl.itemprice, pl.batchprice / greatest(coalesce(pl.batchsize, 1), 1)), r.misccostexcvat, r.notes,
    p.producerid, fn_productfullname(r.productid), r.productid, p.productstrength, p.productvolume, r.purchaseorderlineid,
    ('PO' || pl.purchaseorderid || '/' || r.purchaseorderlineid)::varchar, pl.purchaseorderid, r.salesorderlineid, ('SO' || sl.salesorderid || '/' || r.salesorderlineid)::varchar,
    coalesce(pl.supplierid, po.supplierid), s.suppliername, r.toitemqty, fn_productfullname(r.toproductid), r.toproductid,
    r.torotationno, r.tostocklocationid, tsl.stocklocationname,
    coalesce(r.actualitemqty, 0) * coalesce(sl.itemprice, pl.batchprice / greatest(coalesce(pl.batchsize, 1), 1), 0)
  FROM r
  JOIN product p ON p.productid = r.productid
  LEFT JOIN purchaseorderline pl ON pl.purchaseorderlineid = r.purchaseorderlineid
  LEFT JOIN purchaseorder po ON po.purchaseorderid = pl.purchaseorderid
  LEFT JOIN supplier s ON s.supplierid = coalesce(pl.supplierid, po.supplierid)
  LEFT JOIN salesorderline sl ON sl.salesorderlineid = r.salesorderlineid
  LEFT JOIN salesorder so ON so.salesorderid = sl.salesorderid
  LEFT JOIN stocklocation tsl ON tsl.stocklocationid = r.tostocklocationid
  WHERE (coalesce(p_dbsearchtext, '') = '' OR concat_ws(' ', fn_productfullname(r.productid), s.suppliername, r.fromrotationno)
           ILIKE '%' || p_dbsearchtext || '%')
    AND (NOT coalesce(p_hasstock, false) OR r.available > 0)
    AND (NOT coalesce(p_isnotzero, false) OR coalesce(r.actualitemqty, 0) <> 0)
    AND (p_producerid IS NULL OR p.producerid = p_producerid) AND (p_productid IS NULL OR r.productid = p_productid)
    AND (p_purchaseorderno IS NULL OR pl.purchaseorderid = p_purchaseorderno)
    AND (p_supplierid IS NULL OR coalesce(pl.supplierid, po.supplierid) = p_supplierid)
  ORDER BY fn_productfullname(r.productid), r.purchaseorderlineid, r.fromrotationno
$$;
