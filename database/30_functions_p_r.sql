-- Get, Save and Delete procedures of the business entities P to R (PickList, Producer, Product*, PurchaseOrder*, Region): Gets read the entity table
-- with its look-ups, Saves insert when the key is empty and update otherwise, Deletes refuse rows in use.
-- The Process procedures and the Gets that compute their columns are in 33_functions_orders_stock.sql.

CREATE FUNCTION usp_deletepicklist(p_picklistid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  IF EXISTS (SELECT 1 FROM movement WHERE picklistid = p_picklistid) THEN
    RAISE EXCEPTION '*This pick list is used by movement records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM purchaseorder WHERE relatedpicklistid = p_picklistid) THEN
    RAISE EXCEPTION '*This pick list is used by purchase order records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM salesorder WHERE relatedpicklistid = p_picklistid) THEN
    RAISE EXCEPTION '*This pick list is used by sales order records and cannot be deleted';
  END IF;
  DELETE FROM picklistitem WHERE picklistid = p_picklistid;
  DELETE FROM picklist WHERE picklistid = p_picklistid;
END $$;

CREATE FUNCTION usp_deleteproducer(p_producerid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  IF EXISTS (SELECT 1 FROM brokingclientprice WHERE producerid = p_producerid) THEN
    RAISE EXCEPTION '*This producer is used by broking client price records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM product WHERE producerid = p_producerid) THEN
    RAISE EXCEPTION '*This producer is used by product records and cannot be deleted';
  END IF;
  DELETE FROM producer WHERE producerid = p_producerid;
END $$;

CREATE FUNCTION usp_deleteproduct(p_productid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  IF EXISTS (SELECT 1 FROM bondedpicklistitem WHERE productid = p_productid) THEN
    RAISE EXCEPTION '*This product is used by bonded pick list item records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM bondedpicklistitem WHERE toproductid = p_productid) THEN
    RAISE EXCEPTION '*This product is used by bonded pick list item records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM bondedstocksalesummary WHERE productid = p_productid) THEN
    RAISE EXCEPTION '*This product is used by bonded stock sale summary records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM brokingbondedstock WHERE productid = p_productid) THEN
    RAISE EXCEPTION '*This product is used by broking bonded stock records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM brokingclientprice WHERE productid = p_productid) THEN
    RAISE EXCEPTION '*This product is used by broking client price records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM clientprice WHERE productid = p_productid) THEN
    RAISE EXCEPTION '*This product is used by client price records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM clientpricegroupprice WHERE productid = p_productid) THEN
    RAISE EXCEPTION '*This product is used by client price group price records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM currentstock WHERE productid = p_productid) THEN
    RAISE EXCEPTION '*This product is used by currentstock records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM dbuserproduct WHERE productid = p_productid) THEN
    RAISE EXCEPTION '*This product is used by dbuser product records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM movement WHERE productid = p_productid) THEN
    RAISE EXCEPTION '*This product is used by movement records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM picklistitem WHERE productid = p_productid) THEN
    RAISE EXCEPTION '*This product is used by pick list item records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM productlocation WHERE productid = p_productid) THEN
    RAISE EXCEPTION '*This product is used by product location records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM productprice WHERE productid = p_productid) THEN
    RAISE EXCEPTION '*This product is used by product price records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM productselectionitem WHERE parentproductid = p_productid) THEN
    RAISE EXCEPTION '*This product is used by product selection item records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM productselectionitem WHERE productid = p_productid) THEN
    RAISE EXCEPTION '*This product is used by product selection item records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM producttagitem WHERE productid = p_productid) THEN
    RAISE EXCEPTION '*This product is used by product tag item records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM productvariety WHERE productid = p_productid) THEN
    RAISE EXCEPTION '*This product is used by product variety records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM purchaseordercreditline WHERE productid = p_productid) THEN
    RAISE EXCEPTION '*This product is used by purchase order credit line records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM purchaseorderline WHERE productid = p_productid) THEN
    RAISE EXCEPTION '*This product is used by purchase order line records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM salesordercreditline WHERE productid = p_productid) THEN
    RAISE EXCEPTION '*This product is used by sales order credit line records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM salesorderline WHERE productid = p_productid) THEN
    RAISE EXCEPTION '*This product is used by sales order line records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM stocktakeitem WHERE productid = p_productid) THEN
    RAISE EXCEPTION '*This product is used by stocktake item records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM stocktarget WHERE productid = p_productid) THEN
    RAISE EXCEPTION '*This product is used by stock target records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM supplierprice WHERE productid = p_productid) THEN
    RAISE EXCEPTION '*This product is used by supplier price records and cannot be deleted';
  END IF;
  DELETE FROM product WHERE productid = p_productid;
END $$;

CREATE FUNCTION usp_deleteproductcategory(p_productcategoryid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  IF EXISTS (SELECT 1 FROM brokingclientprice WHERE productcategoryid = p_productcategoryid) THEN
    RAISE EXCEPTION '*This product category is used by broking client price records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM excisecode WHERE productcategoryid = p_productcategoryid) THEN
    RAISE EXCEPTION '*This product category is used by excise code records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM picklistitem WHERE productcategoryid = p_productcategoryid) THEN
    RAISE EXCEPTION '*This product category is used by pick list item records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM product WHERE productcategoryid = p_productcategoryid) THEN
    RAISE EXCEPTION '*This product category is used by product records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM productsubcategory WHERE productcategoryid = p_productcategoryid) THEN
    RAISE EXCEPTION '*This product category is used by product sub category records and cannot be deleted';
  END IF;
  DELETE FROM productcategory WHERE productcategoryid = p_productcategoryid;
END $$;

CREATE FUNCTION usp_deleteproductprice(p_productpriceid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  IF EXISTS (SELECT 1 FROM productpriceimport WHERE productpriceid = p_productpriceid) THEN
    RAISE EXCEPTION '*This product price is used by product price import records and cannot be deleted';
  END IF;
  DELETE FROM productprice WHERE productpriceid = p_productpriceid;
  -- The product's Retail, Trade or Bonded price deleted (its editor in Product Details offers Delete) gives way
  -- to the product's latest price left of that kind, as usp_saveproductprice does for a price moved off its kind.
  UPDATE product SET
    retailproductpriceid = CASE WHEN retailproductpriceid = p_productpriceid THEN (SELECT max(pp.productpriceid) FROM productprice pp WHERE pp.productid = product.productid AND pp.clienttypeid = 1 AND pp.stocktypeid = 1) ELSE retailproductpriceid END,
    tradeproductpriceid = CASE WHEN tradeproductpriceid = p_productpriceid THEN (SELECT max(pp.productpriceid) FROM productprice pp WHERE pp.productid = product.productid AND pp.clienttypeid = 3 AND pp.stocktypeid = 1) ELSE tradeproductpriceid END,
    bondedproductpriceid = CASE WHEN bondedproductpriceid = p_productpriceid THEN (SELECT max(pp.productpriceid) FROM productprice pp WHERE pp.productid = product.productid AND pp.stocktypeid = 3) ELSE bondedproductpriceid END
  WHERE p_productpriceid IN (retailproductpriceid, tradeproductpriceid, bondedproductpriceid);
END $$;

CREATE FUNCTION usp_deleteproductselectionitem(p_parentproductid int DEFAULT NULL, p_productid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  DELETE FROM productselectionitem WHERE parentproductid = p_parentproductid AND productid = p_productid;
END $$;

CREATE FUNCTION usp_deleteproductsubcategory(p_productsubcategoryid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  IF EXISTS (SELECT 1 FROM brokingclientprice WHERE productsubcategoryid = p_productsubcategoryid) THEN
    RAISE EXCEPTION '*This product sub category is used by broking client price records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM picklistitem WHERE productsubcategoryid = p_productsubcategoryid) THEN
    RAISE EXCEPTION '*This product sub category is used by pick list item records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM product WHERE productsubcategoryid = p_productsubcategoryid) THEN
    RAISE EXCEPTION '*This product sub category is used by product records and cannot be deleted';
  END IF;
  DELETE FROM productsubcategory WHERE productsubcategoryid = p_productsubcategoryid;
END $$;

CREATE FUNCTION usp_deleteproducttag(p_producttagid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  IF EXISTS (SELECT 1 FROM producttagitem WHERE producttagid = p_producttagid) THEN
    RAISE EXCEPTION '*This product tag is used by product tag item records and cannot be deleted';
  END IF;
  DELETE FROM producttag WHERE producttagid = p_producttagid;
END $$;

CREATE FUNCTION usp_deleteproducttagitem(p_productid int DEFAULT NULL, p_producttagid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  DELETE FROM producttagitem WHERE productid = p_productid AND producttagid = p_producttagid;
END $$;

CREATE FUNCTION usp_deleteproducttype(p_producttypeid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  IF EXISTS (SELECT 1 FROM bondedpicklistitem WHERE producttypeid = p_producttypeid) THEN
    RAISE EXCEPTION '*This product type is used by bonded pick list item records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM brokingclientprice WHERE producttypeid = p_producttypeid) THEN
    RAISE EXCEPTION '*This product type is used by broking client price records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM clientpricegroupprice WHERE producttypeid = p_producttypeid) THEN
    RAISE EXCEPTION '*This product type is used by client price group price records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM deliveryitemcost WHERE producttypeid = p_producttypeid) THEN
    RAISE EXCEPTION '*This product type is used by delivery item cost records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM excisecode WHERE producttypeid = p_producttypeid) THEN
    RAISE EXCEPTION '*This product type is used by excise code records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM picklistitem WHERE producttypeid = p_producttypeid) THEN
    RAISE EXCEPTION '*This product type is used by pick list item records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM product WHERE producttypeid = p_producttypeid) THEN
    RAISE EXCEPTION '*This product type is used by product records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM productcategory WHERE producttypeid = p_producttypeid) THEN
    RAISE EXCEPTION '*This product type is used by product category records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM salesorderline WHERE producttypeid = p_producttypeid) THEN
    RAISE EXCEPTION '*This product type is used by sales order line records and cannot be deleted';
  END IF;
  DELETE FROM producttype WHERE producttypeid = p_producttypeid;
END $$;

CREATE FUNCTION usp_deleteproductvariety(p_productid int DEFAULT NULL, p_varietyid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  DELETE FROM productvariety WHERE productid = p_productid AND varietyid = p_varietyid;
END $$;

CREATE FUNCTION usp_deletepurchaseordercreditline(p_purchaseordercreditlineid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  DELETE FROM purchaseordercreditline WHERE purchaseordercreditlineid = p_purchaseordercreditlineid;
END $$;

CREATE FUNCTION usp_deletepurchaseorderline(p_purchaseorderlineid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  IF EXISTS (SELECT 1 FROM bondedpicklistitem WHERE purchaseorderlineid = p_purchaseorderlineid) THEN
    RAISE EXCEPTION '*This purchase order line is used by bonded pick list item records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM movement WHERE purchaseorderlineid = p_purchaseorderlineid) THEN
    RAISE EXCEPTION '*This purchase order line is used by movement records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM purchaseordercreditline WHERE purchaseorderlineid = p_purchaseorderlineid) THEN
    RAISE EXCEPTION '*This purchase order line is used by purchase order credit line records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM salesorderline WHERE relatedpurchaseorderlineid = p_purchaseorderlineid) THEN
    RAISE EXCEPTION '*This purchase order line is used by sales order line records and cannot be deleted';
  END IF;
  DELETE FROM purchaseorderline WHERE purchaseorderlineid = p_purchaseorderlineid;
END $$;

CREATE FUNCTION usp_deleteregion(p_regionid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  IF EXISTS (SELECT 1 FROM product WHERE regionid = p_regionid) THEN
    RAISE EXCEPTION '*This region is used by product records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM region WHERE parentregionid = p_regionid) THEN
    RAISE EXCEPTION '*This region is used by region records and cannot be deleted';
  END IF;
  DELETE FROM region WHERE regionid = p_regionid;
END $$;

CREATE FUNCTION usp_getpicklist(p_picklistid int DEFAULT NULL)
RETURNS TABLE ("CONFIRMEDDATETIME" timestamp, "FROMLOCATIONID" int, "ISFROMLOCATIONUNIT" boolean, "ISTOLOCATIONUNIT" boolean, "ISUNCONFIRMED" boolean, "NOTES" varchar, "PICKLISTID" int, "STOCKTYPEID" int, "SUBTITLETEXT" varchar, "TOLOCATIONID" int)
LANGUAGE sql STABLE AS $$
  SELECT m.confirmeddatetime::timestamp,
    m.fromlocationid::int,
    ((SELECT count(*) FROM stocklocation sl WHERE sl.locationid = m.fromlocationid) > 1)::boolean,
    ((SELECT count(*) FROM stocklocation sl WHERE sl.locationid = m.tolocationid) > 1)::boolean,
    coalesce((m.confirmeddatetime IS NULL), false)::boolean,
    m.notes::varchar,
    m.picklistid::int,
    m.stocktypeid::int,
    ('PL' || m.picklistid)::varchar,
    m.tolocationid::int
  FROM picklist m
  WHERE (p_picklistid IS NULL OR m.picklistid = p_picklistid)
  ORDER BY m.picklistid DESC
$$;

CREATE FUNCTION usp_getpicklist_list(p_datefrom timestamp DEFAULT NULL, p_dateto timestamp DEFAULT NULL, p_fromlocationid int DEFAULT NULL, p_isunconfirmed boolean DEFAULT NULL, p_picklistref varchar DEFAULT NULL, p_tolocationid int DEFAULT NULL)
RETURNS TABLE ("ADDEDDATETIME" timestamp, "CONFIRMEDBYUSERDISPLAYNAME" varchar, "CONFIRMEDDATETIME" timestamp, "FROMLOCATIONID" int, "FROMLOCATIONNAME" varchar, "ISUNCONFIRMED" boolean, "NOTES" varchar, "PICKLISTID" int, "PICKLISTREF" varchar, "SHORTNOTES" varchar, "TOLOCATIONID" int, "TOLOCATIONNAME" varchar, "TRAFFICLIGHTID" int)
LANGUAGE sql STABLE AS $$
  SELECT m.addeddatetime::timestamp,
    ((SELECT u.displayname FROM dbuser u WHERE u.dbuserid = m.confirmedbyuid))::varchar,
    m.confirmeddatetime::timestamp,
    m.fromlocationid::int,
    m_fromlocationid.locationname::varchar,
    coalesce((m.confirmeddatetime IS NULL), false)::boolean,
    m.notes::varchar,
    m.picklistid::int,
    ('PL' || m.picklistid)::varchar,
    (left(m.notes, 50))::varchar,
    m.tolocationid::int,
    m_tolocationid.locationname::varchar,
    (CASE WHEN m.confirmeddatetime IS NULL THEN 2 ELSE 1 END)::int
  FROM picklist m
  LEFT JOIN location m_fromlocationid ON m_fromlocationid.locationid = m.fromlocationid
  LEFT JOIN location m_tolocationid ON m_tolocationid.locationid = m.tolocationid
  WHERE (p_datefrom IS NULL OR m.addeddatetime >= p_datefrom::date)
    AND (p_dateto IS NULL OR m.addeddatetime < p_dateto::date + 1)
    AND (p_fromlocationid IS NULL OR m.fromlocationid = p_fromlocationid)
    AND (NOT coalesce(p_isunconfirmed, false) OR coalesce((m.confirmeddatetime IS NULL), false))
    AND (p_picklistref IS NULL OR ('PL' || m.picklistid) = p_picklistref)
    AND (p_tolocationid IS NULL OR m.tolocationid = p_tolocationid)
  ORDER BY m.picklistid DESC
$$;

CREATE FUNCTION usp_getpicklistitem(p_dbsearchtext varchar DEFAULT NULL, p_hasstock boolean DEFAULT NULL, p_isbiodynamic boolean DEFAULT NULL, p_isfinewine boolean DEFAULT NULL, p_isnotzero boolean DEFAULT NULL, p_isorganic boolean DEFAULT NULL, p_issparkling boolean DEFAULT NULL, p_picklistid int DEFAULT NULL, p_productcategoryid int DEFAULT NULL, p_productid int DEFAULT NULL, p_productsubcategoryid int DEFAULT NULL, p_producttypeid int DEFAULT NULL, p_isvegan boolean DEFAULT NULL, p_isvegetarian boolean DEFAULT NULL)
RETURNS TABLE ("ACTUALITEMQTY" numeric, "AVAILABLEPICKINGQTY" numeric, "COMPOSITETOSTOCKLOCATIONNAME" varchar, "FROMSTOCKLOCATIONNAME" varchar, "FROMSTOCKQTY" numeric, "HASSTOCK" boolean, "ISBIODYNAMIC" boolean, "ISFINEWINE" boolean, "ISNOTZERO" boolean, "ISORGANIC" boolean, "ISSPARKLING" boolean, "ISVEGAN" boolean, "ISVEGETARIAN" boolean, "NOTES" varchar, "PICKLISTID" int, "PICKLISTITEMID" int, "PRODUCTCATEGORYID" int, "PRODUCTFULLNAME" varchar, "PRODUCTID" int, "PRODUCTSUBCATEGORYID" int, "PRODUCTTYPEID" int, "PRODUCTTYPENAME" varchar, "SUGGESTEDQTY" numeric, "TOMINTARGETQTY" numeric, "TOSTOCKQTY" numeric)
LANGUAGE sql STABLE AS $$
  SELECT m.actualitemqty::numeric,
    (greatest(coalesce((SELECT sum(cs.stockqty) FROM picklist pl JOIN stocklocation sl ON sl.locationid = pl.fromlocationid JOIN currentstock cs ON cs.stocklocationid = sl.stocklocationid AND cs.stocktypeid = coalesce(pl.stocktypeid, 1) AND cs.clientid IS NULL WHERE pl.picklistid = m.picklistid AND cs.productid = m.productid), 0), 0))::numeric,
    ((SELECT concat_ws(' - ', l.locationname, sl.stocklocationname) FROM picklist pl JOIN location l ON l.locationid = pl.tolocationid LEFT JOIN stocklocation sl ON sl.stocklocationid = l.defaultstocklocationid WHERE pl.picklistid = m.picklistid))::varchar,
    ((SELECT sl.stocklocationname FROM picklist pl JOIN stocklocation sl ON sl.stocklocationid = fn_stock_stocklocationid(m.productid, pl.fromlocationid, coalesce(pl.stocktypeid, 1)) WHERE pl.picklistid = m.picklistid))::varchar,
    (coalesce((SELECT sum(cs.stockqty) FROM picklist pl JOIN stocklocation sl ON sl.locationid = pl.fromlocationid JOIN currentstock cs ON cs.stocklocationid = sl.stocklocationid AND cs.stocktypeid = coalesce(pl.stocktypeid, 1) AND cs.clientid IS NULL WHERE pl.picklistid = m.picklistid AND cs.productid = m.productid), 0))::numeric,
    coalesce((coalesce((SELECT sum(cs.stockqty) FROM picklist pl JOIN stocklocation sl ON sl.locationid = pl.fromlocationid JOIN currentstock cs ON cs.stocklocationid = sl.stocklocationid AND cs.stocktypeid = coalesce(pl.stocktypeid, 1) AND cs.clientid IS NULL WHERE pl.picklistid = m.picklistid AND cs.productid = m.productid), 0) > 0), false)::boolean,
    coalesce(m_productid.isbiodynamic, false)::boolean,
    coalesce(m_productid.isfinewine, false)::boolean,
    coalesce((coalesce(m.actualitemqty, 0) <> 0), false)::boolean,
    coalesce(m_productid.isorganic, false)::boolean,
    coalesce(m_productid.issparkling, false)::boolean,
    coalesce(m_productid.isvegan, false)::boolean,
    coalesce(m_productid.isvegetarian, false)::boolean,
    m.notes::varchar,
    m.picklistid::int,
    m.picklistitemid::int,
    m.productcategoryid::int,
    (fn_productfullname(m_productid.productid))::varchar,
    m.productid::int,
    m.productsubcategoryid::int,
    m.producttypeid::int,
    m_producttypeid.producttypename::varchar,
    (least(greatest(coalesce((SELECT sum(cs.stockqty) FROM picklist pl JOIN stocklocation sl ON sl.locationid = pl.fromlocationid JOIN currentstock cs ON cs.stocklocationid = sl.stocklocationid AND cs.stocktypeid = coalesce(pl.stocktypeid, 1) AND cs.clientid IS NULL WHERE pl.picklistid = m.picklistid AND cs.productid = m.productid), 0), 0), greatest(coalesce((SELECT t.maxqty FROM picklist pl JOIN stocktarget t ON t.locationid = pl.tolocationid WHERE pl.picklistid = m.picklistid AND t.productid = m.productid LIMIT 1), 0) - coalesce((SELECT sum(cs.stockqty) FROM picklist pl JOIN stocklocation sl ON sl.locationid = pl.tolocationid JOIN currentstock cs ON cs.stocklocationid = sl.stocklocationid AND cs.stocktypeid = coalesce(pl.stocktypeid, 1) AND cs.clientid IS NULL WHERE pl.picklistid = m.picklistid AND cs.productid = m.productid), 0), 0)))::numeric,
    ((SELECT t.minqty FROM picklist pl JOIN stocktarget t ON t.locationid = pl.tolocationid WHERE pl.picklistid = m.picklistid AND t.productid = m.productid LIMIT 1))::numeric,
    (coalesce((SELECT sum(cs.stockqty) FROM picklist pl JOIN stocklocation sl ON sl.locationid = pl.tolocationid JOIN currentstock cs ON cs.stocklocationid = sl.stocklocationid AND cs.stocktypeid = coalesce(pl.stocktypeid, 1) AND cs.clientid IS NULL WHERE pl.picklistid = m.picklistid AND cs.productid = m.productid), 0))::numeric
  FROM picklistitem m
  LEFT JOIN product m_productid ON m_productid.productid = m.productid
  LEFT JOIN producttype m_producttypeid ON m_producttypeid.producttypeid = m.producttypeid
  WHERE (p_dbsearchtext IS NULL OR concat_ws(' ', (fn_productfullname(m_productid.productid))) ILIKE '%' || p_dbsearchtext || '%')
    AND (NOT coalesce(p_hasstock, false) OR coalesce((coalesce((SELECT sum(cs.stockqty) FROM picklist pl JOIN stocklocation sl ON sl.locationid = pl.fromlocationid JOIN currentstock cs ON cs.stocklocationid = sl.stocklocationid AND cs.stocktypeid = coalesce(pl.stocktypeid, 1) AND cs.clientid IS NULL WHERE pl.picklistid = m.picklistid AND cs.productid = m.productid), 0) > 0), false))
    AND (NOT coalesce(p_isbiodynamic, false) OR coalesce(m_productid.isbiodynamic, false))
    AND (NOT coalesce(p_isfinewine, false) OR coalesce(m_productid.isfinewine, false))
    AND (NOT coalesce(p_isnotzero, false) OR coalesce((coalesce(m.actualitemqty, 0) <> 0), false))
    AND (NOT coalesce(p_isorganic, false) OR coalesce(m_productid.isorganic, false))
    AND (NOT coalesce(p_issparkling, false) OR coalesce(m_productid.issparkling, false))
    AND (p_picklistid IS NULL OR m.picklistid = p_picklistid)
    AND (p_productcategoryid IS NULL OR m.productcategoryid = p_productcategoryid)
    AND (p_productid IS NULL OR m.productid = p_productid)
    AND (p_productsubcategoryid IS NULL OR m.productsubcategoryid = p_productsubcategoryid)
    AND (p_producttypeid IS NULL OR m.producttypeid = p_producttypeid)
    AND (NOT coalesce(p_isvegan, false) OR coalesce(m_productid.isvegan, false))
    AND (NOT coalesce(p_isvegetarian, false) OR coalesce(m_productid.isvegetarian, false))
  ORDER BY m.picklistitemid DESC
$$;

CREATE FUNCTION usp_getproducer(p_producerid int DEFAULT NULL)
RETURNS TABLE ("ISACTIVE" boolean, "NOTES" varchar, "PRODUCERID" int, "PRODUCERNAME" varchar)
LANGUAGE sql STABLE AS $$
  SELECT coalesce(m.isactive, false)::boolean,
    m.notes::varchar,
    m.producerid::int,
    m.producername::varchar
  FROM producer m
  WHERE (p_producerid IS NULL OR m.producerid = p_producerid)
  ORDER BY m.producername
$$;

CREATE FUNCTION usp_getproducer_list(p_dbsearchtext varchar DEFAULT NULL, p_isactive boolean DEFAULT NULL)
RETURNS TABLE ("ACTIVEPRODUCTCOUNT" int, "ISACTIVE" boolean, "PRODUCERID" int, "PRODUCERNAME" varchar, "SHORTNOTES" varchar)
LANGUAGE sql STABLE AS $$
  SELECT ((SELECT count(*) FROM product p WHERE p.producerid = m.producerid AND p.isactive))::int,
    coalesce(m.isactive, false)::boolean,
    m.producerid::int,
    m.producername::varchar,
    (left(m.notes, 50))::varchar
  FROM producer m
  WHERE (p_dbsearchtext IS NULL OR concat_ws(' ', m.producername) ILIKE '%' || p_dbsearchtext || '%')
    AND (NOT coalesce(p_isactive, false) OR coalesce(m.isactive, false))
  ORDER BY m.producername
$$;

CREATE FUNCTION usp_getproduct(p_productid int DEFAULT NULL)
RETURNS TABLE ("AGE120DAYS" int, "AGE30DAYS" int, "AGE365DAYS" int, "AGE60DAYS" int, "AGE90DAYS" int, "AGEOLDERDAYS" int, "ALLOWSPLITCASETRANSFER" boolean, "BARCODECASENO" varchar, "BARCODENO" varchar, "BONDEDPRICE" numeric, "BONDEDPRODUCTPRICEID" int, "CANBEBOTTLED" boolean, "CLIENTPRICECOUNT" int, "COLOURID" int, "DELIVERYLEADTIMEDAYS" int, "DUTYITEMPRICE" numeric, "EXCISECODE" varchar, "HASMULTIPLESUPPLIERPRICE" boolean, "ISACTIVE" boolean, "ISAGENCY" boolean, "ISBIODYNAMIC" boolean, "ISFINEWINE" boolean, "ISORGANIC" boolean, "ISPENDING" boolean, "ISPRODUCTCATEGORYREQ" boolean, "ISSPARKLING" boolean, "ISSTRENGTHREQ" boolean, "ISVEGAN" boolean, "ISVEGETARIAN" boolean, "ISVINDIES" boolean, "ISVOLUMEREQ" boolean, "ISWEBALWAYS" boolean, "ISWEBBONDED" boolean, "ISWEBDUTYPAID" boolean, "ISWEBIFSTOCK" boolean, "ITEMCOSTPRICE" numeric, "ITEMDELIVERYCOST" numeric, "LASTUPDATEDTEXT" varchar, "LONGTASTINGNOTE" varchar, "PRODUCERID" int, "PRODUCERSHORTNOTES" varchar, "PRODUCTCATEGORYID" int, "PRODUCTCODE" varchar, "PRODUCTFULLNAME" varchar, "PRODUCTID" int, "PRODUCTITEMCOSTCOUNT" int, "PRODUCTNAME" varchar, "PRODUCTNOTEXT" varchar, "PRODUCTSTRENGTH" numeric, "PRODUCTSUBCATEGORYID" int, "PRODUCTTYPEID" int, "PRODUCTURL" varchar, "PRODUCTVOLUME" numeric, "PRODUCTWEIGHT" numeric, "REGIONID" int, "RETAILPRICE" numeric, "RETAILPRODUCTPRICEID" int, "RRP" numeric, "SHORTTASTINGNOTE" varchar, "SUPPLIERITEMPRICETEXT" varchar, "SUPPLIERPRICEID" int, "TOTALSTOCKQTY" numeric, "TRADEPRICE" numeric, "TRADEPRODUCTPRICEID" int, "VATTYPEID" int, "VINTAGE" int)
LANGUAGE sql STABLE AS $$
  SELECT ag.age120days::int,
    ag.age30days::int,
    ag.age365days::int,
    ag.age60days::int,
    ag.age90days::int,
    ag.ageolderdays::int,
    coalesce(m.allowsplitcasetransfer, false)::boolean,
    m.barcodecaseno::varchar,
    m.barcodeno::varchar,
    ((SELECT pp.itemprice FROM productprice pp WHERE pp.productpriceid = m.bondedproductpriceid))::numeric,
    m.bondedproductpriceid::int,
    coalesce(m.canbebottled, false)::boolean,
    ((SELECT count(*) FROM clientprice cp WHERE cp.productid = m.productid))::int,
    m.colourid::int,
    m.deliveryleadtimedays::int,
    (round(coalesce(m_excisecode.exciserate, 0) * coalesce(m.productvolume, 0) * coalesce(m.productstrength, 0), 2))::numeric,
    m_excisecode.excisecode::varchar,
    coalesce(((SELECT count(*) > 1 FROM supplierprice sp WHERE sp.productid = m.productid)), false)::boolean,
    coalesce(m.isactive, false)::boolean,
    coalesce(m.isagency, false)::boolean,
    coalesce(m.isbiodynamic, false)::boolean,
    coalesce(m.isfinewine, false)::boolean,
    coalesce(m.isorganic, false)::boolean,
    coalesce(m.ispending, false)::boolean,
    coalesce((coalesce(m.producttypeid, 1) NOT IN (3, 4)), false)::boolean,
    coalesce(m.issparkling, false)::boolean,
    coalesce((coalesce(m.producttypeid, 1) NOT IN (3, 4)), false)::boolean,
    coalesce(m.isvegan, false)::boolean,
    coalesce(m.isvegetarian, false)::boolean,
    coalesce(m.isvindies, false)::boolean,
    coalesce((coalesce(m.producttypeid, 1) NOT IN (3, 4)), false)::boolean,
    coalesce(m.iswebalways, false)::boolean,
    coalesce(m.iswebbonded, false)::boolean,
    coalesce(m.iswebdutypaid, false)::boolean,
    coalesce(m.iswebifstock, false)::boolean,
    m.itemcostprice::numeric,
    -- The delivery and REDS cost per item of the product's latest confirmed purchase (as in its item costs).
    ((SELECT round((coalesce(po.deliveryexcvat, 0) + coalesce(po.redsexcvat, 0)) / nullif((SELECT sum(l2.itemqty) FROM purchaseorderline l2 WHERE l2.purchaseorderid = po.purchaseorderid), 0), 4)
      FROM purchaseorderline pl JOIN purchaseorder po ON po.purchaseorderid = pl.purchaseorderid
      WHERE pl.productid = m.productid AND po.orderstatusid IN (4, 5, 6, 7, 10) AND coalesce(pl.stocktypeid, po.stocktypeid) <> 4
      ORDER BY po.orderdatetime DESC, pl.purchaseorderlineid DESC LIMIT 1))::numeric,
    ('Last updated ' || to_char(coalesce(m.updateddatetime, m.addeddatetime), 'DD/MM/YYYY HH24:MI'))::varchar,
    m.longtastingnote::varchar,
    m.producerid::int,
    ((SELECT left(pr.notes, 100) FROM producer pr WHERE pr.producerid = m.producerid))::varchar,
    m.productcategoryid::int,
    m.productcode::varchar,
    (fn_productfullname(m.productid))::varchar,
    m.productid::int,
    ((SELECT count(*) FROM purchaseorderline pl WHERE pl.productid = m.productid AND coalesce(pl.deliveryqty, 0) > 0))::int,
    m.productname::varchar,
    (m.productcode)::varchar,
    m.productstrength::numeric,
    m.productsubcategoryid::int,
    m.producttypeid::int,
    m.producturl::varchar,
    m.productvolume::numeric,
    m.productweight::numeric,
    m.regionid::int,
    ((SELECT pp.itemprice FROM productprice pp WHERE pp.productpriceid = m.retailproductpriceid))::numeric,
    m.retailproductpriceid::int,
    ((SELECT pp.itemprice FROM productprice pp WHERE pp.productpriceid = m.retailproductpriceid))::numeric,
    m.shorttastingnote::varchar,
    ((SELECT to_char(sp.batchprice / nullif(sp.batchsize, 0), 'FM999999990.00') || ' (' || sp.batchsize || ' x ' || to_char(sp.batchprice, 'FM999999990.00') || ')' FROM supplierprice sp WHERE sp.supplierpriceid = m.supplierpriceid))::varchar,
    m.supplierpriceid::int,
    coalesce((SELECT sum(cs.stockqty) FROM currentstock cs WHERE cs.productid = m.productid), 0)::numeric,
    ((SELECT pp.itemprice FROM productprice pp WHERE pp.productpriceid = m.tradeproductpriceid))::numeric,
    m.tradeproductpriceid::int,
    m.vattypeid::int,
    m.vintage::int
  FROM product m
  LEFT JOIN LATERAL fn_product_agedstock(m.productid) ag ON true
  LEFT JOIN LATERAL (SELECT x.excisecodeid, x.excisecode, x.exciserate FROM excisecode x WHERE x.producttypeid = m.producttypeid
                     AND (x.productcategoryid IS NULL OR x.productcategoryid = m.productcategoryid)
                     ORDER BY x.productcategoryid NULLS LAST LIMIT 1) m_excisecode ON true
  WHERE (p_productid IS NULL OR m.productid = p_productid)
  ORDER BY m.productname
$$;

CREATE FUNCTION usp_getproduct_agedstockreport(p_isbiodynamic boolean DEFAULT NULL, p_isfinewine boolean DEFAULT NULL, p_isorganic boolean DEFAULT NULL, p_issparkling boolean DEFAULT NULL, p_producerid int DEFAULT NULL, p_productcategoryid int DEFAULT NULL, p_productid int DEFAULT NULL, p_productsubcategoryid int DEFAULT NULL, p_producttypeid int DEFAULT NULL, p_isvegan boolean DEFAULT NULL, p_isvegetarian boolean DEFAULT NULL)
RETURNS TABLE ("AGE120DAYS" int, "AGE30DAYS" int, "AGE365DAYS" int, "AGE60DAYS" int, "AGE90DAYS" int, "AGEOLDERDAYS" int, "ISACTIVE" boolean, "ISBIODYNAMIC" boolean, "ISFINEWINE" boolean, "ISORGANIC" boolean, "ISSPARKLING" boolean, "ISVEGAN" boolean, "ISVEGETARIAN" boolean, "ITEMCOSTPRICE" numeric, "PRODUCERID" int, "PRODUCTCATEGORYID" int, "PRODUCTFULLNAME" varchar, "PRODUCTID" int, "PRODUCTSUBCATEGORYID" int, "PRODUCTTYPEID" int, "STOCKQTY" numeric, "TOTALVALUE" numeric)
LANGUAGE sql STABLE AS $$
  SELECT ag.age120days::int,
    ag.age30days::int,
    ag.age365days::int,
    ag.age60days::int,
    ag.age90days::int,
    ag.ageolderdays::int,
    coalesce(m.isactive, false)::boolean,
    coalesce(m.isbiodynamic, false)::boolean,
    coalesce(m.isfinewine, false)::boolean,
    coalesce(m.isorganic, false)::boolean,
    coalesce(m.issparkling, false)::boolean,
    coalesce(m.isvegan, false)::boolean,
    coalesce(m.isvegetarian, false)::boolean,
    m.itemcostprice::numeric,
    m.producerid::int,
    m.productcategoryid::int,
    (fn_productfullname(m.productid))::varchar,
    m.productid::int,
    m.productsubcategoryid::int,
    m.producttypeid::int,
    ((SELECT sum(cs.stockqty) FROM currentstock cs WHERE cs.productid = m.productid))::numeric,
    (round((SELECT sum(cs.stockqty) FROM currentstock cs WHERE cs.productid = m.productid) * m.itemcostprice, 2))::numeric
  FROM product m
  LEFT JOIN LATERAL fn_product_agedstock(m.productid) ag ON true
  WHERE (NOT coalesce(p_isbiodynamic, false) OR coalesce(m.isbiodynamic, false))
    AND (NOT coalesce(p_isfinewine, false) OR coalesce(m.isfinewine, false))
    AND (NOT coalesce(p_isorganic, false) OR coalesce(m.isorganic, false))
    AND (NOT coalesce(p_issparkling, false) OR coalesce(m.issparkling, false))
    AND (p_producerid IS NULL OR m.producerid = p_producerid)
    AND (p_productcategoryid IS NULL OR m.productcategoryid = p_productcategoryid)
    AND (p_productid IS NULL OR m.productid = p_productid)
    AND (p_productsubcategoryid IS NULL OR m.productsubcategoryid = p_productsubcategoryid)
    AND (p_producttypeid IS NULL OR m.producttypeid = p_producttypeid)
    AND (NOT coalesce(p_isvegan, false) OR coalesce(m.isvegan, false))
    AND (NOT coalesce(p_isvegetarian, false) OR coalesce(m.isvegetarian, false))
  ORDER BY m.productname
$$;

CREATE FUNCTION usp_getproduct_byclientid(p_isactive boolean DEFAULT NULL, p_clientid int DEFAULT NULL)
RETURNS TABLE ("CLIENTID" int, "ISACTIVE" boolean, "PRODUCTFULLNAME" varchar, "PRODUCTID" int)
LANGUAGE sql STABLE AS $$
  SELECT p_clientid::int,
    coalesce(m.isactive, false)::boolean,
    (fn_productfullname(m.productid))::varchar,
    m.productid::int
  FROM product m
  -- The products the client's sales orders can hold: every active product, and every product already
  -- on a line of one of the client's orders.
  WHERE (NOT coalesce(p_isactive, false) OR coalesce(m.isactive, false))
    AND (p_clientid IS NULL OR coalesce(m.isactive, false)
      OR EXISTS (SELECT 1 FROM salesorderline l JOIN salesorder s ON s.salesorderid = l.salesorderid
                 WHERE l.productid = m.productid AND s.clientid = p_clientid))
  ORDER BY m.productname
$$;

CREATE FUNCTION usp_getproduct_bysalesorder(p_salesorderid int DEFAULT NULL, p_salesorderlineid int DEFAULT NULL)
RETURNS TABLE ("PRODUCTFULLNAME" varchar, "PRODUCTID" int, "SALESORDERID" int, "SALESORDERLINEID" int)
LANGUAGE sql STABLE AS $$
  SELECT (fn_productfullname(m.productid))::varchar,
    m.productid::int,
    p_salesorderid::int,
    p_salesorderlineid::int
  FROM product m
  -- The products a line of the order can take: every active product, and the line's own one.
  WHERE (coalesce(m.isactive, false) AND m.producttypeid IS DISTINCT FROM 4)
    OR EXISTS (SELECT 1 FROM salesorderline x WHERE x.productid = m.productid AND x.salesorderlineid = p_salesorderlineid)
  ORDER BY m.productname
$$;

CREATE FUNCTION usp_getproduct_flaglist(p_addeddatefrom timestamp DEFAULT NULL, p_dbsearchtext varchar DEFAULT NULL, p_colourid int DEFAULT NULL, p_excisecodeid int DEFAULT NULL, p_hasstock boolean DEFAULT NULL, p_isactive boolean DEFAULT NULL, p_isagency boolean DEFAULT NULL, p_isagencyorvindies boolean DEFAULT NULL, p_isbiodynamic boolean DEFAULT NULL, p_isfinewine boolean DEFAULT NULL, p_isnotagencyandnotvindies boolean DEFAULT NULL, p_isnotselection boolean DEFAULT NULL, p_isorganic boolean DEFAULT NULL, p_ispending boolean DEFAULT NULL, p_issparkling boolean DEFAULT NULL, p_isvegan boolean DEFAULT NULL, p_isvegetarian boolean DEFAULT NULL, p_isvindies boolean DEFAULT NULL, p_iswebalways boolean DEFAULT NULL, p_iswebbonded boolean DEFAULT NULL, p_iswebdutypaid boolean DEFAULT NULL, p_iswebifstock boolean DEFAULT NULL, p_producerid int DEFAULT NULL, p_productcategoryid int DEFAULT NULL, p_productsubcategoryid int DEFAULT NULL, p_producttagid int DEFAULT NULL, p_producttypeid int DEFAULT NULL, p_productvarietyid int DEFAULT NULL, p_searchregionid int DEFAULT NULL, p_supplierid int DEFAULT NULL, p_vintage int DEFAULT NULL)
RETURNS TABLE ("COLOURID" int, "EXCISECODEID" int, "HASSTOCK" boolean, "ISACTIVE" boolean, "ISAGENCY" boolean, "ISAGENCYORVINDIES" boolean, "ISBIODYNAMIC" boolean, "ISFINEWINE" boolean, "ISNOTAGENCYANDNOTVINDIES" boolean, "ISNOTSELECTION" boolean, "ISORGANIC" boolean, "ISPENDING" boolean, "ISSPARKLING" boolean, "ISVEGAN" boolean, "ISVEGETARIAN" boolean, "ISVINDIES" boolean, "ISWEBALWAYS" boolean, "ISWEBBONDED" boolean, "ISWEBDUTYPAID" boolean, "ISWEBIFSTOCK" boolean, "PRODUCERID" int, "PRODUCTCATEGORYID" int, "PRODUCTFULLNAME" varchar, "PRODUCTID" int, "PRODUCTNOTEXT" varchar, "PRODUCTSUBCATEGORYID" int, "PRODUCTTAGID" int, "PRODUCTTYPEID" int, "PRODUCTVARIETYID" int, "SEARCHREGIONID" int, "SUPPLIERID" int, "VINTAGE" int)
LANGUAGE sql STABLE AS $$
  SELECT m.colourid::int,
    m_excisecode.excisecodeid::int,
    coalesce((EXISTS (SELECT 1 FROM currentstock cs WHERE cs.productid = m.productid AND cs.stockqty > 0)), false)::boolean,
    coalesce(m.isactive, false)::boolean,
    coalesce(m.isagency, false)::boolean,
    coalesce((coalesce(m.isagency, false) OR coalesce(m.isvindies, false)), false)::boolean,
    coalesce(m.isbiodynamic, false)::boolean,
    coalesce(m.isfinewine, false)::boolean,
    coalesce((NOT coalesce(m.isagency, false) AND NOT coalesce(m.isvindies, false)), false)::boolean,
    coalesce((m.producttypeid IS DISTINCT FROM 3), false)::boolean,
    coalesce(m.isorganic, false)::boolean,
    coalesce(m.ispending, false)::boolean,
    coalesce(m.issparkling, false)::boolean,
    coalesce(m.isvegan, false)::boolean,
    coalesce(m.isvegetarian, false)::boolean,
    coalesce(m.isvindies, false)::boolean,
    coalesce(m.iswebalways, false)::boolean,
    coalesce(m.iswebbonded, false)::boolean,
    coalesce(m.iswebdutypaid, false)::boolean,
    coalesce(m.iswebifstock, false)::boolean,
    m.producerid::int,
    m.productcategoryid::int,
    (fn_productfullname(m.productid))::varchar,
    m.productid::int,
    (m.productcode)::varchar,
    m.productsubcategoryid::int,
    p_producttagid::int,
    m.producttypeid::int,
    p_productvarietyid::int,
    p_searchregionid::int,
    m_supplierpriceid.supplierid::int,
    m.vintage::int
  FROM product m
  LEFT JOIN supplierprice m_supplierpriceid ON m_supplierpriceid.supplierpriceid = m.supplierpriceid
  LEFT JOIN supplier m_supplierpriceid_supplierid ON m_supplierpriceid_supplierid.supplierid = m_supplierpriceid.supplierid
  LEFT JOIN LATERAL (SELECT x.excisecodeid, x.excisecode, x.exciserate FROM excisecode x WHERE x.producttypeid = m.producttypeid
                     AND (x.productcategoryid IS NULL OR x.productcategoryid = m.productcategoryid)
                     ORDER BY x.productcategoryid NULLS LAST LIMIT 1) m_excisecode ON true
  WHERE (p_addeddatefrom IS NULL OR m.addeddatetime >= p_addeddatefrom::date)
    AND (p_dbsearchtext IS NULL OR concat_ws(' ', m.barcodecaseno, m.barcodeno, m.productcode, m.productname, (fn_productfullname(m.productid)), m_supplierpriceid_supplierid.suppliername) ILIKE '%' || p_dbsearchtext || '%')
    AND (p_colourid IS NULL OR m.colourid = p_colourid)
    AND (p_excisecodeid IS NULL OR m_excisecode.excisecodeid = p_excisecodeid)
    AND (NOT coalesce(p_hasstock, false) OR coalesce((EXISTS (SELECT 1 FROM currentstock cs WHERE cs.productid = m.productid AND cs.stockqty > 0)), false))
    AND (NOT coalesce(p_isactive, false) OR coalesce(m.isactive, false))
    AND (NOT coalesce(p_isagency, false) OR coalesce(m.isagency, false))
    AND (NOT coalesce(p_isagencyorvindies, false) OR coalesce((coalesce(m.isagency, false) OR coalesce(m.isvindies, false)), false))
    AND (NOT coalesce(p_isbiodynamic, false) OR coalesce(m.isbiodynamic, false))
    AND (NOT coalesce(p_isfinewine, false) OR coalesce(m.isfinewine, false))
    AND (NOT coalesce(p_isnotagencyandnotvindies, false) OR coalesce((NOT coalesce(m.isagency, false) AND NOT coalesce(m.isvindies, false)), false))
    AND (NOT coalesce(p_isnotselection, false) OR coalesce((m.producttypeid IS DISTINCT FROM 3), false))
    AND (NOT coalesce(p_isorganic, false) OR coalesce(m.isorganic, false))
    AND (NOT coalesce(p_ispending, false) OR coalesce(m.ispending, false))
    AND (NOT coalesce(p_issparkling, false) OR coalesce(m.issparkling, false))
    AND (NOT coalesce(p_isvegan, false) OR coalesce(m.isvegan, false))
    AND (NOT coalesce(p_isvegetarian, false) OR coalesce(m.isvegetarian, false))
    AND (NOT coalesce(p_isvindies, false) OR coalesce(m.isvindies, false))
    AND (NOT coalesce(p_iswebalways, false) OR coalesce(m.iswebalways, false))
    AND (NOT coalesce(p_iswebbonded, false) OR coalesce(m.iswebbonded, false))
    AND (NOT coalesce(p_iswebdutypaid, false) OR coalesce(m.iswebdutypaid, false))
    AND (NOT coalesce(p_iswebifstock, false) OR coalesce(m.iswebifstock, false))
    AND (p_producerid IS NULL OR m.producerid = p_producerid)
    AND (p_productcategoryid IS NULL OR m.productcategoryid = p_productcategoryid)
    AND (p_productsubcategoryid IS NULL OR m.productsubcategoryid = p_productsubcategoryid)
    AND (p_producttagid IS NULL OR EXISTS (SELECT 1 FROM producttagitem x WHERE x.productid = m.productid AND x.producttagid = p_producttagid))
    AND (p_producttypeid IS NULL OR m.producttypeid = p_producttypeid)
    AND (p_productvarietyid IS NULL OR EXISTS (SELECT 1 FROM productvariety x WHERE x.productid = m.productid AND x.varietyid = p_productvarietyid))
    AND (p_searchregionid IS NULL OR EXISTS (SELECT 1 FROM product x JOIN region r ON r.regionid = x.regionid WHERE x.productid = m.productid AND p_searchregionid IN (r.regionid, r.parentregionid, r.countryregionid, r.continentregionid, r.regionregionid, r.subregionregionid)))
    AND (p_supplierid IS NULL OR m_supplierpriceid.supplierid = p_supplierid)
    AND (p_vintage IS NULL OR m.vintage = p_vintage)
  ORDER BY m.productname
$$;

CREATE FUNCTION usp_getproduct_labellist()
RETURNS TABLE ("COUNTRYNAME" varchar, "PRODUCERNAME" varchar, "PRODUCTID" int, "PRODUCTNAME" varchar, "REGIONNAME" varchar, "RETAILPRICETEXT" varchar, "SHORTTASTINGNOTE" varchar, "VINTAGE" int)
LANGUAGE sql STABLE AS $$
  SELECT ((SELECT c.regionname FROM region c WHERE c.regionid = coalesce(m_regionid.countryregionid, CASE WHEN m_regionid.regiontypeid = 3 THEN m_regionid.regionid END)))::varchar,
    m_producerid.producername::varchar,
    m.productid::int,
    m.productname::varchar,
    m_regionid.regionname::varchar,
    ((SELECT '£' || to_char(pp.itemprice, 'FM999999990.00') FROM productprice pp WHERE pp.productpriceid = m.retailproductpriceid))::varchar,
    m.shorttastingnote::varchar,
    m.vintage::int
  FROM product m
  LEFT JOIN producer m_producerid ON m_producerid.producerid = m.producerid
  LEFT JOIN region m_regionid ON m_regionid.regionid = m.regionid
  WHERE EXISTS (SELECT 1 FROM dbuserproduct x WHERE x.productid = m.productid AND x.dbuserid = fn_currentdbuserid())
  ORDER BY m.productname
$$;

CREATE FUNCTION usp_getproduct_list(p_addeddatefrom timestamp DEFAULT NULL, p_dbsearchtext varchar DEFAULT NULL, p_colourid int DEFAULT NULL, p_excisecodeid int DEFAULT NULL, p_isactive boolean DEFAULT NULL, p_isbiodynamic boolean DEFAULT NULL, p_isfinewine boolean DEFAULT NULL, p_isorganic boolean DEFAULT NULL, p_issparkling boolean DEFAULT NULL, p_producerid int DEFAULT NULL, p_productcategoryid int DEFAULT NULL, p_productsubcategoryid int DEFAULT NULL, p_producttagid int DEFAULT NULL, p_producttypeid int DEFAULT NULL, p_productvarietyid int DEFAULT NULL, p_searchregionid int DEFAULT NULL, p_supplierid int DEFAULT NULL, p_vintage int DEFAULT NULL, p_isagency boolean DEFAULT NULL, p_ispending boolean DEFAULT NULL, p_isvegan boolean DEFAULT NULL, p_isvegetarian boolean DEFAULT NULL, p_isvindies boolean DEFAULT NULL, p_iswebalways boolean DEFAULT NULL, p_iswebifstock boolean DEFAULT NULL, p_isagencyorvindies boolean DEFAULT NULL, p_isnotagencyandnotvindies boolean DEFAULT NULL, p_iswebbonded boolean DEFAULT NULL, p_iswebdutypaid boolean DEFAULT NULL, p_isuserproduct boolean DEFAULT NULL, p_maxproductstrength numeric DEFAULT NULL, p_minproductstrength numeric DEFAULT NULL)
RETURNS TABLE ("COLOURID" int, "COLOURNAME" varchar, "EXCISECODE" varchar, "EXCISECODEID" int, "ISACTIVE" boolean, "ISAGENCY" boolean, "ISAGENCYORVINDIES" boolean, "ISBIODYNAMIC" boolean, "ISFINEWINE" boolean, "ISNOTAGENCYANDNOTVINDIES" boolean, "ISNOTSELECTION" boolean, "ISORGANIC" boolean, "ISPENDING" boolean, "ISSELECTION" boolean, "ISSPARKLING" boolean, "ISUSERPRODUCT" boolean, "ISVEGAN" boolean, "ISVEGETARIAN" boolean, "ISVINDIES" boolean, "ISWEBALWAYS" boolean, "ISWEBBONDED" boolean, "ISWEBDUTYPAID" boolean, "ISWEBIFSTOCK" boolean, "ITEMCOSTPRICE" numeric, "MAXPRODUCTSTRENGTH" numeric, "MINPRODUCTSTRENGTH" numeric, "PRODUCERID" int, "PRODUCERNAME" varchar, "PRODUCTCATEGORYID" int, "PRODUCTCATEGORYNAME" varchar, "PRODUCTID" int, "PRODUCTNAME" varchar, "PRODUCTNOTEXT" varchar, "PRODUCTSTRENGTH" numeric, "PRODUCTSUBCATEGORYID" int, "PRODUCTSUBCATEGORYNAME" varchar, "PRODUCTTAGID" int, "PRODUCTTYPEID" int, "PRODUCTTYPENAME" varchar, "PRODUCTVARIETYID" int, "REGIONNAME" varchar, "RETAILPRICE" numeric, "SEARCHREGIONID" int, "SUPPLIERID" int, "VINTAGE" int)
LANGUAGE sql STABLE AS $$
  SELECT m.colourid::int,
    m_colourid.colourname::varchar,
    m_excisecode.excisecode::varchar,
    m_excisecode.excisecodeid::int,
    coalesce(m.isactive, false)::boolean,
    coalesce(m.isagency, false)::boolean,
    coalesce((coalesce(m.isagency, false) OR coalesce(m.isvindies, false)), false)::boolean,
    coalesce(m.isbiodynamic, false)::boolean,
    coalesce(m.isfinewine, false)::boolean,
    coalesce((NOT coalesce(m.isagency, false) AND NOT coalesce(m.isvindies, false)), false)::boolean,
    coalesce((m.producttypeid IS DISTINCT FROM 3), false)::boolean,
    coalesce(m.isorganic, false)::boolean,
    coalesce(m.ispending, false)::boolean,
    coalesce((m.producttypeid = 3), false)::boolean,
    coalesce(m.issparkling, false)::boolean,
    (EXISTS (SELECT 1 FROM dbuserproduct x WHERE x.productid = m.productid AND x.dbuserid = fn_currentdbuserid()))::boolean,
    coalesce(m.isvegan, false)::boolean,
    coalesce(m.isvegetarian, false)::boolean,
    coalesce(m.isvindies, false)::boolean,
    coalesce(m.iswebalways, false)::boolean,
    coalesce(m.iswebbonded, false)::boolean,
    coalesce(m.iswebdutypaid, false)::boolean,
    coalesce(m.iswebifstock, false)::boolean,
    m.itemcostprice::numeric,
    p_maxproductstrength::numeric,
    p_minproductstrength::numeric,
    m.producerid::int,
    m_producerid.producername::varchar,
    m.productcategoryid::int,
    m_productcategoryid.productcategoryname::varchar,
    m.productid::int,
    m.productname::varchar,
    (m.productcode)::varchar,
    m.productstrength::numeric,
    m.productsubcategoryid::int,
    m_productsubcategoryid.productsubcategoryname::varchar,
    p_producttagid::int,
    m.producttypeid::int,
    m_producttypeid.producttypename::varchar,
    p_productvarietyid::int,
    m_regionid.regionname::varchar,
    ((SELECT pp.itemprice FROM productprice pp WHERE pp.productpriceid = m.retailproductpriceid))::numeric,
    p_searchregionid::int,
    m_supplierpriceid.supplierid::int,
    m.vintage::int
  FROM product m
  LEFT JOIN colour m_colourid ON m_colourid.colourid = m.colourid
  LEFT JOIN producer m_producerid ON m_producerid.producerid = m.producerid
  LEFT JOIN productcategory m_productcategoryid ON m_productcategoryid.productcategoryid = m.productcategoryid
  LEFT JOIN productsubcategory m_productsubcategoryid ON m_productsubcategoryid.productsubcategoryid = m.productsubcategoryid
  LEFT JOIN producttype m_producttypeid ON m_producttypeid.producttypeid = m.producttypeid
  LEFT JOIN region m_regionid ON m_regionid.regionid = m.regionid
  LEFT JOIN supplierprice m_supplierpriceid ON m_supplierpriceid.supplierpriceid = m.supplierpriceid
  LEFT JOIN supplier m_supplierpriceid_supplierid ON m_supplierpriceid_supplierid.supplierid = m_supplierpriceid.supplierid
  LEFT JOIN LATERAL (SELECT x.excisecodeid, x.excisecode, x.exciserate FROM excisecode x WHERE x.producttypeid = m.producttypeid
                     AND (x.productcategoryid IS NULL OR x.productcategoryid = m.productcategoryid)
                     ORDER BY x.productcategoryid NULLS LAST LIMIT 1) m_excisecode ON true
  WHERE (p_addeddatefrom IS NULL OR m.addeddatetime >= p_addeddatefrom::date)
    AND (p_dbsearchtext IS NULL OR concat_ws(' ', m.barcodecaseno, m.barcodeno, m.productcode, m.productname, (fn_productfullname(m.productid)), m_supplierpriceid_supplierid.suppliername) ILIKE '%' || p_dbsearchtext || '%')
    AND (p_colourid IS NULL OR m.colourid = p_colourid)
    AND (p_excisecodeid IS NULL OR m_excisecode.excisecodeid = p_excisecodeid)
    AND (NOT coalesce(p_isactive, false) OR coalesce(m.isactive, false))
    AND (NOT coalesce(p_isbiodynamic, false) OR coalesce(m.isbiodynamic, false))
    AND (NOT coalesce(p_isfinewine, false) OR coalesce(m.isfinewine, false))
    AND (NOT coalesce(p_isorganic, false) OR coalesce(m.isorganic, false))
    AND (NOT coalesce(p_issparkling, false) OR coalesce(m.issparkling, false))
    AND (p_producerid IS NULL OR m.producerid = p_producerid)
    AND (p_productcategoryid IS NULL OR m.productcategoryid = p_productcategoryid)
    AND (p_productsubcategoryid IS NULL OR m.productsubcategoryid = p_productsubcategoryid)
    AND (p_producttagid IS NULL OR EXISTS (SELECT 1 FROM producttagitem x WHERE x.productid = m.productid AND x.producttagid = p_producttagid))
    AND (p_producttypeid IS NULL OR m.producttypeid = p_producttypeid)
    AND (p_productvarietyid IS NULL OR EXISTS (SELECT 1 FROM productvariety x WHERE x.productid = m.productid AND x.varietyid = p_productvarietyid))
    AND (p_searchregionid IS NULL OR EXISTS (SELECT 1 FROM product x JOIN region r ON r.regionid = x.regionid WHERE x.productid = m.productid AND p_searchregionid IN (r.regionid, r.parentregionid, r.countryregionid, r.continentregionid, r.regionregionid, r.subregionregionid)))
    AND (p_supplierid IS NULL OR m_supplierpriceid.supplierid = p_supplierid)
    AND (p_vintage IS NULL OR m.vintage = p_vintage)
    AND (NOT coalesce(p_isagency, false) OR coalesce(m.isagency, false))
    AND (NOT coalesce(p_ispending, false) OR coalesce(m.ispending, false))
    AND (NOT coalesce(p_isvegan, false) OR coalesce(m.isvegan, false))
    AND (NOT coalesce(p_isvegetarian, false) OR coalesce(m.isvegetarian, false))
    AND (NOT coalesce(p_isvindies, false) OR coalesce(m.isvindies, false))
    AND (NOT coalesce(p_iswebalways, false) OR coalesce(m.iswebalways, false))
    AND (NOT coalesce(p_iswebifstock, false) OR coalesce(m.iswebifstock, false))
    AND (NOT coalesce(p_isagencyorvindies, false) OR coalesce((coalesce(m.isagency, false) OR coalesce(m.isvindies, false)), false))
    AND (NOT coalesce(p_isnotagencyandnotvindies, false) OR coalesce((NOT coalesce(m.isagency, false) AND NOT coalesce(m.isvindies, false)), false))
    AND (NOT coalesce(p_iswebbonded, false) OR coalesce(m.iswebbonded, false))
    AND (NOT coalesce(p_iswebdutypaid, false) OR coalesce(m.iswebdutypaid, false))
    AND (NOT coalesce(p_isuserproduct, false) OR EXISTS (SELECT 1 FROM dbuserproduct x WHERE x.productid = m.productid AND x.dbuserid = fn_currentdbuserid()))
    AND (p_maxproductstrength IS NULL OR EXISTS (SELECT 1 FROM product x WHERE x.productid = m.productid AND x.productstrength <= p_maxproductstrength))
    AND (p_minproductstrength IS NULL OR EXISTS (SELECT 1 FROM product x WHERE x.productid = m.productid AND x.productstrength >= p_minproductstrength))
  ORDER BY m.productname
$$;

CREATE FUNCTION usp_getproduct_search(p_dbsearchtext varchar DEFAULT NULL, p_isactive boolean DEFAULT NULL, p_productid int DEFAULT NULL, p_vintage int DEFAULT NULL, p_colourid int DEFAULT NULL, p_isbiodynamic boolean DEFAULT NULL, p_isfinewine boolean DEFAULT NULL, p_isorganic boolean DEFAULT NULL, p_issparkling boolean DEFAULT NULL, p_producerid int DEFAULT NULL, p_productcategoryid int DEFAULT NULL, p_productsubcategoryid int DEFAULT NULL, p_producttypeid int DEFAULT NULL, p_regionid int DEFAULT NULL, p_producttagid int DEFAULT NULL, p_productvarietyid int DEFAULT NULL, p_isvegan boolean DEFAULT NULL, p_isvegetarian boolean DEFAULT NULL, p_isagency boolean DEFAULT NULL, p_isvindies boolean DEFAULT NULL)
RETURNS TABLE ("COLOURID" int, "ISACTIVE" boolean, "ISAGENCY" boolean, "ISBIODYNAMIC" boolean, "ISFINEWINE" boolean, "ISORGANIC" boolean, "ISSPARKLING" boolean, "ISVEGAN" boolean, "ISVEGETARIAN" boolean, "ISVINDIES" boolean, "PRODUCERID" int, "PRODUCERNAME" varchar, "PRODUCTCATEGORYID" int, "PRODUCTFULLNAME" varchar, "PRODUCTID" int, "PRODUCTNAME" varchar, "PRODUCTNOTEXT" varchar, "PRODUCTSTRENGTH" numeric, "PRODUCTSUBCATEGORYID" int, "PRODUCTTAGID" int, "PRODUCTTYPEID" int, "PRODUCTVARIETYID" int, "PRODUCTVOLUME" numeric, "REGIONID" int, "REGIONNAME" varchar, "VINTAGE" int)
LANGUAGE sql STABLE AS $$
  SELECT m.colourid::int,
    coalesce(m.isactive, false)::boolean,
    coalesce(m.isagency, false)::boolean,
    coalesce(m.isbiodynamic, false)::boolean,
    coalesce(m.isfinewine, false)::boolean,
    coalesce(m.isorganic, false)::boolean,
    coalesce(m.issparkling, false)::boolean,
    coalesce(m.isvegan, false)::boolean,
    coalesce(m.isvegetarian, false)::boolean,
    coalesce(m.isvindies, false)::boolean,
    m.producerid::int,
    m_producerid.producername::varchar,
    m.productcategoryid::int,
    (fn_productfullname(m.productid))::varchar,
    m.productid::int,
    m.productname::varchar,
    (m.productcode)::varchar,
    m.productstrength::numeric,
    m.productsubcategoryid::int,
    p_producttagid::int,
    m.producttypeid::int,
    p_productvarietyid::int,
    m.productvolume::numeric,
    m.regionid::int,
    m_regionid.regionname::varchar,
    m.vintage::int
  FROM product m
  LEFT JOIN producer m_producerid ON m_producerid.producerid = m.producerid
  LEFT JOIN region m_regionid ON m_regionid.regionid = m.regionid
  LEFT JOIN supplierprice m_supplierpriceid ON m_supplierpriceid.supplierpriceid = m.supplierpriceid
  LEFT JOIN supplier m_supplierpriceid_supplierid ON m_supplierpriceid_supplierid.supplierid = m_supplierpriceid.supplierid
  WHERE (p_dbsearchtext IS NULL OR concat_ws(' ', m.barcodecaseno, m.barcodeno, m.productcode, m.productname, (fn_productfullname(m.productid)), m_supplierpriceid_supplierid.suppliername) ILIKE '%' || p_dbsearchtext || '%')
    AND (NOT coalesce(p_isactive, false) OR coalesce(m.isactive, false))
    AND (p_productid IS NULL OR m.productid = p_productid)
    AND (p_vintage IS NULL OR m.vintage = p_vintage)
    AND (p_colourid IS NULL OR m.colourid = p_colourid)
    AND (NOT coalesce(p_isbiodynamic, false) OR coalesce(m.isbiodynamic, false))
    AND (NOT coalesce(p_isfinewine, false) OR coalesce(m.isfinewine, false))
    AND (NOT coalesce(p_isorganic, false) OR coalesce(m.isorganic, false))
    AND (NOT coalesce(p_issparkling, false) OR coalesce(m.issparkling, false))
    AND (p_producerid IS NULL OR m.producerid = p_producerid)
    AND (p_productcategoryid IS NULL OR m.productcategoryid = p_productcategoryid)
    AND (p_productsubcategoryid IS NULL OR m.productsubcategoryid = p_productsubcategoryid)
    AND (p_producttypeid IS NULL OR m.producttypeid = p_producttypeid)
    AND (p_regionid IS NULL OR m.regionid = p_regionid)
    AND (p_producttagid IS NULL OR EXISTS (SELECT 1 FROM producttagitem x WHERE x.productid = m.productid AND x.producttagid = p_producttagid))
    AND (p_productvarietyid IS NULL OR EXISTS (SELECT 1 FROM productvariety x WHERE x.productid = m.productid AND x.varietyid = p_productvarietyid))
    AND (NOT coalesce(p_isvegan, false) OR coalesce(m.isvegan, false))
    AND (NOT coalesce(p_isvegetarian, false) OR coalesce(m.isvegetarian, false))
    AND (NOT coalesce(p_isagency, false) OR coalesce(m.isagency, false))
    AND (NOT coalesce(p_isvindies, false) OR coalesce(m.isvindies, false))
  ORDER BY m.productname
$$;

CREATE FUNCTION usp_getproduct_simplelist(p_isactive boolean DEFAULT NULL, p_isnotselection boolean DEFAULT NULL, p_producttypeid int DEFAULT NULL, p_supplierid int DEFAULT NULL)
RETURNS TABLE ("HASSUPPLIERPRICE" boolean, "ISACTIVE" boolean, "ISNOTSELECTION" boolean, "PRODUCTFULLNAME" varchar, "PRODUCTID" int, "PRODUCTTYPEID" int, "SUPPLIERID" int)
LANGUAGE sql STABLE AS $$
  SELECT (EXISTS (SELECT 1 FROM supplierprice sp WHERE sp.productid = m.productid AND (p_supplierid IS NULL OR sp.supplierid = p_supplierid)))::boolean,
    coalesce(m.isactive, false)::boolean,
    coalesce((m.producttypeid IS DISTINCT FROM 3), false)::boolean,
    (fn_productfullname(m.productid))::varchar,
    m.productid::int,
    m.producttypeid::int,
    m_supplierpriceid.supplierid::int
  FROM product m
  LEFT JOIN supplierprice m_supplierpriceid ON m_supplierpriceid.supplierpriceid = m.supplierpriceid
  WHERE (NOT coalesce(p_isactive, false) OR coalesce(m.isactive, false))
    AND (NOT coalesce(p_isnotselection, false) OR coalesce((m.producttypeid IS DISTINCT FROM 3), false))
    AND (p_producttypeid IS NULL OR m.producttypeid = p_producttypeid)
    AND (p_supplierid IS NULL OR m_supplierpriceid.supplierid = p_supplierid)
  ORDER BY m.productname
$$;

CREATE FUNCTION usp_getproductcategory(p_productcategoryid int DEFAULT NULL, p_producttypeid int DEFAULT NULL)
RETURNS TABLE ("ACTIVEPRODUCTCOUNT" int, "INACTIVEPRODUCTCOUNT" int, "PRODUCTCATEGORYID" int, "PRODUCTCATEGORYNAME" varchar, "PRODUCTTYPEID" int)
LANGUAGE sql STABLE AS $$
  SELECT ((SELECT count(*) FROM product p WHERE p.productcategoryid = m.productcategoryid AND p.isactive))::int,
    ((SELECT count(*) FROM product p WHERE p.productcategoryid = m.productcategoryid AND NOT coalesce(p.isactive, false)))::int,
    m.productcategoryid::int,
    m.productcategoryname::varchar,
    m.producttypeid::int
  FROM productcategory m
  WHERE (p_productcategoryid IS NULL OR m.productcategoryid = p_productcategoryid)
    AND (p_producttypeid IS NULL OR m.producttypeid = p_producttypeid)
  ORDER BY m.productcategoryname
$$;

CREATE FUNCTION usp_getproductprice(p_productpriceid int DEFAULT NULL)
RETURNS TABLE ("CLIENTTYPEID" int, "CLIENTTYPENAME" varchar, "ITEMPRICE" numeric, "PRODUCTFULLNAME" varchar, "PRODUCTID" int, "PRODUCTPRICEID" int, "STOCKTYPEID" int, "STOCKTYPENAME" varchar)
LANGUAGE sql STABLE AS $$
  SELECT m.clienttypeid::int,
    m_clienttypeid.clienttypename::varchar,
    m.itemprice::numeric,
    (fn_productfullname(m_productid.productid))::varchar,
    m.productid::int,
    m.productpriceid::int,
    m.stocktypeid::int,
    m_stocktypeid.stocktypename::varchar
  FROM productprice m
  LEFT JOIN clienttype m_clienttypeid ON m_clienttypeid.clienttypeid = m.clienttypeid
  LEFT JOIN product m_productid ON m_productid.productid = m.productid
  LEFT JOIN stocktype m_stocktypeid ON m_stocktypeid.stocktypeid = m.stocktypeid
  WHERE (p_productpriceid IS NULL OR m.productpriceid = p_productpriceid)
  ORDER BY m.productpriceid DESC
$$;

CREATE FUNCTION usp_getproductprice_invalidimport()
RETURNS TABLE ("CLIENTTYPENAME" varchar, "ERRORMESSAGE" varchar, "ITEMCOSTPRICE" numeric, "PRODUCTFULLNAME" varchar, "PRODUCTPRICEID" int, "PRODUCTTYPENAME" varchar, "ROWNO" int, "RRP" numeric, "STOCKTYPENAME" varchar)
LANGUAGE sql STABLE AS $$
  SELECT m_productpriceid_clienttypeid.clienttypename::varchar,
    m.errormessage::varchar,
    ((SELECT p.itemcostprice FROM productprice pp JOIN product p ON p.productid = pp.productid WHERE pp.productpriceid = m.productpriceid))::numeric,
    (fn_productfullname(m_productpriceid_productid.productid))::varchar,
    m.productpriceid::int,
    ((SELECT t.producttypename FROM producttype t WHERE t.producttypeid = m_productpriceid_productid.producttypeid))::varchar,
    m.rowno::int,
    ((SELECT r.itemprice FROM productprice pp JOIN product p ON p.productid = pp.productid JOIN productprice r ON r.productpriceid = p.retailproductpriceid WHERE pp.productpriceid = m.productpriceid))::numeric,
    m_productpriceid_stocktypeid.stocktypename::varchar
  FROM productpriceimport m
  LEFT JOIN productprice m_productpriceid ON m_productpriceid.productpriceid = m.productpriceid
  LEFT JOIN clienttype m_productpriceid_clienttypeid ON m_productpriceid_clienttypeid.clienttypeid = m_productpriceid.clienttypeid
  LEFT JOIN product m_productpriceid_productid ON m_productpriceid_productid.productid = m_productpriceid.productid
  LEFT JOIN stocktype m_productpriceid_stocktypeid ON m_productpriceid_stocktypeid.stocktypeid = m_productpriceid.stocktypeid
  WHERE NOT coalesce(m.isvalid, false)
  ORDER BY m.productpriceimportid DESC
$$;

-- VAT is charged on duty paid and duty only prices, not on bonded or broking ones.
CREATE FUNCTION usp_getproductprice_list(p_dbsearchtext varchar DEFAULT NULL, p_clienttypeid int DEFAULT NULL, p_isagency boolean DEFAULT NULL, p_isagencyorvindies boolean DEFAULT NULL, p_isbiodynamic boolean DEFAULT NULL, p_isfinewine boolean DEFAULT NULL, p_isnotagencyandnotvindies boolean DEFAULT NULL, p_isorganic boolean DEFAULT NULL, p_issparkling boolean DEFAULT NULL, p_isvegan boolean DEFAULT NULL, p_isvegetarian boolean DEFAULT NULL, p_isvindies boolean DEFAULT NULL, p_producerid int DEFAULT NULL, p_productcategoryid int DEFAULT NULL, p_productid int DEFAULT NULL, p_productsubcategoryid int DEFAULT NULL, p_producttypeid int DEFAULT NULL, p_stocktypeid int DEFAULT NULL, p_filtersupplierid int DEFAULT NULL, p_maxproductstrength numeric DEFAULT NULL, p_minproductstrength numeric DEFAULT NULL)
RETURNS TABLE ("CLIENTTYPEID" int, "CLIENTTYPENAME" varchar, "FILTERSUPPLIERID" int, "ISACTIVE" boolean, "ISAGENCY" boolean, "ISAGENCYORVINDIES" boolean, "ISBIODYNAMIC" boolean, "ISFINEWINE" boolean, "ISNOTAGENCYANDNOTVINDIES" boolean, "ISORGANIC" boolean, "ISSPARKLING" boolean, "ISVEGAN" boolean, "ISVEGETARIAN" boolean, "ISVINDIES" boolean, "ITEMCOSTPRICE" numeric, "ITEMPRICE" numeric, "MARGIN" numeric, "MAXPRODUCTSTRENGTH" numeric, "MINPRODUCTSTRENGTH" numeric, "PRICEEXCVAT" numeric, "PRICEINCVAT" numeric, "PRODUCERID" int, "PRODUCTCATEGORYID" int, "PRODUCTFULLNAME" varchar, "PRODUCTID" int, "PRODUCTPRICEID" int, "PRODUCTSTRENGTH" numeric, "PRODUCTSUBCATEGORYID" int, "PRODUCTTYPEID" int, "PRODUCTTYPENAME" varchar, "RRP" numeric, "STOCKTYPEID" int, "STOCKTYPENAME" varchar, "VAT" numeric)
LANGUAGE sql STABLE AS $$
  SELECT m.clienttypeid::int,
    m_clienttypeid.clienttypename::varchar,
    m_productid_supplierpriceid.supplierid::int,
    coalesce(m_productid.isactive, false)::boolean,
    coalesce(m_productid.isagency, false)::boolean,
    coalesce((coalesce(m_productid.isagency, false) OR coalesce(m_productid.isvindies, false)), false)::boolean,
    coalesce(m_productid.isbiodynamic, false)::boolean,
    coalesce(m_productid.isfinewine, false)::boolean,
    coalesce((NOT coalesce(m_productid.isagency, false) AND NOT coalesce(m_productid.isvindies, false)), false)::boolean,
    coalesce(m_productid.isorganic, false)::boolean,
    coalesce(m_productid.issparkling, false)::boolean,
    coalesce(m_productid.isvegan, false)::boolean,
    coalesce(m_productid.isvegetarian, false)::boolean,
    coalesce(m_productid.isvindies, false)::boolean,
    m_productid.itemcostprice::numeric,
    m.itemprice::numeric,
    (CASE WHEN coalesce(m.itemprice, 0) <> 0 THEN round((m.itemprice / (1 + fn_vatrate(CASE WHEN m.stocktypeid IN (1, 4) THEN m_productid.vattypeid END)) - coalesce((SELECT p.itemcostprice FROM product p WHERE p.productid = m.productid), 0)) / (m.itemprice / (1 + fn_vatrate(CASE WHEN m.stocktypeid IN (1, 4) THEN m_productid.vattypeid END))), 4) END)::numeric,
    p_maxproductstrength::numeric,
    p_minproductstrength::numeric,
    (round(m.itemprice / (1 + fn_vatrate(CASE WHEN m.stocktypeid IN (1, 4) THEN m_productid.vattypeid END)), 2))::numeric,
    (m.itemprice)::numeric,
    m_productid.producerid::int,
    m_productid.productcategoryid::int,
    (fn_productfullname(m_productid.productid))::varchar,
    m.productid::int,
    m.productpriceid::int,
    m_productid.productstrength::numeric,
    m_productid.productsubcategoryid::int,
    m_productid.producttypeid::int,
    m_productid_producttypeid.producttypename::varchar,
    ((SELECT pp.itemprice FROM productprice pp WHERE pp.productpriceid = m_productid.retailproductpriceid))::numeric,
    m.stocktypeid::int,
    m_stocktypeid.stocktypename::varchar,
    (m.itemprice - round(m.itemprice / (1 + fn_vatrate(CASE WHEN m.stocktypeid IN (1, 4) THEN m_productid.vattypeid END)), 2))::numeric
  FROM productprice m
  LEFT JOIN clienttype m_clienttypeid ON m_clienttypeid.clienttypeid = m.clienttypeid
  LEFT JOIN product m_productid ON m_productid.productid = m.productid
  LEFT JOIN producttype m_productid_producttypeid ON m_productid_producttypeid.producttypeid = m_productid.producttypeid
  LEFT JOIN supplierprice m_productid_supplierpriceid ON m_productid_supplierpriceid.supplierpriceid = m_productid.supplierpriceid
  LEFT JOIN stocktype m_stocktypeid ON m_stocktypeid.stocktypeid = m.stocktypeid
  WHERE (p_dbsearchtext IS NULL OR concat_ws(' ', (fn_productfullname(m_productid.productid))) ILIKE '%' || p_dbsearchtext || '%')
    AND (p_clienttypeid IS NULL OR m.clienttypeid = p_clienttypeid)
    AND (NOT coalesce(p_isagency, false) OR coalesce(m_productid.isagency, false))
    AND (NOT coalesce(p_isagencyorvindies, false) OR coalesce((coalesce(m_productid.isagency, false) OR coalesce(m_productid.isvindies, false)), false))
    AND (NOT coalesce(p_isbiodynamic, false) OR coalesce(m_productid.isbiodynamic, false))
    AND (NOT coalesce(p_isfinewine, false) OR coalesce(m_productid.isfinewine, false))
    AND (NOT coalesce(p_isnotagencyandnotvindies, false) OR coalesce((NOT coalesce(m_productid.isagency, false) AND NOT coalesce(m_productid.isvindies, false)), false))
    AND (NOT coalesce(p_isorganic, false) OR coalesce(m_productid.isorganic, false))
    AND (NOT coalesce(p_issparkling, false) OR coalesce(m_productid.issparkling, false))
    AND (NOT coalesce(p_isvegan, false) OR coalesce(m_productid.isvegan, false))
    AND (NOT coalesce(p_isvegetarian, false) OR coalesce(m_productid.isvegetarian, false))
    AND (NOT coalesce(p_isvindies, false) OR coalesce(m_productid.isvindies, false))
    AND (p_producerid IS NULL OR m_productid.producerid = p_producerid)
    AND (p_productcategoryid IS NULL OR m_productid.productcategoryid = p_productcategoryid)
    AND (p_productid IS NULL OR m.productid = p_productid)
    AND (p_productsubcategoryid IS NULL OR m_productid.productsubcategoryid = p_productsubcategoryid)
    AND (p_producttypeid IS NULL OR m_productid.producttypeid = p_producttypeid)
    AND (p_stocktypeid IS NULL OR m.stocktypeid = p_stocktypeid)
    AND (p_filtersupplierid IS NULL OR m_productid_supplierpriceid.supplierid = p_filtersupplierid)
    AND (p_maxproductstrength IS NULL OR EXISTS (SELECT 1 FROM product x WHERE x.productid = m.productid AND x.productstrength <= p_maxproductstrength))
    AND (p_minproductstrength IS NULL OR EXISTS (SELECT 1 FROM product x WHERE x.productid = m.productid AND x.productstrength >= p_minproductstrength))
  ORDER BY m.productpriceid DESC
$$;

CREATE FUNCTION usp_getproductprice_validimport()
RETURNS TABLE ("CLIENTTYPENAME" varchar, "ERRORMESSAGE" varchar, "ISVALID" boolean, "ITEMCOSTPRICE" numeric, "ITEMPRICE" numeric, "PRODUCTFULLNAME" varchar, "PRODUCTPRICEID" int, "PRODUCTTYPENAME" varchar, "ROWNO" int, "RRP" numeric, "STOCKTYPENAME" varchar)
LANGUAGE sql STABLE AS $$
  SELECT m_productpriceid_clienttypeid.clienttypename::varchar,
    m.errormessage::varchar,
    coalesce(m.isvalid, false)::boolean,
    ((SELECT p.itemcostprice FROM productprice pp JOIN product p ON p.productid = pp.productid WHERE pp.productpriceid = m.productpriceid))::numeric,
    m.itemprice::numeric,
    (fn_productfullname(m_productpriceid_productid.productid))::varchar,
    m.productpriceid::int,
    ((SELECT t.producttypename FROM producttype t WHERE t.producttypeid = m_productpriceid_productid.producttypeid))::varchar,
    m.rowno::int,
    ((SELECT r.itemprice FROM productprice pp JOIN product p ON p.productid = pp.productid JOIN productprice r ON r.productpriceid = p.retailproductpriceid WHERE pp.productpriceid = m.productpriceid))::numeric,
    m_productpriceid_stocktypeid.stocktypename::varchar
  FROM productpriceimport m
  LEFT JOIN productprice m_productpriceid ON m_productpriceid.productpriceid = m.productpriceid
  LEFT JOIN clienttype m_productpriceid_clienttypeid ON m_productpriceid_clienttypeid.clienttypeid = m_productpriceid.clienttypeid
  LEFT JOIN product m_productpriceid_productid ON m_productpriceid_productid.productid = m_productpriceid.productid
  LEFT JOIN stocktype m_productpriceid_stocktypeid ON m_productpriceid_stocktypeid.stocktypeid = m_productpriceid.stocktypeid
  WHERE m.isvalid
  ORDER BY m.productpriceimportid DESC
$$;

CREATE FUNCTION usp_getproductselectionitem(p_parentproductid int DEFAULT NULL)
RETURNS TABLE ("PARENTPRODUCTID" int, "PRODUCTID" int, "QUANTITY" int)
LANGUAGE sql STABLE AS $$
  SELECT m.parentproductid::int,
    m.productid::int,
    m.quantity::int
  FROM productselectionitem m
  WHERE (p_parentproductid IS NULL OR m.parentproductid = p_parentproductid)
  ORDER BY m.productselectionitemid DESC
$$;

CREATE FUNCTION usp_getproductsubcategory(p_productcategoryid int DEFAULT NULL, p_productsubcategoryid int DEFAULT NULL)
RETURNS TABLE ("ACTIVEPRODUCTCOUNT" int, "INACTIVEPRODUCTCOUNT" int, "PRODUCTCATEGORYID" int, "PRODUCTSUBCATEGORYID" int, "PRODUCTSUBCATEGORYNAME" varchar)
LANGUAGE sql STABLE AS $$
  SELECT ((SELECT count(*) FROM product p WHERE p.productsubcategoryid = m.productsubcategoryid AND p.isactive))::int,
    ((SELECT count(*) FROM product p WHERE p.productsubcategoryid = m.productsubcategoryid AND NOT coalesce(p.isactive, false)))::int,
    m.productcategoryid::int,
    m.productsubcategoryid::int,
    m.productsubcategoryname::varchar
  FROM productsubcategory m
  LEFT JOIN productcategory m_productcategoryid ON m_productcategoryid.productcategoryid = m.productcategoryid
  WHERE (p_productcategoryid IS NULL OR m.productcategoryid = p_productcategoryid)
    AND (p_productsubcategoryid IS NULL OR m.productsubcategoryid = p_productsubcategoryid)
  ORDER BY m.productsubcategoryname
$$;

CREATE FUNCTION usp_getproducttag()
RETURNS TABLE ("PRODUCTTAGID" int, "PRODUCTTAGNAME" varchar)
LANGUAGE sql STABLE AS $$
  SELECT m.producttagid::int,
    m.producttagname::varchar
  FROM producttag m
  ORDER BY m.producttagname
$$;

CREATE FUNCTION usp_getproducttagitem(p_productid int DEFAULT NULL)
RETURNS TABLE ("PRODUCTID" int, "PRODUCTTAGID" int, "SORTORDER" int)
LANGUAGE sql STABLE AS $$
  SELECT m.productid::int,
    m.producttagid::int,
    m.sortorder::int
  FROM producttagitem m
  WHERE (p_productid IS NULL OR m.productid = p_productid)
  ORDER BY m.sortorder, m.producttagitemid
$$;

CREATE FUNCTION usp_getproducttype(p_producttypeid int DEFAULT NULL)
RETURNS TABLE ("ACTIVEPRODUCTCOUNT" int, "DEFAULTCLIENTBATCHSIZE" int, "DEFAULTDELIVERYLEADTIME" int, "DEFAULTSUPPLIERBATCHSIZE" int, "INACTIVEPRODUCTCOUNT" int, "ISPRODUCTCATEGORYREQ" boolean, "ISSTOCKITEM" boolean, "ISSTRENGTHREQ" boolean, "ISVOLUMEREQ" boolean, "PRODUCTTYPEID" int, "PRODUCTTYPENAME" varchar, "SORTORDER" int)
LANGUAGE sql STABLE AS $$
  SELECT ((SELECT count(*) FROM product p WHERE p.producttypeid = m.producttypeid AND p.isactive))::int,
    m.defaultclientbatchsize::int,
    m.defaultdeliveryleadtime::int,
    m.defaultsupplierbatchsize::int,
    ((SELECT count(*) FROM product p WHERE p.producttypeid = m.producttypeid AND NOT coalesce(p.isactive, false)))::int,
    coalesce((m.producttypeid NOT IN (3, 4)), false)::boolean,
    coalesce(m.isstockitem, false)::boolean,
    coalesce((m.producttypeid NOT IN (3, 4)), false)::boolean,
    coalesce((m.producttypeid NOT IN (3, 4)), false)::boolean,
    m.producttypeid::int,
    m.producttypename::varchar,
    m.sortorder::int
  FROM producttype m
  WHERE (p_producttypeid IS NULL OR m.producttypeid = p_producttypeid)
  ORDER BY m.producttypename
$$;

CREATE FUNCTION usp_getproducttype_simplelist(p_isnotselection boolean DEFAULT NULL)
RETURNS TABLE ("ISNOTSELECTION" boolean, "PRODUCTTYPEID" int, "PRODUCTTYPENAME" varchar)
LANGUAGE sql STABLE AS $$
  SELECT (m.producttypeid <> 3)::boolean,
    m.producttypeid::int,
    m.producttypename::varchar
  FROM producttype m
  WHERE (NOT coalesce(p_isnotselection, false) OR m.producttypeid <> 3)
  ORDER BY m.producttypename
$$;

CREATE FUNCTION usp_getproductvariety(p_productid int DEFAULT NULL)
RETURNS TABLE ("PRODUCTID" int, "SORTORDER" int, "VARIETYID" int)
LANGUAGE sql STABLE AS $$
  SELECT m.productid::int,
    m.sortorder::int,
    m.varietyid::int
  FROM productvariety m
  WHERE (p_productid IS NULL OR m.productid = p_productid)
  ORDER BY m.sortorder, m.productvarietyid
$$;

CREATE FUNCTION usp_getpurchaseorder(p_purchaseorderid int DEFAULT NULL)
RETURNS TABLE ("ADMINNOTE" varchar, "CONFIRMEDDATETIME" timestamp, "COUNTDELIVERYORDERLINE" int, "CREDITEXCVAT" numeric, "CURRENCYCODE" varchar, "CURRENCYID" int, "DELIVERYEXCVAT" numeric, "DELIVERYLOCATIONID" int, "DELIVERYLOCATIONNAME" varchar, "DUTYONLYPURCHASEORDERID" int, "DUTYONLYPURCHASEORDERNO" int, "DUTYONLYSUPPLIERID" int, "EXCHANGERATE" numeric, "GOODSEXCVAT" numeric, "HASLINEITEMS" boolean, "HASRELATEDBONDEDPICKLIST" boolean, "INBONDDELIVERY" boolean, "ISCANCELLED" boolean, "ISCONFIRMED" boolean, "ISDELIVERED" boolean, "ISDRAFT" boolean, "ISNOTPENDING" boolean, "ISPENDING" boolean, "LASTDELIVERYDATETIME" timestamp, "ORDERDATETIME" timestamp, "ORDERSTATUSID" int, "ORDERSTATUSNAME" varchar, "PURCHASEBYUID" int, "PURCHASEBYUSERDISPLAYNAME" varchar, "PURCHASEBYUSERINITIALS" varchar, "PURCHASEORDERCREDITLINECOUNT" int, "PURCHASEORDERDELIVERYADDRESSTEXT" varchar, "PURCHASEORDERID" int, "PURCHASEORDERLINECOUNT" int, "PURCHASEORDERNO" int, "PURCHASEORDERNOTEXT" varchar, "PURCHASEORDERTOADDRESSTEXT" varchar, "REDSEXCVAT" numeric, "RELATEDBONDEDPICKLISTREF" varchar, "RELATEDPICKLISTID" int, "RELATEDSALESORDERID" int, "RELATEDSALESORDERNO" int, "SCHEDULEDDELIVERYDATE" date, "SENTDATETIME" timestamp, "STOCKTYPEID" int, "STOCKTYPENAME" varchar, "SUBTITLETEXT" varchar, "SUPPLIERCONTACTEMAIL" varchar, "SUPPLIERID" int, "SUPPLIERINVOICERECONCILIATIONCOUNT" int, "SUPPLIERNAME" varchar, "SUPPLIERNOTE" varchar, "TOTALCASEEQUIVALENTS" numeric, "TOTALCASES" numeric, "TOTALDELIVERYORDERLINE" numeric, "TOTALEXCVAT" numeric, "TOTALINCCREDITEXCVAT" numeric, "TOTALVOLUME" numeric, "TOTALWEIGHT" numeric, "TRAFFICLIGHTID" int)
LANGUAGE sql STABLE AS $$
  SELECT m.adminnote::varchar,
    m.confirmeddatetime::timestamp,
    ((SELECT count(*) FROM deliveryorderline d WHERE d.purchaseorderid = m.purchaseorderid))::int,
    m.creditexcvat::numeric,
    m_currencyid.currencycode::varchar,
    m.currencyid::int,
    m.deliveryexcvat::numeric,
    m.deliverylocationid::int,
    m_deliverylocationid.locationname::varchar,
    m.dutyonlypurchaseorderid::int,
    (m.dutyonlypurchaseorderid)::int,
    m.dutyonlysupplierid::int,
    m.exchangerate::numeric,
    m.goodsexcvat::numeric,
    coalesce((EXISTS (SELECT 1 FROM purchaseorderline l WHERE l.purchaseorderid = m.purchaseorderid)), false)::boolean,
    (EXISTS (SELECT 1 FROM bondedpicklist b WHERE b.relatedpurchaseorderid = m.purchaseorderid))::boolean,
    coalesce(m.inbonddelivery, false)::boolean,
    coalesce((m.orderstatusid = 8), false)::boolean,
    coalesce((m.orderstatusid IN (4, 5, 6, 7, 10)), false)::boolean,
    coalesce((m.orderstatusid IN (6, 7, 10)), false)::boolean,
    coalesce((m.orderstatusid = 1), false)::boolean,
    coalesce((m.orderstatusid <> 11), false)::boolean,
    coalesce((m.orderstatusid = 11), false)::boolean,
    m.lastdeliverydatetime::timestamp,
    m.orderdatetime::timestamp,
    m.orderstatusid::int,
    ((SELECT s.orderstatusname FROM purchaseorderstatus s WHERE s.orderstatusid = m.orderstatusid))::varchar,
    m.purchasebyuid::int,
    m_purchasebyuid.displayname::varchar,
    m_purchasebyuid.userinitials::varchar,
    ((SELECT count(*) FROM purchaseordercreditline c WHERE c.purchaseorderid = m.purchaseorderid))::int,
    ((SELECT concat_ws(chr(10), l.locationname, l.addresstext) FROM location l WHERE l.locationid = m.deliverylocationid))::varchar,
    m.purchaseorderid::int,
    (SELECT count(*) FROM purchaseorderline l WHERE l.purchaseorderid = m.purchaseorderid)::int,
    (m.purchaseorderid)::int,
    ('PO' || m.purchaseorderid)::varchar,
    ((SELECT concat_ws(', ', s.suppliername, a.address1, a.address2, a.address3, a.town, a.county, a.postcode, a.country) FROM supplier s LEFT JOIN address a ON a.addressid = s.mainaddressid WHERE s.supplierid = m.supplierid))::varchar,
    m.redsexcvat::numeric,
    ((SELECT 'BPL' || lpad(b.bondedpicklistid::text, 6, '0') FROM bondedpicklist b WHERE b.relatedpurchaseorderid = m.purchaseorderid ORDER BY b.bondedpicklistid DESC LIMIT 1))::varchar,
    m.relatedpicklistid::int,
    m.relatedsalesorderid::int,
    (m.relatedsalesorderid)::int,
    m.scheduleddeliverydate::date,
    m.sentdatetime::timestamp,
    m.stocktypeid::int,
    m_stocktypeid.stocktypename::varchar,
    ('PO' || m.purchaseorderid || coalesce(' - ' || (SELECT s.suppliername FROM supplier s WHERE s.supplierid = m.supplierid), ''))::varchar,
    ((SELECT k.emailaddress FROM contact k WHERE k.supplierid = m.supplierid AND k.emailaddress IS NOT NULL ORDER BY k.ispocontact DESC NULLS LAST, k.contactid LIMIT 1))::varchar,
    m.supplierid::int,
    ((SELECT count(*) FROM supplierinvoicereconciliation r WHERE r.purchaseorderid = m.purchaseorderid))::int,
    m_supplierid.suppliername::varchar,
    m.suppliernote::varchar,
    m.totalcaseequivalents::numeric,
    m.totalcases::numeric,
    ((SELECT sum(d.lineprice) FROM deliveryorderline d WHERE d.purchaseorderid = m.purchaseorderid))::numeric,
    m.totalexcvat::numeric,
    m.totalinccreditexcvat::numeric,
    m.totalvolume::numeric,
    m.totalweight::numeric,
    (CASE WHEN m.orderstatusid = 8 THEN 3 WHEN m.orderstatusid IN (1, 11) THEN 2 ELSE 1 END)::int
  FROM purchaseorder m
  LEFT JOIN currency m_currencyid ON m_currencyid.currencyid = m.currencyid
  LEFT JOIN location m_deliverylocationid ON m_deliverylocationid.locationid = m.deliverylocationid
  LEFT JOIN dbuser m_purchasebyuid ON m_purchasebyuid.dbuserid = m.purchasebyuid
  LEFT JOIN stocktype m_stocktypeid ON m_stocktypeid.stocktypeid = m.stocktypeid
  LEFT JOIN supplier m_supplierid ON m_supplierid.supplierid = m.supplierid
  WHERE (p_purchaseorderid IS NULL OR m.purchaseorderid = p_purchaseorderid)
  ORDER BY m.purchaseorderid DESC
$$;

-- The orders that Delivery Check-In can still take in: confirmed or partially delivered, with a line that
-- has something outstanding (the orders that "Delivered >>" on the order checks in as a whole).
CREATE FUNCTION usp_getpurchaseorder_deliverycheckinlist(p_deliveryfromdate timestamp DEFAULT NULL, p_deliverytodate timestamp DEFAULT NULL, p_deliverylocationid int DEFAULT NULL, p_purchaseorderno int DEFAULT NULL, p_supplierid int DEFAULT NULL)
RETURNS TABLE ("DELIVERYLOCATIONID" int, "ORDERSTATUSNAME" varchar, "PURCHASEORDERID" int, "PURCHASEORDERNO" int, "PURCHASEORDERNOTEXT" varchar, "SCHEDULEDDELIVERYDATE" date, "SUPPLIERID" int, "SUPPLIERNAME" varchar, "TRAFFICLIGHTID" int)
LANGUAGE sql STABLE AS $$
  SELECT m.deliverylocationid::int,
    ((SELECT s.orderstatusname FROM purchaseorderstatus s WHERE s.orderstatusid = m.orderstatusid))::varchar,
    coalesce(m.purchaseorderid, 0)::int,
    (m.purchaseorderid)::int,
    ('PO' || m.purchaseorderid)::varchar,
    m.scheduleddeliverydate::date,
    m.supplierid::int,
    m_supplierid.suppliername::varchar,
    (CASE WHEN m.orderstatusid = 8 THEN 3 WHEN m.orderstatusid IN (1, 11) THEN 2 ELSE 1 END)::int
  FROM purchaseorder m
  LEFT JOIN supplier m_supplierid ON m_supplierid.supplierid = m.supplierid
  WHERE (p_deliveryfromdate IS NULL OR m.scheduleddeliverydate >= p_deliveryfromdate::date)
    AND (p_deliverytodate IS NULL OR m.scheduleddeliverydate < p_deliverytodate::date + 1)
    AND (p_deliverylocationid IS NULL OR m.deliverylocationid = p_deliverylocationid)
    AND (p_purchaseorderno IS NULL OR (m.purchaseorderid) = p_purchaseorderno)
    AND (p_supplierid IS NULL OR m.supplierid = p_supplierid)
    AND fn_purchaseorder_hasdeliverydue(m.purchaseorderid)
  ORDER BY m.purchaseorderid DESC
$$;

CREATE FUNCTION usp_getpurchaseorder_grnianalysislist(p_currencyid int DEFAULT NULL, p_supplierid int DEFAULT NULL, p_orderfromdate timestamp DEFAULT NULL)
RETURNS TABLE ("ADDEDBYUSERDISPLAYNAME" varchar, "CURRENCYID" int, "GRNIVALUE" numeric, "ORDERDATETIME" timestamp, "ORDERSTATUSNAME" varchar, "PURCHASEORDERID" int, "PURCHASEORDERNOTEXT" varchar, "SUPPLIERID" int, "SUPPLIERNAME" varchar, "TOTALINCCREDITEXCVAT" numeric, "TRAFFICLIGHTID" int)
LANGUAGE sql STABLE AS $$
  SELECT m_addedbyuid.displayname::varchar,
    m.currencyid::int,
    greatest(coalesce((SELECT round(sum(mv.itemqty * coalesce(pl.batchprice / nullif(pl.batchsize, 0), 0)), 2) FROM purchaseorderline pl JOIN movement mv ON mv.purchaseorderlineid = pl.purchaseorderlineid AND mv.movementtypeid IN (8, 15, 18) WHERE pl.purchaseorderid = m.purchaseorderid), 0)
     - coalesce((SELECT sum(r.allocatedamt) FROM supplierinvoicereconciliation r WHERE r.purchaseorderid = m.purchaseorderid), 0), 0)::numeric,
    m.orderdatetime::timestamp,
    ((SELECT s.orderstatusname FROM purchaseorderstatus s WHERE s.orderstatusid = m.orderstatusid))::varchar,
    m.purchaseorderid::int,
    ('PO' || m.purchaseorderid)::varchar,
    m.supplierid::int,
    m_supplierid.suppliername::varchar,
    m.totalinccreditexcvat::numeric,
    (CASE WHEN m.orderstatusid = 8 THEN 3 WHEN m.orderstatusid IN (1, 11) THEN 2 ELSE 1 END)::int
  FROM purchaseorder m
  LEFT JOIN supplier m_supplierid ON m_supplierid.supplierid = m.supplierid
  LEFT JOIN dbuser m_addedbyuid ON m_addedbyuid.dbuserid = m.addedbyuid
  WHERE (p_currencyid IS NULL OR m.currencyid = p_currencyid)
    AND (p_supplierid IS NULL OR m.supplierid = p_supplierid)
    AND (p_orderfromdate IS NULL OR m.orderdatetime >= p_orderfromdate::date)
  ORDER BY m.purchaseorderid DESC
$$;

CREATE FUNCTION usp_getpurchaseorder_list(p_deliveryfromdate timestamp DEFAULT NULL, p_deliverytodate timestamp DEFAULT NULL, p_orderfromdate timestamp DEFAULT NULL, p_ordertodate timestamp DEFAULT NULL, p_currencyid int DEFAULT NULL, p_deliverylocationid int DEFAULT NULL, p_purchasebyuid int DEFAULT NULL, p_purchaseorderno int DEFAULT NULL, p_supplierid int DEFAULT NULL, p_filterorderstatusid int DEFAULT NULL, p_relatedsalesorderno int DEFAULT NULL, p_relatedpurchaseorderno int DEFAULT NULL, p_relatedpurchaseorderlineid int DEFAULT NULL, p_filterstocktypeid int DEFAULT NULL, p_isdeliverycheckin boolean DEFAULT NULL)
RETURNS TABLE ("CONFIRMEDDATETIME" timestamp, "CURRENCYCODE" varchar, "CURRENCYID" int, "DELIVERYLOCATIONID" int, "DELIVERYLOCATIONNAME" varchar, "FILTERORDERSTATUSID" int, "FILTERSTOCKTYPEID" int, "ISDELIVERYCHECKIN" boolean, "ORDERDATETIME" timestamp, "ORDERSTATUSNAME" varchar, "PURCHASEBYUID" int, "PURCHASEBYUSERINITIALS" varchar, "PURCHASEORDERID" int, "PURCHASEORDERNO" int, "PURCHASEORDERNOTEXT" varchar, "RELATEDPURCHASEORDERLINEID" int, "RELATEDPURCHASEORDERNO" int, "RELATEDSALESORDERNO" int, "SCHEDULEDDELIVERYDATE" date, "STOCKTYPEID" int, "STOCKTYPENAME" varchar, "SUPPLIERID" int, "SUPPLIERNAME" varchar, "TOTALINCCREDITEXCVAT" numeric, "TOTALUNALLOCATEDAMT" numeric, "TRAFFICLIGHTID" int)
LANGUAGE sql STABLE AS $$
  SELECT m.confirmeddatetime::timestamp,
    m_currencyid.currencycode::varchar,
    m.currencyid::int,
    m.deliverylocationid::int,
    m_deliverylocationid.locationname::varchar,
    m.orderstatusid::int,
    m.stocktypeid::int,
    coalesce((m.orderstatusid IN (4, 5)), false)::boolean,
    m.orderdatetime::timestamp,
    ((SELECT s.orderstatusname FROM purchaseorderstatus s WHERE s.orderstatusid = m.orderstatusid))::varchar,
    m.purchasebyuid::int,
    m_purchasebyuid.userinitials::varchar,
    m.purchaseorderid::int,
    (m.purchaseorderid)::int,
    ('PO' || m.purchaseorderid)::varchar,
    p_relatedpurchaseorderlineid::int,
    (coalesce(m.dutyonlypurchaseorderid, (SELECT min(d.relatedpurchaseorderid) FROM deliveryorderline d WHERE d.purchaseorderid = m.purchaseorderid)))::int,
    (m.relatedsalesorderid)::int,
    m.scheduleddeliverydate::date,
    m.stocktypeid::int,
    m_stocktypeid.stocktypename::varchar,
    m.supplierid::int,
    m_supplierid.suppliername::varchar,
    m.totalinccreditexcvat::numeric,
    (coalesce(m.totalinccreditexcvat, 0) - coalesce((SELECT sum(r.allocatedamt) FROM supplierinvoicereconciliation r WHERE r.purchaseorderid = m.purchaseorderid), 0))::numeric,
    (CASE WHEN m.orderstatusid = 8 THEN 3 WHEN m.orderstatusid IN (1, 11) THEN 2 ELSE 1 END)::int
  FROM purchaseorder m
  LEFT JOIN currency m_currencyid ON m_currencyid.currencyid = m.currencyid
  LEFT JOIN location m_deliverylocationid ON m_deliverylocationid.locationid = m.deliverylocationid
  LEFT JOIN dbuser m_purchasebyuid ON m_purchasebyuid.dbuserid = m.purchasebyuid
  LEFT JOIN stocktype m_stocktypeid ON m_stocktypeid.stocktypeid = m.stocktypeid
  LEFT JOIN supplier m_supplierid ON m_supplierid.supplierid = m.supplierid
  WHERE (p_deliveryfromdate IS NULL OR m.scheduleddeliverydate >= p_deliveryfromdate::date)
    AND (p_deliverytodate IS NULL OR m.scheduleddeliverydate < p_deliverytodate::date + 1)
    AND (p_orderfromdate IS NULL OR m.orderdatetime >= p_orderfromdate::date)
    AND (p_ordertodate IS NULL OR m.orderdatetime < p_ordertodate::date + 1)
    AND (p_currencyid IS NULL OR m.currencyid = p_currencyid)
    AND (p_deliverylocationid IS NULL OR m.deliverylocationid = p_deliverylocationid)
    AND (p_purchasebyuid IS NULL OR m.purchasebyuid = p_purchasebyuid)
    AND (p_purchaseorderno IS NULL OR (m.purchaseorderid) = p_purchaseorderno)
    AND (p_supplierid IS NULL OR m.supplierid = p_supplierid)
    AND (p_filterorderstatusid IS NULL OR m.orderstatusid = p_filterorderstatusid)
    AND (p_relatedsalesorderno IS NULL OR (m.relatedsalesorderid) = p_relatedsalesorderno)
    AND (p_relatedpurchaseorderno IS NULL OR m.dutyonlypurchaseorderid = p_relatedpurchaseorderno
      OR EXISTS (SELECT 1 FROM deliveryorderline d WHERE d.purchaseorderid = m.purchaseorderid AND d.relatedpurchaseorderid = p_relatedpurchaseorderno))
    AND (p_relatedpurchaseorderlineid IS NULL OR EXISTS (SELECT 1 FROM purchaseorderline x WHERE x.purchaseorderid = m.purchaseorderid AND x.purchaseorderlineid = p_relatedpurchaseorderlineid))
    AND (p_filterstocktypeid IS NULL OR m.stocktypeid = p_filterstocktypeid)
    AND (NOT coalesce(p_isdeliverycheckin, false) OR m.orderstatusid IN (4, 5))
  ORDER BY m.purchaseorderid DESC
$$;

-- The purchase order selector: the search text finds an order by its number (PO12 or 12) or by its
-- supplier's or client's name; an empty search lists every order.
CREATE FUNCTION usp_getpurchaseorder_search(p_dbsearchtext varchar DEFAULT NULL, p_purchaseorderid int DEFAULT NULL, p_supplierid int DEFAULT NULL)
RETURNS TABLE ("CURRENCYCODE" varchar, "ORDERDATETIME" timestamp, "PURCHASEORDERID" int, "PURCHASEORDERNOTEXT" varchar, "STOCKTYPENAME" varchar, "SUPPLIERID" int, "SUPPLIERNAME" varchar, "TOTALEXCVAT" numeric)
LANGUAGE sql STABLE AS $$
  SELECT m_currencyid.currencycode::varchar,
    m.orderdatetime::timestamp,
    m.purchaseorderid::int,
    ('PO' || m.purchaseorderid)::varchar,
    m_stocktypeid.stocktypename::varchar,
    m.supplierid::int,
    m_supplierid.suppliername::varchar,
    m.totalexcvat::numeric
  FROM purchaseorder m
  LEFT JOIN currency m_currencyid ON m_currencyid.currencyid = m.currencyid
  LEFT JOIN stocktype m_stocktypeid ON m_stocktypeid.stocktypeid = m.stocktypeid
  LEFT JOIN supplier m_supplierid ON m_supplierid.supplierid = m.supplierid
  LEFT JOIN client m_supplierid_clientid ON m_supplierid_clientid.clientid = m_supplierid.clientid
  WHERE (coalesce(trim(p_dbsearchtext), '') = ''
         OR concat_ws(' ', 'PO' || m.purchaseorderid, m_supplierid.suppliername, m_supplierid_clientid.clientname) ILIKE '%' || trim(p_dbsearchtext) || '%')
    AND (p_purchaseorderid IS NULL OR m.purchaseorderid = p_purchaseorderid)
    AND (p_supplierid IS NULL OR m.supplierid = p_supplierid)
  ORDER BY m.purchaseorderid DESC
$$;

CREATE FUNCTION usp_getpurchaseorder_stockreturnlist(p_orderfromdate timestamp DEFAULT NULL, p_ordertodate timestamp DEFAULT NULL, p_deliverylocationid int DEFAULT NULL, p_purchaseorderno int DEFAULT NULL, p_supplierid int DEFAULT NULL)
RETURNS TABLE ("DELIVERYLOCATIONID" int, "ORDERDATETIME" timestamp, "ORDERSTATUSNAME" varchar, "PURCHASEORDERID" int, "PURCHASEORDERNO" int, "PURCHASEORDERNOTEXT" varchar, "STOCKTYPENAME" varchar, "SUPPLIERID" int, "SUPPLIERNAME" varchar, "TRAFFICLIGHTID" int)
LANGUAGE sql STABLE AS $$
  SELECT m.deliverylocationid::int,
    m.orderdatetime::timestamp,
    ((SELECT s.orderstatusname FROM purchaseorderstatus s WHERE s.orderstatusid = m.orderstatusid))::varchar,
    m.purchaseorderid::int,
    (m.purchaseorderid)::int,
    ('PO' || m.purchaseorderid)::varchar,
    m_stocktypeid.stocktypename::varchar,
    m.supplierid::int,
    m_supplierid.suppliername::varchar,
    (CASE WHEN m.orderstatusid = 8 THEN 3 WHEN m.orderstatusid IN (1, 11) THEN 2 ELSE 1 END)::int
  FROM purchaseorder m
  LEFT JOIN stocktype m_stocktypeid ON m_stocktypeid.stocktypeid = m.stocktypeid
  LEFT JOIN supplier m_supplierid ON m_supplierid.supplierid = m.supplierid
  WHERE (p_orderfromdate IS NULL OR m.orderdatetime >= p_orderfromdate::date)
    AND (p_ordertodate IS NULL OR m.orderdatetime < p_ordertodate::date + 1)
    AND (p_deliverylocationid IS NULL OR m.deliverylocationid = p_deliverylocationid)
    AND (p_purchaseorderno IS NULL OR (m.purchaseorderid) = p_purchaseorderno)
    AND (p_supplierid IS NULL OR m.supplierid = p_supplierid)
  ORDER BY m.purchaseorderid DESC
$$;

CREATE FUNCTION usp_getpurchaseorder_unallocated(p_supplierid int DEFAULT NULL)
RETURNS TABLE ("CURRENCYCODE" varchar, "ISSELECTED" boolean, "ORDERDATETIME" timestamp, "ORDERSTATUSNAME" varchar, "PURCHASEORDERID" int, "PURCHASEORDERNO" int, "SUPPLIERID" int, "TOTALALLOCATEDAMT" numeric, "TOTALINCCREDITEXCVAT" numeric, "TOTALUNALLOCATEDAMT" numeric)
LANGUAGE sql STABLE AS $$
  SELECT m_currencyid.currencycode::varchar,
    coalesce((false), false)::boolean,
    m.orderdatetime::timestamp,
    ((SELECT s.orderstatusname FROM purchaseorderstatus s WHERE s.orderstatusid = m.orderstatusid))::varchar,
    m.purchaseorderid::int,
    (m.purchaseorderid)::int,
    m.supplierid::int,
    (coalesce((SELECT sum(r.allocatedamt) FROM supplierinvoicereconciliation r WHERE r.purchaseorderid = m.purchaseorderid), 0))::numeric,
    m.totalinccreditexcvat::numeric,
    (coalesce(m.totalinccreditexcvat, 0) - coalesce((SELECT sum(r.allocatedamt) FROM supplierinvoicereconciliation r WHERE r.purchaseorderid = m.purchaseorderid), 0))::numeric
  FROM purchaseorder m
  LEFT JOIN currency m_currencyid ON m_currencyid.currencyid = m.currencyid
  WHERE (p_supplierid IS NULL OR m.supplierid = p_supplierid)
    AND m.orderstatusid IN (4, 5, 6, 7, 10) AND (NOT EXISTS (SELECT 1 FROM supplierinvoicereconciliation r WHERE r.purchaseorderid = m.purchaseorderid)
      OR coalesce(m.totalinccreditexcvat, 0) <> coalesce((SELECT sum(r.allocatedamt) FROM supplierinvoicereconciliation r WHERE r.purchaseorderid = m.purchaseorderid), 0))
  ORDER BY m.purchaseorderid DESC
$$;

CREATE FUNCTION usp_getpurchaseordercreditline(p_purchaseordercreditlineid int DEFAULT NULL, p_purchaseorderid int DEFAULT NULL)
RETURNS TABLE ("CREDITITEMPRICE" numeric, "CREDITITEMQTY" numeric, "CREDITITEMSUMMARYTEXT" varchar, "CREDITLINEPRICE" numeric, "CREDITTYPEID" int, "CREDITTYPENAME" varchar, "CURRENCYCODE" varchar, "ISCONFIRMED" boolean, "ISPENDING" boolean, "NOTES" varchar, "ORDERDATE" timestamp, "ORDERLINESUMMARY" varchar, "PRODUCTID" int, "PURCHASEORDERCREDITLINEID" int, "PURCHASEORDERID" int, "PURCHASEORDERLINEID" int, "PURCHASEORDERLINENOTEXT" varchar, "SHORTNOTES" varchar, "STOCKTYPEID" int, "SUBTITLETEXT" varchar, "SUPPLIERID" int, "SUPPLIERNAME" varchar)
LANGUAGE sql STABLE AS $$
  SELECT m.credititemprice::numeric,
    m.credititemqty::numeric,
    (concat(m_credittypeid.credittypename, ': ', coalesce(fn_productfullname(m.productid) || ', ', ''), to_char(m.credititemqty, 'FM999999990.##'), ' x ', to_char(m.credititemprice, 'FM999999990.00')))::varchar,
    m.creditlineprice::numeric,
    m.credittypeid::int,
    m_credittypeid.credittypename::varchar,
    m_purchaseorderid_currencyid.currencycode::varchar,
    coalesce((m_purchaseorderid.orderstatusid IN (4, 5, 6, 7, 10)), false)::boolean,
    coalesce(m_productid.ispending, false)::boolean,
    m.notes::varchar,
    m_purchaseorderlineid_po.orderdatetime::timestamp,
    (CASE WHEN m.purchaseorderlineid IS NOT NULL THEN concat('PO', m_purchaseorderlineid.purchaseorderid, '/', m_purchaseorderlineid.purchaseorderlineid, ': ', fn_productfullname(m_purchaseorderlineid.productid), ', ', to_char(m_purchaseorderlineid.itemqty, 'FM999999990.##'), ' x ', to_char(m_purchaseorderlineid.batchprice / nullif(m_purchaseorderlineid.batchsize, 0), 'FM999999990.00')) END)::varchar,
    m.productid::int,
    m.purchaseordercreditlineid::int,
    m.purchaseorderid::int,
    m.purchaseorderlineid::int,
    ('PO' || m_purchaseorderlineid.purchaseorderid || '/' || m_purchaseorderlineid.purchaseorderlineid)::varchar,
    (left(m.notes, 50))::varchar,
    m.stocktypeid::int,
    ('PO' || m_purchaseorderid.purchaseorderid || coalesce(' - ' || (SELECT s.suppliername FROM supplier s WHERE s.supplierid = m_purchaseorderid.supplierid), ''))::varchar,
    m.supplierid::int,
    m_supplierid.suppliername::varchar
  FROM purchaseordercreditline m
  LEFT JOIN credittype m_credittypeid ON m_credittypeid.credittypeid = m.credittypeid
  LEFT JOIN product m_productid ON m_productid.productid = m.productid
  LEFT JOIN purchaseorder m_purchaseorderid ON m_purchaseorderid.purchaseorderid = m.purchaseorderid
  LEFT JOIN currency m_purchaseorderid_currencyid ON m_purchaseorderid_currencyid.currencyid = m_purchaseorderid.currencyid
  LEFT JOIN purchaseorderline m_purchaseorderlineid ON m_purchaseorderlineid.purchaseorderlineid = m.purchaseorderlineid
  LEFT JOIN purchaseorder m_purchaseorderlineid_po ON m_purchaseorderlineid_po.purchaseorderid = coalesce(m_purchaseorderlineid.purchaseorderid, m.purchaseorderid)
  LEFT JOIN supplier m_supplierid ON m_supplierid.supplierid = m.supplierid
  WHERE (p_purchaseordercreditlineid IS NULL OR m.purchaseordercreditlineid = p_purchaseordercreditlineid)
    AND (p_purchaseorderid IS NULL OR m.purchaseorderid = p_purchaseorderid)
  ORDER BY m.purchaseordercreditlineid DESC
$$;

CREATE FUNCTION usp_getpurchaseorderline(p_purchaseorderlineid int DEFAULT NULL)
RETURNS TABLE ("BATCHPRICE" numeric, "BATCHQTY" numeric, "BATCHSIZE" int, "BONDEDSTOCKSUBTITLETEXT" varchar, "CURRENCYCODE" varchar, "DEFAULTDELIVERYSTOCKLOCATIONID" int, "DELIVERYLOCATIONID" int, "DELIVERYLOCATIONNAME" varchar, "DELIVERYQTY" numeric, "DELIVERYROTATIONNO" varchar, "EXTRAQTY" numeric, "INBONDDELIVERY" boolean, "ISCANCELLED" boolean, "ISCONFIRMED" boolean, "ISDELIVERED" boolean, "ISDUTYPAID" boolean, "ISPENDING" boolean, "ITEMPRICE" numeric, "ITEMQTY" numeric, "LINEPRICE" numeric, "NOTES" varchar, "ORDERDATETIME" timestamp, "ORDERLINESUMMARY" varchar, "OUTSTANDINGQTY" numeric, "PRODUCTFULLNAME" varchar, "PRODUCTID" int, "PURCHASEORDERID" int, "PURCHASEORDERLINEID" int, "PURCHASEORDERLINENOTEXT" varchar, "PURCHASEORDERNO" int, "PURCHASEORDERNOTEXT" varchar, "STOCKTARGETID" int, "STOCKTARGETMAXQTY" numeric, "STOCKTARGETMINQTY" numeric, "STOCKTARGETROWVERSIONID" bigint, "STOCKTYPEID" int, "STOCKTYPENAME" varchar, "SUBTITLETEXT" varchar, "SUPPLIERID" int, "SUPPLIERNAME" varchar, "SUPPLIERQUOTEID" int)
LANGUAGE sql STABLE AS $$
  SELECT m.batchprice::numeric,
    (floor(m.itemqty / nullif(m.batchsize, 0)))::numeric,
    m.batchsize::int,
    (concat('PO', m.purchaseorderid, '/', m.purchaseorderlineid, ' - ', fn_productfullname(m.productid), coalesce(' - ' || nullif(m.deliveryrotationno, ''), '')))::varchar,
    m_purchaseorderid_currencyid.currencycode::varchar,
    m.defaultdeliverystocklocationid::int,
    m.deliverylocationid::int,
    m_deliverylocationid.locationname::varchar,
    ((SELECT sum(mv.itemqty) FROM movement mv WHERE mv.purchaseorderlineid = m.purchaseorderlineid AND mv.movementtypeid IN (8, 15)))::numeric,
    m.deliveryrotationno::varchar,
    (m.itemqty - coalesce(floor(m.itemqty / nullif(m.batchsize, 0)) * m.batchsize, 0))::numeric,
    coalesce(m_purchaseorderid.inbonddelivery, false)::boolean,
    coalesce((m_purchaseorderid.orderstatusid = 8), false)::boolean,
    coalesce((m_purchaseorderid.orderstatusid IN (4, 5, 6, 7, 10)), false)::boolean,
    coalesce((m_purchaseorderid.orderstatusid IN (6, 7, 10)), false)::boolean,
    coalesce(m.isdutypaid, false)::boolean,
    coalesce((m_purchaseorderid.orderstatusid = 11), false)::boolean,
    (m.batchprice / nullif(m.batchsize, 0))::numeric,
    m.itemqty::numeric,
    (round(m.batchprice * m.itemqty / nullif(m.batchsize, 0), 2))::numeric,
    m.notes::varchar,
    m_purchaseorderid.orderdatetime::timestamp,
    (concat('PO', m.purchaseorderid, '/', m.purchaseorderlineid, ': ', fn_productfullname(m.productid), ', ', to_char(m.itemqty, 'FM999999990.##'), ' x ', to_char(m.batchprice / nullif(m.batchsize, 0), 'FM999999990.00')))::varchar,
    (coalesce(m.itemqty, 0) - coalesce(m.deliveryqty, 0))::numeric,
    (fn_productfullname(m_productid.productid))::varchar,
    m.productid::int,
    m.purchaseorderid::int,
    m.purchaseorderlineid::int,
    ('PO' || m.purchaseorderid || '/' || m.purchaseorderlineid)::varchar,
    (m_purchaseorderid.purchaseorderid)::int,
    ('PO' || m_purchaseorderid.purchaseorderid)::varchar,
    m.stocktargetid::int,
    m_stocktargetid.maxqty::numeric,
    m_stocktargetid.minqty::numeric,
    m.stocktargetrowversionid::bigint,
    m.stocktypeid::int,
    m_stocktypeid.stocktypename::varchar,
    ('PO' || m_purchaseorderid.purchaseorderid || coalesce(' - ' || (SELECT s.suppliername FROM supplier s WHERE s.supplierid = m_purchaseorderid.supplierid), ''))::varchar,
    m.supplierid::int,
    m_supplierid.suppliername::varchar,
    m.supplierquoteid::int
  FROM purchaseorderline m
  LEFT JOIN location m_deliverylocationid ON m_deliverylocationid.locationid = m.deliverylocationid
  LEFT JOIN product m_productid ON m_productid.productid = m.productid
  LEFT JOIN purchaseorder m_purchaseorderid ON m_purchaseorderid.purchaseorderid = m.purchaseorderid
  LEFT JOIN currency m_purchaseorderid_currencyid ON m_purchaseorderid_currencyid.currencyid = m_purchaseorderid.currencyid
  LEFT JOIN stocktarget m_stocktargetid ON m_stocktargetid.stocktargetid = m.stocktargetid
  LEFT JOIN stocktype m_stocktypeid ON m_stocktypeid.stocktypeid = m.stocktypeid
  LEFT JOIN supplier m_supplierid ON m_supplierid.supplierid = m.supplierid
  WHERE (p_purchaseorderlineid IS NULL OR m.purchaseorderlineid = p_purchaseorderlineid)
  ORDER BY m.purchaseorderlineid DESC
$$;

CREATE FUNCTION usp_getpurchaseorderline_analysislist(p_purchaseorderno int DEFAULT NULL, p_productid int DEFAULT NULL, p_orderstatusid int DEFAULT NULL, p_producerid int DEFAULT NULL)
RETURNS TABLE ("BATCHPRICE" numeric, "BATCHQTY" numeric, "BATCHSIZE" int, "CURRENCYCODE" varchar, "DELIVERYLOCATIONNAME" varchar, "EXTRAQTY" numeric, "LINEPRICE" numeric, "ORDERDATETIME" timestamp, "ORDERSTATUSID" int, "ORDERSTATUSNAME" varchar, "PRODUCERID" int, "PRODUCTFULLNAME" varchar, "PRODUCTID" int, "PURCHASEORDERID" int, "PURCHASEORDERLINEID" int, "PURCHASEORDERLINENOTEXT" varchar, "PURCHASEORDERNO" int, "STOCKTYPENAME" varchar, "SUPPLIERID" int, "SUPPLIERNAME" varchar, "SUPPLIERQUOTENAME" varchar, "TRAFFICLIGHTID" int)
LANGUAGE sql STABLE AS $$
  SELECT m.batchprice::numeric,
    (floor(m.itemqty / nullif(m.batchsize, 0)))::numeric,
    m.batchsize::int,
    m_purchaseorderid_currencyid.currencycode::varchar,
    m_deliverylocationid.locationname::varchar,
    (m.itemqty - coalesce(floor(m.itemqty / nullif(m.batchsize, 0)) * m.batchsize, 0))::numeric,
    (round(m.batchprice * m.itemqty / nullif(m.batchsize, 0), 2))::numeric,
    m_purchaseorderid.orderdatetime::timestamp,
    m_purchaseorderid.orderstatusid::int,
    ((SELECT s.orderstatusname FROM purchaseorderstatus s WHERE s.orderstatusid = m_purchaseorderid.orderstatusid))::varchar,
    m_productid.producerid::int,
    (fn_productfullname(m_productid.productid))::varchar,
    m.productid::int,
    m.purchaseorderid::int,
    m.purchaseorderlineid::int,
    ('PO' || m.purchaseorderid || '/' || m.purchaseorderlineid)::varchar,
    (m_purchaseorderid.purchaseorderid)::int,
    m_stocktypeid.stocktypename::varchar,
    m.supplierid::int,
    m_supplierid.suppliername::varchar,
    m_supplierquoteid.supplierquotename::varchar,
    (CASE WHEN m_purchaseorderid.orderstatusid = 8 THEN 3 WHEN m_purchaseorderid.orderstatusid IN (1, 11) THEN 2 ELSE 1 END)::int
  FROM purchaseorderline m
  LEFT JOIN location m_deliverylocationid ON m_deliverylocationid.locationid = m.deliverylocationid
  LEFT JOIN product m_productid ON m_productid.productid = m.productid
  LEFT JOIN purchaseorder m_purchaseorderid ON m_purchaseorderid.purchaseorderid = m.purchaseorderid
  LEFT JOIN currency m_purchaseorderid_currencyid ON m_purchaseorderid_currencyid.currencyid = m_purchaseorderid.currencyid
  LEFT JOIN stocktype m_stocktypeid ON m_stocktypeid.stocktypeid = m.stocktypeid
  LEFT JOIN supplier m_supplierid ON m_supplierid.supplierid = m.supplierid
  LEFT JOIN supplierquote m_supplierquoteid ON m_supplierquoteid.supplierquoteid = m.supplierquoteid
  WHERE (p_purchaseorderno IS NULL OR (m_purchaseorderid.purchaseorderid) = p_purchaseorderno)
    AND (p_productid IS NULL OR m.productid = p_productid)
    AND (p_orderstatusid IS NULL OR m_purchaseorderid.orderstatusid = p_orderstatusid)
    AND (p_producerid IS NULL OR m_productid.producerid = p_producerid)
  ORDER BY m.purchaseorderlineid DESC
$$;

-- The lines of the orders that Delivery Check-In lists, filtered by the same scheduled delivery dates.
CREATE FUNCTION usp_getpurchaseorderline_deliverycheckinlist(p_deliverylocationid int DEFAULT NULL, p_purchaseorderid int DEFAULT NULL, p_purchaseorderno int DEFAULT NULL, p_supplierid int DEFAULT NULL, p_deliveryfromdate timestamp DEFAULT NULL, p_deliverytodate timestamp DEFAULT NULL)
RETURNS TABLE ("BATCHSIZE" int, "DELIVERYDEFAULTSTOCKLOCATIONNAME" varchar, "DELIVERYLOCATIONID" int, "DELIVERYQTY" numeric, "DELIVERYSTATUSNAME" varchar, "FAULTYQTY" numeric, "ISORGANIC" boolean, "ITEMQTY" numeric, "NONDELIVERYQTY" numeric, "NOTES" varchar, "OUTSTANDINGBATCHQTY" numeric, "OUTSTANDINGQTY" numeric, "PRODUCTFULLNAME" varchar, "PURCHASEORDERID" int, "PURCHASEORDERLINEID" int, "PURCHASEORDERLINENOTEXT" varchar, "PURCHASEORDERNO" int, "REJECTQTY" numeric, "SHORTNOTES" varchar, "SUPPLIERID" int, "TRAFFICLIGHTID" int)
LANGUAGE sql STABLE AS $$
  SELECT m.batchsize::int,
    ((SELECT sl.stocklocationname FROM stocklocation sl WHERE sl.stocklocationid = coalesce(m.defaultdeliverystocklocationid, fn_location_stocklocationid(coalesce(m.deliverylocationid, m_purchaseorderid.deliverylocationid)))))::varchar,
    m.deliverylocationid::int,
    ((SELECT sum(mv.itemqty) FROM movement mv WHERE mv.purchaseorderlineid = m.purchaseorderlineid AND mv.movementtypeid IN (8, 15)))::numeric,
    ((SELECT s.deliverystatusname FROM deliverystatus s WHERE s.deliverystatusid = (CASE WHEN coalesce(m.deliveryqty, 0) = 0 THEN 1 WHEN m.deliveryqty < coalesce(m.itemqty, 0) THEN 4 WHEN m.deliveryqty = coalesce(m.itemqty, 0) THEN 2 ELSE 5 END)))::varchar,
    ((SELECT coalesce(sum(mv.itemqty), 0) FROM movement mv WHERE mv.purchaseorderlineid = m.purchaseorderlineid AND mv.movementtypeid = 15))::numeric,
    coalesce(m_productid.isorganic, false)::boolean,
    m.itemqty::numeric,
    ((SELECT coalesce(sum(c.credititemqty), 0) FROM purchaseordercreditline c WHERE c.purchaseorderlineid = m.purchaseorderlineid AND c.credittypeid = 3))::numeric,
    m.notes::varchar,
    (round((coalesce(m.itemqty, 0) - coalesce(m.deliveryqty, 0)) / nullif(m.batchsize, 0), 2))::numeric,
    (coalesce(m.itemqty, 0) - coalesce(m.deliveryqty, 0))::numeric,
    (fn_productfullname(m_productid.productid))::varchar,
    m.purchaseorderid::int,
    m.purchaseorderlineid::int,
    ('PO' || m.purchaseorderid || '/' || m.purchaseorderlineid)::varchar,
    (m_purchaseorderid.purchaseorderid)::int,
    ((SELECT coalesce(sum(c.credititemqty), 0) FROM purchaseordercreditline c WHERE c.purchaseorderlineid = m.purchaseorderlineid AND c.credittypeid = 1))::numeric,
    (left(m.notes, 50))::varchar,
    m.supplierid::int,
    (CASE WHEN m_purchaseorderid.orderstatusid = 8 THEN 3 WHEN m_purchaseorderid.orderstatusid IN (1, 11) THEN 2 ELSE 1 END)::int
  FROM purchaseorderline m
  LEFT JOIN product m_productid ON m_productid.productid = m.productid
  LEFT JOIN purchaseorder m_purchaseorderid ON m_purchaseorderid.purchaseorderid = m.purchaseorderid
  WHERE (p_deliverylocationid IS NULL OR m.deliverylocationid = p_deliverylocationid)
    AND (p_purchaseorderid IS NULL OR m.purchaseorderid = p_purchaseorderid)
    AND (p_purchaseorderno IS NULL OR (m_purchaseorderid.purchaseorderid) = p_purchaseorderno)
    AND (p_supplierid IS NULL OR m.supplierid = p_supplierid)
    AND (p_deliveryfromdate IS NULL OR m_purchaseorderid.scheduleddeliverydate >= p_deliveryfromdate::date)
    AND (p_deliverytodate IS NULL OR m_purchaseorderid.scheduleddeliverydate < p_deliverytodate::date + 1)
    AND fn_purchaseorder_hasdeliverydue(m.purchaseorderid)
  ORDER BY m.purchaseorderlineid DESC
$$;

CREATE FUNCTION usp_getpurchaseorderline_deliverylist(p_deliverystatusid int DEFAULT NULL, p_purchaseorderid int DEFAULT NULL)
RETURNS TABLE ("DELIVERYQTY" numeric, "DELIVERYSTATUSID" int, "DELIVERYSTATUSNAME" varchar, "FAULTYQTY" numeric, "ITEMQTY" numeric, "NONDELIVERYQTY" numeric, "OUTSTANDINGQTY" numeric, "PRODUCTCODE" varchar, "PRODUCTFULLNAME" varchar, "PURCHASEORDERID" int, "PURCHASEORDERLINEID" int, "PURCHASEORDERLINENOTEXT" varchar, "REJECTQTY" numeric, "RETURNQTY" numeric, "TRAFFICLIGHTID" int)
LANGUAGE sql STABLE AS $$
  SELECT ((SELECT sum(mv.itemqty) FROM movement mv WHERE mv.purchaseorderlineid = m.purchaseorderlineid AND mv.movementtypeid IN (8, 15)))::numeric,
    (CASE WHEN coalesce(m.deliveryqty, 0) = 0 THEN 1 WHEN m.deliveryqty < coalesce(m.itemqty, 0) THEN 4 WHEN m.deliveryqty = coalesce(m.itemqty, 0) THEN 2 ELSE 5 END)::int,
    ((SELECT s.deliverystatusname FROM deliverystatus s WHERE s.deliverystatusid = (CASE WHEN coalesce(m.deliveryqty, 0) = 0 THEN 1 WHEN m.deliveryqty < coalesce(m.itemqty, 0) THEN 4 WHEN m.deliveryqty = coalesce(m.itemqty, 0) THEN 2 ELSE 5 END)))::varchar,
    ((SELECT coalesce(sum(mv.itemqty), 0) FROM movement mv WHERE mv.purchaseorderlineid = m.purchaseorderlineid AND mv.movementtypeid = 15))::numeric,
    m.itemqty::numeric,
    ((SELECT coalesce(sum(c.credititemqty), 0) FROM purchaseordercreditline c WHERE c.purchaseorderlineid = m.purchaseorderlineid AND c.credittypeid = 3))::numeric,
    (coalesce(m.itemqty, 0) - coalesce(m.deliveryqty, 0))::numeric,
    m_productid.productcode::varchar,
    (fn_productfullname(m_productid.productid))::varchar,
    m.purchaseorderid::int,
    m.purchaseorderlineid::int,
    ('PO' || m.purchaseorderid || '/' || m.purchaseorderlineid)::varchar,
    ((SELECT coalesce(sum(c.credititemqty), 0) FROM purchaseordercreditline c WHERE c.purchaseorderlineid = m.purchaseorderlineid AND c.credittypeid = 1))::numeric,
    ((SELECT coalesce(-sum(mv.itemqty), 0) FROM movement mv WHERE mv.purchaseorderlineid = m.purchaseorderlineid AND mv.movementtypeid = 18))::numeric,
    (CASE WHEN m_purchaseorderid.orderstatusid = 8 THEN 3 WHEN m_purchaseorderid.orderstatusid IN (1, 11) THEN 2 ELSE 1 END)::int
  FROM purchaseorderline m
  LEFT JOIN product m_productid ON m_productid.productid = m.productid
  LEFT JOIN purchaseorder m_purchaseorderid ON m_purchaseorderid.purchaseorderid = m.purchaseorderid
  WHERE (p_purchaseorderid IS NULL OR m.purchaseorderid = p_purchaseorderid)
    AND (p_deliverystatusid IS NULL OR (CASE WHEN coalesce(m.deliveryqty, 0) = 0 THEN 1 WHEN m.deliveryqty < coalesce(m.itemqty, 0) THEN 4 WHEN m.deliveryqty = coalesce(m.itemqty, 0) THEN 2 ELSE 5 END) = p_deliverystatusid)
  ORDER BY m.purchaseorderlineid DESC
$$;

CREATE FUNCTION usp_getpurchaseorderline_list(p_purchaseorderid int DEFAULT NULL)
RETURNS TABLE ("BATCHPRICE" numeric, "BATCHQTY" numeric, "BATCHSIZE" int, "CURRENCYCODE" varchar, "DELIVERYLOCATIONNAME" varchar, "DISPLAYEXTRAQTY" numeric, "EXTRAQTY" numeric, "LINEPRICE" numeric, "PRODUCTFULLNAME" varchar, "PURCHASEORDERID" int, "PURCHASEORDERLINEID" int, "PURCHASEORDERLINENOTEXT" varchar, "SHORTNOTES" varchar, "STOCKTYPENAME" varchar, "SUPPLIERQUOTENAME" varchar, "TRAFFICLIGHTID" int)
LANGUAGE sql STABLE AS $$
  SELECT m.batchprice::numeric,
    (floor(m.itemqty / nullif(m.batchsize, 0)))::numeric,
    m.batchsize::int,
    m_purchaseorderid_currencyid.currencycode::varchar,
    m_deliverylocationid.locationname::varchar,
    (nullif(m.itemqty - coalesce(floor(m.itemqty / nullif(m.batchsize, 0)) * m.batchsize, 0), 0))::numeric,
    (m.itemqty - coalesce(floor(m.itemqty / nullif(m.batchsize, 0)) * m.batchsize, 0))::numeric,
    (round(m.batchprice * m.itemqty / nullif(m.batchsize, 0), 2))::numeric,
    (fn_productfullname(m_productid.productid))::varchar,
    m.purchaseorderid::int,
    m.purchaseorderlineid::int,
    ('PO' || m.purchaseorderid || '/' || m.purchaseorderlineid)::varchar,
    (left(m.notes, 50))::varchar,
    m_stocktypeid.stocktypename::varchar,
    m_supplierquoteid.supplierquotename::varchar,
    (CASE WHEN m_purchaseorderid.orderstatusid = 8 THEN 3 WHEN m_purchaseorderid.orderstatusid IN (1, 11) THEN 2 ELSE 1 END)::int
  FROM purchaseorderline m
  LEFT JOIN location m_deliverylocationid ON m_deliverylocationid.locationid = m.deliverylocationid
  LEFT JOIN product m_productid ON m_productid.productid = m.productid
  LEFT JOIN purchaseorder m_purchaseorderid ON m_purchaseorderid.purchaseorderid = m.purchaseorderid
  LEFT JOIN currency m_purchaseorderid_currencyid ON m_purchaseorderid_currencyid.currencyid = m_purchaseorderid.currencyid
  LEFT JOIN stocktype m_stocktypeid ON m_stocktypeid.stocktypeid = m.stocktypeid
  LEFT JOIN supplierquote m_supplierquoteid ON m_supplierquoteid.supplierquoteid = m.supplierquoteid
  WHERE (p_purchaseorderid IS NULL OR m.purchaseorderid = p_purchaseorderid)
  ORDER BY m.purchaseorderlineid DESC
$$;

CREATE FUNCTION usp_getpurchaseorderline_search(p_dbsearchtext varchar DEFAULT NULL, p_purchaseorderid int DEFAULT NULL, p_purchaseorderlineid int DEFAULT NULL, p_supplierid int DEFAULT NULL)
RETURNS TABLE ("ORDERDATETIME" timestamp, "ORDERLINESUMMARY" varchar, "PRODUCERNAME" varchar, "PRODUCTCODE" varchar, "PURCHASEORDERID" int, "PURCHASEORDERLINEID" int, "PURCHASEORDERLINENOTEXT" varchar, "STOCKTYPENAME" varchar, "SUPPLIERID" int)
LANGUAGE sql STABLE AS $$
  SELECT m_purchaseorderid.orderdatetime::timestamp,
    (concat('PO', m.purchaseorderid, '/', m.purchaseorderlineid, ': ', fn_productfullname(m.productid), ', ', to_char(m.itemqty, 'FM999999990.##'), ' x ', to_char(m.batchprice / nullif(m.batchsize, 0), 'FM999999990.00')))::varchar,
    m_productid_producerid.producername::varchar,
    m_productid.productcode::varchar,
    m.purchaseorderid::int,
    m.purchaseorderlineid::int,
    ('PO' || m.purchaseorderid || '/' || m.purchaseorderlineid)::varchar,
    m_stocktypeid.stocktypename::varchar,
    m.supplierid::int
  FROM purchaseorderline m
  LEFT JOIN product m_productid ON m_productid.productid = m.productid
  LEFT JOIN producer m_productid_producerid ON m_productid_producerid.producerid = m_productid.producerid
  LEFT JOIN purchaseorder m_purchaseorderid ON m_purchaseorderid.purchaseorderid = m.purchaseorderid
  LEFT JOIN stocktype m_stocktypeid ON m_stocktypeid.stocktypeid = m.stocktypeid
  LEFT JOIN supplier m_supplierid ON m_supplierid.supplierid = m.supplierid
  LEFT JOIN client m_supplierid_clientid ON m_supplierid_clientid.clientid = m_supplierid.clientid
  WHERE (p_dbsearchtext IS NULL OR concat_ws(' ', m.deliveryrotationno, (fn_productfullname(m_productid.productid)), m_supplierid.suppliername, m_supplierid_clientid.clientname) ILIKE '%' || p_dbsearchtext || '%')
    AND (p_purchaseorderid IS NULL OR m.purchaseorderid = p_purchaseorderid)
    AND (p_purchaseorderlineid IS NULL OR m.purchaseorderlineid = p_purchaseorderlineid)
    AND (p_supplierid IS NULL OR m.supplierid = p_supplierid)
  ORDER BY m.purchaseorderlineid DESC
$$;

CREATE FUNCTION usp_getpurchaseorderline_stockreturnlist(p_orderfromdate timestamp DEFAULT NULL, p_ordertodate timestamp DEFAULT NULL, p_purchaseorderno int DEFAULT NULL, p_supplierid int DEFAULT NULL)
RETURNS TABLE ("DELIVERYQTY" numeric, "ITEMQTY" numeric, "PRODUCTFULLNAME" varchar, "PURCHASEORDERID" int, "PURCHASEORDERLINEID" int, "PURCHASEORDERLINENO" int, "PURCHASEORDERNO" int, "RETURNQTY" numeric, "STOCKTYPENAME" varchar, "SUPPLIERID" int, "TRAFFICLIGHTID" int)
LANGUAGE sql STABLE AS $$
  SELECT ((SELECT sum(mv.itemqty) FROM movement mv WHERE mv.purchaseorderlineid = m.purchaseorderlineid AND mv.movementtypeid IN (8, 15)))::numeric,
    m.itemqty::numeric,
    (fn_productfullname(m_productid.productid))::varchar,
    m.purchaseorderid::int,
    m.purchaseorderlineid::int,
    m.purchaseorderlineid::int,
    (m_purchaseorderid.purchaseorderid)::int,
    ((SELECT coalesce(-sum(mv.itemqty), 0) FROM movement mv WHERE mv.purchaseorderlineid = m.purchaseorderlineid AND mv.movementtypeid = 18))::numeric,
    m_stocktypeid.stocktypename::varchar,
    m.supplierid::int,
    (CASE WHEN m_purchaseorderid.orderstatusid = 8 THEN 3 WHEN m_purchaseorderid.orderstatusid IN (1, 11) THEN 2 ELSE 1 END)::int
  FROM purchaseorderline m
  LEFT JOIN product m_productid ON m_productid.productid = m.productid
  LEFT JOIN purchaseorder m_purchaseorderid ON m_purchaseorderid.purchaseorderid = m.purchaseorderid
  LEFT JOIN stocktype m_stocktypeid ON m_stocktypeid.stocktypeid = m.stocktypeid
  WHERE (p_orderfromdate IS NULL OR m_purchaseorderid.orderdatetime >= p_orderfromdate::date)
    AND (p_ordertodate IS NULL OR m_purchaseorderid.orderdatetime < p_ordertodate::date + 1)
    AND (p_purchaseorderno IS NULL OR (m_purchaseorderid.purchaseorderid) = p_purchaseorderno)
    AND (p_supplierid IS NULL OR m.supplierid = p_supplierid)
  ORDER BY m.purchaseorderlineid DESC
$$;

CREATE FUNCTION usp_getregion(p_dbsearchtext varchar DEFAULT NULL, p_parentregionid int DEFAULT NULL, p_regionid int DEFAULT NULL, p_continentregionid int DEFAULT NULL, p_countryregionid int DEFAULT NULL, p_regionregionid int DEFAULT NULL, p_subregionregionid int DEFAULT NULL)
RETURNS TABLE ("CANADDCHILDREGION" boolean, "CANNAVBACK" boolean, "CANNAVTOCHILDREGION" boolean, "CHILDREGIONTYPEID" int, "CHILDREGIONTYPENAME" varchar, "CONTINENTREGIONID" int, "COUNTCHILDREGION" varchar, "COUNTRYREGIONID" int, "PARENTREGIONID" int, "PARENTREGIONNAME" varchar, "REGIONCODE" varchar, "REGIONID" int, "REGIONNAME" varchar, "REGIONREGIONID" int, "REGIONTYPEID" int, "REGIONTYPENAME" varchar, "SUBREGIONREGIONID" int)
LANGUAGE sql STABLE AS $$
  SELECT coalesce((m.childregiontypeid IS NOT NULL OR coalesce(m.regiontypeid, 1) < 6), false)::boolean,
    coalesce((m.parentregionid IS NOT NULL), false)::boolean,
    coalesce((EXISTS (SELECT 1 FROM region r WHERE r.parentregionid = m.regionid)), false)::boolean,
    m.childregiontypeid::int,
    m_childregiontypeid.regiontypename::varchar,
    m.continentregionid::int,
    ((SELECT count(*) FROM region r WHERE r.parentregionid = m.regionid))::varchar,
    m.countryregionid::int,
    m.parentregionid::int,
    ((SELECT r.regionname FROM region r WHERE r.regionid = m.parentregionid))::varchar,
    m.regioncode::varchar,
    m.regionid::int,
    m.regionname::varchar,
    m.regionregionid::int,
    m.regiontypeid::int,
    m_regiontypeid.regiontypename::varchar,
    m.subregionregionid::int
  FROM region m
  LEFT JOIN regiontype m_childregiontypeid ON m_childregiontypeid.regiontypeid = m.childregiontypeid
  LEFT JOIN regiontype m_regiontypeid ON m_regiontypeid.regiontypeid = m.regiontypeid
  WHERE (p_dbsearchtext IS NULL OR concat_ws(' ', m.regioncode, m.regionname) ILIKE '%' || p_dbsearchtext || '%')
    AND (p_parentregionid IS NULL OR m.parentregionid = p_parentregionid)
    AND (p_regionid IS NULL OR m.regionid = p_regionid)
    AND (p_continentregionid IS NULL OR m.continentregionid = p_continentregionid)
    AND (p_countryregionid IS NULL OR m.countryregionid = p_countryregionid)
    AND (p_regionregionid IS NULL OR m.regionregionid = p_regionregionid)
    AND (p_subregionregionid IS NULL OR m.subregionregionid = p_subregionregionid)
  ORDER BY m.regionname
$$;

CREATE FUNCTION usp_getregion_simplelist(p_parentregionid int DEFAULT NULL, p_regiontypeid int DEFAULT NULL)
RETURNS TABLE ("PARENTREGIONID" int, "REGIONID" int, "REGIONNAME" varchar, "REGIONTYPEID" int)
LANGUAGE sql STABLE AS $$
  SELECT m.parentregionid::int,
    m.regionid::int,
    m.regionname::varchar,
    m.regiontypeid::int
  FROM region m
  WHERE (p_parentregionid IS NULL OR m.parentregionid = p_parentregionid)
    AND (p_regiontypeid IS NULL OR m.regiontypeid = p_regiontypeid)
  ORDER BY m.regionname
$$;

CREATE FUNCTION usp_savepicklistitem(p_actualitemqty numeric DEFAULT NULL, p_notes varchar DEFAULT NULL, INOUT p_picklistitemid int DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF coalesce(p_picklistitemid, 0) = 0 THEN
    INSERT INTO picklistitem (actualitemqty, notes)
    VALUES (p_actualitemqty, p_notes) RETURNING picklistitemid INTO p_picklistitemid;
  ELSE
    UPDATE picklistitem SET actualitemqty = p_actualitemqty, notes = p_notes
    WHERE picklistitemid = p_picklistitemid;
    IF NOT FOUND THEN
      RAISE EXCEPTION '*The pick list item no longer exists';
    END IF;
  END IF;
END $$;

CREATE FUNCTION usp_saveproducer(p_isactive boolean DEFAULT NULL, INOUT p_producerid int DEFAULT NULL, p_producername varchar DEFAULT NULL, p_notes varchar DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF coalesce(p_producerid, 0) = 0 THEN
    INSERT INTO producer (isactive, producername, notes)
    VALUES (p_isactive, p_producername, p_notes) RETURNING producerid INTO p_producerid;
  ELSE
    UPDATE producer SET isactive = p_isactive, producername = p_producername, notes = p_notes
    WHERE producerid = p_producerid;
    IF NOT FOUND THEN
      RAISE EXCEPTION '*The producer no longer exists';
    END IF;
  END IF;
END $$;

CREATE FUNCTION usp_saveproduct(p_colourid int DEFAULT NULL, p_isactive boolean DEFAULT NULL, p_producerid int DEFAULT NULL, p_productcategoryid int DEFAULT NULL, p_productcode varchar DEFAULT NULL, INOUT p_productid int DEFAULT NULL, p_productname varchar DEFAULT NULL, p_productstrength numeric DEFAULT NULL, p_productsubcategoryid int DEFAULT NULL, p_producttypeid int DEFAULT NULL, p_productvolume numeric DEFAULT NULL, p_productweight numeric DEFAULT NULL, p_regionid int DEFAULT NULL, p_vattypeid int DEFAULT NULL, p_vintage int DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF coalesce(trim(p_productname), '') = '' THEN
    RAISE EXCEPTION '*Please enter the product name';
  END IF;
  IF EXISTS (SELECT 1 FROM product WHERE productcode = p_productcode AND productid IS DISTINCT FROM p_productid) THEN
    RAISE EXCEPTION '*The product code is already used by another product';
  END IF;
  IF coalesce(p_productid, 0) = 0 THEN
    INSERT INTO product (colourid, isactive, producerid, productcategoryid, productcode, productname, productstrength, productsubcategoryid, producttypeid, productvolume, productweight, regionid, vattypeid, vintage)
    VALUES (p_colourid, p_isactive, p_producerid, p_productcategoryid, p_productcode, p_productname, p_productstrength, p_productsubcategoryid, p_producttypeid, p_productvolume, p_productweight, p_regionid, p_vattypeid, p_vintage) RETURNING productid INTO p_productid;
  ELSE
    UPDATE product SET colourid = p_colourid, isactive = p_isactive, producerid = p_producerid, productcategoryid = p_productcategoryid, productcode = p_productcode, productname = p_productname, productstrength = p_productstrength, productsubcategoryid = p_productsubcategoryid, producttypeid = p_producttypeid, productvolume = p_productvolume, productweight = p_productweight, regionid = p_regionid, vattypeid = p_vattypeid, vintage = p_vintage, updateddatetime = localtimestamp
    WHERE productid = p_productid;
    IF NOT FOUND THEN
      RAISE EXCEPTION '*The product no longer exists';
    END IF;
  END IF;
END $$;

CREATE FUNCTION usp_saveproduct_additional(p_allowsplitcasetransfer boolean DEFAULT NULL, p_barcodecaseno varchar DEFAULT NULL, p_barcodeno varchar DEFAULT NULL, p_deliveryleadtimedays int DEFAULT NULL, INOUT p_productid int DEFAULT NULL, p_producturl varchar DEFAULT NULL, p_canbebottled boolean DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  UPDATE product SET allowsplitcasetransfer = p_allowsplitcasetransfer, barcodecaseno = p_barcodecaseno, barcodeno = p_barcodeno, deliveryleadtimedays = p_deliveryleadtimedays, producturl = p_producturl, canbebottled = p_canbebottled, updateddatetime = localtimestamp
  WHERE productid = p_productid;
  IF NOT FOUND THEN
    RAISE EXCEPTION '*The product no longer exists';
  END IF;
END $$;

CREATE FUNCTION usp_saveproduct_flags(p_isagency boolean DEFAULT NULL, p_isbiodynamic boolean DEFAULT NULL, p_isfinewine boolean DEFAULT NULL, p_isorganic boolean DEFAULT NULL, p_issparkling boolean DEFAULT NULL, p_isvegan boolean DEFAULT NULL, p_isvegetarian boolean DEFAULT NULL, p_isvindies boolean DEFAULT NULL, INOUT p_productid int DEFAULT NULL, p_ispending boolean DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  UPDATE product SET isagency = p_isagency, isbiodynamic = p_isbiodynamic, isfinewine = p_isfinewine, isorganic = p_isorganic, issparkling = p_issparkling, isvegan = p_isvegan, isvegetarian = p_isvegetarian, isvindies = p_isvindies, ispending = p_ispending, updateddatetime = localtimestamp
  WHERE productid = p_productid;
  IF NOT FOUND THEN
    RAISE EXCEPTION '*The product no longer exists';
  END IF;
END $$;

CREATE FUNCTION usp_saveproduct_tastingnotes(p_longtastingnote varchar DEFAULT NULL, INOUT p_productid int DEFAULT NULL, p_shorttastingnote varchar DEFAULT NULL, p_isagency boolean DEFAULT NULL, p_isbiodynamic boolean DEFAULT NULL, p_isfinewine boolean DEFAULT NULL, p_isorganic boolean DEFAULT NULL, p_ispending boolean DEFAULT NULL, p_issparkling boolean DEFAULT NULL, p_isvegan boolean DEFAULT NULL, p_isvegetarian boolean DEFAULT NULL, p_isvindies boolean DEFAULT NULL, p_iswebalways boolean DEFAULT NULL, p_iswebifstock boolean DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  UPDATE product SET longtastingnote = p_longtastingnote, shorttastingnote = p_shorttastingnote, isagency = p_isagency, isbiodynamic = p_isbiodynamic, isfinewine = p_isfinewine, isorganic = p_isorganic, ispending = p_ispending, issparkling = p_issparkling, isvegan = p_isvegan, isvegetarian = p_isvegetarian, isvindies = p_isvindies, iswebalways = p_iswebalways, iswebifstock = p_iswebifstock, updateddatetime = localtimestamp
  WHERE productid = p_productid;
  IF NOT FOUND THEN
    RAISE EXCEPTION '*The product no longer exists';
  END IF;
END $$;

CREATE FUNCTION usp_saveproductcategory(INOUT p_productcategoryid int DEFAULT NULL, p_productcategoryname varchar DEFAULT NULL, p_producttypeid int DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF coalesce(p_productcategoryid, 0) = 0 THEN
    INSERT INTO productcategory (productcategoryname, producttypeid)
    VALUES (p_productcategoryname, p_producttypeid) RETURNING productcategoryid INTO p_productcategoryid;
  ELSE
    UPDATE productcategory SET productcategoryname = p_productcategoryname, producttypeid = p_producttypeid
    WHERE productcategoryid = p_productcategoryid;
    IF NOT FOUND THEN
      RAISE EXCEPTION '*The product category no longer exists';
    END IF;
  END IF;
END $$;

CREATE FUNCTION usp_saveproductprice(p_clienttypeid int DEFAULT NULL, p_productid int DEFAULT NULL, p_stocktypeid int DEFAULT NULL, p_itemprice numeric DEFAULT NULL, INOUT p_productpriceid int DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF coalesce(p_productpriceid, 0) = 0 THEN
    INSERT INTO productprice (clienttypeid, productid, stocktypeid, itemprice)
    VALUES (p_clienttypeid, p_productid, p_stocktypeid, p_itemprice) RETURNING productpriceid INTO p_productpriceid;
  ELSE
    UPDATE productprice SET clienttypeid = p_clienttypeid, productid = p_productid, stocktypeid = p_stocktypeid, itemprice = p_itemprice
    WHERE productpriceid = p_productpriceid;
    IF NOT FOUND THEN
      RAISE EXCEPTION '*The product price no longer exists';
    END IF;
  END IF;
  -- The price of its kind becomes the product's, as Product Details edits them: Retail (client type 1, duty paid),
  -- Trade (client type 3, duty paid) and Bonded (stock type 3). A price changed to another kind or product gives way
  -- to the product's latest price left of that kind.
  UPDATE product SET
    retailproductpriceid = CASE WHEN productid = p_productid AND p_stocktypeid = 1 AND p_clienttypeid = 1 THEN p_productpriceid
      WHEN retailproductpriceid = p_productpriceid THEN (SELECT max(pp.productpriceid) FROM productprice pp WHERE pp.productid = product.productid AND pp.clienttypeid = 1 AND pp.stocktypeid = 1) ELSE retailproductpriceid END,
    tradeproductpriceid = CASE WHEN productid = p_productid AND p_stocktypeid = 1 AND p_clienttypeid = 3 THEN p_productpriceid
      WHEN tradeproductpriceid = p_productpriceid THEN (SELECT max(pp.productpriceid) FROM productprice pp WHERE pp.productid = product.productid AND pp.clienttypeid = 3 AND pp.stocktypeid = 1) ELSE tradeproductpriceid END,
    bondedproductpriceid = CASE WHEN productid = p_productid AND p_stocktypeid = 3 THEN p_productpriceid
      WHEN bondedproductpriceid = p_productpriceid THEN (SELECT max(pp.productpriceid) FROM productprice pp WHERE pp.productid = product.productid AND pp.stocktypeid = 3) ELSE bondedproductpriceid END
  WHERE productid = p_productid OR p_productpriceid IN (retailproductpriceid, tradeproductpriceid, bondedproductpriceid);
END $$;

CREATE FUNCTION usp_saveproductpriceimport(p_isvalid boolean DEFAULT NULL, p_errormessage varchar DEFAULT NULL, p_rowno int DEFAULT NULL, p_itemprice numeric DEFAULT NULL, INOUT p_productpriceid int DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF p_productpriceid IS NULL THEN
    RAISE EXCEPTION '*Please select the product price';
  END IF;
  UPDATE productpriceimport SET isvalid = p_isvalid, errormessage = p_errormessage, rowno = p_rowno, itemprice = p_itemprice WHERE productpriceid = p_productpriceid;
  IF NOT FOUND THEN
    INSERT INTO productpriceimport (isvalid, errormessage, rowno, itemprice, productpriceid) VALUES (p_isvalid, p_errormessage, p_rowno, p_itemprice, p_productpriceid);
  END IF;
END $$;

CREATE FUNCTION usp_saveproductselectionitem(p_parentproductid int DEFAULT NULL, INOUT p_productid int DEFAULT NULL, p_quantity int DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF p_productid IS NULL THEN
    RAISE EXCEPTION '*Please select the product';
  END IF;
  UPDATE productselectionitem SET quantity = p_quantity WHERE parentproductid = p_parentproductid AND productid = p_productid;
  IF NOT FOUND THEN
    INSERT INTO productselectionitem (parentproductid, productid, quantity) VALUES (p_parentproductid, p_productid, p_quantity);
  END IF;
END $$;

CREATE FUNCTION usp_saveproductsubcategory(p_productcategoryid int DEFAULT NULL, INOUT p_productsubcategoryid int DEFAULT NULL, p_productsubcategoryname varchar DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF coalesce(p_productsubcategoryid, 0) = 0 THEN
    INSERT INTO productsubcategory (productcategoryid, productsubcategoryname)
    VALUES (p_productcategoryid, p_productsubcategoryname) RETURNING productsubcategoryid INTO p_productsubcategoryid;
  ELSE
    UPDATE productsubcategory SET productcategoryid = p_productcategoryid, productsubcategoryname = p_productsubcategoryname
    WHERE productsubcategoryid = p_productsubcategoryid;
    IF NOT FOUND THEN
      RAISE EXCEPTION '*The product sub category no longer exists';
    END IF;
  END IF;
END $$;

CREATE FUNCTION usp_saveproducttag(INOUT p_producttagid int DEFAULT NULL, p_producttagname varchar DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF coalesce(p_producttagid, 0) = 0 THEN
    INSERT INTO producttag (producttagname)
    VALUES (p_producttagname) RETURNING producttagid INTO p_producttagid;
  ELSE
    UPDATE producttag SET producttagname = p_producttagname
    WHERE producttagid = p_producttagid;
    IF NOT FOUND THEN
      RAISE EXCEPTION '*The product tag no longer exists';
    END IF;
  END IF;
END $$;

CREATE FUNCTION usp_saveproducttagitem(p_productid int DEFAULT NULL, INOUT p_producttagid int DEFAULT NULL, p_sortorder int DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF p_producttagid IS NULL THEN
    RAISE EXCEPTION '*Please select the product tag';
  END IF;
  UPDATE producttagitem SET sortorder = p_sortorder WHERE productid = p_productid AND producttagid = p_producttagid;
  IF NOT FOUND THEN
    INSERT INTO producttagitem (productid, producttagid, sortorder) VALUES (p_productid, p_producttagid, p_sortorder);
  END IF;
END $$;

CREATE FUNCTION usp_saveproducttype(p_defaultclientbatchsize int DEFAULT NULL, p_defaultdeliveryleadtime int DEFAULT NULL, p_defaultsupplierbatchsize int DEFAULT NULL, p_isstockitem boolean DEFAULT NULL, INOUT p_producttypeid int DEFAULT NULL, p_producttypename varchar DEFAULT NULL, p_sortorder int DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF coalesce(p_producttypeid, 0) = 0 THEN
    INSERT INTO producttype (defaultclientbatchsize, defaultdeliveryleadtime, defaultsupplierbatchsize, isstockitem, producttypename, sortorder)
    VALUES (p_defaultclientbatchsize, p_defaultdeliveryleadtime, p_defaultsupplierbatchsize, p_isstockitem, p_producttypename, p_sortorder) RETURNING producttypeid INTO p_producttypeid;
  ELSE
    UPDATE producttype SET defaultclientbatchsize = p_defaultclientbatchsize, defaultdeliveryleadtime = p_defaultdeliveryleadtime, defaultsupplierbatchsize = p_defaultsupplierbatchsize, isstockitem = p_isstockitem, producttypename = p_producttypename, sortorder = p_sortorder
    WHERE producttypeid = p_producttypeid;
    IF NOT FOUND THEN
      RAISE EXCEPTION '*The product type no longer exists';
    END IF;
  END IF;
END $$;

CREATE FUNCTION usp_saveproductvariety(INOUT p_productid int DEFAULT NULL, p_sortorder int DEFAULT NULL, p_varietyid int DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF p_productid IS NULL THEN
    RAISE EXCEPTION '*Please select the product';
  END IF;
  UPDATE productvariety SET sortorder = p_sortorder WHERE productid = p_productid AND varietyid = p_varietyid;
  IF NOT FOUND THEN
    INSERT INTO productvariety (productid, sortorder, varietyid) VALUES (p_productid, p_sortorder, p_varietyid);
  END IF;
END $$;

CREATE FUNCTION usp_savepurchaseorder(p_adminnote varchar DEFAULT NULL, p_currencyid int DEFAULT NULL, p_deliverylocationid int DEFAULT NULL, p_exchangerate numeric DEFAULT NULL, p_inbonddelivery boolean DEFAULT NULL, p_purchasebyuid int DEFAULT NULL, INOUT p_purchaseorderid int DEFAULT NULL, p_scheduleddeliverydate timestamp DEFAULT NULL, p_stocktypeid int DEFAULT NULL, p_supplierid int DEFAULT NULL, p_suppliernote varchar DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF p_supplierid IS NULL THEN
    RAISE EXCEPTION '*Please select a supplier';
  END IF;
  -- Bonded In Bond Delivery (-1) is a bonded order delivered in bond
  IF p_stocktypeid = -1 THEN
    p_stocktypeid := 3; p_inbonddelivery := true;
  END IF;
  IF coalesce(p_purchaseorderid, 0) = 0 THEN
    INSERT INTO purchaseorder (adminnote, currencyid, deliverylocationid, exchangerate, inbonddelivery, purchasebyuid, scheduleddeliverydate, stocktypeid, supplierid, suppliernote, addedbyuid)
    VALUES (p_adminnote, p_currencyid, p_deliverylocationid, p_exchangerate, p_inbonddelivery, p_purchasebyuid, p_scheduleddeliverydate::date, p_stocktypeid, p_supplierid, p_suppliernote, fn_currentdbuserid()) RETURNING purchaseorderid INTO p_purchaseorderid;
  ELSE
    UPDATE purchaseorder SET adminnote = p_adminnote, currencyid = p_currencyid, deliverylocationid = p_deliverylocationid, exchangerate = p_exchangerate, inbonddelivery = p_inbonddelivery, purchasebyuid = p_purchasebyuid, scheduleddeliverydate = p_scheduleddeliverydate::date, stocktypeid = p_stocktypeid, supplierid = p_supplierid, suppliernote = p_suppliernote
    WHERE purchaseorderid = p_purchaseorderid;
    IF NOT FOUND THEN
      RAISE EXCEPTION '*The purchase order no longer exists';
    END IF;
  END IF;
END $$;

CREATE FUNCTION usp_savepurchaseordercreditline(p_credititemprice numeric DEFAULT NULL, p_credititemqty numeric DEFAULT NULL, p_creditlineprice numeric DEFAULT NULL, p_credittypeid int DEFAULT NULL, p_notes varchar DEFAULT NULL, p_productid int DEFAULT NULL, INOUT p_purchaseordercreditlineid int DEFAULT NULL, p_purchaseorderid int DEFAULT NULL, p_purchaseorderlineid int DEFAULT NULL, p_stocktypeid int DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF coalesce(p_purchaseordercreditlineid, 0) = 0 THEN
    INSERT INTO purchaseordercreditline (credititemprice, credititemqty, creditlineprice, credittypeid, notes, productid, purchaseorderid, purchaseorderlineid, stocktypeid)
    VALUES (p_credititemprice, p_credititemqty, p_creditlineprice, p_credittypeid, p_notes, p_productid, p_purchaseorderid, p_purchaseorderlineid, p_stocktypeid) RETURNING purchaseordercreditlineid INTO p_purchaseordercreditlineid;
  ELSE
    UPDATE purchaseordercreditline SET credititemprice = p_credititemprice, credititemqty = p_credititemqty, creditlineprice = p_creditlineprice, credittypeid = p_credittypeid, notes = p_notes, productid = p_productid, purchaseorderid = p_purchaseorderid, purchaseorderlineid = p_purchaseorderlineid, stocktypeid = p_stocktypeid
    WHERE purchaseordercreditlineid = p_purchaseordercreditlineid;
    IF NOT FOUND THEN
      RAISE EXCEPTION '*The purchase order credit line no longer exists';
    END IF;
  END IF;
  UPDATE purchaseordercreditline c SET supplierid = o.supplierid
  FROM purchaseorder o WHERE c.purchaseordercreditlineid = p_purchaseordercreditlineid AND o.purchaseorderid = c.purchaseorderid;
END $$;

CREATE FUNCTION usp_savepurchaseorderline(p_batchprice numeric DEFAULT NULL, p_batchsize int DEFAULT NULL, p_deliverylocationid int DEFAULT NULL, p_deliveryrotationno varchar DEFAULT NULL, p_itemqty numeric DEFAULT NULL, p_notes varchar DEFAULT NULL, p_productid int DEFAULT NULL, p_purchaseorderid int DEFAULT NULL, INOUT p_purchaseorderlineid int DEFAULT NULL, p_stocktypeid int DEFAULT NULL, p_supplierquoteid int DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF p_productid IS NULL THEN
    RAISE EXCEPTION '*Please select a product';
  END IF;
  IF EXISTS (SELECT 1 FROM purchaseorder WHERE purchaseorderid = p_purchaseorderid AND orderstatusid = 8) THEN
    RAISE EXCEPTION '*The purchase order is cancelled';
  END IF;
  IF coalesce(p_purchaseorderlineid, 0) = 0 THEN
    INSERT INTO purchaseorderline (batchprice, batchsize, deliverylocationid, deliveryrotationno, itemqty, notes, productid, purchaseorderid, stocktypeid, supplierquoteid)
    VALUES (p_batchprice, p_batchsize, p_deliverylocationid, p_deliveryrotationno, p_itemqty, p_notes, p_productid, p_purchaseorderid, p_stocktypeid, p_supplierquoteid) RETURNING purchaseorderlineid INTO p_purchaseorderlineid;
  ELSE
    UPDATE purchaseorderline SET batchprice = p_batchprice, batchsize = p_batchsize, deliverylocationid = p_deliverylocationid, deliveryrotationno = p_deliveryrotationno, itemqty = p_itemqty, notes = p_notes, productid = p_productid, purchaseorderid = p_purchaseorderid, stocktypeid = p_stocktypeid, supplierquoteid = p_supplierquoteid
    WHERE purchaseorderlineid = p_purchaseorderlineid;
    IF NOT FOUND THEN
      RAISE EXCEPTION '*The purchase order line no longer exists';
    END IF;
  END IF;
  UPDATE purchaseorderline l SET supplierid = coalesce(l.supplierid, o.supplierid), stocktypeid = coalesce(l.stocktypeid, o.stocktypeid),
    deliverylocationid = coalesce(l.deliverylocationid, o.deliverylocationid)
  FROM purchaseorder o WHERE l.purchaseorderlineid = p_purchaseorderlineid AND o.purchaseorderid = l.purchaseorderid;
END $$;

CREATE FUNCTION usp_saveregion(p_parentregionid int DEFAULT NULL, p_regioncode varchar DEFAULT NULL, INOUT p_regionid int DEFAULT NULL, p_regionname varchar DEFAULT NULL, p_regiontypeid int DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF coalesce(p_regionid, 0) = 0 THEN
    -- A region's children are of the next type down (continent, country, region ...).
    INSERT INTO region (parentregionid, regioncode, regionname, regiontypeid, childregiontypeid)
    VALUES (p_parentregionid, p_regioncode, p_regionname, p_regiontypeid,
      (SELECT regiontypeid FROM regiontype WHERE regiontypeid = p_regiontypeid + 1)) RETURNING regionid INTO p_regionid;
  ELSE
    UPDATE region SET parentregionid = p_parentregionid, regioncode = p_regioncode, regionname = p_regionname, regiontypeid = p_regiontypeid
    WHERE regionid = p_regionid;
    IF NOT FOUND THEN
      RAISE EXCEPTION '*The region no longer exists';
    END IF;
  END IF;
END $$;
