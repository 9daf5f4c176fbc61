-- Get, Save and Delete procedures of the business entities T to Z (TillReconciliation, Title, Variety, VAT*, VoucherNo, WooCommerce*): Gets read the entity table
-- with its look-ups, Saves insert when the key is empty and update otherwise, Deletes refuse rows in use.
-- The Process procedures and the Gets that compute their columns are in 33_functions_orders_stock.sql.

CREATE FUNCTION usp_deletetillreconciliation(p_tillreconciliationid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  DELETE FROM tillreconciliation WHERE tillreconciliationid = p_tillreconciliationid;
END $$;

CREATE FUNCTION usp_deletetitle(p_titleid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  IF EXISTS (SELECT 1 FROM contact WHERE titleid = p_titleid) THEN
    RAISE EXCEPTION '*This title is used by contact records and cannot be deleted';
  END IF;
  DELETE FROM title WHERE titleid = p_titleid;
END $$;

CREATE FUNCTION usp_deletevariety(p_varietyid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  IF EXISTS (SELECT 1 FROM productvariety WHERE varietyid = p_varietyid) THEN
    RAISE EXCEPTION '*This variety is used by product variety records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM variety WHERE parentvarietyid = p_varietyid) THEN
    RAISE EXCEPTION '*This variety is used by variety records and cannot be deleted';
  END IF;
  DELETE FROM variety WHERE varietyid = p_varietyid;
END $$;

CREATE FUNCTION usp_deletevatrate(p_vatrateid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  DELETE FROM vatrate WHERE vatrateid = p_vatrateid;
END $$;

CREATE FUNCTION usp_deletevattype(p_vattypeid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  IF EXISTS (SELECT 1 FROM product WHERE vattypeid = p_vattypeid) THEN
    RAISE EXCEPTION '*This vattype is used by product records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM vatrate WHERE vattypeid = p_vattypeid) THEN
    RAISE EXCEPTION '*This vattype is used by vatrate records and cannot be deleted';
  END IF;
  DELETE FROM vattype WHERE vattypeid = p_vattypeid;
END $$;

-- Expected balances, write-offs (surplus) and floats as the Till Reconciliation screen computes them:
-- cash expected = opening - spent + receipts, safe float = safe opening - from safe + to safe,
-- write-off = actual - expected, cash float = actual - banked - to safe + from safe, cheques float = actual - banked.
CREATE FUNCTION usp_gettillreconciliation(p_tillreconciliationid int DEFAULT NULL)
RETURNS TABLE ("ADDEDDATETIME" timestamp, "CARDEXPECTEDBALANCE" numeric, "CARDRECEIPTS" numeric, "CARDSACTUALBALANCE" numeric, "CARDSWRITEOFF" numeric, "CASHACTUALBALANCE" numeric, "CASHBANKED" numeric, "CASHEXPECTEDBALANCE" numeric, "CASHFLOATBALANCE" numeric, "CASHFROMSAFE" numeric, "CASHOPENINGBALANCE" numeric, "CASHRECEIPTS" numeric, "CASHSPENT" numeric, "CASHTOSAFE" numeric, "CASHWRITEOFF" numeric, "CHEQUERECEIPTS" numeric, "CHEQUESACTUALBALANCE" numeric, "CHEQUESBANKED" numeric, "CHEQUESEXPECTEDBALANCE" numeric, "CHEQUESFLOATBALANCE" numeric, "CHEQUESOPENINGBALANCE" numeric, "CHEQUESWRITEOFF" numeric, "CONFIRMEDBYUID" int, "CONFIRMEDDATETIME" timestamp, "LOCATIONNAME" varchar, "NOTES" varchar, "PREVDATETIME" timestamp, "SAFEFLOATBALANCE" numeric, "SAFEOPENINGBALANCE" numeric, "SUBTITLETEXT" varchar, "TILLRECONCILIATIONID" int, "TOTALRECEIPTS" numeric, "TOTALSALES" numeric, "VOUCHERSREDEEMED" numeric, "VOUCHERSSOLD" numeric)
LANGUAGE sql STABLE AS $$
  SELECT m.addeddatetime::timestamp,
    r.card::numeric,
    r.card::numeric,
    m.cardsactualbalance::numeric,
    (coalesce(m.cardsactualbalance, 0) - r.card)::numeric,
    m.cashactualbalance::numeric,
    m.cashbanked::numeric,
    (coalesce(p.cashfloat, 0) - coalesce(m.cashspent, 0) + r.cash)::numeric,
    (coalesce(m.cashactualbalance, 0) - coalesce(m.cashbanked, 0) - coalesce(m.cashtosafe, 0) + coalesce(m.cashfromsafe, 0))::numeric,
    m.cashfromsafe::numeric,
    p.cashfloat::numeric,
    r.cash::numeric,
    m.cashspent::numeric,
    m.cashtosafe::numeric,
    (coalesce(m.cashactualbalance, 0) - (coalesce(p.cashfloat, 0) - coalesce(m.cashspent, 0) + r.cash))::numeric,
    r.cheque::numeric,
    m.chequesactualbalance::numeric,
    m.chequesbanked::numeric,
    (coalesce(p.chequesfloat, 0) + r.cheque)::numeric,
    (coalesce(m.chequesactualbalance, 0) - coalesce(m.chequesbanked, 0))::numeric,
    p.chequesfloat::numeric,
    (coalesce(m.chequesactualbalance, 0) - (coalesce(p.chequesfloat, 0) + r.cheque))::numeric,
    m.confirmedbyuid::int,
    m.confirmeddatetime::timestamp,
    m_locationid.locationname::varchar,
    m.notes::varchar,
    w.prevdatetime::timestamp,
    ((SELECT sum(coalesce(t2.cashtosafe, 0) - coalesce(t2.cashfromsafe, 0)) FROM tillreconciliation t2 WHERE t2.locationid = m.locationid AND t2.tillreconciliationid <= m.tillreconciliationid))::numeric,
    (coalesce((SELECT sum(coalesce(t2.cashtosafe, 0) - coalesce(t2.cashfromsafe, 0)) FROM tillreconciliation t2 WHERE t2.locationid = m.locationid AND t2.tillreconciliationid < m.tillreconciliationid), 0))::numeric,
    ('TR' || m.tillreconciliationid || coalesce(' - ' || (SELECT l.locationname FROM location l WHERE l.locationid = m.locationid), ''))::varchar,
    m.tillreconciliationid::int,
    r.total::numeric,
    (coalesce((SELECT sum(s.nettotalincvat) FROM salesorder s WHERE s.salelocationid = m.locationid AND s.orderstatusid IN (4, 5, 6, 7) AND s.confirmeddatetime > coalesce(w.prevdatetime, '-infinity') AND s.confirmeddatetime <= coalesce(m.confirmeddatetime, localtimestamp)), 0))::numeric,
    r.voucher::numeric,
    (coalesce((SELECT sum(l.linepriceincvat) FROM salesorderline l JOIN salesorder s ON s.salesorderid = l.salesorderid WHERE l.producttypeid = 4 AND s.salelocationid = m.locationid AND s.orderstatusid IN (4, 5, 6, 7) AND s.confirmeddatetime > coalesce(w.prevdatetime, '-infinity') AND s.confirmeddatetime <= coalesce(m.confirmeddatetime, localtimestamp)), 0))::numeric
  FROM tillreconciliation m
  LEFT JOIN location m_locationid ON m_locationid.locationid = m.locationid
  -- The period runs from the location's previous reconciliation's confirmation to this one's confirmation (or now).
  CROSS JOIN LATERAL (SELECT max(coalesce(t2.confirmeddatetime, t2.addeddatetime)) AS prevdatetime FROM tillreconciliation t2
                      WHERE t2.locationid = m.locationid AND t2.tillreconciliationid < m.tillreconciliationid) w
  -- The opening balances are the floats the previous reconciliation left, as the screen computes floats:
  -- cash actual - banked - to safe + from safe, cheques actual - banked.
  LEFT JOIN LATERAL (SELECT coalesce(t2.cashactualbalance, 0) - coalesce(t2.cashbanked, 0) - coalesce(t2.cashtosafe, 0) + coalesce(t2.cashfromsafe, 0) AS cashfloat,
                            coalesce(t2.chequesactualbalance, 0) - coalesce(t2.chequesbanked, 0) AS chequesfloat
                     FROM tillreconciliation t2 WHERE t2.locationid = m.locationid AND t2.tillreconciliationid < m.tillreconciliationid
                     ORDER BY t2.tillreconciliationid DESC LIMIT 1) p ON true
  CROSS JOIN LATERAL (SELECT coalesce(sum(a.amt) FILTER (WHERE a.paymentmethodid = 1), 0) AS cash,
                             coalesce(sum(a.amt) FILTER (WHERE a.paymentmethodid = 2), 0) AS card,
                             coalesce(sum(a.amt) FILTER (WHERE a.paymentmethodid = 3), 0) AS cheque,
                             coalesce(sum(a.amt) FILTER (WHERE a.paymentmethodid = 5), 0) AS voucher,
                             coalesce(sum(a.amt), 0) AS total
                      FROM (SELECT cr.paymentmethodid, CASE WHEN cr.ispayment THEN -cr.receiptamt ELSE cr.receiptamt END AS amt
                            FROM clientreceipt cr WHERE cr.locationid = m.locationid AND cr.receiptdatetime > coalesce(w.prevdatetime, '-infinity')
                              AND cr.receiptdatetime <= coalesce(m.confirmeddatetime, localtimestamp)) a) r
  WHERE (p_tillreconciliationid IS NULL OR m.tillreconciliationid = p_tillreconciliationid)
  ORDER BY m.tillreconciliationid DESC
$$;

CREATE FUNCTION usp_gettillreconciliation_list(p_reconciliationdatefrom timestamp DEFAULT NULL, p_reconciliationdateto timestamp DEFAULT NULL, p_locationid int DEFAULT NULL)
RETURNS TABLE ("ADDEDBYINITIALS" varchar, "ADDEDDATETIME" timestamp, "CARDSACTUALBALANCE" numeric, "CARDSWRITEOFF" numeric, "CASHBANKED" numeric, "CASHWRITEOFF" numeric, "CHEQUESBANKED" numeric, "CHEQUESWRITEOFF" numeric, "CONFIRMEDBYINITIALS" varchar, "CONFIRMEDBYUID" int, "CONFIRMEDDATETIME" timestamp, "LOCATIONID" int, "LOCATIONNAME" varchar, "TILLRECONCILIATIONID" int, "TOTALRECEIPTS" numeric, "TOTALSALES" numeric)
LANGUAGE sql STABLE AS $$
  SELECT ((SELECT u.userinitials FROM dbuser u WHERE u.dbuserid = m.addedbyuid))::varchar,
    m.addeddatetime::timestamp,
    m.cardsactualbalance::numeric,
    d."CARDSWRITEOFF"::numeric,
    m.cashbanked::numeric,
    d."CASHWRITEOFF"::numeric,
    m.chequesbanked::numeric,
    d."CHEQUESWRITEOFF"::numeric,
    ((SELECT u.userinitials FROM dbuser u WHERE u.dbuserid = m.confirmedbyuid))::varchar,
    m.confirmedbyuid::int,
    m.confirmeddatetime::timestamp,
    m.locationid::int,
    m_locationid.locationname::varchar,
    m.tillreconciliationid::int,
    (coalesce((SELECT sum(CASE WHEN r.ispayment THEN -r.receiptamt ELSE r.receiptamt END) FROM clientreceipt r WHERE r.locationid = m.locationid AND r.receiptdatetime > coalesce((SELECT max(coalesce(t2.confirmeddatetime, t2.addeddatetime)) FROM tillreconciliation t2 WHERE t2.locationid = m.locationid AND t2.tillreconciliationid < m.tillreconciliationid), '-infinity') AND r.receiptdatetime <= coalesce(m.confirmeddatetime, localtimestamp)), 0))::numeric,
    (coalesce((SELECT sum(s.nettotalincvat) FROM salesorder s WHERE s.salelocationid = m.locationid AND s.orderstatusid IN (4, 5, 6, 7) AND s.confirmeddatetime > coalesce((SELECT max(coalesce(t2.confirmeddatetime, t2.addeddatetime)) FROM tillreconciliation t2 WHERE t2.locationid = m.locationid AND t2.tillreconciliationid < m.tillreconciliationid), '-infinity') AND s.confirmeddatetime <= coalesce(m.confirmeddatetime, localtimestamp)), 0))::numeric
  FROM tillreconciliation m
  LEFT JOIN location m_locationid ON m_locationid.locationid = m.locationid
  CROSS JOIN LATERAL usp_gettillreconciliation(m.tillreconciliationid) d
  WHERE (p_reconciliationdatefrom IS NULL OR m.addeddatetime >= p_reconciliationdatefrom::date)
    AND (p_reconciliationdateto IS NULL OR m.addeddatetime < p_reconciliationdateto::date + 1)
    AND (p_locationid IS NULL OR m.locationid = p_locationid)
  ORDER BY m.tillreconciliationid DESC
$$;

CREATE FUNCTION usp_getvariety(p_dbsearchtext varchar DEFAULT NULL)
RETURNS TABLE ("ACTIVEPRODUCTCOUNT" int, "INACTIVEPRODUCTCOUNT" int, "PARENTVARIETYID" int, "VARIETYID" int, "VARIETYNAME" varchar)
LANGUAGE sql STABLE AS $$
  SELECT ((SELECT count(*) FROM productvariety x JOIN product p ON p.productid = x.productid WHERE x.varietyid = m.varietyid AND coalesce(p.isactive, false)))::int,
    ((SELECT count(*) FROM productvariety x JOIN product p ON p.productid = x.productid WHERE x.varietyid = m.varietyid AND NOT coalesce(p.isactive, false)))::int,
    m.parentvarietyid::int,
    m.varietyid::int,
    m.varietyname::varchar
  FROM variety m
  WHERE (p_dbsearchtext IS NULL OR concat_ws(' ', m.varietyname) ILIKE '%' || p_dbsearchtext || '%')
  ORDER BY m.varietyname
$$;

CREATE FUNCTION usp_getvatrate(p_iscurrent boolean DEFAULT NULL, p_vattypeid int DEFAULT NULL, p_isstandard boolean DEFAULT NULL)
RETURNS TABLE ("DATEFROM" date, "DATETO" date, "ISCURRENT" boolean, "ISSTANDARD" boolean, "VATRATE" numeric, "VATRATEID" int, "VATTYPEID" int)
LANGUAGE sql STABLE AS $$
  SELECT m.datefrom::date,
    m.dateto::date,
    (coalesce(m.datefrom, '-infinity') <= current_date AND coalesce(m.dateto, 'infinity') >= current_date)::boolean,
    (m.vattypeid = 1)::boolean,
    m.vatrate::numeric,
    m.vatrateid::int,
    m.vattypeid::int
  FROM vatrate m
  WHERE (NOT coalesce(p_iscurrent, false) OR (coalesce(m.datefrom, '-infinity') <= current_date AND coalesce(m.dateto, 'infinity') >= current_date))
    AND (p_vattypeid IS NULL OR m.vattypeid = p_vattypeid)
    AND (NOT coalesce(p_isstandard, false) OR m.vattypeid = 1)
  ORDER BY m.vatrateid DESC
$$;

CREATE FUNCTION usp_savetillreconciliation(p_cardsactualbalance numeric DEFAULT NULL, p_cashactualbalance numeric DEFAULT NULL, p_cashbanked numeric DEFAULT NULL, p_cashfromsafe numeric DEFAULT NULL, p_cashspent numeric DEFAULT NULL, p_cashtosafe numeric DEFAULT NULL, p_chequesactualbalance numeric DEFAULT NULL, p_chequesbanked numeric DEFAULT NULL, p_notes varchar DEFAULT NULL, INOUT p_tillreconciliationid int DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF coalesce(p_tillreconciliationid, 0) = 0 THEN
    INSERT INTO tillreconciliation (cardsactualbalance, cashactualbalance, cashbanked, cashfromsafe, cashspent, cashtosafe, chequesactualbalance, chequesbanked, notes, addedbyuid)
    VALUES (p_cardsactualbalance, p_cashactualbalance, p_cashbanked, p_cashfromsafe, p_cashspent, p_cashtosafe, p_chequesactualbalance, p_chequesbanked, p_notes, fn_currentdbuserid()) RETURNING tillreconciliationid INTO p_tillreconciliationid;
  ELSE
    UPDATE tillreconciliation SET cardsactualbalance = p_cardsactualbalance, cashactualbalance = p_cashactualbalance, cashbanked = p_cashbanked, cashfromsafe = p_cashfromsafe, cashspent = p_cashspent, cashtosafe = p_cashtosafe, chequesactualbalance = p_chequesactualbalance, chequesbanked = p_chequesbanked, notes = p_notes
    WHERE tillreconciliationid = p_tillreconciliationid;
    IF NOT FOUND THEN
      RAISE EXCEPTION '*The till reconciliation no longer exists';
    END IF;
  END IF;
END $$;

CREATE FUNCTION usp_savetitle(INOUT p_titleid int DEFAULT NULL, p_titlename varchar DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF coalesce(trim(p_titlename), '') = '' THEN
    RAISE EXCEPTION '*Title is required';
  END IF;
  IF coalesce(p_titleid, 0) = 0 OR NOT EXISTS (SELECT 1 FROM title WHERE titleid = p_titleid) THEN
    INSERT INTO title (titlename)
    VALUES (p_titlename) RETURNING titleid INTO p_titleid;
  ELSE
    UPDATE title SET titlename = p_titlename
    WHERE titleid = p_titleid;
  END IF;
END $$;

CREATE FUNCTION usp_savevariety(p_parentvarietyid int DEFAULT NULL, INOUT p_varietyid int DEFAULT NULL, p_varietyname varchar DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF coalesce(p_varietyid, 0) = 0 THEN
    INSERT INTO variety (parentvarietyid, varietyname)
    VALUES (p_parentvarietyid, p_varietyname) RETURNING varietyid INTO p_varietyid;
  ELSE
    UPDATE variety SET parentvarietyid = p_parentvarietyid, varietyname = p_varietyname
    WHERE varietyid = p_varietyid;
    IF NOT FOUND THEN
      RAISE EXCEPTION '*The variety no longer exists';
    END IF;
  END IF;
END $$;

CREATE FUNCTION usp_savevatrate(p_datefrom timestamp DEFAULT NULL, p_dateto timestamp DEFAULT NULL, p_vatrate numeric DEFAULT NULL, INOUT p_vatrateid int DEFAULT NULL, p_vattypeid int DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF coalesce(p_vatrateid, 0) = 0 THEN
    INSERT INTO vatrate (datefrom, dateto, vatrate, vattypeid)
    VALUES (p_datefrom::date, p_dateto::date, p_vatrate, p_vattypeid) RETURNING vatrateid INTO p_vatrateid;
  ELSE
    UPDATE vatrate SET datefrom = p_datefrom::date, dateto = p_dateto::date, vatrate = p_vatrate, vattypeid = p_vattypeid
    WHERE vatrateid = p_vatrateid;
    IF NOT FOUND THEN
      RAISE EXCEPTION '*The vatrate no longer exists';
    END IF;
  END IF;
END $$;

CREATE FUNCTION usp_savevattype(p_sortorder int DEFAULT NULL, INOUT p_vattypeid int DEFAULT NULL, p_vattypename varchar DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF coalesce(p_vattypeid, 0) = 0 THEN
    INSERT INTO vattype (sortorder, vattypename)
    VALUES (p_sortorder, p_vattypename) RETURNING vattypeid INTO p_vattypeid;
  ELSE
    UPDATE vattype SET sortorder = p_sortorder, vattypename = p_vattypename
    WHERE vattypeid = p_vattypeid;
    IF NOT FOUND THEN
      RAISE EXCEPTION '*The vattype no longer exists';
    END IF;
  END IF;
END $$;

CREATE FUNCTION usp_savewoocommerceimport_category(p_categoryname varchar DEFAULT NULL, p_parentwoocommercecategoryid int DEFAULT NULL, INOUT p_woocommercecategoryid int DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF p_woocommercecategoryid IS NULL THEN
    RAISE EXCEPTION '*Please select the woo commerce category';
  END IF;
  UPDATE woocommerceimport_category SET categoryname = p_categoryname, parentwoocommercecategoryid = p_parentwoocommercecategoryid WHERE woocommercecategoryid = p_woocommercecategoryid;
  IF NOT FOUND THEN
    INSERT INTO woocommerceimport_category (categoryname, parentwoocommercecategoryid, woocommercecategoryid) VALUES (p_categoryname, p_parentwoocommercecategoryid, p_woocommercecategoryid);
  END IF;
END $$;

CREATE FUNCTION usp_savewoocommerceimport_product(p_name varchar DEFAULT NULL, p_producttext varchar DEFAULT NULL, p_sku varchar DEFAULT NULL, p_status varchar DEFAULT NULL, p_type varchar DEFAULT NULL, INOUT p_woocommerceproductid int DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF p_woocommerceproductid IS NULL THEN
    RAISE EXCEPTION '*Please select the woo commerce product';
  END IF;
  UPDATE woocommerceimport_product SET name = p_name, producttext = p_producttext, sku = p_sku, status = p_status, type = p_type WHERE woocommerceproductid = p_woocommerceproductid;
  IF NOT FOUND THEN
    INSERT INTO woocommerceimport_product (name, producttext, sku, status, type, woocommerceproductid) VALUES (p_name, p_producttext, p_sku, p_status, p_type, p_woocommerceproductid);
  END IF;
END $$;

CREATE FUNCTION usp_savewoocommerceimport_tag(p_tagname varchar DEFAULT NULL, INOUT p_woocommercetagid int DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF p_woocommercetagid IS NULL THEN
    RAISE EXCEPTION '*Please select the woo commerce tag';
  END IF;
  UPDATE woocommerceimport_tag SET tagname = p_tagname WHERE woocommercetagid = p_woocommercetagid;
  IF NOT FOUND THEN
    INSERT INTO woocommerceimport_tag (tagname, woocommercetagid) VALUES (p_tagname, p_woocommercetagid);
  END IF;
END $$;
