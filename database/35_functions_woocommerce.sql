-- WooCommerce link (Jobs WooCommerceExport, WooCommerceSalesOrderImport through Helpers/WooCommerce): the import
-- tables mirror the shop's tags, categories and products; the export tables hold what the shop should show
-- (WooCommerceExport_Refresh) and what was last sent, from which WooCommerceExport_Calc sets each row's add,
-- update or remove flag; the import log follows each shop order through its import steps.

CREATE FUNCTION usp_processwoocommerceimport_cleartag()
RETURNS void LANGUAGE sql AS $$ DELETE FROM woocommerceimport_tag $$;

CREATE FUNCTION usp_processwoocommerceimport_clearcategory()
RETURNS void LANGUAGE sql AS $$ DELETE FROM woocommerceimport_category $$;

CREATE FUNCTION usp_processwoocommerceimport_clearproduct()
RETURNS void LANGUAGE sql AS $$ DELETE FROM woocommerceimport_product $$;

-- The content of an export product that the shop shows, its categories and tags among it (with the shop's IDs of
-- them) and its attributes; a change means the product needs an update.
CREATE OR REPLACE FUNCTION fn_woocommerce_producthash(e woocommerceexport_product) RETURNS varchar
LANGUAGE sql STABLE AS $$
  SELECT md5(concat_ws('|', e.sku, e.name, e.description, e.shortdescription, e.regularprice, e.stockquantity, e.status,
    e.taxstatus, (SELECT concat_ws('/', p.productcategoryid, p.productsubcategoryid) FROM product p WHERE p.productid = e.productid),
    (SELECT string_agg(c.woocommercecategoryid::varchar, ',' ORDER BY c.levelno) FROM product p JOIN woocommerceexport_category c
       ON (c.levelno = 1 AND c.productcategoryid = p.productcategoryid) OR (c.levelno = 2 AND c.productsubcategoryid = p.productsubcategoryid)
     WHERE p.productid = e.productid),
    (SELECT string_agg(i.producttagid || ':' || coalesce(t.woocommercetagid::varchar, ''), ',' ORDER BY i.producttagid) FROM producttagitem i
     LEFT JOIN woocommerceexport_producttag t ON t.producttagid = i.producttagid WHERE i.productid = e.productid),
    (SELECT string_agg(a."ATTRIBUTENAME" || '=' || a."ATTRIBUTEVALUE", ',') FROM usp_getwoocommerceexport_productattribute(e.exportproductid) a)))::varchar
$$;

-- What the shop should hold: every product listed for the web, duty paid and in bond, with its price and
-- the stock of the shop's duty paid or bonded location (in bond by the case, as its shop orders are imported),
-- taxed duty paid at the product's VAT rate;
-- the categories (product categories, then their sub-categories) and the tags.
CREATE FUNCTION usp_processwoocommerceexport_refresh()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE v_dp int; v_ib int; n int;
BEGIN
  SELECT woocommercedutypaidlocationid, woocommercebondedlocationid INTO v_dp, v_ib FROM config ORDER BY configid LIMIT 1;
  -- Duty Paid Web List? when listed always, or listed while in stock and the duty paid location holds some; Bonded Web
  -- List? when listed either way and the bonded location holds a case or more in bond (stock the shop would show, as below).
  UPDATE product p SET iswebdutypaid = w.isdutypaid, iswebbonded = w.isbonded
  FROM (SELECT x.productid,
          coalesce(x.iswebalways, false) OR coalesce(x.iswebifstock, false)
            AND coalesce(sum(cs.stockqty) FILTER (WHERE sl.locationid = v_dp AND cs.stocktypeid = 1), 0) >= 1 AS isdutypaid,
          (coalesce(x.iswebalways, false) OR coalesce(x.iswebifstock, false))
            AND coalesce(sum(cs.stockqty) FILTER (WHERE sl.locationid = v_ib AND cs.stocktypeid = 3), 0)
              >= coalesce((SELECT pt.defaultclientbatchsize FROM producttype pt WHERE pt.producttypeid = x.producttypeid), 12) AS isbonded
        FROM product x LEFT JOIN currentstock cs ON cs.productid = x.productid AND cs.clientid IS NULL
        LEFT JOIN stocklocation sl ON sl.stocklocationid = cs.stocklocationid
        GROUP BY x.productid) w
  WHERE w.productid = p.productid AND (p.iswebdutypaid IS DISTINCT FROM w.isdutypaid OR p.iswebbonded IS DISTINCT FROM w.isbonded);
  INSERT INTO woocommerceexport_product AS e (productid, isbonded, sku, name, description, shortdescription, regularprice,
    stockquantity, status, taxstatus, isweb)
  SELECT p.productid, b.isbonded,
    coalesce(nullif(p.productcode, ''), 'P' || p.productid) || CASE WHEN b.isbonded THEN '-IB' ELSE '' END,
    concat_ws(' ', pr.producername, p.productname, p.vintage::varchar) || CASE WHEN b.isbonded THEN ' (In Bond)' ELSE '' END,
    p.longtastingnote, p.shorttastingnote,
    (SELECT pp.itemprice * CASE WHEN b.isbonded THEN coalesce(pt.defaultclientbatchsize, 12) ELSE 1 END FROM productprice pp
     WHERE pp.productpriceid = CASE WHEN b.isbonded THEN p.bondedproductpriceid ELSE p.retailproductpriceid END),
    greatest(floor(coalesce((SELECT sum(cs.stockqty) FROM currentstock cs JOIN stocklocation sl ON sl.stocklocationid = cs.stocklocationid
                             WHERE cs.productid = p.productid AND cs.clientid IS NULL AND sl.locationid = CASE WHEN b.isbonded THEN v_ib ELSE v_dp END
                               AND cs.stocktypeid = CASE WHEN b.isbonded THEN 3 ELSE 1 END), 0)
                   / CASE WHEN b.isbonded THEN coalesce(pt.defaultclientbatchsize, 12) ELSE 1 END), 0)::int,
    'publish', CASE WHEN b.isbonded OR fn_vatrate(p.vattypeid) = 0 THEN 'none' ELSE 'taxable' END, false
  FROM product p
  CROSS JOIN (VALUES (false), (true)) b (isbonded)
  LEFT JOIN producer pr ON pr.producerid = p.producerid
  LEFT JOIN producttype pt ON pt.producttypeid = p.producttypeid
  WHERE CASE WHEN b.isbonded THEN coalesce(p.iswebbonded, false) ELSE coalesce(p.iswebdutypaid, false) END
     OR EXISTS (SELECT 1 FROM woocommerceexport_product x WHERE x.productid = p.productid AND x.isbonded = b.isbonded)
  ON CONFLICT (productid, isbonded) DO UPDATE SET sku = excluded.sku, name = excluded.name, description = excluded.description,
    shortdescription = excluded.shortdescription, regularprice = excluded.regularprice, stockquantity = excluded.stockquantity,
    status = excluded.status, taxstatus = excluded.taxstatus;
  -- Listed when active and its Duty Paid or Bonded Web List? is set.
  UPDATE woocommerceexport_product e SET isweb = coalesce(p.isactive, true)
      AND CASE WHEN e.isbonded THEN coalesce(p.iswebbonded, false) ELSE coalesce(p.iswebdutypaid, false) END
  FROM product p WHERE p.productid = e.productid;
  DELETE FROM woocommerceexport_product WHERE NOT isweb AND woocommerceproductid IS NULL;
  GET DIAGNOSTICS n = ROW_COUNT;

  INSERT INTO woocommerceexport_category (levelno, productcategoryid, categoryname)
  SELECT 1, c.productcategoryid, c.productcategoryname FROM productcategory c
  WHERE NOT EXISTS (SELECT 1 FROM woocommerceexport_category x WHERE x.levelno = 1 AND x.productcategoryid = c.productcategoryid);
  INSERT INTO woocommerceexport_category (levelno, productcategoryid, productsubcategoryid, categoryname)
  SELECT 2, s.productcategoryid, s.productsubcategoryid, s.productsubcategoryname FROM productsubcategory s
  WHERE NOT EXISTS (SELECT 1 FROM woocommerceexport_category x WHERE x.levelno = 2 AND x.productsubcategoryid = s.productsubcategoryid);
  UPDATE woocommerceexport_category x SET categoryname = c.productcategoryname
  FROM productcategory c WHERE x.levelno = 1 AND c.productcategoryid = x.productcategoryid;
  UPDATE woocommerceexport_category x SET categoryname = s.productsubcategoryname, productcategoryid = s.productcategoryid,
    parentcategoryid = (SELECT p.categoryid FROM woocommerceexport_category p WHERE p.levelno = 1 AND p.productcategoryid = s.productcategoryid)
  FROM productsubcategory s WHERE x.levelno = 2 AND s.productsubcategoryid = x.productsubcategoryid;

  INSERT INTO woocommerceexport_producttag (producttagid, tagname)
  SELECT t.producttagid, t.producttagname FROM producttag t
  ON CONFLICT (producttagid) DO UPDATE SET tagname = excluded.tagname;
  RAISE NOTICE 'WooCommerce export refreshed: % product(s) listed', (SELECT count(*) FROM woocommerceexport_product WHERE isweb);
END $$;

-- The add, update and remove flags: a row the shop already has (by SKU, name) takes the shop's ID, and one whose ID the
-- shop no longer holds (none came back from it) is added again, a product, category or tag alike; a listed row that
-- the shop holds in another status (a removal leaves it draft) is sent again, and one that is no longer listed is
-- removed once, while the shop does not yet hold it as draft.
CREATE FUNCTION usp_processwoocommerceexport_calc()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE v_levelno int;
BEGIN
  UPDATE woocommerceexport_product e SET woocommerceproductid = NULL WHERE e.woocommerceproductid IS NOT NULL
    AND NOT EXISTS (SELECT 1 FROM woocommerceimport_product i WHERE i.woocommerceproductid = e.woocommerceproductid);
  UPDATE woocommerceexport_category e SET woocommercecategoryid = NULL WHERE e.woocommercecategoryid IS NOT NULL
    AND NOT EXISTS (SELECT 1 FROM woocommerceimport_category i WHERE i.woocommercecategoryid = e.woocommercecategoryid);
  UPDATE woocommerceexport_producttag e SET woocommercetagid = NULL WHERE e.woocommercetagid IS NOT NULL
    AND NOT EXISTS (SELECT 1 FROM woocommerceimport_tag i WHERE i.woocommercetagid = e.woocommercetagid);
  UPDATE woocommerceexport_product e SET woocommerceproductid = i.woocommerceproductid, prevname = coalesce(e.prevname, i.name)
  FROM woocommerceimport_product i WHERE e.woocommerceproductid IS NULL AND i.sku = e.sku;
  UPDATE woocommerceexport_product e SET
    isadd = e.isweb AND e.woocommerceproductid IS NULL,
    isupdate = e.isweb AND e.woocommerceproductid IS NOT NULL AND (e.senthash IS DISTINCT FROM fn_woocommerce_producthash(e)
      OR EXISTS (SELECT 1 FROM woocommerceimport_product i WHERE i.woocommerceproductid = e.woocommerceproductid AND i.status <> e.status)),
    isremove = NOT e.isweb AND e.woocommerceproductid IS NOT NULL
      AND NOT EXISTS (SELECT 1 FROM woocommerceimport_product i WHERE i.woocommerceproductid = e.woocommerceproductid AND i.status = 'draft');
  -- Level by level, so a sub-category is matched under the parent matched just before.
  FOR v_levelno IN SELECT DISTINCT levelno FROM woocommerceexport_category ORDER BY 1 LOOP
    UPDATE woocommerceexport_category e SET woocommercecategoryid = i.woocommercecategoryid, prevcategoryname = coalesce(e.prevcategoryname, i.categoryname),
      prevparentwoocommercecategoryid = i.parentwoocommercecategoryid
    FROM woocommerceimport_category i WHERE e.levelno = v_levelno AND e.woocommercecategoryid IS NULL AND lower(i.categoryname) = lower(e.categoryname)
      AND coalesce(i.parentwoocommercecategoryid, 0) = coalesce((SELECT p.woocommercecategoryid FROM woocommerceexport_category p
                                                                WHERE p.categoryid = e.parentcategoryid), 0);
  END LOOP;
  UPDATE woocommerceexport_producttag e SET woocommercetagid = i.woocommercetagid, prevtagname = coalesce(e.prevtagname, i.tagname)
  FROM woocommerceimport_tag i WHERE e.woocommercetagid IS NULL AND lower(i.tagname) = lower(e.tagname);
  RAISE NOTICE 'WooCommerce export: % product(s) to add, % to update, % to remove',
    (SELECT count(*) FROM woocommerceexport_product WHERE isadd), (SELECT count(*) FROM woocommerceexport_product WHERE isupdate),
    (SELECT count(*) FROM woocommerceexport_product WHERE isremove);
END $$;

CREATE FUNCTION usp_getwoocommerceexport_tag()
RETURNS TABLE ("TAGID" int, "TAGNAME" varchar, "PREVTAGNAME" varchar, "WOOCOMMERCETAGID" int, "ISADD" boolean, "ISUPDATE" boolean)
LANGUAGE sql STABLE AS $$
  SELECT tagid, tagname, coalesce(prevtagname, tagname), woocommercetagid, woocommercetagid IS NULL,
    woocommercetagid IS NOT NULL AND prevtagname IS DISTINCT FROM tagname
  FROM woocommerceexport_producttag
  WHERE woocommercetagid IS NULL OR prevtagname IS DISTINCT FROM tagname
  ORDER BY tagid
$$;

-- The categories to send at one level, a parent only once the shop has it. The parent is the shop's ID, 0 for
-- none, as the shop gives it back.
CREATE FUNCTION usp_getwoocommerceexport_category(p_levelno int DEFAULT NULL)
RETURNS TABLE ("CATEGORYID" int, "LEVELNO" int, "CATEGORYNAME" varchar, "PREVCATEGORYNAME" varchar, "WOOCOMMERCECATEGORYID" int,
  "PARENTWOOCOMMERCECATEGORYID" int, "PREVPARENTWOOCOMMERCECATEGORYID" int, "ISADD" boolean, "ISUPDATE" boolean)
LANGUAGE sql STABLE AS $$
  SELECT c.categoryid, c.levelno, c.categoryname, coalesce(c.prevcategoryname, c.categoryname), c.woocommercecategoryid,
    coalesce(p.woocommercecategoryid, 0), coalesce(c.prevparentwoocommercecategoryid, 0), c.woocommercecategoryid IS NULL,
    c.woocommercecategoryid IS NOT NULL AND (c.prevcategoryname IS DISTINCT FROM c.categoryname
      OR coalesce(c.prevparentwoocommercecategoryid, 0) <> coalesce(p.woocommercecategoryid, 0))
  FROM woocommerceexport_category c LEFT JOIN woocommerceexport_category p ON p.categoryid = c.parentcategoryid
  WHERE (p_levelno IS NULL OR c.levelno = p_levelno)
    AND (c.parentcategoryid IS NULL OR p.woocommercecategoryid IS NOT NULL)
    AND (c.woocommercecategoryid IS NULL OR c.prevcategoryname IS DISTINCT FROM c.categoryname
         OR coalesce(c.prevparentwoocommercecategoryid, 0) <> coalesce(p.woocommercecategoryid, 0))
  ORDER BY c.categoryid
$$;

CREATE FUNCTION usp_getwoocommerceexport_product()
RETURNS TABLE ("EXPORTPRODUCTID" int, "PRODUCTID" int, "WOOCOMMERCEPRODUCTID" int, "SKU" varchar, "NAME" varchar,
  "PREVNAME" varchar, "DESCRIPTION" varchar, "SHORTDESCRIPTION" varchar, "REGULARPRICE" numeric, "STOCKQUANTITY" int,
  "TAXSTATUS" varchar, "STATUS" varchar, "ISADD" boolean, "ISUPDATE" boolean, "ISREMOVE" boolean, "ISBONDED" boolean)
LANGUAGE sql STABLE AS $$
  SELECT exportproductid, productid, woocommerceproductid, sku, name, coalesce(prevname, name), coalesce(description, ''),
    coalesce(shortdescription, ''), regularprice, stockquantity, taxstatus, status, isadd, isupdate, isremove, isbonded
  FROM woocommerceexport_product WHERE isadd OR isupdate OR isremove
  ORDER BY exportproductid
$$;

-- The attributes shown on the shop's product page.
CREATE FUNCTION usp_getwoocommerceexport_productattribute(p_exportproductid int DEFAULT NULL)
RETURNS TABLE ("EXPORTPRODUCTID" int, "ATTRIBUTENAME" varchar, "ATTRIBUTEVALUE" varchar)
LANGUAGE sql STABLE AS $$
  SELECT e.exportproductid, a.name::varchar, a.value::varchar
  FROM woocommerceexport_product e JOIN product p ON p.productid = e.productid
  CROSS JOIN LATERAL (VALUES
    (1, 'Producer', (SELECT producername FROM producer WHERE producerid = p.producerid)),
    (2, 'Region', (SELECT regionname FROM region WHERE regionid = p.regionid)),
    (3, 'Vintage', p.vintage::varchar),
    (4, 'Colour', (SELECT colourname FROM colour WHERE colourid = p.colourid)),
    (5, 'Grape', (SELECT string_agg(v.varietyname, ', ' ORDER BY pv.sortorder) FROM productvariety pv JOIN variety v ON v.varietyid = pv.varietyid
                  WHERE pv.productid = p.productid)),
    (6, 'Strength', trim_scale(p.productstrength * 100) || '%'),
    (7, 'Volume', trim_scale(p.productvolume * 100) || 'cl')) a (sortorder, name, value)
  WHERE e.exportproductid = p_exportproductid AND a.value IS NOT NULL
  ORDER BY a.sortorder
$$;

CREATE FUNCTION usp_getwoocommerceexport_productcategory(p_exportproductid int DEFAULT NULL)
RETURNS TABLE ("EXPORTPRODUCTID" int, "WOOCOMMERCECATEGORYID" int)
LANGUAGE sql STABLE AS $$
  SELECT e.exportproductid, c.woocommercecategoryid
  FROM woocommerceexport_product e JOIN product p ON p.productid = e.productid
  JOIN woocommerceexport_category c ON (c.levelno = 1 AND c.productcategoryid = p.productcategoryid)
                                    OR (c.levelno = 2 AND c.productsubcategoryid = p.productsubcategoryid)
  WHERE e.exportproductid = p_exportproductid AND c.woocommercecategoryid IS NOT NULL
  ORDER BY c.levelno
$$;

CREATE FUNCTION usp_getwoocommerceexport_producttag(p_exportproductid int DEFAULT NULL)
RETURNS TABLE ("EXPORTPRODUCTID" int, "WOOCOMMERCETAGID" int)
LANGUAGE sql STABLE AS $$
  SELECT e.exportproductid, t.woocommercetagid
  FROM woocommerceexport_product e JOIN producttagitem i ON i.productid = e.productid
  JOIN woocommerceexport_producttag t ON t.producttagid = i.producttagid
  WHERE e.exportproductid = p_exportproductid AND t.woocommercetagid IS NOT NULL
  ORDER BY i.sortorder
$$;

-- The product a shop order line's SKU stands for, and whether it is sold duty paid or in bond;
-- a SKU of no product gives a row with no product, neither duty paid nor bonded.
CREATE FUNCTION usp_getwoocommerceexport_productbysku(p_sku varchar DEFAULT NULL)
RETURNS TABLE ("PRODUCTID" int, "SKU" varchar, "ISBONDED" boolean, "ISDUTYPAID" boolean, "CASESIZE" int)
LANGUAGE sql STABLE AS $$
  SELECT e.productid, e.sku, e.isbonded, NOT e.isbonded, coalesce(t.defaultclientbatchsize, 12)
  FROM woocommerceexport_product e JOIN product p ON p.productid = e.productid
  LEFT JOIN producttype t ON t.producttypeid = p.producttypeid
  WHERE lower(e.sku) = lower(p_sku)
  UNION ALL
  SELECT NULL, p_sku, false, false, NULL
  ORDER BY 1 NULLS LAST
  LIMIT 1
$$;

CREATE FUNCTION usp_processwoocommerceexport_tagsent(p_tagid int DEFAULT NULL, p_woocommercetagid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  UPDATE woocommerceexport_producttag SET woocommercetagid = p_woocommercetagid, prevtagname = tagname, issent = true
  WHERE tagid = p_tagid;
END $$;

CREATE FUNCTION usp_processwoocommerceexport_categorysent(p_categoryid int DEFAULT NULL, p_woocommercecategoryid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  UPDATE woocommerceexport_category c SET woocommercecategoryid = p_woocommercecategoryid, prevcategoryname = c.categoryname,
    prevparentwoocommercecategoryid = (SELECT p.woocommercecategoryid FROM woocommerceexport_category p WHERE p.categoryid = c.parentcategoryid),
    issent = true
  WHERE c.categoryid = p_categoryid;
END $$;

-- A product sent: added or updated it keeps the shop's ID and what was sent; removed it is forgotten.
CREATE FUNCTION usp_processwoocommerceexport_productsent(p_exportproductid int DEFAULT NULL, p_woocommerceproductid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  IF EXISTS (SELECT 1 FROM woocommerceexport_product WHERE exportproductid = p_exportproductid AND isremove) THEN
    DELETE FROM woocommerceexport_product WHERE exportproductid = p_exportproductid;
  ELSE
    UPDATE woocommerceexport_product e SET woocommerceproductid = coalesce(p_woocommerceproductid, e.woocommerceproductid),
      prevname = e.name, senthash = fn_woocommerce_producthash(e), isadd = false, isupdate = false
    WHERE e.exportproductid = p_exportproductid;
  END IF;
END $$;

-- Import log --------------------------------------------------------------------------------------

-- Without a LogID a new log row for a shop order attempt; with one, the step flags given as true are set,
-- the client and line count kept and an error message recorded. A complete import counts as read.
CREATE FUNCTION usp_processwoocommerceimport_log(p_clientid int DEFAULT NULL, p_errormessage varchar DEFAULT NULL,
  p_isclientreceiptsuccess boolean DEFAULT NULL, p_isclientsuccess boolean DEFAULT NULL,
  p_isinvoicecontactsuccess boolean DEFAULT NULL, p_issalesorderlinesuccess boolean DEFAULT NULL,
  p_issalesordersuccess boolean DEFAULT NULL, INOUT p_logid int DEFAULT NULL, p_salesorderwoocommerceid int DEFAULT NULL,
  p_salesorderwoocommerceno int DEFAULT NULL, p_woocommercecreateddatetime timestamp DEFAULT NULL,
  p_woocommercelineitemcount int DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF p_logid IS NULL THEN
    INSERT INTO woocommerceimport_log (addeddatetime, isread, woocommerceimportuid, clientid, errormessage, logtext,
      isclientreceiptsuccess, isclientsuccess, isinvoicecontactsuccess, issalesorderlinesuccess, issalesordersuccess, isretry,
      salesorderwoocommerceid, salesorderwoocommerceno, woocommercecreateddatetime, woocommercelineitemcount)
    VALUES (localtimestamp, false, coalesce((SELECT woocommerceimportuid FROM config ORDER BY configid LIMIT 1), fn_currentdbuserid()),
      p_clientid, p_errormessage, p_errormessage, coalesce(p_isclientreceiptsuccess, false), coalesce(p_isclientsuccess, false),
      coalesce(p_isinvoicecontactsuccess, false), coalesce(p_issalesorderlinesuccess, false), coalesce(p_issalesordersuccess, false),
      true, p_salesorderwoocommerceid, p_salesorderwoocommerceno, p_woocommercecreateddatetime, p_woocommercelineitemcount)
    RETURNING woocommerceimport_logid INTO p_logid;
  ELSE
    UPDATE woocommerceimport_log SET clientid = coalesce(p_clientid, clientid),
      errormessage = coalesce(p_errormessage, errormessage),
      logtext = coalesce(p_errormessage, logtext),
      isclientreceiptsuccess = isclientreceiptsuccess OR coalesce(p_isclientreceiptsuccess, false),
      isclientsuccess = isclientsuccess OR coalesce(p_isclientsuccess, false),
      isinvoicecontactsuccess = isinvoicecontactsuccess OR coalesce(p_isinvoicecontactsuccess, false),
      issalesorderlinesuccess = issalesorderlinesuccess OR coalesce(p_issalesorderlinesuccess, false),
      issalesordersuccess = issalesordersuccess OR coalesce(p_issalesordersuccess, false),
      woocommercelineitemcount = coalesce(p_woocommercelineitemcount, woocommercelineitemcount)
    WHERE woocommerceimport_logid = p_logid;
    IF NOT FOUND THEN
      RAISE EXCEPTION '*The WooCommerce import log % no longer exists', p_logid;
    END IF;
  END IF;
  UPDATE woocommerceimport_log SET isread = true, isretry = false
  WHERE woocommerceimport_logid = p_logid AND isclientreceiptsuccess AND isclientsuccess AND isinvoicecontactsuccess
    AND issalesorderlinesuccess AND issalesordersuccess;
END $$;

-- Marks a failed import for retry (or not); either way the user has seen it.
CREATE FUNCTION usp_processwoocommerceimport_logretry(p_isretry boolean DEFAULT NULL, INOUT p_logid int DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  UPDATE woocommerceimport_log SET isretry = coalesce(p_isretry, false), isread = true WHERE woocommerceimport_logid = p_logid;
  IF NOT FOUND THEN
    RAISE EXCEPTION '*The WooCommerce import log % no longer exists', p_logid;
  END IF;
END $$;

-- The latest log row of each shop order, with the sales order it made.
DROP VIEW IF EXISTS vw_woocommerceimport_lastlog;
CREATE VIEW vw_woocommerceimport_lastlog AS
  SELECT DISTINCT ON (l.salesorderwoocommerceid) l.*,
    l.isclientreceiptsuccess AND l.isclientsuccess AND l.isinvoicecontactsuccess AND l.issalesorderlinesuccess
      AND l.issalesordersuccess AS iscomplete,
    (SELECT s.salesorderid FROM salesorder s WHERE s.woocommerceid = l.salesorderwoocommerceid ORDER BY s.salesorderid DESC LIMIT 1) AS salesorderid
  FROM woocommerceimport_log l
  WHERE l.salesorderwoocommerceid IS NOT NULL
  ORDER BY l.salesorderwoocommerceid, l.woocommerceimport_logid DESC;

-- Every shop order already logged (a normal import leaves them out).
CREATE FUNCTION usp_getwoocommerceimport_loglist()
RETURNS TABLE ("SALESORDERWOOCOMMERCEID" int)
LANGUAGE sql STABLE AS $$
  SELECT DISTINCT salesorderwoocommerceid FROM woocommerceimport_log WHERE salesorderwoocommerceid IS NOT NULL ORDER BY 1
$$;

-- The shop orders whose last import is incomplete and marked for retry (or one order's last log).
CREATE FUNCTION usp_getwoocommerceimport_logretrylist(p_salesorderwoocommerceid int DEFAULT NULL)
RETURNS TABLE ("SALESORDERWOOCOMMERCEID" int, "CLIENTID" int, "INVOICECONTACTID" int, "SALESORDERID" int,
  "WOOCOMMERCELINEITEMCOUNT" int, "ISCLIENTSUCCESS" boolean, "ISINVOICECONTACTSUCCESS" boolean, "ISSALESORDERSUCCESS" boolean,
  "ISSALESORDERLINESUCCESS" boolean, "ISCLIENTRECEIPTSUCCESS" boolean)
LANGUAGE sql STABLE AS $$
  SELECT l.salesorderwoocommerceid, l.clientid,
    coalesce((SELECT s.ordercontactid FROM salesorder s WHERE s.salesorderid = l.salesorderid),
             (SELECT k.contactid FROM contact k WHERE k.clientid = l.clientid ORDER BY k.isinvoicecontact DESC NULLS LAST, k.contactid LIMIT 1)),
    l.salesorderid, l.woocommercelineitemcount, l.isclientsuccess, l.isinvoicecontactsuccess, l.issalesordersuccess,
    l.issalesorderlinesuccess, l.isclientreceiptsuccess
  FROM vw_woocommerceimport_lastlog l
  WHERE CASE WHEN p_salesorderwoocommerceid IS NULL THEN NOT l.iscomplete AND l.isretry
             ELSE l.salesorderwoocommerceid = p_salesorderwoocommerceid END
  ORDER BY l.salesorderwoocommerceid
$$;

-- The import log for the screen: every attempt, or only the orders whose last attempt failed.
CREATE FUNCTION usp_getwoocommerceimport_log(p_datefrom timestamp DEFAULT NULL, p_dateto timestamp DEFAULT NULL,
  p_iscurrenterror boolean DEFAULT false, p_salesorderwoocommerceno int DEFAULT NULL)
RETURNS TABLE ("LOGID" int, "IMPORTDATETIME" timestamp, "SALESORDERWOOCOMMERCEID" int, "SALESORDERWOOCOMMERCENO" int,
  "WOOCOMMERCECREATEDDATETIME" timestamp, "CLIENTID" int, "CLIENTNAME" varchar, "SALESORDERID" int, "SALESORDERNO" int,
  "ORDERSTATUSNAME" varchar, "STOCKTYPENAME" varchar, "SALELOCATIONID" int, "DISPATCHLOCATIONID" int,
  "SALESORDERLINETEXT" varchar, "ERRORMESSAGE" varchar, "ISCLIENTSUCCESS" boolean, "ISINVOICECONTACTSUCCESS" boolean,
  "ISSALESORDERSUCCESS" boolean, "ISSALESORDERLINESUCCESS" boolean, "ISCLIENTRECEIPTSUCCESS" boolean, "ISRETRY" boolean,
  "HASERROR" boolean, "ISCURRENTERROR" boolean, "HASCLIENT" boolean, "HASSALESORDER" boolean, "CANRETRY" boolean,
  "CANADDSALESORDER" boolean, "TRAFFICLIGHTID" int)
LANGUAGE sql STABLE AS $$
  SELECT l.woocommerceimport_logid, l.addeddatetime, l.salesorderwoocommerceid, l.salesorderwoocommerceno,
    l.woocommercecreateddatetime, l.clientid, c.clientname, s.salesorderid, s.salesorderid, st.orderstatusname,
    t.stocktypename, s.salelocationid, s.dispatchlocationid,
    (SELECT count(*) FROM salesorderline sl WHERE sl.salesorderid = s.salesorderid) || ' of ' || coalesce(l.woocommercelineitemcount, 0) || ' line(s)',
    l.errormessage, l.isclientsuccess, l.isinvoicecontactsuccess, l.issalesordersuccess, l.issalesorderlinesuccess,
    l.isclientreceiptsuccess, l.isretry, NOT x.iscomplete, x.woocommerceimport_logid = l.woocommerceimport_logid AND NOT x.iscomplete,
    l.clientid IS NOT NULL, s.salesorderid IS NOT NULL,
    x.woocommerceimport_logid = l.woocommerceimport_logid AND NOT x.iscomplete AND NOT l.isretry,
    x.woocommerceimport_logid = l.woocommerceimport_logid AND NOT x.iscomplete AND s.salesorderid IS NULL AND l.clientid IS NOT NULL,
    CASE WHEN x.iscomplete THEN 1 WHEN l.isretry THEN 2 ELSE 3 END
  FROM woocommerceimport_log l
  JOIN vw_woocommerceimport_lastlog x ON x.salesorderwoocommerceid = l.salesorderwoocommerceid
  LEFT JOIN client c ON c.clientid = l.clientid
  LEFT JOIN salesorder s ON s.salesorderid = x.salesorderid
  LEFT JOIN salesorderstatus st ON st.orderstatusid = s.orderstatusid
  LEFT JOIN stocktype t ON t.stocktypeid = s.stocktypeid
  WHERE (p_datefrom IS NULL OR l.addeddatetime >= p_datefrom::date)
    AND (p_dateto IS NULL OR l.addeddatetime < p_dateto::date + 1)
    AND (p_salesorderwoocommerceno IS NULL OR l.salesorderwoocommerceno = p_salesorderwoocommerceno)
    AND (NOT coalesce(p_iscurrenterror, false) OR (x.woocommerceimport_logid = l.woocommerceimport_logid AND NOT x.iscomplete))
  ORDER BY l.woocommerceimport_logid DESC
$$;
