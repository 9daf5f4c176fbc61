-- Process procedures of sales orders, purchase orders, products, pick lists, stock takes and till
-- reconciliations (entities P to Z): totals, confirm/cancel/re-open, stock movements and current stock,
-- average cost, product location stock, price imports.

-- One stock movement (ItemQty signed, positive into stock) through fn_movement_add (20_functions_a_o.sql),
-- which keeps current stock and product location stock in step and refuses to take stock below zero; the
-- pick list or stock take it belongs to is kept on the movement.
CREATE OR REPLACE FUNCTION fn_stock_move(p_movementtypeid int, p_productid int, p_stocklocationid int,
  p_stocktypeid int, p_clientid int, p_rotationno varchar, p_itemqty numeric, p_salesorderid int DEFAULT NULL,
  p_salesorderlineid int DEFAULT NULL, p_purchaseorderid int DEFAULT NULL, p_purchaseorderlineid int DEFAULT NULL,
  p_picklistid int DEFAULT NULL, p_stocktakeid int DEFAULT NULL, p_notes varchar DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE v_id int;
BEGIN
  IF coalesce(p_itemqty, 0) = 0 THEN
    RETURN;
  END IF;
  v_id := fn_movement_add(p_movementtypeid, p_productid, p_stocklocationid, p_stocktypeid, p_itemqty, p_clientid, p_rotationno,
    p_notes, p_salesorderid, p_salesorderlineid, p_purchaseorderid, p_purchaseorderlineid, NULL, NULL, p_stocktakeid IS NOT NULL);
  UPDATE movement SET picklistid = p_picklistid, stocktakeid = p_stocktakeid, iscurrent = true WHERE movementid = v_id;
END $$;

-- The current stock of a product at a stock location (all stock types when none is given).
CREATE OR REPLACE FUNCTION fn_stock_qty(p_productid int, p_stocklocationid int, p_stocktypeid int DEFAULT NULL)
RETURNS numeric LANGUAGE sql STABLE AS $$
  SELECT coalesce(sum(stockqty), 0) FROM currentstock
  WHERE productid = p_productid AND stocklocationid = p_stocklocationid
    AND (p_stocktypeid IS NULL OR stocktypeid = p_stocktypeid)
$$;

-- The VAT rate (a fraction: 0.2 for 20 %) of a VAT type on a date.
CREATE OR REPLACE FUNCTION fn_vatrate(p_vattypeid int, p_date date DEFAULT current_date)
RETURNS numeric LANGUAGE sql STABLE AS $$
  SELECT coalesce((SELECT vatrate FROM vatrate WHERE vattypeid = p_vattypeid AND coalesce(datefrom, '-infinity') <= p_date
    AND coalesce(dateto, 'infinity') >= p_date ORDER BY datefrom DESC NULLS LAST LIMIT 1), 0)
$$;

-- Sales orders ------------------------------------------------------------------------------

-- Each line's VAT rate, cost, discount and prices: VAT is charged on duty paid and duty only sales,
-- not on bonded or broking ones. A duty paid line's item price includes VAT (the price the customer pays, as
-- the retail price and the shop's price do; the line editor shows it as "Inc VAT"), so its VAT is taken out
-- of the line price; other lines' prices are before VAT. The discount is a fraction of the list price (0.1
-- for 10 %), as the line editors take it. A selection costs its items; a broking line costs nothing (the goods are the selling
-- client's, the line's price is the commission). A confirmed order's lines keep the cost they were sold at. (The
-- dispatched quantity is kept by the Movement dispatch procedures.)
CREATE FUNCTION usp_processsalesorderline_calctotals(p_salesorderid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  UPDATE salesorderline l SET
    vatrate = CASE WHEN s.stocktypeid IN (1, 4) THEN fn_vatrate(p.vattypeid, coalesce(s.invoicedate, current_date)) ELSE 0 END,
    itemcostprice = CASE WHEN s.stocktypeid IN (2, 5) THEN 0 WHEN s.orderstatusid IN (4, 5, 6, 7) AND l.itemcostprice IS NOT NULL THEN l.itemcostprice ELSE coalesce(p.itemcostprice,
      (SELECT sum(i.quantity * c.itemcostprice) FROM productselectionitem i JOIN product c ON c.productid = i.productid WHERE i.parentproductid = p.productid)) END,
    discpercent = CASE WHEN coalesce(l.itemlistprice, 0) <> 0
                       THEN round((l.itemlistprice - coalesce(l.itemprice, 0)) / l.itemlistprice, 6) ELSE 0 END
  FROM salesorder s, product p
  WHERE s.salesorderid = l.salesorderid AND p.productid = l.productid AND l.salesorderid = p_salesorderid;
  UPDATE salesorderline l SET
    linepriceexcvat = CASE WHEN s.stocktypeid = 1
                           THEN round(round(coalesce(l.itemprice, 0) * coalesce(l.itemqty, 0), 2) / (1 + coalesce(l.vatrate, 0)), 2)
                           ELSE round(coalesce(l.itemprice, 0) * coalesce(l.itemqty, 0), 2) END,
    linepriceincvat = CASE WHEN s.stocktypeid = 1
                           THEN round(coalesce(l.itemprice, 0) * coalesce(l.itemqty, 0), 2)
                           ELSE round(coalesce(l.itemprice, 0) * coalesce(l.itemqty, 0), 2)
                             + round(round(coalesce(l.itemprice, 0) * coalesce(l.itemqty, 0), 2) * coalesce(l.vatrate, 0), 2) END
  FROM salesorder s
  WHERE s.salesorderid = l.salesorderid AND l.salesorderid = p_salesorderid;
  UPDATE salesorderline SET linepricevat = linepriceincvat - linepriceexcvat WHERE salesorderid = p_salesorderid;
END $$;

-- The order's goods, credit, delivery and net totals, receipts, outstanding amount and counts, and its
-- dispatch status once confirmed. The discount is shown to Private clients including VAT and to other
-- client types excluding it, so a duty paid line's discount (its prices include VAT) loses its VAT for them.
CREATE FUNCTION usp_processsalesorder_calctotals(p_salesorderid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE s salesorder; v_rate numeric; v_disp numeric; v_qty numeric;
BEGIN
  SELECT * INTO s FROM salesorder WHERE salesorderid = p_salesorderid;
  IF NOT FOUND THEN
    RAISE EXCEPTION '*The sales order no longer exists';
  END IF;
  v_rate := CASE WHEN s.stocktypeid IN (1, 4) THEN fn_vatrate(1, coalesce(s.invoicedate, current_date)) ELSE 0 END;
  UPDATE salesorder o SET
    goodsexcvat = t.excvat, goodsvat = t.vat, goodsincvat = t.incvat, totalitemqty = t.qty, totalbatchqty = t.batches,
    totaldiscamt = t.disc, totalweight = t.weight, totalvolume = t.volume, totalcaseequivalents = t.caseeq,
    salesorderlinecount = t.cnt, salesorderlinenonzerocount = t.nonzero
  FROM (SELECT coalesce(sum(l.linepriceexcvat), 0) AS excvat, coalesce(sum(l.linepricevat), 0) AS vat,
          coalesce(sum(l.linepriceincvat), 0) AS incvat, coalesce(sum(l.itemqty), 0) AS qty,
          coalesce(sum(l.itemqty / nullif(l.batchsize, 0)), 0) AS batches,
          coalesce(sum(greatest(coalesce(l.itemlistprice, l.itemprice, 0) - coalesce(l.itemprice, 0), 0) * coalesce(l.itemqty, 0)
            / CASE WHEN s.stocktypeid = 1 AND s.clienttypeid IS DISTINCT FROM 2 THEN 1 + coalesce(l.vatrate, 0) ELSE 1 END), 0) AS disc,
          coalesce(sum(l.itemqty * p.productweight), 0) AS weight,
          coalesce(sum(l.itemqty * p.productvolume), 0) AS volume,
          coalesce(sum(l.itemqty * coalesce(p.productvolume, 0.75) / 9) FILTER (WHERE coalesce(l.producttypeid, 0) <> 4), 0) AS caseeq,
          count(l.salesorderlineid)::int AS cnt, count(l.salesorderlineid) FILTER (WHERE coalesce(l.itemqty, 0) <> 0)::int AS nonzero
        FROM salesorderline l LEFT JOIN product p ON p.productid = l.productid
        WHERE l.salesorderid = p_salesorderid) t
  WHERE o.salesorderid = p_salesorderid;
  UPDATE salesorder o SET
    creditexcvat = t.excvat, creditvat = t.vat, creditincvat = t.incvat, salesordercreditlinecount = t.cnt
  FROM (SELECT coalesce(sum(creditlinepriceexcvat), 0) AS excvat, coalesce(sum(creditlinepricevat), 0) AS vat,
          coalesce(sum(creditlinepriceincvat), 0) AS incvat, count(*)::int AS cnt
        FROM salesordercreditline WHERE salesorderid = p_salesorderid) t
  WHERE o.salesorderid = p_salesorderid;
  UPDATE salesorder SET
    deliveryexcvat = coalesce(deliveryexcvat, round(coalesce(deliveryincvat, 0) / (1 + v_rate), 2)),
    deliveryincvat = coalesce(deliveryincvat, round(coalesce(deliveryexcvat, 0) * (1 + v_rate), 2))
  WHERE salesorderid = p_salesorderid;
  UPDATE salesorder SET
    deliveryvat = coalesce(deliveryincvat, 0) - coalesce(deliveryexcvat, 0),
    totalexcvat = goodsexcvat + coalesce(deliveryexcvat, 0),
    totalvat = goodsvat + coalesce(deliveryincvat, 0) - coalesce(deliveryexcvat, 0),
    totalincvat = goodsincvat + coalesce(deliveryincvat, 0),
    nettotalexcvat = goodsexcvat + coalesce(deliveryexcvat, 0) - creditexcvat,
    nettotalvat = goodsvat + coalesce(deliveryincvat, 0) - coalesce(deliveryexcvat, 0) - creditvat,
    nettotalincvat = goodsincvat + coalesce(deliveryincvat, 0) - creditincvat,
    totalreceiptamt = coalesce((SELECT sum(r.allocatedamt) FROM clientreceiptreconciliation r WHERE r.salesorderid = p_salesorderid), 0)
  WHERE salesorderid = p_salesorderid;
  UPDATE salesorder SET
    outstandingreceiptamt = nettotalincvat - totalreceiptamt,
    isfullypaid = nettotalincvat - totalreceiptamt = 0 AND orderstatusid <> 8,
    isnotfullypaid = nettotalincvat - totalreceiptamt <> 0 AND orderstatusid <> 8
  WHERE salesorderid = p_salesorderid;
  IF s.orderstatusid IN (4, 5, 6, 7) THEN
    SELECT coalesce(sum(itemqty), 0), coalesce(sum(dispatchedqty), 0) INTO v_qty, v_disp
    FROM salesorderline WHERE salesorderid = p_salesorderid;
    -- a return (credit lines, nothing to dispatch) is dispatched once its returned stock is back
    UPDATE salesorder SET orderstatusid = CASE WHEN v_qty = 0 AND EXISTS (SELECT 1 FROM salesordercreditline c WHERE c.salesorderid = p_salesorderid) AND NOT EXISTS (SELECT 1 FROM salesordercreditline c
        WHERE c.salesorderid = p_salesorderid AND c.credittypeid = 2 AND coalesce(c.credititemqty, 0) <> 0
          AND NOT EXISTS (SELECT 1 FROM movement m WHERE m.movementtypeid = 17 AND m.creditsalesorderid = c.salesordercreditlineid)) THEN 6
      WHEN v_disp = 0 THEN 4 WHEN v_disp < v_qty THEN 5 WHEN v_disp = v_qty THEN 6 ELSE 7 END,
      lastdispatchdatetime = (SELECT max(movementdatetime) FROM movement WHERE salesorderid = p_salesorderid AND movementtypeid IN (22, 30))
    WHERE salesorderid = p_salesorderid;
  END IF;
END $$;

CREATE FUNCTION usp_processsalesorder_confirm(p_salesorderid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE s salesorder;
BEGIN
  SELECT * INTO s FROM salesorder WHERE salesorderid = p_salesorderid;
  IF NOT FOUND THEN
    RAISE EXCEPTION '*The sales order no longer exists';
  ELSIF s.orderstatusid = 8 THEN
    RAISE EXCEPTION '*A cancelled sales order cannot be confirmed';
  ELSIF s.orderstatusid IN (4, 5, 6, 7) THEN
    RAISE NOTICE 'Sales order SO% is already confirmed', p_salesorderid;
    RETURN;
  END IF;
  UPDATE salesorder SET orderstatusid = 4, confirmeddatetime = localtimestamp, confirmedbyuid = fn_currentdbuserid(),
    invoicedate = current_date,
    invoiceduedate = coalesce(invoiceduedate, (SELECT CASE WHEN creditfromtypeid = 2 THEN (date_trunc('month', current_date) + interval '1 month - 1 day')::date ELSE current_date END + coalesce(creditdays, 0) FROM client WHERE clientid = s.clientid))
  WHERE salesorderid = p_salesorderid;
  PERFORM usp_processsalesorderline_calctotals(p_salesorderid);
  PERFORM usp_processsalesorder_calctotals(p_salesorderid);
  UPDATE client SET clientbalance = fn_client_balance(clientid) WHERE clientid = s.clientid;
  RAISE NOTICE 'Sales order SO% confirmed', p_salesorderid;
END $$;

-- Cancels an order that has not been confirmed; receipts allocated to it (a paid web order's) are de-allocated.
CREATE FUNCTION usp_processsalesorder_cancel(p_salesorderid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE v_status int;
BEGIN
  SELECT orderstatusid INTO v_status FROM salesorder WHERE salesorderid = p_salesorderid;
  IF NOT FOUND THEN
    RAISE EXCEPTION '*The sales order no longer exists';
  ELSIF v_status IN (4, 5, 6, 7) THEN
    RAISE EXCEPTION '*The sales order has been confirmed and cannot be cancelled here';
  ELSIF v_status = 8 THEN
    RAISE EXCEPTION '*The sales order is already cancelled';
  END IF;
  DELETE FROM clientreceiptreconciliation WHERE salesorderid = p_salesorderid;
  UPDATE salesorder SET orderstatusid = 8, cancelleddatetime = localtimestamp, cancelledbyuid = fn_currentdbuserid(),
    isfullypaid = false, isnotfullypaid = false
  WHERE salesorderid = p_salesorderid;
  RAISE NOTICE 'Sales order SO% cancelled', p_salesorderid;
END $$;

-- Cancels a confirmed order with nothing dispatched and no receipt allocated.
CREATE FUNCTION usp_processsalesorder_cancelconfirmedsalesorder(p_salesorderid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE v_status int;
BEGIN
  SELECT orderstatusid INTO v_status FROM salesorder WHERE salesorderid = p_salesorderid;
  IF NOT FOUND THEN
    RAISE EXCEPTION '*The sales order no longer exists';
  ELSIF v_status NOT IN (4, 5, 6, 7) THEN
    RAISE EXCEPTION '*Only a confirmed sales order can be cancelled here';
  ELSIF EXISTS (SELECT 1 FROM movement WHERE salesorderid = p_salesorderid AND movementtypeid IN (22, 30)) THEN
    RAISE EXCEPTION '*The sales order has dispatched stock and cannot be cancelled';
  ELSIF EXISTS (SELECT 1 FROM clientreceiptreconciliation WHERE salesorderid = p_salesorderid AND coalesce(allocatedamt, 0) <> 0) THEN
    RAISE EXCEPTION '*The sales order has receipts allocated to it and cannot be cancelled';
  END IF;
  UPDATE salesorder SET orderstatusid = 8, cancelleddatetime = localtimestamp, cancelledbyuid = fn_currentdbuserid(),
    isfullypaid = false, isnotfullypaid = false
  WHERE salesorderid = p_salesorderid;
  RAISE NOTICE 'Confirmed sales order SO% cancelled', p_salesorderid;
END $$;

-- Re-opens a cancelled or confirmed order that has nothing dispatched.
CREATE FUNCTION usp_processsalesorder_reopen(p_salesorderid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  IF NOT EXISTS (SELECT 1 FROM salesorder WHERE salesorderid = p_salesorderid) THEN
    RAISE EXCEPTION '*The sales order no longer exists';
  ELSIF EXISTS (SELECT 1 FROM movement WHERE salesorderid = p_salesorderid AND movementtypeid IN (22, 30)) THEN
    RAISE EXCEPTION '*The sales order has dispatched stock and cannot be re-opened';
  END IF;
  UPDATE salesorder SET orderstatusid = 1, confirmeddatetime = NULL, confirmedbyuid = NULL, cancelleddatetime = NULL,
    cancelledbyuid = NULL, invoicedate = NULL
  WHERE salesorderid = p_salesorderid;
  PERFORM usp_processsalesorder_calctotals(p_salesorderid);
  UPDATE client SET clientbalance = fn_client_balance(clientid) WHERE clientid = (SELECT clientid FROM salesorder WHERE salesorderid = p_salesorderid);
  RAISE NOTICE 'Sales order SO% re-opened', p_salesorderid;
END $$;

-- Puts the order on the client's open invoice summary (one not yet sent), starting one if there is none.
CREATE FUNCTION usp_processsalesorder_addtoclientinvoicesummary(p_salesorderid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE v_clientid int; v_summaryid int;
BEGIN
  SELECT clientid INTO v_clientid FROM salesorder WHERE salesorderid = p_salesorderid;
  IF NOT FOUND THEN
    RAISE EXCEPTION '*The sales order no longer exists';
  END IF;
  SELECT clientinvoicesummaryid INTO v_summaryid FROM clientinvoicesummary
  WHERE clientid = v_clientid AND sentdatetime IS NULL ORDER BY clientinvoicesummaryid DESC LIMIT 1;
  IF v_summaryid IS NULL THEN
    INSERT INTO clientinvoicesummary (clientid, statementdatetime, iswwagency, addedbyuid)
    VALUES (v_clientid, localtimestamp, coalesce((SELECT iswwagency FROM client WHERE clientid = v_clientid), false), fn_currentdbuserid())
    RETURNING clientinvoicesummaryid INTO v_summaryid;
  END IF;
  UPDATE salesorder SET clientinvoicesummaryid = v_summaryid WHERE salesorderid = p_salesorderid;
  UPDATE salesordercreditline SET clientinvoicesummaryid = v_summaryid WHERE salesorderid = p_salesorderid;
  RAISE NOTICE 'Sales order SO% added to invoice summary %', p_salesorderid, v_summaryid;
END $$;

-- Starts an order for the client (when none is given), with the client's main invoice and delivery addresses
-- and default contact, and adds a line for every product in the client's price list that the order does not
-- have yet, at the client's price.
CREATE FUNCTION usp_processsalesorder_addfromclientprice(p_clientid int DEFAULT NULL, p_deliverylocationid int DEFAULT NULL,
  p_dispatchlocationid int DEFAULT NULL, p_salebyuid int DEFAULT NULL, p_salelocationid int DEFAULT NULL,
  INOUT p_salesorderid int DEFAULT NULL)
LANGUAGE plpgsql AS $$
DECLARE v_count int;
BEGIN
  IF p_clientid IS NULL THEN
    RAISE EXCEPTION '*Please select a client';
  END IF;
  IF coalesce(p_salesorderid, 0) = 0 THEN
    INSERT INTO salesorder (clientid, sellingclientid, clienttypeid, parentclienttypeid, deliverylocationid, dispatchlocationid, salebyuid,
      salelocationid, stocktypeid, orderstatusid, addedbyuid, defaultdiscpercent, invoiceaddressid, deliveryaddressid, ordercontactid)
    SELECT c.clientid, NULL, c.clienttypeid, t.parentclienttypeid, p_deliverylocationid, p_dispatchlocationid,
      coalesce(p_salebyuid, fn_currentdbuserid()), p_salelocationid, 1, 1, fn_currentdbuserid(), c.discpercent * 100,
      fn_client_mainaddressid(c.clientid, false), fn_client_mainaddressid(c.clientid, true), fn_client_keycontactid(c.clientid)
    FROM client c LEFT JOIN clienttype t ON t.clienttypeid = c.clienttypeid WHERE c.clientid = p_clientid
    RETURNING salesorderid INTO p_salesorderid;
    IF p_salesorderid IS NULL THEN
      RAISE EXCEPTION '*The client no longer exists';
    END IF;
  END IF;
  INSERT INTO salesorderline (salesorderid, clientid, clientpriceid, productid, producttypeid, batchsize, itemlistprice,
    itemprice, itemqty, requestedqty, dispatchlocationid)
  SELECT p_salesorderid, p_clientid, cp.clientpriceid, cp.productid, p.producttypeid, li."BATCHSIZE",
    coalesce(li."ITEMLISTPRICE", cp.itemprice),
    cp.itemprice, 0, 0, p_dispatchlocationid
  FROM clientprice cp JOIN product p ON p.productid = cp.productid
    CROSS JOIN LATERAL usp_getsalesorderline_lookupinfo(cp.productid, p_salesorderid) li
  WHERE cp.clientid = p_clientid AND coalesce(p.isactive, true)
    AND NOT EXISTS (SELECT 1 FROM salesorderline l WHERE l.salesorderid = p_salesorderid AND l.productid = cp.productid);
  GET DIAGNOSTICS v_count = ROW_COUNT;
  PERFORM usp_processsalesorderline_calctotals(p_salesorderid);
  PERFORM usp_processsalesorder_calctotals(p_salesorderid);
  RAISE NOTICE '% product(s) added from the client''s prices', v_count;
END $$;

-- Overnight: the line and order totals of every order that is not cancelled.
CREATE FUNCTION usp_processsalesorderlinetotal_populate()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE r record; n int := 0;
BEGIN
  FOR r IN SELECT salesorderid FROM salesorder WHERE coalesce(orderstatusid, 1) <> 8 LOOP
    PERFORM usp_processsalesorderline_calctotals(r.salesorderid);
    PERFORM usp_processsalesorder_calctotals(r.salesorderid);
    n := n + 1;
  END LOOP;
  RAISE NOTICE 'Totals recalculated for % sales order(s)', n;
END $$;

-- Purchase orders ---------------------------------------------------------------------------

-- The purchase orders of one order, or those related to a sales order (directly or through its lines).
CREATE OR REPLACE FUNCTION fn_purchaseorders_of(p_purchaseorderid int, p_salesorderid int)
RETURNS SETOF int LANGUAGE sql STABLE AS $$
  SELECT p_purchaseorderid WHERE p_purchaseorderid IS NOT NULL
  UNION SELECT purchaseorderid FROM purchaseorder WHERE relatedsalesorderid = p_salesorderid
  UNION SELECT pl.purchaseorderid FROM purchaseorderline pl JOIN salesorderline sl ON sl.relatedpurchaseorderlineid = pl.purchaseorderlineid
        WHERE sl.salesorderid = p_salesorderid
$$;

CREATE FUNCTION usp_processpurchaseorderline_calctotals(p_purchaseorderid int DEFAULT NULL, p_salesorderid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  UPDATE purchaseorderline SET
    lineprice = round(coalesce(batchprice, 0) * coalesce(itemqty, 0) / nullif(batchsize, 0), 2)
  WHERE purchaseorderid IN (SELECT fn_purchaseorders_of(p_purchaseorderid, p_salesorderid));
END $$;

CREATE FUNCTION usp_processpurchaseorder_calctotals(p_purchaseorderid int DEFAULT NULL, p_salesorderid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  UPDATE purchaseorder o SET
    goodsexcvat = t.goods, totalcases = t.cases, totalcaseequivalents = t.caseeq, totalweight = t.weight,
    totalvolume = t.volume, purchaseorderlinecount = t.cnt,
    deliveryexcvat = coalesce((SELECT sum(d.lineprice) FROM deliveryorderline d WHERE d.purchaseorderid = o.purchaseorderid), 0),
    redsexcvat = coalesce((SELECT sum(d.redsexcvat) FROM deliveryorderline d WHERE d.purchaseorderid = o.purchaseorderid), 0),
    creditexcvat = coalesce((SELECT sum(c.creditlineprice) FROM purchaseordercreditline c WHERE c.purchaseorderid = o.purchaseorderid), 0),
    lastdeliverydatetime = (SELECT max(m.movementdatetime) FROM movement m WHERE m.purchaseorderid = o.purchaseorderid AND m.movementtypeid IN (8, 15)),
    orderstatusid = CASE WHEN o.orderstatusid IN (4, 5, 6, 7) THEN
                      CASE WHEN t.delivered = 0 THEN 4 WHEN t.delivered < t.qty THEN 5 WHEN t.delivered = t.qty THEN 6 ELSE 7 END
                    ELSE o.orderstatusid END
  FROM (SELECT pl.purchaseorderid, coalesce(sum(pl.lineprice), 0) AS goods, coalesce(sum(pl.itemqty / nullif(pl.batchsize, 0)), 0) AS cases,
          coalesce(sum(pl.itemqty * coalesce(p.productvolume, 0.75) / 9), 0) AS caseeq,
          coalesce(sum(pl.itemqty * p.productweight), 0) AS weight, coalesce(sum(pl.itemqty * p.productvolume), 0) AS volume,
          count(*)::int AS cnt, coalesce(sum(pl.itemqty), 0) AS qty, coalesce(sum(pl.deliveryqty), 0) AS delivered
        FROM purchaseorderline pl LEFT JOIN product p ON p.productid = pl.productid
        WHERE pl.purchaseorderid IN (SELECT fn_purchaseorders_of(p_purchaseorderid, p_salesorderid))
        GROUP BY pl.purchaseorderid
        UNION ALL
        SELECT po.purchaseorderid, 0, 0, 0, 0, 0, 0, 0, 0 FROM purchaseorder po
        WHERE po.purchaseorderid IN (SELECT fn_purchaseorders_of(p_purchaseorderid, p_salesorderid))
          AND NOT EXISTS (SELECT 1 FROM purchaseorderline pl WHERE pl.purchaseorderid = po.purchaseorderid)) t
  WHERE o.purchaseorderid = t.purchaseorderid;
  UPDATE purchaseorder SET totalexcvat = coalesce(goodsexcvat, 0) + coalesce(deliveryexcvat, 0) + coalesce(redsexcvat, 0),
    totalinccreditexcvat = coalesce(goodsexcvat, 0) + coalesce(deliveryexcvat, 0) + coalesce(redsexcvat, 0) - coalesce(creditexcvat, 0)
  WHERE purchaseorderid IN (SELECT fn_purchaseorders_of(p_purchaseorderid, p_salesorderid));
END $$;

CREATE FUNCTION usp_processpurchaseorder_confirm(p_purchaseorderid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE v_status int;
BEGIN
  SELECT orderstatusid INTO v_status FROM purchaseorder WHERE purchaseorderid = p_purchaseorderid;
  IF NOT FOUND THEN
    RAISE EXCEPTION '*The purchase order no longer exists';
  ELSIF v_status = 8 THEN
    RAISE EXCEPTION '*A cancelled purchase order cannot be confirmed';
  ELSIF v_status NOT IN (1, 11) THEN
    RAISE EXCEPTION '*The purchase order is already confirmed';
  ELSIF NOT EXISTS (SELECT 1 FROM purchaseorderline WHERE purchaseorderid = p_purchaseorderid) THEN
    RAISE EXCEPTION '*The purchase order has no lines';
  END IF;
  UPDATE purchaseorder SET orderstatusid = 4, confirmeddatetime = localtimestamp, confirmedbyuid = fn_currentdbuserid()
  WHERE purchaseorderid = p_purchaseorderid;
  PERFORM usp_processpurchaseorderline_calctotals(p_purchaseorderid, NULL);
  PERFORM usp_processpurchaseorder_calctotals(p_purchaseorderid, NULL);
  RAISE NOTICE 'Purchase order PO% confirmed', p_purchaseorderid;
END $$;

CREATE FUNCTION usp_processpurchaseorder_cancel(p_purchaseorderid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  IF NOT EXISTS (SELECT 1 FROM purchaseorder WHERE purchaseorderid = p_purchaseorderid) THEN
    RAISE EXCEPTION '*The purchase order no longer exists';
  ELSIF EXISTS (SELECT 1 FROM movement WHERE purchaseorderid = p_purchaseorderid) THEN
    RAISE EXCEPTION '*Stock has been delivered against the purchase order, it cannot be cancelled';
  ELSIF EXISTS (SELECT 1 FROM supplierinvoicereconciliation WHERE purchaseorderid = p_purchaseorderid) THEN
    RAISE EXCEPTION '*The purchase order has been reconciled to a supplier invoice, it cannot be cancelled';
  END IF;
  UPDATE purchaseorder SET orderstatusid = 8, cancelleddatetime = localtimestamp WHERE purchaseorderid = p_purchaseorderid;
  RAISE NOTICE 'Purchase order PO% cancelled', p_purchaseorderid;
END $$;

CREATE FUNCTION usp_processpurchaseorder_reopen(p_purchaseorderid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  IF NOT EXISTS (SELECT 1 FROM purchaseorder WHERE purchaseorderid = p_purchaseorderid) THEN
    RAISE EXCEPTION '*The purchase order no longer exists';
  ELSIF EXISTS (SELECT 1 FROM movement WHERE purchaseorderid = p_purchaseorderid) THEN
    RAISE EXCEPTION '*Stock has been delivered against the purchase order, it cannot be re-opened';
  END IF;
  UPDATE purchaseorder SET orderstatusid = 1, confirmeddatetime = NULL, confirmedbyuid = NULL, cancelleddatetime = NULL,
    sentdatetime = NULL
  WHERE purchaseorderid = p_purchaseorderid;
  RAISE NOTICE 'Purchase order PO% re-opened', p_purchaseorderid;
END $$;

CREATE FUNCTION usp_processpurchaseorder_setaspending(p_purchaseorderid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE v_status int;
BEGIN
  SELECT orderstatusid INTO v_status FROM purchaseorder WHERE purchaseorderid = p_purchaseorderid;
  IF NOT FOUND THEN
    RAISE EXCEPTION '*The purchase order no longer exists';
  ELSIF v_status <> 1 THEN
    RAISE EXCEPTION '*Only an open purchase order can be set as pending';
  END IF;
  UPDATE purchaseorder SET orderstatusid = 11 WHERE purchaseorderid = p_purchaseorderid;
  RAISE NOTICE 'Purchase order PO% set as pending', p_purchaseorderid;
END $$;

CREATE FUNCTION usp_processpurchaseorder_markassent(p_purchaseorderid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  UPDATE purchaseorder SET sentdatetime = localtimestamp WHERE purchaseorderid = p_purchaseorderid;
  IF NOT FOUND THEN
    RAISE EXCEPTION '*The purchase order no longer exists';
  END IF;
  RAISE NOTICE 'Purchase order PO% marked as sent', p_purchaseorderid;
END $$;

-- A new purchase order for the supplier quote's supplier, with a line for each quoted product whose stock
-- (ours, not clients') at the delivery location (with what is on order) is below its stock target's minimum, ordered up to
-- the maximum in whole cases.
CREATE FUNCTION usp_processpurchaseorder_generate(p_deliverylocationid int DEFAULT NULL, p_purchasebyuid int DEFAULT NULL,
  INOUT p_purchaseorderid int DEFAULT NULL, p_scheduleddeliverydate timestamp DEFAULT NULL, p_supplierquoteid int DEFAULT NULL)
LANGUAGE plpgsql AS $$
DECLARE q supplierquote; v_count int;
BEGIN
  SELECT * INTO q FROM supplierquote WHERE supplierquoteid = p_supplierquoteid;
  IF NOT FOUND THEN
    RAISE EXCEPTION '*Please select a supplier quote';
  ELSIF p_deliverylocationid IS NULL THEN
    RAISE EXCEPTION '*Please select a delivery location';
  END IF;
  INSERT INTO purchaseorder (supplierid, currencyid, exchangerate, deliverylocationid, purchasebyuid, scheduleddeliverydate,
    stocktypeid, orderstatusid, addedbyuid)
  VALUES (q.supplierid, q.currencyid, coalesce((SELECT exchangerate FROM currency WHERE currencyid = q.currencyid), 1),
    p_deliverylocationid, coalesce(p_purchasebyuid, fn_currentdbuserid()), p_scheduleddeliverydate::date,
    coalesce(q.stocktypeid, 1), 1, fn_currentdbuserid())
  RETURNING purchaseorderid INTO p_purchaseorderid;
  INSERT INTO purchaseorderline (purchaseorderid, productid, supplierid, supplierquoteid, stocktypeid, batchsize, batchprice,
    itemqty, deliverylocationid, defaultdeliverystocklocationid, stocktargetid, stocktargetrowversionid)
  SELECT p_purchaseorderid, sp.productid, q.supplierid, q.supplierquoteid, coalesce(sp.stocktypeid, q.stocktypeid, 1),
    coalesce(nullif(sp.batchsize, 0), 1), sp.batchprice,
    ceil((t.maxqty - n.qty) / coalesce(nullif(sp.batchsize, 0), 1)) * coalesce(nullif(sp.batchsize, 0), 1),
    p_deliverylocationid, coalesce(t.defaultstocklocationid, l.defaultstocklocationid), t.stocktargetid, t.rowversionid
  FROM supplierprice sp
  JOIN stocktarget t ON t.productid = sp.productid AND t.locationid = p_deliverylocationid
  JOIN location l ON l.locationid = p_deliverylocationid
  CROSS JOIN LATERAL (SELECT
      coalesce((SELECT sum(cs.stockqty) FROM currentstock cs JOIN stocklocation s ON s.stocklocationid = cs.stocklocationid
                WHERE cs.productid = sp.productid AND s.locationid = p_deliverylocationid AND cs.clientid IS NULL), 0)
    + coalesce((SELECT sum(pl.itemqty - coalesce(pl.deliveryqty, 0)) FROM purchaseorderline pl JOIN purchaseorder po ON po.purchaseorderid = pl.purchaseorderid
                WHERE pl.productid = sp.productid AND pl.deliverylocationid = p_deliverylocationid AND po.orderstatusid IN (1, 4, 5, 11)), 0) AS qty) n
  WHERE sp.supplierquoteid = p_supplierquoteid AND n.qty < coalesce(t.minqty, 0) AND coalesce(t.maxqty, 0) > n.qty;
  GET DIAGNOSTICS v_count = ROW_COUNT;
  PERFORM usp_processpurchaseorderline_calctotals(p_purchaseorderid, NULL);
  PERFORM usp_processpurchaseorder_calctotals(p_purchaseorderid, NULL);
  RAISE NOTICE 'Purchase order PO% generated with % line(s)', p_purchaseorderid, v_count;
END $$;

-- Our own duty only purchase for a bonded purchase order: a duty only order to the duty supplier with the
-- bonded order's lines, linked back to it.
CREATE FUNCTION usp_processpurchaseorder_ourdutyonlypurchase(INOUT p_newpurchaseorderid int DEFAULT NULL,
  p_purchaseorderid int DEFAULT NULL, p_supplierid int DEFAULT NULL)
LANGUAGE plpgsql AS $$
DECLARE o purchaseorder;
BEGIN
  SELECT * INTO o FROM purchaseorder WHERE purchaseorderid = p_purchaseorderid;
  IF NOT FOUND THEN
    RAISE EXCEPTION '*The purchase order no longer exists';
  ELSIF o.dutyonlypurchaseorderid IS NOT NULL THEN
    RAISE EXCEPTION '*The purchase order already has a duty only purchase order (PO%)', o.dutyonlypurchaseorderid;
  ELSIF p_supplierid IS NULL THEN
    RAISE EXCEPTION '*Please select the duty supplier';
  END IF;
  INSERT INTO purchaseorder (supplierid, currencyid, exchangerate, deliverylocationid, purchasebyuid, scheduleddeliverydate,
    stocktypeid, orderstatusid, relatedsalesorderid, addedbyuid, adminnote)
  VALUES (p_supplierid, o.currencyid, o.exchangerate, o.deliverylocationid, fn_currentdbuserid(), o.scheduleddeliverydate, 4, 1,
    o.relatedsalesorderid, fn_currentdbuserid(), 'Duty only purchase for PO' || o.purchaseorderid)
  RETURNING purchaseorderid INTO p_newpurchaseorderid;
  INSERT INTO purchaseorderline (purchaseorderid, productid, supplierid, stocktypeid, batchsize, batchprice, itemqty,
    deliverylocationid, defaultdeliverystocklocationid, notes)
  SELECT p_newpurchaseorderid, productid, p_supplierid, 4, batchsize, 0, itemqty, deliverylocationid,
    defaultdeliverystocklocationid, notes
  FROM purchaseorderline WHERE purchaseorderid = p_purchaseorderid;
  UPDATE purchaseorder SET dutyonlypurchaseorderid = p_newpurchaseorderid, dutyonlysupplierid = p_supplierid
  WHERE purchaseorderid = p_purchaseorderid;
  PERFORM usp_processpurchaseorderline_calctotals(p_newpurchaseorderid, NULL);
  PERFORM usp_processpurchaseorder_calctotals(p_newpurchaseorderid, NULL);
  RAISE NOTICE 'Duty only purchase order PO% added', p_newpurchaseorderid;
END $$;

-- Products ----------------------------------------------------------------------------------

-- The average cost of a product (or of every product): the total weighted cost of its ACP Calculation over the total
-- weighting quantity (usp_getproductitemcost_list), or, when nothing was delivered yet, the item full cost of its
-- confirmed purchase lines by quantity.
CREATE FUNCTION usp_processproduct_calcavgcostprice(p_productid int DEFAULT NULL, p_isovernight boolean DEFAULT false)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE n int;
BEGIN
  UPDATE product p SET itemcostprice = c.cost
  FROM (SELECT l."PRODUCTID" AS productid,
          round(coalesce(sum(l."ITEMCOSTWEIGHTING") / nullif(sum(l."CALCQTY"), 0),
                         sum(l."ITEMFULLCOST" * l."ITEMPURCHASEQTY") / nullif(sum(l."ITEMPURCHASEQTY"), 0)), 4) AS cost
        FROM usp_getproductitemcost_list(p_productid) l
        GROUP BY l."PRODUCTID") c
  WHERE p.productid = c.productid AND c.cost IS NOT NULL;
  GET DIAGNOSTICS n = ROW_COUNT;
  RAISE NOTICE 'Average cost price calculated for % product(s)', n;
END $$;

-- A copy of a product (new code left empty) with its varieties, tags and prices.
CREATE FUNCTION usp_processproduct_copy(INOUT p_newproductid int DEFAULT NULL, p_productid int DEFAULT NULL)
LANGUAGE plpgsql AS $$
DECLARE p product;
BEGIN
  SELECT * INTO p FROM product WHERE productid = p_productid;
  IF NOT FOUND THEN
    RAISE EXCEPTION '*The product no longer exists';
  END IF;
  p.productid := nextval(pg_get_serial_sequence('dbo.product', 'productid'));
  p.productcode := NULL;
  p.productname := left(p.productname || ' (Copy)', 200);
  p.addeddatetime := localtimestamp;
  p.ispending := true;
  INSERT INTO product SELECT p.*;
  p_newproductid := p.productid;
  INSERT INTO productvariety (productid, varietyid, sortorder)
  SELECT p_newproductid, varietyid, sortorder FROM productvariety WHERE productid = p_productid;
  INSERT INTO producttagitem (productid, producttagid, sortorder)
  SELECT p_newproductid, producttagid, sortorder FROM producttagitem WHERE productid = p_productid;
  WITH src AS (SELECT pp.*, nextval(pg_get_serial_sequence('dbo.productprice', 'productpriceid')) AS newid
               FROM productprice pp WHERE pp.productid = p_productid),
       ins AS (INSERT INTO productprice (productpriceid, clienttypeid, itemprice, productid, stocktypeid)
               SELECT newid, clienttypeid, itemprice, p_newproductid, stocktypeid FROM src RETURNING productpriceid)
  UPDATE product n SET
    retailproductpriceid = (SELECT newid FROM src WHERE src.productpriceid = p.retailproductpriceid),
    tradeproductpriceid = (SELECT newid FROM src WHERE src.productpriceid = p.tradeproductpriceid),
    bondedproductpriceid = (SELECT newid FROM src WHERE src.productpriceid = p.bondedproductpriceid),
    supplierpriceid = NULL
  WHERE n.productid = p_newproductid;
  RAISE NOTICE 'Product copied';
END $$;

-- Stock, allocated and on order quantities and last sale per product, location and stock type, from the
-- current stock, the confirmed sales lines not yet dispatched and the purchase lines not yet delivered.
CREATE FUNCTION usp_processproductlocation_populate(p_productid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE n int;
BEGIN
  DELETE FROM productlocation WHERE p_productid IS NULL OR productid = p_productid;
  INSERT INTO productlocation (productid, locationid, stocktypeid, stockqty, allocatedqty, onorderqty, lastsaledate)
  SELECT productid, locationid, stocktypeid, sum(stockqty), sum(allocatedqty), sum(onorderqty),
    (SELECT max(s.invoicedate) FROM salesorderline l JOIN salesorder s ON s.salesorderid = l.salesorderid
     WHERE l.productid = x.productid AND s.dispatchlocationid = x.locationid AND s.orderstatusid IN (4, 5, 6, 7))
  FROM (SELECT cs.productid, sl.locationid, cs.stocktypeid, cs.stockqty, 0 AS allocatedqty, 0 AS onorderqty
        FROM currentstock cs JOIN stocklocation sl ON sl.stocklocationid = cs.stocklocationid
        WHERE p_productid IS NULL OR cs.productid = p_productid
        UNION ALL
        SELECT l.productid, coalesce(l.dispatchlocationid, s.dispatchlocationid), s.stocktypeid, 0,
          greatest(coalesce(l.itemqty, 0) - coalesce(l.dispatchedqty, 0), 0), 0
        FROM salesorderline l JOIN salesorder s ON s.salesorderid = l.salesorderid
        WHERE s.orderstatusid IN (4, 5) AND (p_productid IS NULL OR l.productid = p_productid)
        UNION ALL
        SELECT pl.productid, coalesce(pl.deliverylocationid, po.deliverylocationid), coalesce(pl.stocktypeid, po.stocktypeid), 0, 0,
          greatest(coalesce(pl.itemqty, 0) - coalesce(pl.deliveryqty, 0), 0)
        FROM purchaseorderline pl JOIN purchaseorder po ON po.purchaseorderid = pl.purchaseorderid
        WHERE po.orderstatusid IN (4, 5) AND (p_productid IS NULL OR pl.productid = p_productid)) x
  WHERE productid IS NOT NULL AND locationid IS NOT NULL
  GROUP BY productid, locationid, stocktypeid;
  GET DIAGNOSTICS n = ROW_COUNT;
  RAISE NOTICE '% product location row(s) populated', n;
END $$;

-- The valid rows of the product price import replace the prices they name; the import is then emptied.
CREATE FUNCTION usp_processproductprice_commit()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE n int;
BEGIN
  UPDATE productprice p SET itemprice = i.itemprice
  FROM productpriceimport i WHERE i.productpriceid = p.productpriceid AND i.isvalid;
  GET DIAGNOSTICS n = ROW_COUNT;
  DELETE FROM productpriceimport;
  RAISE NOTICE '% product price(s) updated', n;
END $$;

CREATE FUNCTION usp_processproductpriceimport_delete()
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  DELETE FROM productpriceimport;
END $$;

CREATE FUNCTION usp_processsupplierprice_commit()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE n int;
BEGIN
  UPDATE supplierprice p SET batchprice = i.batchprice
  FROM supplierpriceimport i WHERE i.supplierpriceid = p.supplierpriceid AND i.isvalid;
  GET DIAGNOSTICS n = ROW_COUNT;
  DELETE FROM supplierpriceimport;
  RAISE NOTICE '% supplier price(s) updated', n;
END $$;

CREATE FUNCTION usp_processsupplierpriceimport_delete()
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  DELETE FROM supplierpriceimport;
END $$;

-- Pick lists, stock takes, tills ------------------------------------------------------------

-- Moves each item's actual quantity from the from location's stock locations where it lies (the one holding the most
-- first) to the to location's default one.
CREATE FUNCTION usp_processpicklist_confirm(p_picklistid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE pl picklist; v_from int; v_to int; i record; s record; v_left numeric; n int := 0;
BEGIN
  SELECT * INTO pl FROM picklist WHERE picklistid = p_picklistid;
  IF NOT FOUND THEN
    RAISE EXCEPTION '*The pick list no longer exists';
  ELSIF pl.confirmeddatetime IS NOT NULL THEN
    RAISE EXCEPTION '*The pick list is already confirmed';
  ELSIF pl.fromlocationid = pl.tolocationid THEN
    RAISE EXCEPTION '*The from and to locations must differ';
  END IF;
  SELECT defaultstocklocationid INTO v_from FROM location WHERE locationid = pl.fromlocationid;
  SELECT defaultstocklocationid INTO v_to FROM location WHERE locationid = pl.tolocationid;
  IF v_from IS NULL OR v_to IS NULL THEN
    RAISE EXCEPTION '*Both locations need a default stock location';
  END IF;
  FOR i IN SELECT * FROM picklistitem WHERE picklistid = p_picklistid AND coalesce(actualitemqty, 0) > 0 LOOP
    v_left := i.actualitemqty;
    FOR s IN SELECT cs.stocklocationid, cs.rotationno, cs.stockqty FROM currentstock cs JOIN stocklocation sl ON sl.stocklocationid = cs.stocklocationid
             WHERE cs.productid = i.productid AND sl.locationid = pl.fromlocationid AND cs.stocktypeid = coalesce(pl.stocktypeid, 1)
               AND cs.clientid IS NULL AND cs.stockqty > 0 ORDER BY cs.stockqty DESC, cs.currentstockid LOOP
      PERFORM fn_stock_move(13, i.productid, s.stocklocationid, coalesce(pl.stocktypeid, 1), NULL, s.rotationno, -least(v_left, s.stockqty),
        p_picklistid => p_picklistid, p_notes => i.notes);
      v_left := v_left - least(v_left, s.stockqty);
    END LOOP;
    v_from := fn_stock_stocklocationid(i.productid, pl.fromlocationid, coalesce(pl.stocktypeid, 1));
    -- more than the stock there is refused
    PERFORM fn_stock_move(13, i.productid, v_from, coalesce(pl.stocktypeid, 1), NULL, NULL, -v_left,
      p_picklistid => p_picklistid, p_notes => i.notes);
    PERFORM fn_stock_move(12, i.productid, v_to, coalesce(pl.stocktypeid, 1), NULL, NULL, i.actualitemqty,
      p_picklistid => p_picklistid, p_notes => i.notes);
    n := n + 1;
  END LOOP;
  UPDATE picklist SET confirmeddatetime = localtimestamp, confirmedbyuid = fn_currentdbuserid() WHERE picklistid = p_picklistid;
  RAISE NOTICE 'Pick list PL% confirmed: % item(s) moved', p_picklistid, n;
END $$;

-- Corrects current stock to each counted quantity (a Stock Take Correction movement for the difference)
-- and keeps the expected quantity and cost on the item.
CREATE FUNCTION usp_processstocktake_confirm(p_stocktakeid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE st stocktake; i record; v_expected numeric; v_type int; v_rotationno varchar; n int := 0;
BEGIN
  SELECT * INTO st FROM stocktake WHERE stocktakeid = p_stocktakeid;
  IF NOT FOUND THEN
    RAISE EXCEPTION '*The stock take no longer exists';
  ELSIF st.confirmeddatetime IS NOT NULL THEN
    RAISE EXCEPTION '*The stock take is already confirmed';
  END IF;
  FOR i IN SELECT * FROM stocktakeitem WHERE stocktakeid = p_stocktakeid AND actualitemqty IS NOT NULL LOOP
    -- the stock is corrected under the rotation no. it is held under
    SELECT stocktypeid, rotationno INTO v_type, v_rotationno FROM currentstock WHERE productid = i.productid
      AND stocklocationid = i.stocklocationid AND clientid IS NULL ORDER BY stockqty DESC, currentstockid LIMIT 1;
    v_type := coalesce(v_type, 1);
    v_expected := fn_stock_qty(i.productid, i.stocklocationid, v_type);
    PERFORM fn_stock_move(10, i.productid, i.stocklocationid, v_type, NULL, v_rotationno, i.actualitemqty - v_expected,
      p_stocktakeid => p_stocktakeid, p_notes => 'Stock take ST' || p_stocktakeid);
    UPDATE stocktakeitem SET expecteditemqty = v_expected, itemcostprice = (SELECT itemcostprice FROM product WHERE productid = i.productid)
    WHERE stocktakeitemid = i.stocktakeitemid;
    IF i.actualitemqty <> v_expected THEN
      n := n + 1;
    END IF;
  END LOOP;
  UPDATE stocktake SET confirmeddatetime = localtimestamp, confirmedbyuid = fn_currentdbuserid() WHERE stocktakeid = p_stocktakeid;
  RAISE NOTICE 'Stock take ST% confirmed: % correction(s)', p_stocktakeid, n;
END $$;

-- A new till reconciliation for the location; the open one is returned when there is one already.
CREATE FUNCTION usp_processtillreconciliation_add(p_locationid int DEFAULT NULL, INOUT p_tillreconciliationid int DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF p_locationid IS NULL THEN
    RAISE EXCEPTION '*Please select a location';
  END IF;
  SELECT tillreconciliationid INTO p_tillreconciliationid FROM tillreconciliation
  WHERE locationid = p_locationid AND confirmeddatetime IS NULL ORDER BY tillreconciliationid DESC LIMIT 1;
  IF p_tillreconciliationid IS NULL THEN
    INSERT INTO tillreconciliation (locationid, addedbyuid) VALUES (p_locationid, fn_currentdbuserid())
    RETURNING tillreconciliationid INTO p_tillreconciliationid;
  ELSE
    RAISE NOTICE 'The location already has an open till reconciliation';
  END IF;
END $$;

CREATE FUNCTION usp_processtillreconciliation_confirm(INOUT p_tillreconciliationid int DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF NOT EXISTS (SELECT 1 FROM tillreconciliation WHERE tillreconciliationid = p_tillreconciliationid) THEN
    RAISE EXCEPTION '*The till reconciliation no longer exists';
  ELSIF EXISTS (SELECT 1 FROM tillreconciliation WHERE tillreconciliationid = p_tillreconciliationid AND confirmeddatetime IS NOT NULL) THEN
    RAISE EXCEPTION '*The till reconciliation is already confirmed';
  ELSIF EXISTS (SELECT 1 FROM tillreconciliation WHERE tillreconciliationid = p_tillreconciliationid AND cashactualbalance IS NULL) THEN
    RAISE EXCEPTION '*Actual Closing Balance is required';
  ELSIF EXISTS (SELECT 1 FROM tillreconciliation WHERE tillreconciliationid = p_tillreconciliationid AND cashbanked IS NULL) THEN
    RAISE EXCEPTION '*Cash / Cheques To Bank is required';
  END IF;
  UPDATE tillreconciliation SET confirmeddatetime = localtimestamp, confirmedbyuid = fn_currentdbuserid()
  WHERE tillreconciliationid = p_tillreconciliationid;
  RAISE NOTICE 'Till reconciliation confirmed';
END $$;

-- A new pick list lists every product in stock (of its stock type) at the from location; with
-- PopulateWithSuggestion each item's quantity is what the to location lacks of its stock target maximum,
-- up to the stock there is.
CREATE FUNCTION usp_savepicklist(p_fromlocationid int DEFAULT NULL, INOUT p_picklistid int DEFAULT NULL,
  p_populatewithsuggestion boolean DEFAULT NULL, p_stocktypeid int DEFAULT NULL, p_tolocationid int DEFAULT NULL,
  p_notes varchar DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF p_fromlocationid IS NULL OR p_tolocationid IS NULL THEN
    RAISE EXCEPTION '*Please select the from and to locations';
  ELSIF p_fromlocationid = p_tolocationid THEN
    RAISE EXCEPTION '*The from and to locations must differ';
  END IF;
  IF coalesce(p_picklistid, 0) = 0 THEN
    INSERT INTO picklist (fromlocationid, populatewithsuggestion, stocktypeid, tolocationid, notes, addedbyuid)
    VALUES (p_fromlocationid, p_populatewithsuggestion, coalesce(p_stocktypeid, 1), p_tolocationid, p_notes, fn_currentdbuserid())
    RETURNING picklistid INTO p_picklistid;
    INSERT INTO picklistitem (picklistid, productid, producttypeid, productcategoryid, productsubcategoryid, actualitemqty)
    SELECT p_picklistid, p.productid, p.producttypeid, p.productcategoryid, p.productsubcategoryid,
      CASE WHEN coalesce(p_populatewithsuggestion, false) THEN
        least(s.qty, greatest(coalesce((SELECT t.maxqty FROM stocktarget t WHERE t.productid = p.productid AND t.locationid = p_tolocationid LIMIT 1), 0)
          - coalesce((SELECT sum(cs.stockqty) FROM currentstock cs JOIN stocklocation sl ON sl.stocklocationid = cs.stocklocationid
                      WHERE cs.productid = p.productid AND sl.locationid = p_tolocationid AND cs.stocktypeid = coalesce(p_stocktypeid, 1)), 0), 0))
      ELSE 0 END
    FROM (SELECT cs.productid, sum(cs.stockqty) AS qty FROM currentstock cs JOIN stocklocation sl ON sl.stocklocationid = cs.stocklocationid
          WHERE sl.locationid = p_fromlocationid AND cs.stocktypeid = coalesce(p_stocktypeid, 1) AND cs.clientid IS NULL
          GROUP BY cs.productid HAVING sum(cs.stockqty) > 0) s
    JOIN product p ON p.productid = s.productid;
  ELSE
    IF EXISTS (SELECT 1 FROM picklist WHERE picklistid = p_picklistid AND confirmeddatetime IS NOT NULL) THEN
      RAISE EXCEPTION '*The pick list is confirmed and cannot be changed';
    END IF;
    UPDATE picklist SET fromlocationid = p_fromlocationid, populatewithsuggestion = p_populatewithsuggestion,
      stocktypeid = coalesce(p_stocktypeid, 1), tolocationid = p_tolocationid, notes = p_notes
    WHERE picklistid = p_picklistid;
    IF NOT FOUND THEN
      RAISE EXCEPTION '*The pick list no longer exists';
    END IF;
  END IF;
END $$;

-- A new stock take lists every product and stock location with stock at the location (its expected
-- quantity), to be counted.
CREATE FUNCTION usp_savestocktake(p_locationid int DEFAULT NULL, INOUT p_stocktakeid int DEFAULT NULL,
  p_stocktaketypeid int DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF p_locationid IS NULL THEN
    RAISE EXCEPTION '*Please select a location';
  END IF;
  IF coalesce(p_stocktakeid, 0) = 0 THEN
    IF EXISTS (SELECT 1 FROM stocktake WHERE locationid = p_locationid AND confirmeddatetime IS NULL) THEN
      RAISE EXCEPTION '*The location already has an unconfirmed stock take';
    END IF;
    INSERT INTO stocktake (locationid, stocktaketypeid, addedbyuid)
    VALUES (p_locationid, coalesce(p_stocktaketypeid, 1), fn_currentdbuserid()) RETURNING stocktakeid INTO p_stocktakeid;
    INSERT INTO stocktakeitem (stocktakeid, locationid, productid, stocklocationid, expecteditemqty, itemcostprice)
    SELECT p_stocktakeid, p_locationid, cs.productid, cs.stocklocationid, sum(cs.stockqty),
      (SELECT itemcostprice FROM product WHERE productid = cs.productid)
    FROM currentstock cs JOIN stocklocation sl ON sl.stocklocationid = cs.stocklocationid
    WHERE sl.locationid = p_locationid AND cs.clientid IS NULL
    GROUP BY cs.productid, cs.stocklocationid HAVING sum(cs.stockqty) <> 0;
  ELSE
    UPDATE stocktake SET locationid = p_locationid, stocktaketypeid = p_stocktaketypeid WHERE stocktakeid = p_stocktakeid;
    IF NOT FOUND THEN
      RAISE EXCEPTION '*The stock take no longer exists';
    END IF;
  END IF;
END $$;

-- A counted quantity; an item the stock take did not list (stock found) is added.
CREATE FUNCTION usp_savestocktakeitem(p_actualitemqty numeric DEFAULT NULL, p_productid int DEFAULT NULL,
  p_stocklocationid int DEFAULT NULL, p_stocktakeid int DEFAULT NULL, INOUT p_stocktakeitemid int DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF EXISTS (SELECT 1 FROM stocktake s JOIN stocktakeitem i ON i.stocktakeid = s.stocktakeid
             WHERE (i.stocktakeitemid = p_stocktakeitemid OR s.stocktakeid = p_stocktakeid) AND s.confirmeddatetime IS NOT NULL) THEN
    RAISE EXCEPTION '*The stock take is confirmed and cannot be changed';
  END IF;
  IF coalesce(p_stocktakeitemid, 0) = 0 THEN
    SELECT stocktakeitemid INTO p_stocktakeitemid FROM stocktakeitem
    WHERE stocktakeid = p_stocktakeid AND productid = p_productid AND stocklocationid = p_stocklocationid LIMIT 1;
  END IF;
  IF p_stocktakeitemid IS NULL THEN
    INSERT INTO stocktakeitem (stocktakeid, locationid, productid, stocklocationid, actualitemqty, expecteditemqty, itemcostprice, countbyuid, countdatetime)
    VALUES (p_stocktakeid, (SELECT locationid FROM stocklocation WHERE stocklocationid = p_stocklocationid), p_productid,
      p_stocklocationid, p_actualitemqty, fn_stock_qty(p_productid, p_stocklocationid), (SELECT itemcostprice FROM product WHERE productid = p_productid),
      fn_currentdbuserid(), localtimestamp)
    RETURNING stocktakeitemid INTO p_stocktakeitemid;
  ELSE
    UPDATE stocktakeitem SET actualitemqty = p_actualitemqty, productid = coalesce(p_productid, productid),
      stocklocationid = coalesce(p_stocklocationid, stocklocationid), countbyuid = fn_currentdbuserid(), countdatetime = localtimestamp
    WHERE stocktakeitemid = p_stocktakeitemid;
  END IF;
END $$;

-- A supplier invoice is known by its InvoiceID (the row's own key).
CREATE FUNCTION usp_savesupplierinvoice(p_currencyid int DEFAULT NULL, p_invoicedate timestamp DEFAULT NULL,
  INOUT p_invoiceid int DEFAULT NULL, p_invoiceno varchar DEFAULT NULL, p_notes varchar DEFAULT NULL,
  p_supplierid int DEFAULT NULL, p_totalexcvat numeric DEFAULT NULL, p_totalincvat numeric DEFAULT NULL,
  p_totalvat numeric DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF p_supplierid IS NULL THEN
    RAISE EXCEPTION '*Please select a supplier';
  ELSIF EXISTS (SELECT 1 FROM supplierinvoice WHERE supplierid = p_supplierid AND invoiceno = p_invoiceno
                AND invoiceid IS DISTINCT FROM p_invoiceid) THEN
    RAISE EXCEPTION '*The supplier already has an invoice %', p_invoiceno;
  END IF;
  IF coalesce(p_invoiceid, 0) = 0 THEN
    INSERT INTO supplierinvoice (currencyid, invoicedate, invoiceno, notes, supplierid, totalexcvat, totalincvat, totalvat)
    VALUES (p_currencyid, p_invoicedate::date, p_invoiceno, p_notes, p_supplierid, p_totalexcvat, p_totalincvat, p_totalvat)
    RETURNING supplierinvoiceid INTO p_invoiceid;
    UPDATE supplierinvoice SET invoiceid = p_invoiceid WHERE supplierinvoiceid = p_invoiceid;
  ELSE
    UPDATE supplierinvoice SET currencyid = p_currencyid, invoicedate = p_invoicedate::date, invoiceno = p_invoiceno,
      notes = p_notes, supplierid = p_supplierid, totalexcvat = p_totalexcvat, totalincvat = p_totalincvat, totalvat = p_totalvat
    WHERE invoiceid = p_invoiceid;
    IF NOT FOUND THEN
      RAISE EXCEPTION '*The supplier invoice no longer exists';
    END IF;
  END IF;
END $$;

-- Gift vouchers and selections --------------------------------------------------------------

-- A gift voucher line (product type 4): one voucher of the given value; its voucher number is the line's ID.
CREATE FUNCTION usp_savesalesorderline_giftvoucher(p_itemprice numeric DEFAULT NULL, p_notes varchar DEFAULT NULL,
  p_salesorderid int DEFAULT NULL, INOUT p_salesorderlineid int DEFAULT NULL, p_woocommercevoucherno varchar DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF coalesce(p_itemprice, 0) <= 0 THEN
    RAISE EXCEPTION '*Please enter the voucher value';
  END IF;
  IF coalesce(p_salesorderlineid, 0) = 0 THEN
    INSERT INTO salesorderline (salesorderid, clientid, productid, producttypeid, itemprice, itemlistprice, itemqty, requestedqty,
      batchsize, notes, woocommercevoucherno)
    SELECT p_salesorderid, s.clientid, (SELECT productid FROM product WHERE producttypeid = 4 ORDER BY isactive DESC NULLS LAST, productid LIMIT 1),
      4, p_itemprice, p_itemprice, 1, 1, 1, p_notes, p_woocommercevoucherno
    FROM salesorder s WHERE s.salesorderid = p_salesorderid
    RETURNING salesorderlineid INTO p_salesorderlineid;
    IF p_salesorderlineid IS NULL THEN
      RAISE EXCEPTION '*The sales order no longer exists';
    END IF;
  ELSE
    UPDATE salesorderline SET itemprice = p_itemprice, itemlistprice = p_itemprice, notes = p_notes,
      woocommercevoucherno = p_woocommercevoucherno
    WHERE salesorderlineid = p_salesorderlineid;
    IF NOT FOUND THEN
      RAISE EXCEPTION '*The gift voucher no longer exists';
    END IF;
  END IF;
END $$;

-- Gift vouchers sold (lines of product type 4 on orders not cancelled) with what has been redeemed
-- (receipts paid by gift voucher, payment method 5, naming the voucher).
CREATE OR REPLACE VIEW vw_giftvoucher AS
  SELECT l.salesorderlineid AS voucherno, ('GV' || l.salesorderlineid)::varchar AS vouchernotext, l.woocommercevoucherno,
    s.salesorderid, s.clientid, c.clientname, s.orderdatetime, s.orderstatusid IN (5, 6, 7) AS isdispatched,
    round(coalesce(l.itemprice, 0) * coalesce(l.itemqty, 1), 2) AS vouchervalue,
    round(coalesce(l.itemprice, 0) * coalesce(l.itemqty, 1), 2)
      - coalesce((SELECT sum(r.receiptamt) FROM clientreceipt r WHERE r.voucherno = l.salesorderlineid AND r.paymentmethodid = 5), 0) AS valueremaining
  FROM salesorderline l JOIN salesorder s ON s.salesorderid = l.salesorderid LEFT JOIN client c ON c.clientid = s.clientid
  WHERE l.producttypeid = 4 AND coalesce(s.orderstatusid, 1) <> 8;

CREATE FUNCTION usp_getvoucherno(p_voucherno int DEFAULT NULL)
RETURNS TABLE ("VOUCHERNO" int, "VOUCHERNOTEXT" varchar, "WOOCOMMERCEVOUCHERNO" varchar, "CLIENTNAME" varchar,
  "VOUCHERVALUE" numeric, "VALUEREMAINING" numeric)
LANGUAGE sql STABLE AS $$
  SELECT voucherno, vouchernotext, woocommercevoucherno, clientname, vouchervalue, valueremaining
  FROM vw_giftvoucher WHERE voucherno = p_voucherno
$$;

CREATE FUNCTION usp_getvoucherno_list(p_clientid int DEFAULT NULL, p_hasvalueremaining boolean DEFAULT false,
  p_isdispatched boolean DEFAULT false, p_voucherno int DEFAULT NULL, p_woocommercevoucherno varchar DEFAULT NULL)
RETURNS TABLE ("VOUCHERNO" int, "VOUCHERNOTEXT" varchar, "WOOCOMMERCEVOUCHERNO" varchar, "CLIENTID" int, "CLIENTNAME" varchar,
  "SALESORDERID" int, "ORDERDATETIME" timestamp, "VOUCHERVALUE" numeric, "VALUEREMAINING" numeric, "HASVALUEREMAINING" boolean,
  "ISDISPATCHED" boolean, "TRAFFICLIGHTID" int)
LANGUAGE sql STABLE AS $$
  SELECT voucherno, vouchernotext, woocommercevoucherno, clientid, clientname, salesorderid, orderdatetime, vouchervalue,
    valueremaining, valueremaining > 0, isdispatched, CASE WHEN valueremaining > 0 THEN 1 ELSE 3 END
  FROM vw_giftvoucher
  WHERE (p_clientid IS NULL OR clientid = p_clientid) AND (NOT coalesce(p_hasvalueremaining, false) OR valueremaining > 0)
    AND (NOT coalesce(p_isdispatched, false) OR isdispatched) AND (p_voucherno IS NULL OR voucherno = p_voucherno)
    AND (p_woocommercevoucherno IS NULL OR woocommercevoucherno = p_woocommercevoucherno)
  ORDER BY voucherno DESC
$$;

CREATE FUNCTION usp_getvoucherno_search(p_dbsearchtext varchar DEFAULT NULL)
RETURNS TABLE ("VOUCHERNO" int, "VOUCHERNOTEXT" varchar, "WOOCOMMERCEVOUCHERNO" varchar, "CLIENTNAME" varchar,
  "VOUCHERVALUE" numeric, "VALUEREMAINING" numeric)
LANGUAGE sql STABLE AS $$
  SELECT voucherno, vouchernotext, woocommercevoucherno, clientname, vouchervalue, valueremaining
  FROM vw_giftvoucher
  WHERE isdispatched AND valueremaining > 0
    AND (p_dbsearchtext IS NULL OR concat_ws(' ', vouchernotext, voucherno::varchar, woocommercevoucherno, clientname) ILIKE '%' || p_dbsearchtext || '%')
  ORDER BY voucherno DESC
$$;

-- A selection (mixed case) is a product of type 3 made of other products (ProductSelectionItem).
CREATE FUNCTION usp_saveproductselection(p_isactive boolean DEFAULT NULL, p_longtastingnote varchar DEFAULT NULL,
  INOUT p_productid int DEFAULT NULL, p_productname varchar DEFAULT NULL, p_shorttastingnote varchar DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF coalesce(trim(p_productname), '') = '' THEN
    RAISE EXCEPTION '*Please enter the selection''s name';
  END IF;
  IF coalesce(p_productid, 0) = 0 THEN
    INSERT INTO product (productname, isactive, longtastingnote, shorttastingnote, producttypeid, vattypeid)
    VALUES (p_productname, coalesce(p_isactive, true), p_longtastingnote, p_shorttastingnote, 3, 1)
    RETURNING productid INTO p_productid;
  ELSE
    UPDATE product SET productname = p_productname, isactive = p_isactive, longtastingnote = p_longtastingnote,
      shorttastingnote = p_shorttastingnote, updateddatetime = localtimestamp
    WHERE productid = p_productid AND producttypeid = 3;
    IF NOT FOUND THEN
      RAISE EXCEPTION '*The selection no longer exists';
    END IF;
  END IF;
END $$;

CREATE FUNCTION usp_getproductselection(p_dbsearchtext varchar DEFAULT NULL, p_isactive boolean DEFAULT false,
  p_productid int DEFAULT NULL, p_childproductid int DEFAULT NULL)
RETURNS TABLE ("PRODUCTID" int, "PRODUCTNAME" varchar, "ISACTIVE" boolean, "SHORTTASTINGNOTE" varchar, "LONGTASTINGNOTE" varchar,
  "ITEMCOSTPRICE" numeric, "CHILDPRODUCTID" int)
LANGUAGE sql STABLE AS $$
  SELECT p.productid, p.productname, coalesce(p.isactive, false), p.shorttastingnote, p.longtastingnote,
    (SELECT sum(i.quantity * c.itemcostprice) FROM productselectionitem i JOIN product c ON c.productid = i.productid
     WHERE i.parentproductid = p.productid),
    p_childproductid
  FROM product p
  WHERE p.producttypeid = 3 AND (p_productid IS NULL OR p.productid = p_productid)
    AND (NOT coalesce(p_isactive, false) OR p.isactive)
    AND (p_childproductid IS NULL OR EXISTS (SELECT 1 FROM productselectionitem i WHERE i.parentproductid = p.productid AND i.productid = p_childproductid))
    AND (p_dbsearchtext IS NULL OR p.productname ILIKE '%' || p_dbsearchtext || '%')
  ORDER BY p.productname
$$;

-- How each purchase line delivered of a product (or of every product) builds up its cost: purchase price at the
-- order's rate, its share of the order's delivery and REDS charges and of its duty only order's price. A product
-- bottled in bond (BS Bottling) from a wine has a row under the wine's purchase line: the wine's item full cost
-- times the wine's items per bottled item, plus the bottling and misc costs of the pick list items over the items
-- bottled. Each row is weighted by its quantity; the Avg Cost Price is the weighted total over the quantity.
CREATE FUNCTION usp_getproductitemcost_list(p_productid int DEFAULT NULL)
RETURNS TABLE ("PRODUCTITEMCOSTID" int, "PRODUCTID" int, "PURCHASEORDERID" int, "PURCHASEORDERNO" int,
  "PURCHASEORDERLINEID" int, "PURCHASEORDERLINENOTEXT" varchar, "MOVEMENTDATETIME" timestamp, "CURRENCYCODE" varchar,
  "EXCHANGERATE" numeric, "ITEMPURCHASEQTY" numeric, "ITEMMOVEMENTQTY" numeric, "ITEMRETURNQTY" numeric, "ITEMNETQTY" numeric,
  "CALCQTY" numeric, "ITEMPURCHASEPRICE" numeric, "ITEMPRICECORRECTION" numeric, "ITEMDELIVERYCOST" numeric,
  "ITEMREDSCOST" numeric, "ITEMFULLDELIVERYCOST" numeric, "ITEMDUTYCOST" numeric, "ITEMDUTYPRICECORRECTION" numeric,
  "BOTTLINGITEMCOST" numeric, "BOTTLINGMISCITEMCOST" numeric, "BOTTLINGMULTIPLIER" numeric, "ITEMFULLCOST" numeric,
  "ITEMCOSTWEIGHTING" numeric, "ITEMDELIVERYCOSTWEIGHTING" numeric, "HASDELIVERYCOST" boolean, "HASDUTYCOST" boolean,
  "MINDELIVERYORDERDATE" date, "MAXDELIVERYORDERDATE" date, "MINDUTYONLYORDERDATE" date, "MAXDUTYONLYORDERDATE" date)
LANGUAGE sql STABLE AS $$
  WITH x AS (
    SELECT pl.purchaseorderlineid, pl.productid, po.purchaseorderid, cu.currencycode, coalesce(nullif(po.exchangerate, 0), 1) AS rate,
          pl.itemqty, coalesce(pl.batchprice / nullif(pl.batchsize, 0), 0) AS price,
          coalesce((SELECT sum(m.itemqty) FROM movement m WHERE m.purchaseorderlineid = pl.purchaseorderlineid AND m.movementtypeid IN (8, 15)), 0) AS delivered,
          coalesce((SELECT -sum(m.itemqty) FROM movement m WHERE m.purchaseorderlineid = pl.purchaseorderlineid AND m.movementtypeid = 18), 0) AS returned,
          (SELECT max(m.movementdatetime) FROM movement m WHERE m.purchaseorderlineid = pl.purchaseorderlineid AND m.movementtypeid IN (8, 15)) AS lastdelivery,
          coalesce(po.deliveryexcvat, 0) / nullif((SELECT sum(l2.itemqty) FROM purchaseorderline l2 WHERE l2.purchaseorderid = po.purchaseorderid), 0) AS delivery,
          coalesce(po.redsexcvat, 0) / nullif((SELECT sum(l2.itemqty) FROM purchaseorderline l2 WHERE l2.purchaseorderid = po.purchaseorderid), 0) AS reds,
          coalesce((SELECT sum(d.batchprice / nullif(d.batchsize, 0) * d.itemqty) / nullif(sum(d.itemqty), 0) FROM purchaseorderline d
                    WHERE d.purchaseorderid = po.dutyonlypurchaseorderid AND d.productid = pl.productid), 0) AS duty,
          -- Price Correction credits (credit type 5) lower the item cost of the line and of its duty only order.
          coalesce(-(SELECT sum(c.creditlineprice) FROM purchaseordercreditline c WHERE c.purchaseorderlineid = pl.purchaseorderlineid AND c.credittypeid = 5)
                   / nullif(pl.itemqty, 0), 0) AS pricecorrection,
          coalesce(-(SELECT sum(c.creditlineprice) FROM purchaseordercreditline c JOIN purchaseorderline d ON d.purchaseorderlineid = c.purchaseorderlineid
                     WHERE d.purchaseorderid = po.dutyonlypurchaseorderid AND d.productid = pl.productid AND c.credittypeid = 5)
                   / nullif((SELECT sum(d.itemqty) FROM purchaseorderline d WHERE d.purchaseorderid = po.dutyonlypurchaseorderid AND d.productid = pl.productid), 0), 0) AS dutycorrection,
          po.orderdatetime::date AS orderdate,
          (SELECT d.orderdatetime::date FROM purchaseorder d WHERE d.purchaseorderid = po.dutyonlypurchaseorderid) AS dutydate
        FROM purchaseorderline pl JOIN purchaseorder po ON po.purchaseorderid = pl.purchaseorderid
        LEFT JOIN currency cu ON cu.currencyid = po.currencyid
        WHERE po.orderstatusid IN (4, 5, 6, 7, 10) AND coalesce(pl.stocktypeid, po.stocktypeid) <> 4),
  r AS (
    SELECT x.*, x.productid AS costproductid, x.itemqty AS purchaseqty, x.delivered AS movedqty, x.returned AS returnedqty,
      x.lastdelivery AS moveddatetime, 1::numeric AS multiplier, 0::numeric AS bottling, 0::numeric AS misc
    FROM x
    UNION ALL
    SELECT x.*, b.toproductid, b.toqty, b.toqty, 0, b.bottleddatetime, b.fromqty / b.toqty, b.bottling / b.toqty, b.misc / b.toqty
    FROM x JOIN (SELECT i.purchaseorderlineid, i.toproductid, sum(i.actualitemqty) AS fromqty, sum(i.toitemqty) AS toqty,
                   sum(coalesce(i.bottlingcostexcvat, 0)) AS bottling, sum(coalesce(i.misccostexcvat, 0)) AS misc,
                   max(bp.confirmeddatetime) AS bottleddatetime
                 FROM bondedpicklistitem i JOIN bondedpicklist bp ON bp.bondedpicklistid = i.bondedpicklistid
                 WHERE bp.bondedpicklisttypeid = 9 AND bp.confirmeddatetime IS NOT NULL AND coalesce(i.actualitemqty, 0) <> 0
                   AND coalesce(i.toitemqty, 0) <> 0
                 GROUP BY i.purchaseorderlineid, i.toproductid) b ON b.purchaseorderlineid = x.purchaseorderlineid),
  c AS (
    SELECT r.*, r.movedqty - r.returnedqty AS calcqty,
      ((r.price + r.pricecorrection) / r.rate + r.delivery + r.reds + r.duty + r.dutycorrection) * r.multiplier + r.bottling + r.misc AS fullcost
    FROM r WHERE p_productid IS NULL OR r.costproductid = p_productid)
  SELECT c.purchaseorderlineid, c.costproductid, c.purchaseorderid, c.purchaseorderid, c.purchaseorderlineid,
    ('PO' || c.purchaseorderid || '/' || c.purchaseorderlineid)::varchar, c.moveddatetime, c.currencycode, c.rate, c.purchaseqty,
    c.movedqty, c.returnedqty, c.calcqty, c.calcqty, c.price, round(c.pricecorrection, 4),
    round(c.delivery, 4), round(c.reds, 4), round(c.delivery + c.reds, 4), round(c.duty, 4), round(c.dutycorrection, 4),
    round(c.bottling, 4), round(c.misc, 4), round(c.multiplier, 4), round(c.fullcost, 4),
    round(c.fullcost * c.calcqty, 4), round((c.delivery + c.reds) * c.multiplier * c.calcqty, 4), c.delivery + c.reds <> 0, c.duty <> 0,
    c.orderdate, c.orderdate, c.dutydate, c.dutydate
  FROM c
  ORDER BY c.purchaseorderid DESC, c.purchaseorderlineid
$$;

-- The order's own delivery or invoice address: an address row of the order (a client's address it pointed
-- at is left as it is), linked as the order's delivery or invoice address.
CREATE OR REPLACE FUNCTION fn_salesorder_saveaddress(p_salesorderid int, p_isdelivery boolean, p_address1 varchar,
  p_address2 varchar, p_address3 varchar, p_town varchar, p_county varchar, p_postcode varchar, p_country varchar)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE v_addressid int;
BEGIN
  SELECT CASE WHEN p_isdelivery THEN deliveryaddressid ELSE invoiceaddressid END INTO v_addressid
  FROM salesorder WHERE salesorderid = p_salesorderid;
  IF NOT FOUND THEN
    RAISE EXCEPTION '*The sales order no longer exists';
  END IF;
  IF v_addressid IS NULL OR NOT EXISTS (SELECT 1 FROM address WHERE addressid = v_addressid AND salesorderid = p_salesorderid) THEN
    INSERT INTO address (salesorderid, address1, address2, address3, town, county, postcode, country)
    VALUES (p_salesorderid, p_address1, p_address2, p_address3, p_town, p_county, p_postcode, p_country)
    RETURNING addressid INTO v_addressid;
  ELSE
    UPDATE address SET address1 = p_address1, address2 = p_address2, address3 = p_address3, town = p_town, county = p_county,
      postcode = p_postcode, country = p_country
    WHERE addressid = v_addressid;
  END IF;
  IF p_isdelivery THEN
    UPDATE salesorder SET deliveryaddressid = v_addressid, address1 = p_address1, address2 = p_address2, address3 = p_address3,
      town = p_town, county = p_county, postcode = p_postcode, country = p_country
    WHERE salesorderid = p_salesorderid;
  ELSE
    UPDATE salesorder SET invoiceaddressid = v_addressid WHERE salesorderid = p_salesorderid;
  END IF;
END $$;

CREATE FUNCTION usp_savesalesorder_deliveryaddress(p_address1 varchar DEFAULT NULL, p_address2 varchar DEFAULT NULL,
  p_address3 varchar DEFAULT NULL, p_country varchar DEFAULT NULL, p_county varchar DEFAULT NULL, p_postcode varchar DEFAULT NULL,
  INOUT p_salesorderid int DEFAULT NULL, p_town varchar DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  PERFORM fn_salesorder_saveaddress(p_salesorderid, true, p_address1, p_address2, p_address3, p_town, p_county, p_postcode, p_country);
END $$;

CREATE FUNCTION usp_savesalesorder_invoiceaddress(p_address1 varchar DEFAULT NULL, p_address2 varchar DEFAULT NULL,
  p_address3 varchar DEFAULT NULL, p_country varchar DEFAULT NULL, p_county varchar DEFAULT NULL, p_postcode varchar DEFAULT NULL,
  INOUT p_salesorderid int DEFAULT NULL, p_town varchar DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  PERFORM fn_salesorder_saveaddress(p_salesorderid, false, p_address1, p_address2, p_address3, p_town, p_county, p_postcode, p_country);
END $$;

-- Moves all of a product's stock at a location's other stock locations into the given (default) one.
CREATE OR REPLACE FUNCTION fn_stock_movetodefault(p_productid int, p_locationid int, p_stocklocationid int)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE r record; n int := 0;
BEGIN
  FOR r IN SELECT cs.* FROM currentstock cs JOIN stocklocation sl ON sl.stocklocationid = cs.stocklocationid
           WHERE cs.productid = p_productid AND sl.locationid = p_locationid AND cs.stocklocationid <> p_stocklocationid
             AND cs.stockqty <> 0 LOOP
    PERFORM fn_stock_move(2, r.productid, r.stocklocationid, r.stocktypeid, r.clientid, r.rotationno, -r.stockqty,
      p_notes => 'Moved to the default stock location');
    PERFORM fn_stock_move(1, r.productid, p_stocklocationid, r.stocktypeid, r.clientid, r.rotationno, r.stockqty,
      p_notes => 'Moved to the default stock location');
    n := n + 1;
  END LOOP;
  RAISE NOTICE '% stock row(s) moved to the default stock location', n;
END $$;

-- Sales (confirmed orders by invoice date) per client and product in two periods side by side.
CREATE FUNCTION usp_getsalesorderline_tradingcomparison(p_fromdate1 timestamp DEFAULT NULL, p_fromdate2 timestamp DEFAULT NULL,
  p_todate1 timestamp DEFAULT NULL, p_todate2 timestamp DEFAULT NULL, p_accountmanageruid int DEFAULT NULL,
  p_clientid int DEFAULT NULL, p_clienttypeid int DEFAULT NULL, p_isbiodynamic boolean DEFAULT NULL,
  p_isfinewine boolean DEFAULT NULL, p_isorganic boolean DEFAULT NULL, p_issparkling boolean DEFAULT NULL,
  p_productcategoryid int DEFAULT NULL, p_productid int DEFAULT NULL, p_productsubcategoryid int DEFAULT NULL,
  p_producttagid int DEFAULT NULL, p_producttypeid int DEFAULT NULL, p_producerid int DEFAULT NULL,
  p_filtersalelocationid int DEFAULT NULL, p_isagency boolean DEFAULT NULL, p_isvegan boolean DEFAULT NULL,
  p_isvegetarian boolean DEFAULT NULL, p_isvindies boolean DEFAULT NULL, p_isagencyorvindies boolean DEFAULT NULL,
  p_isnotagencyandnotvindies boolean DEFAULT NULL)
RETURNS TABLE ("CLIENTID" int, "CLIENTNAME" varchar, "CLIENTTYPEID" int, "CLIENTTYPENAME" varchar, "ACCOUNTMANAGERUID" int,
  "PRODUCTID" int, "PRODUCTFULLNAME" varchar, "PRODUCERID" int, "PRODUCTCATEGORYID" int, "PRODUCTSUBCATEGORYID" int,
  "PRODUCTTYPEID" int, "PRODUCTTAGID" int, "FILTERSALELOCATIONID" int, "SALELOCATIONNAME" varchar, "STOCKTYPENAME" varchar,
  "ISAGENCY" boolean, "ISVINDIES" boolean, "ISAGENCYORVINDIES" boolean, "ISNOTAGENCYANDNOTVINDIES" boolean,
  "ISBIODYNAMIC" boolean, "ISFINEWINE" boolean, "ISORGANIC" boolean, "ISSPARKLING" boolean, "ISVEGAN" boolean,
  "ISVEGETARIAN" boolean, "DATE1TOTALQTY" numeric, "DATE1TOTALSALES" numeric, "DATE1TOTALMARGIN" numeric,
  "DATE2TOTALQTY" numeric, "DATE2TOTALSALES" numeric, "DATE2TOTALMARGIN" numeric)
LANGUAGE sql STABLE AS $$
  WITH l AS (
    SELECT s.clientid, s.salelocationid, s.stocktypeid, l.productid, s.invoicedate, l.itemqty,
      coalesce(l.linepriceexcvat, round(l.itemprice * l.itemqty, 2)) AS sales,
      coalesce(l.linepriceexcvat, round(l.itemprice * l.itemqty, 2)) - coalesce(l.itemcostprice, 0) * coalesce(l.itemqty, 0) AS margin,
      s.invoicedate >= p_fromdate1::date AND s.invoicedate <= p_todate1::date AS in1,
      s.invoicedate >= p_fromdate2::date AND s.invoicedate <= p_todate2::date AS in2
    FROM salesorderline l JOIN salesorder s ON s.salesorderid = l.salesorderid
    WHERE s.orderstatusid IN (4, 5, 6, 7)
      AND (p_clientid IS NULL OR s.clientid = p_clientid) AND (p_productid IS NULL OR l.productid = p_productid)
      AND (p_filtersalelocationid IS NULL OR s.salelocationid = p_filtersalelocationid))
  SELECT c.clientid, c.clientname, c.clienttypeid, ct.clienttypename, c.accountmanageruid, p.productid,
    fn_productfullname(p.productid), p.producerid, p.productcategoryid,
    p.productsubcategoryid, p.producttypeid, p_producttagid, min(l.salelocationid), min(lo.locationname),
    min(st.stocktypename), coalesce(p.isagency, false), coalesce(p.isvindies, false),
    coalesce(p.isagency, false) OR coalesce(p.isvindies, false), NOT coalesce(p.isagency, false) AND NOT coalesce(p.isvindies, false),
    coalesce(p.isbiodynamic, false), coalesce(p.isfinewine, false), coalesce(p.isorganic, false), coalesce(p.issparkling, false),
    coalesce(p.isvegan, false), coalesce(p.isvegetarian, false),
    coalesce(sum(l.itemqty) FILTER (WHERE l.in1), 0), coalesce(sum(l.sales) FILTER (WHERE l.in1), 0),
    coalesce(sum(l.margin) FILTER (WHERE l.in1), 0), coalesce(sum(l.itemqty) FILTER (WHERE l.in2), 0),
    coalesce(sum(l.sales) FILTER (WHERE l.in2), 0), coalesce(sum(l.margin) FILTER (WHERE l.in2), 0)
  FROM l JOIN client c ON c.clientid = l.clientid JOIN product p ON p.productid = l.productid
  LEFT JOIN clienttype ct ON ct.clienttypeid = c.clienttypeid LEFT JOIN producer pr ON pr.producerid = p.producerid
  LEFT JOIN location lo ON lo.locationid = l.salelocationid LEFT JOIN stocktype st ON st.stocktypeid = l.stocktypeid
  WHERE (l.in1 OR l.in2)
    AND (p_accountmanageruid IS NULL OR c.accountmanageruid = p_accountmanageruid)
    AND (p_clienttypeid IS NULL OR c.clienttypeid = p_clienttypeid)
    AND (p_productcategoryid IS NULL OR p.productcategoryid = p_productcategoryid)
    AND (p_productsubcategoryid IS NULL OR p.productsubcategoryid = p_productsubcategoryid)
    AND (p_producttypeid IS NULL OR p.producttypeid = p_producttypeid) AND (p_producerid IS NULL OR p.producerid = p_producerid)
    AND (p_producttagid IS NULL OR EXISTS (SELECT 1 FROM producttagitem t WHERE t.productid = p.productid AND t.producttagid = p_producttagid))
    AND (NOT coalesce(p_isbiodynamic, false) OR p.isbiodynamic) AND (NOT coalesce(p_isfinewine, false) OR p.isfinewine)
    AND (NOT coalesce(p_isorganic, false) OR p.isorganic) AND (NOT coalesce(p_issparkling, false) OR p.issparkling)
    AND (NOT coalesce(p_isagency, false) OR p.isagency) AND (NOT coalesce(p_isvindies, false) OR p.isvindies)
    AND (NOT coalesce(p_isvegan, false) OR p.isvegan) AND (NOT coalesce(p_isvegetarian, false) OR p.isvegetarian)
    AND (NOT coalesce(p_isagencyorvindies, false) OR coalesce(p.isagency, false) OR coalesce(p.isvindies, false))
    AND (NOT coalesce(p_isnotagencyandnotvindies, false) OR (NOT coalesce(p.isagency, false) AND NOT coalesce(p.isvindies, false)))
  GROUP BY c.clientid, c.clientname, c.clienttypeid, ct.clienttypename, c.accountmanageruid, p.productid, pr.producername
  ORDER BY c.clientname, 7
$$;

-- Invoice reports ---------------------------------------------------------------------------

-- The invoice's totals block: goods, delivery, credit and net total, each excluding VAT, VAT and including VAT.
CREATE FUNCTION usp_getsalesorder_invoicereport(p_salesorderid int DEFAULT NULL)
RETURNS TABLE ("SALESORDERID" int, "TOTALTYPE" varchar, "EXCVAT" numeric, "VAT" numeric, "INCVAT" numeric)
LANGUAGE sql STABLE AS $$
  SELECT s.salesorderid, t.totaltype, t.excvat, t.vat, t.incvat
  FROM salesorder s CROSS JOIN LATERAL (VALUES
    (1, 'Goods'::varchar, coalesce(s.goodsexcvat, 0), coalesce(s.goodsvat, 0), coalesce(s.goodsincvat, 0)),
    (2, 'Delivery', coalesce(s.deliveryexcvat, 0), coalesce(s.deliveryvat, 0), coalesce(s.deliveryincvat, 0)),
    (3, 'Credit', -coalesce(s.creditexcvat, 0), -coalesce(s.creditvat, 0), -coalesce(s.creditincvat, 0)),
    (4, 'Total', coalesce(s.nettotalexcvat, 0), coalesce(s.nettotalvat, 0), coalesce(s.nettotalincvat, 0))) t (sortorder, totaltype, excvat, vat, incvat)
  WHERE s.salesorderid = p_salesorderid AND (t.sortorder IN (1, 4) OR t.excvat <> 0 OR t.incvat <> 0)
  ORDER BY t.sortorder
$$;

-- The same totals summed over the orders and credit lines of a client invoice summary.
CREATE FUNCTION usp_getsalesorder_clientinvoicesummaryreport(p_clientinvoicesummaryid int DEFAULT NULL)
RETURNS TABLE ("CLIENTINVOICESUMMARYID" int, "TOTALTYPE" varchar, "EXCVAT" numeric, "VAT" numeric, "INCVAT" numeric)
LANGUAGE sql STABLE AS $$
  SELECT p_clientinvoicesummaryid, t.totaltype, t.excvat, t.vat, t.incvat
  FROM (SELECT coalesce(sum(goodsexcvat), 0) AS gx, coalesce(sum(goodsvat), 0) AS gv, coalesce(sum(goodsincvat), 0) AS gi,
          coalesce(sum(deliveryexcvat), 0) AS dx, coalesce(sum(deliveryvat), 0) AS dv, coalesce(sum(deliveryincvat), 0) AS di,
          coalesce(sum(creditexcvat), 0) AS cx, coalesce(sum(creditvat), 0) AS cv, coalesce(sum(creditincvat), 0) AS ci,
          coalesce(sum(nettotalexcvat), 0) AS nx, coalesce(sum(nettotalvat), 0) AS nv, coalesce(sum(nettotalincvat), 0) AS ni
        FROM salesorder WHERE clientinvoicesummaryid = p_clientinvoicesummaryid AND coalesce(orderstatusid, 1) <> 8) s
  CROSS JOIN LATERAL (VALUES (1, 'Goods'::varchar, s.gx, s.gv, s.gi), (2, 'Delivery', s.dx, s.dv, s.di),
    (3, 'Credit', -s.cx, -s.cv, -s.ci), (4, 'Total', s.nx, s.nv, s.ni)) t (sortorder, totaltype, excvat, vat, incvat)
  WHERE p_clientinvoicesummaryid IS NOT NULL AND (t.sortorder IN (1, 4) OR t.excvat <> 0 OR t.incvat <> 0)
  ORDER BY t.sortorder
$$;

-- The tasting notes of the wines on an order, for the notes sheet sent with it.
CREATE FUNCTION usp_getsalesorder_tastingnotes(p_salesorderid int DEFAULT NULL)
RETURNS TABLE ("SALESORDERID" int, "ITEMQTY" numeric, "TASTINGNOTE" varchar, "TASTINGNOTETEXT" varchar, "TASTINGNOTESGIFTFORMAT" varchar)
LANGUAGE sql STABLE AS $$
  SELECT l.salesorderid, sum(l.itemqty),
    concat_ws(' ', pr.producername, p.productname, p.vintage::varchar)::varchar,
    coalesce(nullif(p.longtastingnote, ''), p.shorttastingnote),
    (concat_ws(' ', pr.producername, p.productname, p.vintage::varchar) || chr(10) || coalesce(nullif(p.longtastingnote, ''), p.shorttastingnote, ''))::varchar
  FROM salesorderline l JOIN product p ON p.productid = l.productid LEFT JOIN producer pr ON pr.producerid = p.producerid
  WHERE l.salesorderid = p_salesorderid AND coalesce(l.itemqty, 0) <> 0
    AND coalesce(nullif(p.longtastingnote, ''), p.shorttastingnote) IS NOT NULL
  GROUP BY l.salesorderid, p.productid, pr.producername
  ORDER BY 3
$$;

-- Who a purchase order is e-mailed to: the supplier's order contacts (or any contact with an address), with
-- the configured copy address.
CREATE FUNCTION usp_getpurchaseorder_recipientlist(p_purchaseorderid int DEFAULT NULL)
RETURNS TABLE ("PURCHASEORDERID" int, "DISPLAYNAME" varchar, "EMAILADDRESS" varchar, "ISCC" boolean)
LANGUAGE sql STABLE AS $$
  SELECT o.purchaseorderid, concat_ws(' ', k.firstname, k.lastname)::varchar, k.emailaddress, false
  FROM purchaseorder o JOIN contact k ON k.supplierid = o.supplierid
  WHERE o.purchaseorderid = p_purchaseorderid AND coalesce(k.emailaddress, '') <> '' AND coalesce(k.isactive, true)
    AND (coalesce(k.ispocontact, false) OR NOT EXISTS (SELECT 1 FROM contact c2 WHERE c2.supplierid = o.supplierid AND c2.ispocontact))
  UNION ALL
  SELECT p_purchaseorderid, c.purchaseorderemailcc, c.purchaseorderemailcc, true
  FROM config c WHERE coalesce(c.purchaseorderemailcc, '') <> '' AND p_purchaseorderid IS NOT NULL
$$;
