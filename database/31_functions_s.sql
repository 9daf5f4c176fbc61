-- Get, Save and Delete procedures of the business entities S (Sage_*, SalesOrder*, Stock*, Supplier*): Gets read the entity table
-- with its look-ups, Saves insert when the key is empty and update otherwise, Deletes refuse rows in use.
-- The Process procedures and the Gets that compute their columns are in 33_functions_orders_stock.sql.

CREATE FUNCTION usp_deletesalesordercreditline(p_salesordercreditlineid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  DELETE FROM salesordercreditline WHERE salesordercreditlineid = p_salesordercreditlineid;
END $$;

CREATE FUNCTION usp_deletesalesorderline(p_salesorderlineid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  IF EXISTS (SELECT 1 FROM bondedpicklistitem WHERE salesorderlineid = p_salesorderlineid) THEN
    RAISE EXCEPTION '*This sales order line is used by bonded pick list item records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM bondedstocksalesummary WHERE salesorderlineid = p_salesorderlineid) THEN
    RAISE EXCEPTION '*This sales order line is used by bonded stock sale summary records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM brokingbondedstock WHERE salesorderlineid = p_salesorderlineid) THEN
    RAISE EXCEPTION '*This sales order line is used by broking bonded stock records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM movement WHERE salesorderlineid = p_salesorderlineid) THEN
    RAISE EXCEPTION '*This sales order line is used by movement records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM salesordercreditline WHERE salesorderlineid = p_salesorderlineid) THEN
    RAISE EXCEPTION '*This sales order line is used by sales order credit line records and cannot be deleted';
  END IF;
  DELETE FROM salesorderline WHERE salesorderlineid = p_salesorderlineid;
END $$;

CREATE FUNCTION usp_deletestocklocation(p_stocklocationid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  IF EXISTS (SELECT 1 FROM bondedpicklistitem WHERE fromstocklocationid = p_stocklocationid) THEN
    RAISE EXCEPTION '*This stock location is used by bonded pick list item records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM bondedpicklistitem WHERE tostocklocationid = p_stocklocationid) THEN
    RAISE EXCEPTION '*This stock location is used by bonded pick list item records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM currentstock WHERE stocklocationid = p_stocklocationid) THEN
    RAISE EXCEPTION '*This stock location is used by currentstock records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM location WHERE defaultstocklocationid = p_stocklocationid) THEN
    RAISE EXCEPTION '*This stock location is used by location records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM movement WHERE stocklocationid = p_stocklocationid) THEN
    RAISE EXCEPTION '*This stock location is used by movement records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM purchaseorderline WHERE defaultdeliverystocklocationid = p_stocklocationid) THEN
    RAISE EXCEPTION '*This stock location is used by purchase order line records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM salesorderline WHERE defaultdispatchstocklocationid = p_stocklocationid) THEN
    RAISE EXCEPTION '*This stock location is used by sales order line records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM stocktakeitem WHERE stocklocationid = p_stocklocationid) THEN
    RAISE EXCEPTION '*This stock location is used by stocktake item records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM stocktarget WHERE defaultstocklocationid = p_stocklocationid) THEN
    RAISE EXCEPTION '*This stock location is used by stock target records and cannot be deleted';
  END IF;
  DELETE FROM stocklocation WHERE stocklocationid = p_stocklocationid;
END $$;

CREATE FUNCTION usp_deletestocktake(p_stocktakeid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  IF EXISTS (SELECT 1 FROM movement WHERE stocktakeid = p_stocktakeid) THEN
    RAISE EXCEPTION '*This stock take is used by movement records and cannot be deleted';
  END IF;
  DELETE FROM stocktakeitem WHERE stocktakeid = p_stocktakeid;
  DELETE FROM stocktake WHERE stocktakeid = p_stocktakeid;
END $$;

CREATE FUNCTION usp_deletestocktarget(p_stocktargetid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  IF EXISTS (SELECT 1 FROM purchaseorderline WHERE stocktargetid = p_stocktargetid) THEN
    RAISE EXCEPTION '*This stock target is used by purchase order line records and cannot be deleted';
  END IF;
  DELETE FROM stocktarget WHERE stocktargetid = p_stocktargetid;
END $$;

CREATE FUNCTION usp_deletesupplier(p_supplierid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  IF EXISTS (SELECT 1 FROM contact WHERE supplierid = p_supplierid) THEN
    RAISE EXCEPTION '*This supplier is used by contact records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM contactlog WHERE supplierid = p_supplierid) THEN
    RAISE EXCEPTION '*This supplier is used by contact log records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM location WHERE supplierid = p_supplierid) THEN
    RAISE EXCEPTION '*This supplier is used by location records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM purchaseorder WHERE dutyonlysupplierid = p_supplierid) THEN
    RAISE EXCEPTION '*This supplier is used by purchase order records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM purchaseorder WHERE supplierid = p_supplierid) THEN
    RAISE EXCEPTION '*This supplier is used by purchase order records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM purchaseordercreditline WHERE supplierid = p_supplierid) THEN
    RAISE EXCEPTION '*This supplier is used by purchase order credit line records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM purchaseorderline WHERE supplierid = p_supplierid) THEN
    RAISE EXCEPTION '*This supplier is used by purchase order line records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM supplierinvoice WHERE supplierid = p_supplierid) THEN
    RAISE EXCEPTION '*This supplier is used by supplier invoice records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM supplierinvoicereconciliation WHERE supplierid = p_supplierid) THEN
    RAISE EXCEPTION '*This supplier is used by supplier invoice reconciliation records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM supplierprice WHERE supplierid = p_supplierid) THEN
    RAISE EXCEPTION '*This supplier is used by supplier price records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM supplierquote WHERE supplierid = p_supplierid) THEN
    RAISE EXCEPTION '*This supplier is used by supplier quote records and cannot be deleted';
  END IF;
  DELETE FROM supplier WHERE supplierid = p_supplierid;
END $$;

CREATE FUNCTION usp_deletesupplierinvoice(p_invoiceid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  DELETE FROM supplierinvoicereconciliation WHERE invoiceid = p_invoiceid;
  DELETE FROM supplierinvoice WHERE invoiceid = p_invoiceid;
END $$;

CREATE FUNCTION usp_deletesupplierinvoicereconciliation(p_invoiceid int DEFAULT NULL, p_purchaseorderid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  DELETE FROM supplierinvoicereconciliation WHERE invoiceid = p_invoiceid AND purchaseorderid = p_purchaseorderid;
END $$;

CREATE FUNCTION usp_deletesupplierprice(p_supplierpriceid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  IF EXISTS (SELECT 1 FROM supplierpriceimport WHERE supplierpriceid = p_supplierpriceid) THEN
    RAISE EXCEPTION '*This supplier price is used by supplier price import records and cannot be deleted';
  END IF;
  DELETE FROM supplierprice WHERE supplierpriceid = p_supplierpriceid;
  -- The product's supplier price deleted (its editor in Product Details offers Delete) gives way to its latest one left.
  UPDATE product p SET supplierpriceid = (SELECT max(s.supplierpriceid) FROM supplierprice s WHERE s.productid = p.productid)
  WHERE p.supplierpriceid = p_supplierpriceid;
END $$;

CREATE FUNCTION usp_deletesupplierquote(p_supplierquoteid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  IF EXISTS (SELECT 1 FROM purchaseorderline WHERE supplierquoteid = p_supplierquoteid) THEN
    RAISE EXCEPTION '*This supplier quote is used by purchase order line records and cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM supplierprice WHERE supplierquoteid = p_supplierquoteid) THEN
    RAISE EXCEPTION '*This supplier quote is used by supplier price records and cannot be deleted';
  END IF;
  DELETE FROM supplierquote WHERE supplierquoteid = p_supplierquoteid;
END $$;

CREATE FUNCTION usp_deletesuppliertype(p_suppliertypeid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  IF EXISTS (SELECT 1 FROM supplier WHERE suppliertypeid = p_suppliertypeid) THEN
    RAISE EXCEPTION '*This supplier type is used by supplier records and cannot be deleted';
  END IF;
  DELETE FROM suppliertype WHERE suppliertypeid = p_suppliertypeid;
END $$;

CREATE FUNCTION usp_getsalesorder(p_salesorderid int DEFAULT NULL)
RETURNS TABLE ("ACCOUNTMANAGERUSERDISPLAYNAME" varchar, "ADDEDDATETIME" timestamp, "ADDEDTEXT" varchar, "BONDEDPICKLISTREF" varchar, "CALCDELIVERYCOST" numeric, "CANCELLEDTEXT" varchar, "CLIENTBALANCE" numeric, "CLIENTBALANCETRAFFICLIGHTID" int, "CLIENTID" int, "CLIENTINVOICESUMMARYID" int, "CLIENTNAME" varchar, "CLIENTPOREF" varchar, "CLIENTRECEIPTRECONCILIATIONCOUNT" int, "CLIENTTYPEID" int, "CLIENTTYPENAME" varchar, "CONFIRMEDTEXT" varchar, "CREDITEXCVAT" numeric, "CREDITINCVAT" numeric, "CREDITVAT" numeric, "DEFAULTDISCPERCENT" numeric, "DELIVERYADDRESSID" int, "DELIVERYADDRESSTEXT" varchar, "DELIVERYCONTACTID" int, "DELIVERYCONTACTNAME" varchar, "DELIVERYCONTACTPHONE" varchar, "DELIVERYEXCVAT" numeric, "DELIVERYFIRSTNAME" varchar, "DELIVERYINCVAT" numeric, "DELIVERYLASTNAME" varchar, "DELIVERYLOCATIONID" int, "DELIVERYLOCATIONNAME" varchar, "DELIVERYMETHODID" int, "DELIVERYMETHODTEXT" varchar, "DELIVERYVAT" numeric, "DISPATCHLOCATIONID" int, "DISPATCHLOCATIONNAME" varchar, "GIFTMSG" varchar, "GOODSEXCVAT" numeric, "GOODSINCVAT" numeric, "GOODSVAT" numeric, "HASDELIVERYPRICE" boolean, "HASDISPATCHNOTE" boolean, "HASGIFTVOUCHER" boolean, "HASLINEITEM" boolean, "HASNEGATIVEMARGINLINE" boolean, "HASRELATEDBONDEDPICKLIST" boolean, "HASSTOCKRETURNCREDITLINEITEM" boolean, "INVOICEADDRESSID" int, "INVOICEDATE" date, "INVOICEDUEDATE" date, "ISALLDISPATCHED" boolean, "ISBONDED" boolean, "ISBROKING" boolean, "ISCANCELLED" boolean, "ISCONFIRMED" boolean, "ISCONFIRMEDDUTYONLY" boolean, "ISDISPATCHED" boolean, "ISDISPATCHTILBURYDUTYPAID" boolean, "ISDUTYONLY" boolean, "ISDUTYONLYORBROKINGDUTYPAID" boolean, "ISDUTYPAID" boolean, "ISDUTYPAIDDISPATCHFROMBOND" boolean, "ISFULLYPAID" boolean, "ISINCOMPLETE" boolean, "ISNOTANONYMOUS" boolean, "ISNOTCONFIRMED" boolean, "ISNOTFULLYPAID" boolean, "ISNOTWWAGENCY" boolean, "ISPOSITIVETOTALRECEIPTAMT" boolean, "ISTILBURYDISPATCH" boolean, "ISWWAGENCY" boolean, "LASTDISPATCHDATETIME" timestamp, "LASTUPDATEDTEXT" varchar, "MAGICNO" varchar, "MARGINFLOORPERCENT" numeric, "MARGININCLDELIVERYFLOORPERCENT" numeric, "MARGININCLDELIVERYPERCENT" numeric, "NETTOTALEXCVAT" numeric, "NETTOTALINCVAT" numeric, "NETTOTALVAT" numeric, "ORDERCONTACTID" int, "ORDERDATETIME" timestamp, "ORDERSTATUSID" int, "ORDERSTATUSNAME" varchar, "OUTSTANDINGRECEIPTAMT" numeric, "OVERRIDEDELIVERYCOST" numeric, "PARENTCLIENTTYPEID" int, "PAYMENTMETHODNAME" varchar, "PERSONALMSG" varchar, "PICKLISTMSG" varchar, "PREFERREDDELIVERYDAY" varchar, "PRICEHASVAT" boolean, "RELATEDPICKLISTID" int, "SALEBYUID" int, "SALEBYUSERDISPLAYNAME" varchar, "SALEBYUSERINITIALS" varchar, "SALELOCATIONID" int, "SALELOCATIONNAME" varchar, "SALESORDERCREDITLINECOUNT" int, "SALESORDERID" int, "SALESORDERLINECOUNT" int, "SALESORDERLINENONZEROCOUNT" int, "SALESORDERNO" int, "SALESORDERNOTEXT" varchar, "SCHEDULEDDISPATCHDATE" date, "SELLINGCLIENTID" int, "STOCKTYPEID" int, "STOCKTYPENAME" varchar, "SUBTITLETEXT" varchar, "TOTALBATCHQTY" numeric, "TOTALCASEEQUIVALENTS" numeric, "TOTALDISCAMT" numeric, "TOTALDISCPERCENT" numeric, "TOTALEXCVAT" numeric, "TOTALINCVAT" numeric, "TOTALITEMQTY" numeric, "TOTALRECEIPTAMT" numeric, "TOTALVAT" numeric, "TOTALVOLUME" numeric, "TOTALWEIGHT" numeric, "TRAFFICLIGHTID" int, "WOOCOMMERCEERRORMESSAGE" varchar, "WOOCOMMERCEID" int, "WOOCOMMERCENO" int)
LANGUAGE sql STABLE AS $$
  SELECT m_clientid_accountmanageruid.displayname::varchar,
    (m.orderdatetime)::timestamp,
    (CASE WHEN m.orderdatetime IS NOT NULL THEN 'Added ' || to_char(m.orderdatetime, 'DD/MM/YYYY HH24:MI') || coalesce(' by ' || (SELECT u.displayname FROM dbuser u WHERE u.dbuserid = m.addedbyuid), '') END)::varchar,
    ((SELECT 'BPL' || lpad(b.bondedpicklistid::text, 6, '0') FROM bondedpicklist b WHERE b.relatedsalesorderid = m.salesorderid ORDER BY b.bondedpicklistid DESC LIMIT 1))::varchar,
    (fn_salesorder_calcdeliverycost(m.salesorderid))::numeric,
    (CASE WHEN m.cancelleddatetime IS NOT NULL THEN 'Cancelled ' || to_char(m.cancelleddatetime, 'DD/MM/YYYY HH24:MI') || coalesce(' by ' || (SELECT u.displayname FROM dbuser u WHERE u.dbuserid = m.cancelledbyuid), '') END)::varchar,
    m_clientid.clientbalance::numeric,
    ((SELECT CASE WHEN coalesce(c.clientbalance, 0) <= 0 THEN 1 WHEN c.clientbalance <= coalesce(c.creditlimit, 0) THEN 2 ELSE 3 END FROM client c WHERE c.clientid = m.clientid))::int,
    m.clientid::int,
    m.clientinvoicesummaryid::int,
    m_clientid.clientname::varchar,
    m.clientporef::varchar,
    ((SELECT count(*) FROM clientreceiptreconciliation r WHERE r.salesorderid = m.salesorderid))::int,
    m.clienttypeid::int,
    m_clienttypeid.clienttypename::varchar,
    (CASE WHEN m.confirmeddatetime IS NOT NULL THEN 'Confirmed ' || to_char(m.confirmeddatetime, 'DD/MM/YYYY HH24:MI') || coalesce(' by ' || (SELECT u.displayname FROM dbuser u WHERE u.dbuserid = m.confirmedbyuid), '') END)::varchar,
    m.creditexcvat::numeric,
    m.creditincvat::numeric,
    m.creditvat::numeric,
    m.defaultdiscpercent::numeric,
    m.deliveryaddressid::int,
    ((SELECT concat_ws(', ', a.address1, a.address2, a.address3, a.town, a.county, a.postcode, a.country) FROM address a WHERE a.addressid = m.deliveryaddressid))::varchar,
    m.deliverycontactid::int,
    ((SELECT concat_ws(' ', k.firstname, k.lastname) FROM contact k WHERE k.contactid = m.deliverycontactid))::varchar,
    ((SELECT coalesce(k.mobilephone, k.officephone, k.homephone) FROM contact k WHERE k.contactid = m.deliverycontactid))::varchar,
    m.deliveryexcvat::numeric,
    m.deliveryfirstname::varchar,
    m.deliveryincvat::numeric,
    m.deliverylastname::varchar,
    m.deliverylocationid::int,
    m_deliverylocationid.locationname::varchar,
    m.deliverymethodid::int,
    ((SELECT d.deliverymethodname FROM deliverymethod d WHERE d.deliverymethodid = m.deliverymethodid))::varchar,
    m.deliveryvat::numeric,
    m.dispatchlocationid::int,
    m_dispatchlocationid.locationname::varchar,
    m.giftmsg::varchar,
    m.goodsexcvat::numeric,
    m.goodsincvat::numeric,
    m.goodsvat::numeric,
    coalesce((coalesce(m.deliveryexcvat, 0) <> 0), false)::boolean,
    coalesce((m.orderstatusid IN (5, 6, 7)), false)::boolean,
    coalesce((EXISTS (SELECT 1 FROM salesorderline l JOIN product p ON p.productid = l.productid WHERE l.salesorderid = m.salesorderid AND coalesce(l.producttypeid, p.producttypeid) = 4)), false)::boolean,
    coalesce((EXISTS (SELECT 1 FROM salesorderline l WHERE l.salesorderid = m.salesorderid) OR EXISTS (SELECT 1 FROM salesordercreditline c WHERE c.salesorderid = m.salesorderid)), false)::boolean,
    coalesce((EXISTS (SELECT 1 FROM salesorderline l WHERE l.salesorderid = m.salesorderid AND l.itemprice < l.itemcostprice)), false)::boolean,
    (EXISTS (SELECT 1 FROM bondedpicklist b WHERE b.relatedsalesorderid = m.salesorderid))::boolean,
    coalesce((EXISTS (SELECT 1 FROM salesordercreditline c WHERE c.salesorderid = m.salesorderid AND c.credittypeid = 2)), false)::boolean,
    m.invoiceaddressid::int,
    m.invoicedate::date,
    m.invoiceduedate::date,
    coalesce((m.orderstatusid IN (6, 7)), false)::boolean,
    coalesce((m.stocktypeid = 3), false)::boolean,
    coalesce((m.stocktypeid IN (2, 5)), false)::boolean,
    coalesce((m.orderstatusid = 8), false)::boolean,
    coalesce((m.orderstatusid IN (4, 5, 6, 7)), false)::boolean,
    coalesce((m.stocktypeid = 4 AND m.orderstatusid IN (4, 5, 6, 7)), false)::boolean,
    coalesce((m.orderstatusid IN (5, 6, 7)), false)::boolean,
    coalesce(m.isdispatchtilburydutypaid, false)::boolean,
    coalesce((m.stocktypeid = 4), false)::boolean,
    coalesce(m.isdutyonlyorbrokingdutypaid, false)::boolean,
    coalesce(m.isdutypaid, m.stocktypeid = 1, false)::boolean,
    coalesce((m.stocktypeid = 1 AND EXISTS (SELECT 1 FROM location dl WHERE dl.locationid = m.dispatchlocationid AND dl.candutypaiddispatchfrombond)), false)::boolean,
    coalesce(m.isfullypaid, false)::boolean,
    coalesce((m.orderstatusid = 9), false)::boolean,
    coalesce((m.clientid <> 1), false)::boolean,
    coalesce((m.orderstatusid IN (1, 9)), false)::boolean,
    coalesce(m.isnotfullypaid, false)::boolean,
    coalesce((NOT EXISTS (SELECT 1 FROM client c WHERE c.clientid = m.clientid AND c.iswwagency)), false)::boolean,
    coalesce((coalesce(m.totalreceiptamt, 0) > 0), false)::boolean,
    coalesce((coalesce(m.isdispatchtilburydutypaid, false)), false)::boolean,
    coalesce(m_clientid.iswwagency, false)::boolean,
    m.lastdispatchdatetime::timestamp,
    (CASE WHEN m.updateddatetime IS NOT NULL THEN 'Last updated ' || to_char(m.updateddatetime, 'DD/MM/YYYY HH24:MI') || coalesce(' by ' || (SELECT u.displayname FROM dbuser u WHERE u.dbuserid = m.updatedbyuid), '') END)::varchar,
    NULL::varchar,
    m_clienttypeid.marginfloorpercent::numeric,
    m_clienttypeid.marginincldeliveryfloorpercent::numeric,
    (round((coalesce(m.goodsexcvat, 0) + coalesce(m.deliveryexcvat, 0) - coalesce(m.overridedeliverycost, fn_salesorder_calcdeliverycost(m.salesorderid), 0) - coalesce((SELECT sum(coalesce(l.itemcostprice, 0) * coalesce(l.itemqty, 0)) FROM salesorderline l WHERE l.salesorderid = m.salesorderid), 0)) / nullif(coalesce(m.goodsexcvat, 0) + coalesce(m.deliveryexcvat, 0), 0), 4))::numeric,
    m.nettotalexcvat::numeric,
    m.nettotalincvat::numeric,
    m.nettotalvat::numeric,
    m.ordercontactid::int,
    m.orderdatetime::timestamp,
    m.orderstatusid::int,
    ((SELECT s.orderstatusname FROM salesorderstatus s WHERE s.orderstatusid = m.orderstatusid))::varchar,
    m.outstandingreceiptamt::numeric,
    m.overridedeliverycost::numeric,
    m.parentclienttypeid::int,
    ((SELECT pm.paymentmethodname FROM clientreceipt r JOIN paymentmethod pm ON pm.paymentmethodid = r.paymentmethodid WHERE r.salesorderid = m.salesorderid ORDER BY r.clientreceiptid DESC LIMIT 1))::varchar,
    m.personalmsg::varchar,
    m.picklistmsg::varchar,
    ((SELECT d.dayofweekname FROM dayofweek d WHERE d.dayofweekid = m_clientid.deliverydayofweekid))::varchar,
    coalesce(m.stocktypeid = 1, false)::boolean,
    m.relatedpicklistid::int,
    m.salebyuid::int,
    m_salebyuid.displayname::varchar,
    m_salebyuid.userinitials::varchar,
    m.salelocationid::int,
    m_salelocationid.locationname::varchar,
    m.salesordercreditlinecount::int,
    m.salesorderid::int,
    m.salesorderlinecount::int,
    m.salesorderlinenonzerocount::int,
    (m.salesorderid)::int,
    ('SO' || m.salesorderid)::varchar,
    m.scheduleddispatchdate::date,
    m.sellingclientid::int,
    m.stocktypeid::int,
    m_stocktypeid.stocktypename::varchar,
    ('SO' || m.salesorderid || coalesce(' - ' || (SELECT c.clientname FROM client c WHERE c.clientid = m.clientid), ''))::varchar,
    m.totalbatchqty::numeric,
    m.totalcaseequivalents::numeric,
    m.totaldiscamt::numeric,
    (round(100 * coalesce(m.totaldiscamt, 0) / nullif(coalesce(CASE WHEN m.stocktypeid = 1 AND m.clienttypeid = 2 THEN m.goodsincvat ELSE m.goodsexcvat END, 0) + coalesce(m.totaldiscamt, 0), 0), 2))::numeric,
    m.totalexcvat::numeric,
    m.totalincvat::numeric,
    m.totalitemqty::numeric,
    m.totalreceiptamt::numeric,
    m.totalvat::numeric,
    m.totalvolume::numeric,
    m.totalweight::numeric,
    (CASE WHEN m.orderstatusid = 8 THEN 3 WHEN m.orderstatusid IN (1, 9) THEN 2 ELSE 1 END)::int,
    m.woocommerceerrormessage::varchar,
    m.woocommerceid::int,
    m.woocommerceno::int
  FROM salesorder m
  LEFT JOIN client m_clientid ON m_clientid.clientid = m.clientid
  LEFT JOIN dbuser m_clientid_accountmanageruid ON m_clientid_accountmanageruid.dbuserid = m_clientid.accountmanageruid
  LEFT JOIN clienttype m_clienttypeid ON m_clienttypeid.clienttypeid = m.clienttypeid
  LEFT JOIN location m_deliverylocationid ON m_deliverylocationid.locationid = m.deliverylocationid
  LEFT JOIN location m_dispatchlocationid ON m_dispatchlocationid.locationid = m.dispatchlocationid
  LEFT JOIN dbuser m_salebyuid ON m_salebyuid.dbuserid = m.salebyuid
  LEFT JOIN location m_salelocationid ON m_salelocationid.locationid = m.salelocationid
  LEFT JOIN stocktype m_stocktypeid ON m_stocktypeid.stocktypeid = m.stocktypeid
  WHERE (p_salesorderid IS NULL OR m.salesorderid = p_salesorderid)
  ORDER BY m.salesorderid DESC
$$;

CREATE FUNCTION usp_getsalesorder_clientinvoicesummarylist(p_clientid int DEFAULT NULL, p_clientinvoicesummaryid int DEFAULT NULL, p_hasinvoicesummary boolean DEFAULT NULL, p_salebyuid int DEFAULT NULL, p_salesorderno int DEFAULT NULL)
RETURNS TABLE ("CLIENTID" int, "CLIENTINVOICESUMMARYID" int, "HASINVOICESUMMARY" boolean, "INVOICEDATE" date, "ORDERSTATUSNAME" varchar, "SALEBYUID" int, "SALEBYUSERINITIALS" varchar, "SALELOCATIONNAME" varchar, "SALESORDERID" int, "SALESORDERNO" int, "SALESORDERNOTEXT" varchar, "SCHEDULEDDISPATCHDATE" date, "STOCKTYPENAME" varchar, "TOTALEXCVAT" numeric, "TRAFFICLIGHTID" int)
LANGUAGE sql STABLE AS $$
  SELECT m.clientid::int,
    m.clientinvoicesummaryid::int,
    (m.clientinvoicesummaryid IS NOT NULL)::boolean,
    m.invoicedate::date,
    ((SELECT s.orderstatusname FROM salesorderstatus s WHERE s.orderstatusid = m.orderstatusid))::varchar,
    m.salebyuid::int,
    m_salebyuid.userinitials::varchar,
    m_salelocationid.locationname::varchar,
    m.salesorderid::int,
    (m.salesorderid)::int,
    ('SO' || m.salesorderid)::varchar,
    m.scheduleddispatchdate::date,
    m_stocktypeid.stocktypename::varchar,
    m.totalexcvat::numeric,
    (CASE WHEN m.orderstatusid = 8 THEN 3 WHEN m.orderstatusid IN (1, 9) THEN 2 ELSE 1 END)::int
  FROM salesorder m
  LEFT JOIN dbuser m_salebyuid ON m_salebyuid.dbuserid = m.salebyuid
  LEFT JOIN location m_salelocationid ON m_salelocationid.locationid = m.salelocationid
  LEFT JOIN stocktype m_stocktypeid ON m_stocktypeid.stocktypeid = m.stocktypeid
  WHERE (p_clientid IS NULL OR m.clientid = p_clientid)
    AND (p_clientinvoicesummaryid IS NULL OR m.clientinvoicesummaryid = p_clientinvoicesummaryid)
    AND (NOT coalesce(p_hasinvoicesummary, false) OR EXISTS (SELECT 1 FROM salesorder x WHERE x.salesorderid = m.salesorderid AND x.clientinvoicesummaryid IS NOT NULL))
    AND (p_salebyuid IS NULL OR m.salebyuid = p_salebyuid)
    AND (p_salesorderno IS NULL OR (m.salesorderid) = p_salesorderno)
  ORDER BY m.salesorderid DESC
$$;

CREATE FUNCTION usp_getsalesorder_dispatchlist(p_scheduledfromdate timestamp DEFAULT NULL, p_scheduledtodate timestamp DEFAULT NULL, p_clientid int DEFAULT NULL, p_deliverylocationid int DEFAULT NULL, p_dispatchlocationid int DEFAULT NULL, p_isdispatchcheckout boolean DEFAULT NULL, p_salesorderno int DEFAULT NULL, p_filtersalelocationid int DEFAULT NULL, p_deliverymethodid int DEFAULT NULL)
RETURNS TABLE ("CLIENTID" int, "CLIENTNAME" varchar, "DELIVERYLOCATIONID" int, "DELIVERYMETHODID" int, "DELIVERYMETHODNAME" varchar, "DISPATCHLOCATIONID" int, "FILTERSALELOCATIONID" int, "ISDISPATCHCHECKOUT" boolean, "ORDERSTATUSNAME" varchar, "SALESORDERID" int, "SALESORDERNO" int, "SALESORDERNOTEXT" varchar, "SCHEDULEDDISPATCHDATE" date, "STOCKTYPENAME" varchar, "TRAFFICLIGHTID" int)
LANGUAGE sql STABLE AS $$
  SELECT m.clientid::int,
    m_clientid.clientname::varchar,
    m.deliverylocationid::int,
    m.deliverymethodid::int,
    m_deliverymethodid.deliverymethodname::varchar,
    m.dispatchlocationid::int,
    m.salelocationid::int,
    coalesce((m.orderstatusid IN (4, 5)), false)::boolean,
    ((SELECT s.orderstatusname FROM salesorderstatus s WHERE s.orderstatusid = m.orderstatusid))::varchar,
    m.salesorderid::int,
    (m.salesorderid)::int,
    ('SO' || m.salesorderid)::varchar,
    m.scheduleddispatchdate::date,
    m_stocktypeid.stocktypename::varchar,
    (CASE WHEN m.orderstatusid = 8 THEN 3 WHEN m.orderstatusid IN (1, 9) THEN 2 ELSE 1 END)::int
  FROM salesorder m
  LEFT JOIN client m_clientid ON m_clientid.clientid = m.clientid
  LEFT JOIN deliverymethod m_deliverymethodid ON m_deliverymethodid.deliverymethodid = m.deliverymethodid
  LEFT JOIN stocktype m_stocktypeid ON m_stocktypeid.stocktypeid = m.stocktypeid
  WHERE (p_scheduledfromdate IS NULL OR m.scheduleddispatchdate >= p_scheduledfromdate::date)
    AND (p_scheduledtodate IS NULL OR m.scheduleddispatchdate < p_scheduledtodate::date + 1)
    AND (p_clientid IS NULL OR m.clientid = p_clientid)
    AND (p_deliverylocationid IS NULL OR m.deliverylocationid = p_deliverylocationid)
    AND (p_dispatchlocationid IS NULL OR m.dispatchlocationid = p_dispatchlocationid)
    AND (NOT coalesce(p_isdispatchcheckout, false) OR EXISTS (SELECT 1 FROM salesorder x WHERE x.salesorderid = m.salesorderid AND x.orderstatusid IN (4, 5)))
    AND (p_salesorderno IS NULL OR (m.salesorderid) = p_salesorderno)
    AND (p_filtersalelocationid IS NULL OR m.salelocationid = p_filtersalelocationid)
    AND (p_deliverymethodid IS NULL OR m.deliverymethodid = p_deliverymethodid)
  ORDER BY m.salesorderid DESC
$$;

CREATE FUNCTION usp_getsalesorder_editor(p_salesorderid int DEFAULT NULL)
RETURNS TABLE ("CLIENTID" int, "CLIENTINVOICESUMMARYID" int, "CLIENTNAME" varchar, "CLIENTPOREF" varchar, "CLIENTTYPEID" int, "COMPOSITEDELIVERYCOST" numeric, "DEFAULTDISCPERCENT" numeric, "DELIVERYEXCVAT" numeric, "DELIVERYINCVAT" numeric, "DELIVERYLOCATIONID" int, "DELIVERYMETHODNAME" varchar, "DISPATCHLOCATIONID" int, "HASCREDITLINEITEM" boolean, "HASGIFTVOUCHER" boolean, "HASLINEITEM" boolean, "HASSALESORDERLINEITEM" boolean, "INVOICEADDRESSID" int, "INVOICEDUEDATE" date, "ISCONFIRMED" boolean, "ISDUTYONLY" boolean, "ISDUTYPAIDDISPATCHFROMBOND" boolean, "ISFULLYDISPATCHED" boolean, "ISFULLYPAID" boolean, "ISNOTWWAGENCY" boolean, "ISWEBSHOPSALELOCATION" boolean, "ISWWAGENCY" boolean, "ORDERCONTACTID" int, "OUTSTANDINGRECEIPTAMT" numeric, "PARENTCLIENTTYPEID" int, "REMOTESERVERID" int, "SALEBYUID" int, "SALELOCATIONID" int, "SALELOCATIONTYPEID" int, "SALESORDERID" int, "SALESORDERNOTEXT" varchar, "STOCKTYPEID" int, "TOTALRECEIPTAMT" numeric, "WOOCOMMERCEID" int, "WOOCOMMERCENO" int)
LANGUAGE sql STABLE AS $$
  SELECT m.clientid::int,
    m.clientinvoicesummaryid::int,
    m_clientid.clientname::varchar,
    m.clientporef::varchar,
    m.clienttypeid::int,
    (coalesce(m.overridedeliverycost, fn_salesorder_calcdeliverycost(m.salesorderid)))::numeric,
    m.defaultdiscpercent::numeric,
    m.deliveryexcvat::numeric,
    m.deliveryincvat::numeric,
    m.deliverylocationid::int,
    m_deliverymethodid.deliverymethodname::varchar,
    m.dispatchlocationid::int,
    coalesce((EXISTS (SELECT 1 FROM salesordercreditline c WHERE c.salesorderid = m.salesorderid)), false)::boolean,
    coalesce((EXISTS (SELECT 1 FROM salesorderline l JOIN product p ON p.productid = l.productid WHERE l.salesorderid = m.salesorderid AND coalesce(l.producttypeid, p.producttypeid) = 4)), false)::boolean,
    coalesce((EXISTS (SELECT 1 FROM salesorderline l WHERE l.salesorderid = m.salesorderid) OR EXISTS (SELECT 1 FROM salesordercreditline c WHERE c.salesorderid = m.salesorderid)), false)::boolean,
    coalesce((EXISTS (SELECT 1 FROM salesorderline l WHERE l.salesorderid = m.salesorderid)), false)::boolean,
    m.invoiceaddressid::int,
    m.invoiceduedate::date,
    coalesce((m.orderstatusid IN (4, 5, 6, 7)), false)::boolean,
    coalesce((m.stocktypeid = 4), false)::boolean,
    coalesce((m.stocktypeid = 1 AND EXISTS (SELECT 1 FROM location dl WHERE dl.locationid = m.dispatchlocationid AND dl.candutypaiddispatchfrombond)), false)::boolean,
    coalesce((m.orderstatusid IN (6, 7)), false)::boolean,
    coalesce(m.isfullypaid, false)::boolean,
    coalesce((NOT EXISTS (SELECT 1 FROM client c WHERE c.clientid = m.clientid AND c.iswwagency)), false)::boolean,
    coalesce((m.salelocationid = (SELECT c.woocommercesalelocationid FROM config c ORDER BY c.configid LIMIT 1)), false)::boolean,
    coalesce(m_clientid.iswwagency, false)::boolean,
    m.ordercontactid::int,
    m.outstandingreceiptamt::numeric,
    m.parentclienttypeid::int,
    m_salelocationid.remoteserverid::int,
    m.salebyuid::int,
    m.salelocationid::int,
    m_salelocationid.locationtypeid::int,
    m.salesorderid::int,
    ('SO' || m.salesorderid)::varchar,
    m.stocktypeid::int,
    m.totalreceiptamt::numeric,
    m.woocommerceid::int,
    m.woocommerceno::int
  FROM salesorder m
  LEFT JOIN client m_clientid ON m_clientid.clientid = m.clientid
  LEFT JOIN deliverymethod m_deliverymethodid ON m_deliverymethodid.deliverymethodid = m.deliverymethodid
  LEFT JOIN location m_salelocationid ON m_salelocationid.locationid = m.salelocationid
  WHERE (p_salesorderid IS NULL OR m.salesorderid = p_salesorderid)
  ORDER BY m.salesorderid DESC
$$;

CREATE FUNCTION usp_getsalesorder_list(p_dispatchfromdate timestamp DEFAULT NULL, p_dispatchtodate timestamp DEFAULT NULL, p_orderfromdate timestamp DEFAULT NULL, p_ordertodate timestamp DEFAULT NULL, p_accountmanageruid int DEFAULT NULL, p_clientid int DEFAULT NULL, p_clienttypeid int DEFAULT NULL, p_isnotfullydispatched boolean DEFAULT NULL, p_isunpaid boolean DEFAULT NULL, p_paymentmethodid int DEFAULT NULL, p_salebyuid int DEFAULT NULL, p_salesorderno int DEFAULT NULL, p_stocktypeid int DEFAULT NULL, p_filterorderstatusid int DEFAULT NULL, p_filtersalelocationid int DEFAULT NULL, p_istilburydispatch boolean DEFAULT NULL, p_woocommerceno int DEFAULT NULL, p_clientporef varchar DEFAULT NULL)
RETURNS TABLE ("ACCOUNTMANAGERUID" int, "CLIENTID" int, "CLIENTNAME" varchar, "CLIENTPOREF" varchar, "CLIENTTYPEID" int, "DELIVERYINCVAT" numeric, "DELIVERYMARGIN" numeric, "DELIVERYMARGINPERCENT" numeric, "DELIVERYMETHODNAME" varchar, "FILTERORDERSTATUSID" int, "FILTERSALELOCATIONID" int, "ISNOTFULLYDISPATCHED" boolean, "ISTILBURYDISPATCH" boolean, "ISUNPAID" boolean, "MAGICNO" int, "MARGINEXCLDELIVERY" numeric, "MARGINEXCLDELIVERYPERCENT" numeric, "MARGININCLDELIVERY" numeric, "MARGININCLDELIVERYPERCENT" numeric, "NETTOTALEXCVAT" numeric, "NETTOTALINCVAT" numeric, "ORDERDATETIME" timestamp, "ORDERSTATUSNAME" varchar, "PAYMENTMETHODID" int, "PAYMENTMETHODNAME" varchar, "SALEBYUID" int, "SALEBYUSERINITIALS" varchar, "SALELOCATIONNAME" varchar, "SALESORDERID" int, "SALESORDERNO" int, "SALESORDERNOTEXT" varchar, "SCHEDULEDDISPATCHDATE" date, "SELLINGCLIENTNAME" varchar, "STOCKTYPEID" int, "STOCKTYPENAME" varchar, "TOTALRECEIPTAMT" numeric, "TRAFFICLIGHTID" int, "WOOCOMMERCENO" int)
LANGUAGE sql STABLE AS $$
  SELECT m_clientid.accountmanageruid::int,
    m.clientid::int,
    m_clientid.clientname::varchar,
    m.clientporef::varchar,
    m.clienttypeid::int,
    m.deliveryincvat::numeric,
    (coalesce(m.deliveryexcvat, 0) - coalesce(m.overridedeliverycost, fn_salesorder_calcdeliverycost(m.salesorderid), 0))::numeric,
    (round((coalesce(m.deliveryexcvat, 0) - coalesce(m.overridedeliverycost, fn_salesorder_calcdeliverycost(m.salesorderid), 0)) / nullif(m.deliveryexcvat, 0), 4))::numeric,
    m_deliverymethodid.deliverymethodname::varchar,
    m.orderstatusid::int,
    m.salelocationid::int,
    coalesce((m.orderstatusid IN (4, 5)), false)::boolean,
    coalesce((coalesce(m.isdispatchtilburydutypaid, false)), false)::boolean,
    coalesce((coalesce(m.isnotfullypaid, false)), false)::boolean,
    NULL::int,
    (coalesce(m.goodsexcvat, 0) - coalesce((SELECT sum(coalesce(l.itemcostprice, 0) * coalesce(l.itemqty, 0)) FROM salesorderline l WHERE l.salesorderid = m.salesorderid), 0))::numeric,
    (round((coalesce(m.goodsexcvat, 0) - coalesce((SELECT sum(coalesce(l.itemcostprice, 0) * coalesce(l.itemqty, 0)) FROM salesorderline l WHERE l.salesorderid = m.salesorderid), 0)) / nullif(m.goodsexcvat, 0), 4))::numeric,
    (coalesce(m.goodsexcvat, 0) + coalesce(m.deliveryexcvat, 0) - coalesce(m.overridedeliverycost, fn_salesorder_calcdeliverycost(m.salesorderid), 0) - coalesce((SELECT sum(coalesce(l.itemcostprice, 0) * coalesce(l.itemqty, 0)) FROM salesorderline l WHERE l.salesorderid = m.salesorderid), 0))::numeric,
    (round((coalesce(m.goodsexcvat, 0) + coalesce(m.deliveryexcvat, 0) - coalesce(m.overridedeliverycost, fn_salesorder_calcdeliverycost(m.salesorderid), 0) - coalesce((SELECT sum(coalesce(l.itemcostprice, 0) * coalesce(l.itemqty, 0)) FROM salesorderline l WHERE l.salesorderid = m.salesorderid), 0)) / nullif(coalesce(m.goodsexcvat, 0) + coalesce(m.deliveryexcvat, 0), 0), 4))::numeric,
    m.nettotalexcvat::numeric,
    m.nettotalincvat::numeric,
    m.orderdatetime::timestamp,
    ((SELECT s.orderstatusname FROM salesorderstatus s WHERE s.orderstatusid = m.orderstatusid))::varchar,
    ((SELECT r.paymentmethodid FROM clientreceipt r WHERE r.salesorderid = m.salesorderid ORDER BY r.clientreceiptid DESC LIMIT 1))::int,
    ((SELECT pm.paymentmethodname FROM clientreceipt r JOIN paymentmethod pm ON pm.paymentmethodid = r.paymentmethodid WHERE r.salesorderid = m.salesorderid ORDER BY r.clientreceiptid DESC LIMIT 1))::varchar,
    m.salebyuid::int,
    m_salebyuid.userinitials::varchar,
    m_salelocationid.locationname::varchar,
    m.salesorderid::int,
    (m.salesorderid)::int,
    ('SO' || m.salesorderid)::varchar,
    m.scheduleddispatchdate::date,
    m_sellingclientid.clientname::varchar,
    m.stocktypeid::int,
    m_stocktypeid.stocktypename::varchar,
    m.totalreceiptamt::numeric,
    (CASE WHEN m.orderstatusid = 8 THEN 3 WHEN m.orderstatusid IN (1, 9) THEN 2 ELSE 1 END)::int,
    m.woocommerceno::int
  FROM salesorder m
  LEFT JOIN client m_clientid ON m_clientid.clientid = m.clientid
  LEFT JOIN deliverymethod m_deliverymethodid ON m_deliverymethodid.deliverymethodid = m.deliverymethodid
  LEFT JOIN dbuser m_salebyuid ON m_salebyuid.dbuserid = m.salebyuid
  LEFT JOIN location m_salelocationid ON m_salelocationid.locationid = m.salelocationid
  LEFT JOIN client m_sellingclientid ON m_sellingclientid.clientid = m.sellingclientid
  LEFT JOIN stocktype m_stocktypeid ON m_stocktypeid.stocktypeid = m.stocktypeid
  WHERE (p_dispatchfromdate IS NULL OR m.scheduleddispatchdate >= p_dispatchfromdate::date)
    AND (p_dispatchtodate IS NULL OR m.scheduleddispatchdate < p_dispatchtodate::date + 1)
    AND (p_orderfromdate IS NULL OR m.orderdatetime >= p_orderfromdate::date)
    AND (p_ordertodate IS NULL OR m.orderdatetime < p_ordertodate::date + 1)
    AND (p_accountmanageruid IS NULL OR m_clientid.accountmanageruid = p_accountmanageruid)
    AND (p_clientid IS NULL OR m.clientid = p_clientid)
    AND (p_clienttypeid IS NULL OR m.clienttypeid = p_clienttypeid)
    AND (NOT coalesce(p_isnotfullydispatched, false) OR coalesce((m.orderstatusid IN (4, 5)), false))
    AND (NOT coalesce(p_isunpaid, false) OR coalesce((coalesce(m.isnotfullypaid, false)), false))
    AND (p_paymentmethodid IS NULL OR ((SELECT r.paymentmethodid FROM clientreceipt r WHERE r.salesorderid = m.salesorderid ORDER BY r.clientreceiptid DESC LIMIT 1)) = p_paymentmethodid)
    AND (p_salebyuid IS NULL OR m.salebyuid = p_salebyuid)
    AND (p_salesorderno IS NULL OR (m.salesorderid) = p_salesorderno)
    AND (p_stocktypeid IS NULL OR m.stocktypeid = p_stocktypeid)
    AND (p_filterorderstatusid IS NULL OR m.orderstatusid = p_filterorderstatusid)
    AND (p_filtersalelocationid IS NULL OR m.salelocationid = p_filtersalelocationid)
    AND (NOT coalesce(p_istilburydispatch, false) OR coalesce((coalesce(m.isdispatchtilburydutypaid, false)), false))
    AND (p_woocommerceno IS NULL OR m.woocommerceno = p_woocommerceno)
    AND (p_clientporef IS NULL OR m.clientporef = p_clientporef)
  ORDER BY m.salesorderid DESC
$$;

CREATE FUNCTION usp_getsalesorder_report(p_salesorderid int DEFAULT NULL)
RETURNS TABLE ("BROKINGGOODSINCVAT" numeric, "CLIENTFULLNAME" varchar, "CLIENTNAME" varchar, "CLIENTPOREF" varchar, "DELIVERYADDRESSTEXT" varchar, "DELIVERYCONTACTNAME" varchar, "DELIVERYCONTACTPHONE" varchar, "DELIVERYEXCVAT" numeric, "DELIVERYINCVAT" numeric, "DELIVERYMETHODTEXT" varchar, "DELIVERYVAT" numeric, "DISPATCHLOCATIONNAME" varchar, "GIFTMSG" varchar, "INVOICEADDRESSTEXT" varchar, "INVOICEDATE" date, "INVOICEDUEDATE" date, "ISBROKING" boolean, "ISWWAGENCY" boolean, "ISWWAGENCYSALELOCATION" boolean, "LASTDISPATCHDATETIME" timestamp, "NETTOTALINCVAT" numeric, "ORDERCONTACTEMAIL" varchar, "ORDERCONTACTNAME" varchar, "ORDERCONTACTPHONE" varchar, "ORDERDATETIME" timestamp, "PERSONALMSG" varchar, "PICKLISTANDDISPATCHNOTES" varchar, "PICKLISTMSG" varchar, "PROMOTIONTEXT" varchar, "SALELOCATIONID" int, "SALESORDERID" int, "SALESORDERNO" int, "SALESORDERNOTEXT" varchar, "SCHEDULEDDISPATCHDATE" date, "SELLINGCLIENTADDRESSTEXT" varchar)
LANGUAGE sql STABLE AS $$
  SELECT ((SELECT sum(round(l.brokingitemprice * l.itemqty, 2)) FROM salesorderline l WHERE l.salesorderid = m.salesorderid))::numeric,
    ((SELECT c.clientname FROM client c WHERE c.clientid = m.clientid))::varchar,
    m_clientid.clientname::varchar,
    m.clientporef::varchar,
    ((SELECT concat_ws(', ', a.address1, a.address2, a.address3, a.town, a.county, a.postcode, a.country) FROM address a WHERE a.addressid = m.deliveryaddressid))::varchar,
    ((SELECT concat_ws(' ', k.firstname, k.lastname) FROM contact k WHERE k.contactid = m.deliverycontactid))::varchar,
    ((SELECT coalesce(k.mobilephone, k.officephone, k.homephone) FROM contact k WHERE k.contactid = m.deliverycontactid))::varchar,
    m.deliveryexcvat::numeric,
    m.deliveryincvat::numeric,
    ((SELECT d.deliverymethodname FROM deliverymethod d WHERE d.deliverymethodid = m.deliverymethodid))::varchar,
    m.deliveryvat::numeric,
    m_dispatchlocationid.locationname::varchar,
    m.giftmsg::varchar,
    ((SELECT concat_ws(', ', a.address1, a.address2, a.address3, a.town, a.county, a.postcode, a.country) FROM address a WHERE a.addressid = m.invoiceaddressid))::varchar,
    m.invoicedate::date,
    m.invoiceduedate::date,
    coalesce((m.stocktypeid IN (2, 5)), false)::boolean,
    coalesce(m_clientid.iswwagency, false)::boolean,
    coalesce((SELECT sl.iswwagency FROM location sl WHERE sl.locationid = m.salelocationid), false)::boolean,
    m.lastdispatchdatetime::timestamp,
    m.nettotalincvat::numeric,
    ((SELECT k.emailaddress FROM contact k WHERE k.contactid = m.ordercontactid))::varchar,
    ((SELECT concat_ws(' ', k.firstname, k.lastname) FROM contact k WHERE k.contactid = m.ordercontactid))::varchar,
    ((SELECT coalesce(k.mobilephone, k.officephone, k.homephone) FROM contact k WHERE k.contactid = m.ordercontactid))::varchar,
    m.orderdatetime::timestamp,
    m.personalmsg::varchar,
    m_clientid.picklistanddispatchnotes::varchar,
    m.picklistmsg::varchar,
    m_clienttypeid.promotiontext::varchar,
    m.salelocationid::int,
    m.salesorderid::int,
    (m.salesorderid)::int,
    ('SO' || m.salesorderid)::varchar,
    m.scheduleddispatchdate::date,
    ((SELECT concat_ws(', ', c.clientname, a.address1, a.address2, a.address3, a.town, a.county, a.postcode, a.country) FROM client c LEFT JOIN address a ON a.addressid = (SELECT min(x.addressid) FROM address x WHERE x.clientid = c.clientid AND coalesce(x.ismaininvoiceaddress, false)) WHERE c.clientid = m.sellingclientid))::varchar
  FROM salesorder m
  LEFT JOIN client m_clientid ON m_clientid.clientid = m.clientid
  LEFT JOIN clienttype m_clienttypeid ON m_clienttypeid.clienttypeid = m.clienttypeid
  LEFT JOIN location m_dispatchlocationid ON m_dispatchlocationid.locationid = m.dispatchlocationid
  WHERE (p_salesorderid IS NULL OR m.salesorderid = p_salesorderid)
  ORDER BY m.salesorderid DESC
$$;

CREATE FUNCTION usp_getsalesorder_unallocated(p_clientid int DEFAULT NULL)
RETURNS TABLE ("CLIENTID" int, "INVOICEDATE" date, "ISSELECTED" boolean, "NETTOTALINCVAT" numeric, "SALESORDERID" int, "SALESORDERNO" int, "STOCKTYPENAME" varchar, "TOTALALLOCATEDAMT" numeric, "TOTALUNALLOCATEDAMT" numeric)
LANGUAGE sql STABLE AS $$
  SELECT m.clientid::int,
    m.invoicedate::date,
    coalesce((false), false)::boolean,
    m.nettotalincvat::numeric,
    m.salesorderid::int,
    (m.salesorderid)::int,
    m_stocktypeid.stocktypename::varchar,
    (coalesce((SELECT sum(r.allocatedamt) FROM clientreceiptreconciliation r WHERE r.salesorderid = m.salesorderid), 0))::numeric,
    (coalesce(m.nettotalincvat, 0) - coalesce((SELECT sum(r.allocatedamt) FROM clientreceiptreconciliation r WHERE r.salesorderid = m.salesorderid), 0))::numeric
  FROM salesorder m
  LEFT JOIN stocktype m_stocktypeid ON m_stocktypeid.stocktypeid = m.stocktypeid
  WHERE (p_clientid IS NULL OR m.clientid = p_clientid)
    AND m.orderstatusid IN (4, 5, 6, 7) AND coalesce(m.nettotalincvat, 0) <> coalesce((SELECT sum(r.allocatedamt) FROM clientreceiptreconciliation r WHERE r.salesorderid = m.salesorderid), 0)
  ORDER BY m.salesorderid DESC
$$;

CREATE FUNCTION usp_getsalesordercreditline(p_clientinvoicesummaryid int DEFAULT NULL, p_credittypeid int DEFAULT NULL, p_salesordercreditlineid int DEFAULT NULL, p_salesorderid int DEFAULT NULL)
RETURNS TABLE ("CLIENTID" int, "CLIENTINVOICESUMMARYID" int, "CLIENTNAME" varchar, "CREDITITEMPRICE" numeric, "CREDITITEMQTY" numeric, "CREDITITEMSUMMARYTEXT" varchar, "CREDITLINEPRICEEXCVAT" numeric, "CREDITLINEPRICEINCVAT" numeric, "CREDITLINEPRICEVAT" numeric, "CREDITTYPEID" int, "DISPATCHLOCATIONID" int, "ISCANCELLED" boolean, "ISCONFIRMED" boolean, "NOTES" varchar, "ORDERDATETIME" timestamp, "PRICEHASVAT" boolean, "PRIVATENOTES" varchar, "PRODUCTFULLNAME" varchar, "PRODUCTID" int, "ROTATIONNO" varchar, "SALESORDERCREDITLINEID" int, "SALESORDERID" int, "SALESORDERLINEID" int, "SALESORDERNO" int, "SALESORDERNOTEXT" varchar, "STOCKTYPEID" int, "VATRATE" numeric)
LANGUAGE sql STABLE AS $$
  SELECT coalesce(m.clientid, m_salesorderid.clientid)::int,
    m.clientinvoicesummaryid::int,
    m_clientid.clientname::varchar,
    m.credititemprice::numeric,
    m.credititemqty::numeric,
    (concat((SELECT t.credittypename FROM credittype t WHERE t.credittypeid = m.credittypeid), ': ', coalesce(fn_productfullname(m.productid) || ', ', ''), to_char(m.credititemqty, 'FM999999990.##'), ' x ', to_char(m.credititemprice, 'FM999999990.00')))::varchar,
    m.creditlinepriceexcvat::numeric,
    m.creditlinepriceincvat::numeric,
    m.creditlinepricevat::numeric,
    m.credittypeid::int,
    m.dispatchlocationid::int,
    coalesce((m_salesorderid.orderstatusid = 8), false)::boolean,
    coalesce((m_salesorderid.orderstatusid IN (4, 5, 6, 7)), false)::boolean,
    m.notes::varchar,
    m_salesorderid.orderdatetime::timestamp,
    coalesce(m_salesorderid.stocktypeid = 1, false)::boolean,
    m.privatenotes::varchar,
    (fn_productfullname(m_productid.productid))::varchar,
    m.productid::int,
    m.rotationno::varchar,
    m.salesordercreditlineid::int,
    m.salesorderid::int,
    m.salesorderlineid::int,
    (m_salesorderid.salesorderid)::int,
    ('SO' || m_salesorderid.salesorderid)::varchar,
    m.stocktypeid::int,
    m_salesorderlineid.vatrate::numeric
  FROM salesordercreditline m
  LEFT JOIN product m_productid ON m_productid.productid = m.productid
  LEFT JOIN salesorder m_salesorderid ON m_salesorderid.salesorderid = m.salesorderid
  LEFT JOIN client m_clientid ON m_clientid.clientid = coalesce(m.clientid, m_salesorderid.clientid)
  LEFT JOIN salesorderline m_salesorderlineid ON m_salesorderlineid.salesorderlineid = m.salesorderlineid
  WHERE (p_clientinvoicesummaryid IS NULL OR m.clientinvoicesummaryid = p_clientinvoicesummaryid)
    AND (p_credittypeid IS NULL OR m.credittypeid = p_credittypeid)
    AND (p_salesordercreditlineid IS NULL OR m.salesordercreditlineid = p_salesordercreditlineid)
    AND (p_salesorderid IS NULL OR m.salesorderid = p_salesorderid)
  ORDER BY m.salesordercreditlineid DESC
$$;

CREATE FUNCTION usp_getsalesordercreditline_gridlist(p_salesorderid int DEFAULT NULL)
RETURNS TABLE ("CREDITITEMPRICE" numeric, "CREDITITEMQTY" numeric, "CREDITLINEPRICEEXCVAT" numeric, "CREDITLINEPRICEINCVAT" numeric, "CREDITLINEPRICEVAT" numeric, "CREDITTYPENAME" varchar, "PRODUCTFULLNAME" varchar, "SALESORDERCREDITLINEID" int, "SALESORDERID" int, "SALESORDERLINENOTEXT" varchar, "SHORTNOTES" varchar)
LANGUAGE sql STABLE AS $$
  SELECT m.credititemprice::numeric,
    m.credititemqty::numeric,
    m.creditlinepriceexcvat::numeric,
    m.creditlinepriceincvat::numeric,
    m.creditlinepricevat::numeric,
    m_credittypeid.credittypename::varchar,
    (fn_productfullname(m_productid.productid))::varchar,
    m.salesordercreditlineid::int,
    m.salesorderid::int,
    ('SO' || m_salesorderlineid.salesorderid || '/' || m_salesorderlineid.salesorderlineid)::varchar,
    (left(m.notes, 50))::varchar
  FROM salesordercreditline m
  LEFT JOIN credittype m_credittypeid ON m_credittypeid.credittypeid = m.credittypeid
  LEFT JOIN product m_productid ON m_productid.productid = m.productid
  LEFT JOIN salesorderline m_salesorderlineid ON m_salesorderlineid.salesorderlineid = m.salesorderlineid
  WHERE (p_salesorderid IS NULL OR m.salesorderid = p_salesorderid)
  ORDER BY m.salesordercreditlineid DESC
$$;

CREATE FUNCTION usp_getsalesorderline(p_salesorderid int DEFAULT NULL, p_salesorderlineid int DEFAULT NULL, p_hasrequestedoritemqty boolean DEFAULT NULL)
RETURNS TABLE ("BATCHQTY" numeric, "BATCHSIZE" int, "BROKINGITEMPRICE" numeric, "BROKINGLINEPRICE" numeric, "CASEPRICEEXCVAT" numeric, "CLIENTID" int, "CLIENTNAME" varchar, "CLIENTPRICEID" int, "CLIENTTYPEID" int, "DEFAULTDISPATCHSTOCKLOCATIONID" int, "DELIVERYLOCATIONNAME" varchar, "DELIVERYROTATIONNO" varchar, "DISCPERCENT" numeric, "DISPATCHLOCATIONID" int, "DISPATCHLOCATIONNAME" varchar, "DISPATCHROTATIONNO" varchar, "EXTRAQTY" numeric, "HASREQUESTEDORITEMQTY" boolean, "ISCANCELLED" boolean, "ISCONFIRMED" boolean, "ISDISPATCHTILBURYDUTYPAID" boolean, "ISDUTYPAIDDISPATCHFROMBOND" boolean, "ISWEBSHOPSALELOCATION" boolean, "ITEMCOSTPRICE" numeric, "ITEMLISTPRICE" numeric, "ITEMPRICE" numeric, "ITEMQTY" numeric, "LINEPRICE" numeric, "LINEPRICEEXCVAT" numeric, "LINEPRICEINCVAT" numeric, "LINEPRICEVAT" numeric, "MAGICNO" varchar, "MARGINFLOORPERCENT" numeric, "MARGINPERCENT" numeric, "NOTES" varchar, "OUTSTANDINGQTY" numeric, "PRICEHASVAT" boolean, "PRODUCTFULLNAME" varchar, "PRODUCTID" int, "PRODUCTTEXT" varchar, "PRODUCTTYPEID" int, "RELATEDPURCHASEORDERLINEID" int, "REQUESTEDQTY" numeric, "SALEBYUSERDISPLAYNAME" varchar, "SALESORDERID" int, "SALESORDERLINEID" int, "SALESORDERNO" int, "SUBTITLETEXT" varchar, "VATRATE" numeric, "VOUCHERNO" int, "WOOCOMMERCEID" int, "WOOCOMMERCEVOUCHERNO" varchar)
LANGUAGE sql STABLE AS $$
  SELECT (floor(m.itemqty / nullif(m.batchsize, 0)))::numeric,
    m.batchsize::int,
    m.brokingitemprice::numeric,
    (round(m.brokingitemprice * m.itemqty, 2))::numeric,
    (m.itemprice * m.batchsize)::numeric,
    m.clientid::int,
    m_clientid.clientname::varchar,
    m.clientpriceid::int,
    m.clienttypeid::int,
    fn_salesorderline_stocklocationid(m.salesorderlineid)::int,
    m_salesorderid_deliverylocationid.locationname::varchar,
    m.deliveryrotationno::varchar,
    m.discpercent::numeric,
    m.dispatchlocationid::int,
    m_dispatchlocationid.locationname::varchar,
    m.dispatchrotationno::varchar,
    (m.itemqty - coalesce(floor(m.itemqty / nullif(m.batchsize, 0)) * m.batchsize, 0))::numeric,
    coalesce((coalesce(m.requestedqty, 0) <> 0 OR coalesce(m.itemqty, 0) <> 0), false)::boolean,
    coalesce((m_salesorderid.orderstatusid = 8), false)::boolean,
    coalesce((m_salesorderid.orderstatusid IN (4, 5, 6, 7)), false)::boolean,
    coalesce(m.isdispatchtilburydutypaid, false)::boolean,
    coalesce((m_salesorderid.stocktypeid = 1 AND EXISTS (SELECT 1 FROM location dl WHERE dl.locationid = coalesce(m.dispatchlocationid, m_salesorderid.dispatchlocationid) AND dl.candutypaiddispatchfrombond)), false)::boolean,
    coalesce((m_salesorderid.salelocationid = (SELECT c.woocommercesalelocationid FROM config c ORDER BY c.configid LIMIT 1)), false)::boolean,
    m.itemcostprice::numeric,
    m.itemlistprice::numeric,
    m.itemprice::numeric,
    m.itemqty::numeric,
    (round(m.itemprice * m.itemqty, 2))::numeric,
    m.linepriceexcvat::numeric,
    m.linepriceincvat::numeric,
    m.linepricevat::numeric,
    NULL::varchar,
    m_clienttypeid.marginfloorpercent::numeric,
    (CASE WHEN coalesce(m.itemprice, 0) <> 0 THEN round((m.itemprice - coalesce(m.itemcostprice, 0)) / m.itemprice, 4) END)::numeric,
    m.notes::varchar,
    (coalesce(m.itemqty, 0) - coalesce(m.dispatchedqty, 0))::numeric,
    coalesce(m_salesorderid.stocktypeid = 1, false)::boolean,
    (fn_productfullname(m_productid.productid))::varchar,
    m.productid::int,
    (concat_ws(' ', m_productid.productcode, m_productid.productname, m_productid.vintage::varchar))::varchar,
    m.producttypeid::int,
    m.relatedpurchaseorderlineid::int,
    m.requestedqty::numeric,
    m_salesorderid_salebyuid.displayname::varchar,
    m.salesorderid::int,
    m.salesorderlineid::int,
    (m_salesorderid.salesorderid)::int,
    ('SO' || m_salesorderid.salesorderid || coalesce(' - ' || (SELECT c.clientname FROM client c WHERE c.clientid = m_salesorderid.clientid), ''))::varchar,
    m.vatrate::numeric,
    (CASE WHEN m.producttypeid = 4 THEN m.salesorderlineid END)::int,
    m.woocommerceid::int,
    m.woocommercevoucherno::varchar
  FROM salesorderline m
  LEFT JOIN client m_clientid ON m_clientid.clientid = m.clientid
  LEFT JOIN clienttype m_clienttypeid ON m_clienttypeid.clienttypeid = m.clienttypeid
  LEFT JOIN location m_dispatchlocationid ON m_dispatchlocationid.locationid = m.dispatchlocationid
  LEFT JOIN product m_productid ON m_productid.productid = m.productid
  LEFT JOIN salesorder m_salesorderid ON m_salesorderid.salesorderid = m.salesorderid
  LEFT JOIN location m_salesorderid_deliverylocationid ON m_salesorderid_deliverylocationid.locationid = m_salesorderid.deliverylocationid
  LEFT JOIN dbuser m_salesorderid_salebyuid ON m_salesorderid_salebyuid.dbuserid = m_salesorderid.salebyuid
  WHERE (p_salesorderid IS NULL OR m.salesorderid = p_salesorderid)
    AND (p_salesorderlineid IS NULL OR m.salesorderlineid = p_salesorderlineid)
    AND (NOT coalesce(p_hasrequestedoritemqty, false) OR coalesce((coalesce(m.requestedqty, 0) <> 0 OR coalesce(m.itemqty, 0) <> 0), false))
  ORDER BY m.salesorderlineid DESC
$$;

CREATE FUNCTION usp_getsalesorderline_dispatchlist(p_salesorderid int DEFAULT NULL)
RETURNS TABLE ("DELIVERYSTATUSNAME" varchar, "DISPATCHQTY" numeric, "ITEMQTY" numeric, "OUTSTANDINGQTY" numeric, "PRODUCTCODE" varchar, "PRODUCTFULLNAME" varchar, "RETURNQTY" numeric, "SALESORDERID" int, "SALESORDERLINEID" int, "SALESORDERLINENOTEXT" varchar, "TRAFFICLIGHTID" int)
LANGUAGE sql STABLE AS $$
  SELECT ((SELECT s.deliverystatusname FROM deliverystatus s WHERE s.deliverystatusid = (CASE WHEN coalesce(m.dispatchedqty, 0) = 0 THEN 1 WHEN m.dispatchedqty < coalesce(m.itemqty, 0) THEN 4 WHEN m.dispatchedqty = coalesce(m.itemqty, 0) THEN 2 ELSE 5 END)))::varchar,
    m.dispatchedqty::numeric,
    m.itemqty::numeric,
    (coalesce(m.itemqty, 0) - coalesce(m.dispatchedqty, 0))::numeric,
    m_productid.productcode::varchar,
    (fn_productfullname(m_productid.productid))::varchar,
    ((SELECT sum(c.credititemqty) FROM salesordercreditline c WHERE c.salesorderlineid = m.salesorderlineid AND c.credittypeid = 2))::numeric,
    m.salesorderid::int,
    m.salesorderlineid::int,
    ('SO' || m.salesorderid || '/' || m.salesorderlineid)::varchar,
    (CASE WHEN m_salesorderid.orderstatusid = 8 THEN 3 WHEN m_salesorderid.orderstatusid IN (1, 9) THEN 2 ELSE 1 END)::int
  FROM salesorderline m
  LEFT JOIN product m_productid ON m_productid.productid = m.productid
  LEFT JOIN salesorder m_salesorderid ON m_salesorderid.salesorderid = m.salesorderid
  WHERE (p_salesorderid IS NULL OR m.salesorderid = p_salesorderid)
  ORDER BY m.salesorderlineid DESC
$$;

CREATE FUNCTION usp_getsalesorderline_gridlist(p_salesorderid int DEFAULT NULL)
RETURNS TABLE ("BATCHSIZE" int, "BROKINGITEMPRICE" numeric, "BROKINGLINEPRICE" numeric, "DISPATCHROTATIONNO" varchar, "HASGIFTVOUCHER" boolean, "ISBONDED" boolean, "ISBROKING" boolean, "ISDUTYPAIDANDHASNOGIFTVOUCHER" boolean, "ITEMLISTPRICE" numeric, "ITEMPRICE" numeric, "ITEMQTY" numeric, "LINEPRICE" numeric, "MAGICNO" int, "NOTES" varchar, "PRODUCTID" int, "RELATEDPURCHASEORDERLINEID" int, "REQUESTEDQTY" numeric, "SALESORDERID" int, "SALESORDERLINEID" int, "SALESORDERLINENO" int, "SHORTNOTES" varchar, "SHORTQTY" numeric, "TRAFFICLIGHTID" int, "VOUCHERNOTEXT" varchar, "WOOCOMMERCEID" int, "WOOCOMMERCEVOUCHERNO" varchar)
LANGUAGE sql STABLE AS $$
  SELECT m.batchsize::int,
    m.brokingitemprice::numeric,
    (round(m.brokingitemprice * m.itemqty, 2))::numeric,
    m.dispatchrotationno::varchar,
    coalesce((EXISTS (SELECT 1 FROM salesorderline l JOIN product p ON p.productid = l.productid WHERE l.salesorderid = m_salesorderid.salesorderid AND coalesce(l.producttypeid, p.producttypeid) = 4)), false)::boolean,
    coalesce((m_salesorderid.stocktypeid = 3), false)::boolean,
    coalesce((m_salesorderid.stocktypeid IN (2, 5)), false)::boolean,
    coalesce((m_salesorderid.stocktypeid = 1 AND NOT EXISTS (SELECT 1 FROM salesorderline l JOIN product p ON p.productid = l.productid WHERE l.salesorderid = m_salesorderid.salesorderid AND coalesce(l.producttypeid, p.producttypeid) = 4)), false)::boolean,
    m.itemlistprice::numeric,
    m.itemprice::numeric,
    m.itemqty::numeric,
    (round(m.itemprice * m.itemqty, 2))::numeric,
    NULL::int,
    m.notes::varchar,
    m.productid::int,
    m.relatedpurchaseorderlineid::int,
    m.requestedqty::numeric,
    m.salesorderid::int,
    m.salesorderlineid::int,
    m.salesorderlineid::int,
    (left(m.notes, 50))::varchar,
    (greatest(coalesce(m.requestedqty, 0) - coalesce(m.itemqty, 0), 0))::numeric,
    (CASE WHEN m_salesorderid.orderstatusid = 8 THEN 3 WHEN m_salesorderid.orderstatusid IN (1, 9) THEN 2 ELSE 1 END)::int,
    (CASE WHEN m.producttypeid = 4 THEN 'GV' || m.salesorderlineid END)::varchar,
    m.woocommerceid::int,
    m.woocommercevoucherno::varchar
  FROM salesorderline m
  LEFT JOIN salesorder m_salesorderid ON m_salesorderid.salesorderid = m.salesorderid
  WHERE (p_salesorderid IS NULL OR m.salesorderid = p_salesorderid)
  ORDER BY m.salesorderlineid DESC
$$;

CREATE FUNCTION usp_getsalesorderline_list(p_clientid int DEFAULT NULL, p_clientinvoicesummaryid int DEFAULT NULL, p_deliverylocationid int DEFAULT NULL, p_dispatchlocationid int DEFAULT NULL, p_hasitemqty boolean DEFAULT NULL, p_isdispatchcheckout boolean DEFAULT NULL, p_salesorderid int DEFAULT NULL, p_salesorderno int DEFAULT NULL, p_filtersalelocationid int DEFAULT NULL)
RETURNS TABLE ("BROKINGITEMPRICE" numeric, "BROKINGLINEPRICE" numeric, "CLIENTID" int, "CLIENTINVOICESUMMARYID" int, "DEFAULTDISPATCHSTOCKLOCATIONNAME" varchar, "DELIVERYLOCATIONID" int, "DISPATCHLOCATIONID" int, "DISPATCHQTY" numeric, "FILTERSALELOCATIONID" int, "HASITEMQTY" boolean, "ISDISPATCHCHECKOUT" boolean, "ITEMPRICE" numeric, "ITEMQTY" numeric, "LINEPRICE" numeric, "ORDERSTATUSNAME" varchar, "OUTSTANDINGQTY" numeric, "PRODUCTFULLNAME" varchar, "PRODUCTINVOICENAME" varchar, "SALESORDERID" int, "SALESORDERLINEID" int, "SALESORDERLINENO" int, "SALESORDERLINENOTEXT" varchar, "SALESORDERNO" int)
LANGUAGE sql STABLE AS $$
  SELECT m.brokingitemprice::numeric,
    (round(m.brokingitemprice * m.itemqty, 2))::numeric,
    m.clientid::int,
    m_salesorderid.clientinvoicesummaryid::int,
    m_defaultdispatchstocklocationid.stocklocationname::varchar,
    m_salesorderid.deliverylocationid::int,
    m.dispatchlocationid::int,
    m.dispatchedqty::numeric,
    m_salesorderid.salelocationid::int,
    (coalesce(m.itemqty, 0) <> 0)::boolean,
    coalesce((m_salesorderid.orderstatusid IN (4, 5)), false)::boolean,
    m.itemprice::numeric,
    m.itemqty::numeric,
    (round(m.itemprice * m.itemqty, 2))::numeric,
    ((SELECT s.orderstatusname FROM salesorderstatus s WHERE s.orderstatusid = m_salesorderid.orderstatusid))::varchar,
    (coalesce(m.itemqty, 0) - coalesce(m.dispatchedqty, 0))::numeric,
    (fn_productfullname(m_productid.productid))::varchar,
    (fn_productfullname(m_productid.productid))::varchar,
    m.salesorderid::int,
    m.salesorderlineid::int,
    m.salesorderlineid::int,
    ('SO' || m.salesorderid || '/' || m.salesorderlineid)::varchar,
    (m_salesorderid.salesorderid)::int
  FROM salesorderline m
  LEFT JOIN stocklocation m_defaultdispatchstocklocationid ON m_defaultdispatchstocklocationid.stocklocationid = fn_salesorderline_stocklocationid(m.salesorderlineid)
  LEFT JOIN product m_productid ON m_productid.productid = m.productid
  LEFT JOIN salesorder m_salesorderid ON m_salesorderid.salesorderid = m.salesorderid
  WHERE (p_clientid IS NULL OR m.clientid = p_clientid)
    AND (p_clientinvoicesummaryid IS NULL OR m_salesorderid.clientinvoicesummaryid = p_clientinvoicesummaryid)
    AND (p_deliverylocationid IS NULL OR m_salesorderid.deliverylocationid = p_deliverylocationid)
    AND (p_dispatchlocationid IS NULL OR m.dispatchlocationid = p_dispatchlocationid)
    AND (NOT coalesce(p_hasitemqty, false) OR coalesce(m.itemqty, 0) <> 0)
    AND (NOT coalesce(p_isdispatchcheckout, false) OR EXISTS (SELECT 1 FROM salesorder x WHERE x.salesorderid = m.salesorderid AND x.orderstatusid IN (4, 5)))
    AND (p_salesorderid IS NULL OR m.salesorderid = p_salesorderid)
    AND (p_salesorderno IS NULL OR (m_salesorderid.salesorderid) = p_salesorderno)
    AND (p_filtersalelocationid IS NULL OR m_salesorderid.salelocationid = p_filtersalelocationid)
  ORDER BY m.salesorderlineid DESC
$$;

CREATE FUNCTION usp_getsalesorderline_lookupinfo(p_productid int DEFAULT NULL, p_salesorderid int DEFAULT NULL)
RETURNS TABLE ("BATCHSIZE" int, "BROKINGITEMPRICE" numeric, "CLIENTPRICEID" int, "DEFAULTDISCPERCENT" numeric, "ITEMLISTPRICE" numeric, "ITEMPRICE" numeric, "PRODUCTID" int, "SALESORDERID" int, "STOCKQTY" int, "STOCKQTYTRAFFICLIGHTID" int, "TOTALOUTSTANDINGQTY" int)
LANGUAGE sql STABLE AS $$
  -- One row for the product as it would be added to the order (it need not be on the order yet): the
  -- client's price (or its exception group's; a duty paid price inc VAT, so for a duty paid order only) or of a broking order the selling client's commission, the list price for the order's client type (or else its parent type, Retail or Trade) and stock type, stock and open demand (of a broking order, its selling client's).
  SELECT x.batchsize::int,
    x.brokingitemprice::numeric,
    x.clientpriceid::int,
    (x.defaultdiscpercent / 100)::numeric,
    x.itemlistprice::numeric,
    (coalesce(x.clientitemprice, x.brokingcommission, round(x.itemlistprice * (100 - coalesce(x.defaultdiscpercent, 0)) / 100, 2)))::numeric,
    x.productid::int,
    x.salesorderid::int,
    x.stockqty::int,
    (CASE WHEN coalesce(x.stockqty, 0) <= 0 THEN 3 WHEN x.stockqty < coalesce(x.outstandingqty, 0) THEN 2 ELSE 1 END)::int,
    x.outstandingqty::int
  FROM (SELECT p.productid, s.salesorderid, s.defaultdiscpercent,
          coalesce((SELECT sp.batchsize FROM supplierprice sp WHERE sp.supplierpriceid = p.supplierpriceid), 12) AS batchsize,
          (SELECT b.itempriceexcvat FROM brokingclientprice b WHERE b.productid = p.productid AND b.sellingclientid = s.sellingclientid
             AND (b.stocktypeid IS NULL OR b.stocktypeid = s.stocktypeid) ORDER BY b.brokingclientpriceid DESC LIMIT 1) AS brokingitemprice,
          (SELECT b.commissionexcvat FROM brokingclientprice b WHERE b.productid = p.productid AND b.sellingclientid = s.sellingclientid
             AND (b.stocktypeid IS NULL OR b.stocktypeid = s.stocktypeid) ORDER BY b.brokingclientpriceid DESC LIMIT 1) AS brokingcommission,
          cp.clientpriceid, coalesce(cp.itemprice, gp.itemprice) AS clientitemprice,
          coalesce((SELECT pp.itemprice FROM productprice pp WHERE pp.productid = p.productid AND pp.clienttypeid IN (s.clienttypeid, s.parentclienttypeid) AND pp.stocktypeid = s.stocktypeid ORDER BY pp.clienttypeid = s.clienttypeid DESC, pp.productpriceid DESC LIMIT 1),
            (SELECT pp.itemprice FROM productprice pp WHERE pp.productpriceid = CASE WHEN s.stocktypeid IN (3, 5) THEN p.bondedproductpriceid ELSE p.retailproductpriceid END)) AS itemlistprice,
          (SELECT sum(cs.stockqty) FROM currentstock cs WHERE cs.productid = p.productid AND cs.stocktypeid = s.stocktypeid
             AND (s.stocktypeid NOT IN (2, 5) OR cs.clientid = s.sellingclientid)) AS stockqty,
          (SELECT sum(greatest(coalesce(l.itemqty, 0) - coalesce(l.dispatchedqty, 0), 0)) FROM salesorderline l JOIN salesorder o ON o.salesorderid = l.salesorderid
            WHERE l.productid = p.productid AND o.orderstatusid IN (4, 5) AND o.stocktypeid = s.stocktypeid
              AND (s.stocktypeid NOT IN (2, 5) OR o.sellingclientid = s.sellingclientid)) AS outstandingqty
        FROM product p
        JOIN salesorder s ON s.salesorderid = p_salesorderid
        LEFT JOIN LATERAL (SELECT c.clientpriceid, c.itemprice FROM clientprice c WHERE c.clientid = s.clientid AND c.productid = p.productid AND s.stocktypeid = 1
                           ORDER BY c.clientpriceid DESC LIMIT 1) cp ON true
        LEFT JOIN LATERAL (SELECT g.itemprice FROM clientpricegroupprice g JOIN client k ON k.clientpricegroupid = g.clientpricegroupid
                           WHERE k.clientid = s.clientid AND g.productid = p.productid AND s.stocktypeid = 1 ORDER BY g.clientpricegrouppriceid DESC LIMIT 1) gp ON true
        WHERE p.productid = p_productid) x
$$;

CREATE FUNCTION usp_getsalesorderline_pendinglist(p_dispatchlocationid int DEFAULT NULL, p_productid int DEFAULT NULL, p_stocktypeid int DEFAULT NULL, p_salebyuid int DEFAULT NULL, p_salelocationid int DEFAULT NULL)
RETURNS TABLE ("CLIENTNAME" varchar, "DISPATCHLOCATIONID" int, "DISPATCHLOCATIONNAME" varchar, "ORDERDATETIME" timestamp, "OUTSTANDINGQTY" numeric, "PRODUCTFULLNAME" varchar, "PRODUCTID" int, "SALEBYUID" int, "SALEBYUSERDISPLAYNAME" varchar, "SALELOCATIONID" int, "SALELOCATIONNAME" varchar, "SALESORDERID" int, "SALESORDERLINEID" int, "SALESORDERLINENOTEXT" varchar, "STOCKTYPEID" int, "STOCKTYPENAME" varchar)
LANGUAGE sql STABLE AS $$
  SELECT m_clientid.clientname::varchar,
    coalesce(m.dispatchlocationid, m_salesorderid.dispatchlocationid)::int,
    m_dispatchlocationid.locationname::varchar,
    m_salesorderid.orderdatetime::timestamp,
    (coalesce(m.itemqty, 0) - coalesce(m.dispatchedqty, 0))::numeric,
    (fn_productfullname(m_productid.productid))::varchar,
    m.productid::int,
    m_salesorderid.salebyuid::int,
    m_salesorderid_salebyuid.displayname::varchar,
    m_salesorderid.salelocationid::int,
    m_salesorderid_salelocationid.locationname::varchar,
    m.salesorderid::int,
    m.salesorderlineid::int,
    ('SO' || m.salesorderid || '/' || m.salesorderlineid)::varchar,
    m_salesorderid.stocktypeid::int,
    m_salesorderid_stocktypeid.stocktypename::varchar
  FROM salesorderline m
  JOIN salesorder m_salesorderid ON m_salesorderid.salesorderid = m.salesorderid
  LEFT JOIN client m_clientid ON m_clientid.clientid = m_salesorderid.clientid
  LEFT JOIN location m_dispatchlocationid ON m_dispatchlocationid.locationid = coalesce(m.dispatchlocationid, m_salesorderid.dispatchlocationid)
  LEFT JOIN product m_productid ON m_productid.productid = m.productid
  LEFT JOIN dbuser m_salesorderid_salebyuid ON m_salesorderid_salebyuid.dbuserid = m_salesorderid.salebyuid
  LEFT JOIN location m_salesorderid_salelocationid ON m_salesorderid_salelocationid.locationid = m_salesorderid.salelocationid
  LEFT JOIN stocktype m_salesorderid_stocktypeid ON m_salesorderid_stocktypeid.stocktypeid = m_salesorderid.stocktypeid
  -- Pending: a line of a confirmed order (not open, incomplete or cancelled) with something left to dispatch.
  WHERE m_salesorderid.orderstatusid IN (4, 5, 6, 7)
    AND coalesce(m.itemqty, 0) - coalesce(m.dispatchedqty, 0) > 0
    AND (p_dispatchlocationid IS NULL OR coalesce(m.dispatchlocationid, m_salesorderid.dispatchlocationid) = p_dispatchlocationid)
    AND (p_productid IS NULL OR m.productid = p_productid)
    AND (p_stocktypeid IS NULL OR m_salesorderid.stocktypeid = p_stocktypeid)
    AND (p_salebyuid IS NULL OR m_salesorderid.salebyuid = p_salebyuid)
    AND (p_salelocationid IS NULL OR m_salesorderid.salelocationid = p_salelocationid)
  ORDER BY m.salesorderlineid DESC
$$;

CREATE FUNCTION usp_getsalesorderline_picklist(p_salesorderid int DEFAULT NULL)
RETURNS TABLE ("DEFAULTDISPATCHSTOCKLOCATIONNAME" varchar, "ITEMQTY" numeric, "NOTES" varchar, "PARENTPRODUCTFULLNAME" varchar, "PARENTPRODUCTID" int, "PRODUCTFULLNAME" varchar, "SALESORDERID" int)
LANGUAGE sql STABLE AS $$
  SELECT m_defaultdispatchstocklocationid.stocklocationname::varchar,
    (m.itemqty * coalesce(m_selectionitem.quantity, 1))::numeric,
    m.notes::varchar,
    (CASE WHEN m_selectionitem.productid IS NOT NULL THEN fn_productfullname(m.productid) END)::varchar,
    (CASE WHEN m_selectionitem.productid IS NOT NULL THEN m.productid END)::int,
    (fn_productfullname(coalesce(m_selectionitem.productid, m_productid.productid)))::varchar,
    m.salesorderid::int
  FROM salesorderline m
  LEFT JOIN stocklocation m_defaultdispatchstocklocationid ON m_defaultdispatchstocklocationid.stocklocationid = fn_salesorderline_stocklocationid(m.salesorderlineid)
  LEFT JOIN product m_productid ON m_productid.productid = m.productid
  -- A selection is picked as its items, grouped under the selection.
  LEFT JOIN productselectionitem m_selectionitem ON m_selectionitem.parentproductid = m.productid
  WHERE (p_salesorderid IS NULL OR m.salesorderid = p_salesorderid)
  ORDER BY m.salesorderlineid DESC
$$;

CREATE FUNCTION usp_getsalesorderline_salesanalysis(p_datefrom timestamp DEFAULT NULL, p_dateto timestamp DEFAULT NULL, p_dbsearchtext varchar DEFAULT NULL, p_accountmanageruid int DEFAULT NULL, p_clientid int DEFAULT NULL, p_clientpricegroupid int DEFAULT NULL, p_clienttypeid int DEFAULT NULL, p_colourid int DEFAULT NULL, p_isbiodynamic boolean DEFAULT NULL, p_iscredit boolean DEFAULT NULL, p_isfinewine boolean DEFAULT NULL, p_isorganic boolean DEFAULT NULL, p_issparkling boolean DEFAULT NULL, p_paymentmethodid int DEFAULT NULL, p_producerid int DEFAULT NULL, p_productcategoryid int DEFAULT NULL, p_productid int DEFAULT NULL, p_productsubcategoryid int DEFAULT NULL, p_producttagid int DEFAULT NULL, p_producttypeid int DEFAULT NULL, p_regionid int DEFAULT NULL, p_salebyuid int DEFAULT NULL, p_stocktypeid int DEFAULT NULL, p_supplierid int DEFAULT NULL, p_varietyid int DEFAULT NULL, p_filterorderstatusid int DEFAULT NULL, p_filtersalelocationid int DEFAULT NULL, p_isagency boolean DEFAULT NULL, p_isvegan boolean DEFAULT NULL, p_isvegetarian boolean DEFAULT NULL, p_isvindies boolean DEFAULT NULL, p_isagencyorvindies boolean DEFAULT NULL, p_isnotagencyandnotvindies boolean DEFAULT NULL, p_isdelivery boolean DEFAULT NULL, p_isnotdelivery boolean DEFAULT NULL, p_deliverymethodid int DEFAULT NULL, p_maxproductstrength numeric DEFAULT NULL, p_minproductstrength numeric DEFAULT NULL, p_dispatchlocationid int DEFAULT NULL, p_istilburydispatch boolean DEFAULT NULL)
RETURNS TABLE ("ACCOUNTMANAGERUID" int, "ACCOUNTMANAGERUSERDISPLAYNAME" varchar, "CLIENTID" int, "CLIENTNAME" varchar, "CLIENTPRICEGROUPID" int, "CLIENTTYPEID" int, "CLIENTTYPENAME" varchar, "COLOURID" int, "COLOURNAME" varchar, "DELIVERYMETHODID" int, "DELIVERYPOSTCODE" varchar, "DISCPERCENT" numeric, "DISPATCHLOCATIONID" int, "DISPATCHLOCATIONNAME" varchar, "FILTERORDERSTATUSID" int, "FILTERSALELOCATIONID" int, "ID" int, "INVOICEPOSTCODE" varchar, "ISAGENCY" boolean, "ISAGENCYORVINDIES" boolean, "ISBIODYNAMIC" boolean, "ISBONDED" boolean, "ISBROKING" boolean, "ISCREDIT" boolean, "ISDELIVERY" boolean, "ISDUTYPAID" boolean, "ISFINEWINE" boolean, "ISNOTAGENCYANDNOTVINDIES" boolean, "ISNOTDELIVERY" boolean, "ISORGANIC" boolean, "ISSPARKLING" boolean, "ISTILBURYDISPATCH" boolean, "ISVEGAN" boolean, "ISVEGETARIAN" boolean, "ISVINDIES" boolean, "ISVOUCHER" boolean, "ITEMCOSTPRICE" numeric, "ITEMPRICEEXCVAT" numeric, "ITEMQTY" numeric, "LINECOSTPRICE" numeric, "LINEMARGIN" numeric, "LINEMARGINPERCENT" numeric, "LINEPRICEEXCVAT" numeric, "LINEPRICEINCVAT" numeric, "LINETYPENAME" varchar, "MAXPRODUCTSTRENGTH" numeric, "MINPRODUCTSTRENGTH" numeric, "ORDERCONTACTEMAIL" varchar, "ORDERDATETIME" timestamp, "ORDERSTATUSNAME" varchar, "PAYMENTMETHODID" int, "PRODUCERID" int, "PRODUCERNAME" varchar, "PRODUCTCATEGORYID" int, "PRODUCTCATEGORYNAME" varchar, "PRODUCTFULLNAME" varchar, "PRODUCTID" int, "PRODUCTSTRENGTH" numeric, "PRODUCTSUBCATEGORYID" int, "PRODUCTSUBCATEGORYNAME" varchar, "PRODUCTTAGID" int, "PRODUCTTYPEID" int, "PRODUCTTYPENAME" varchar, "REGIONID" int, "SALEBYUID" int, "SALEBYUSERDISPLAYNAME" varchar, "SALELOCATIONNAME" varchar, "SALESORDERCREDITLINEID" int, "SALESORDERID" int, "SALESORDERLINEID" int, "SALESORDERNO" int, "SELLINGCLIENTNAME" varchar, "STOCKTYPEID" int, "STOCKTYPENAME" varchar, "SUPPLIERID" int, "TRAFFICLIGHTID" int, "VARIETYID" int)
LANGUAGE sql STABLE AS $$
  SELECT m_clientid.accountmanageruid::int,
    m_clientid_accountmanageruid.displayname::varchar,
    m.clientid::int,
    m_clientid.clientname::varchar,
    m_clientid.clientpricegroupid::int,
    m.clienttypeid::int,
    m_clienttypeid.clienttypename::varchar,
    m_productid.colourid::int,
    m_productid_colourid.colourname::varchar,
    m_salesorderid.deliverymethodid::int,
    ((SELECT a.postcode FROM address a WHERE a.addressid = m_salesorderid.deliveryaddressid))::varchar,
    m.discpercent::numeric,
    m.dispatchlocationid::int,
    m_dispatchlocationid.locationname::varchar,
    m_salesorderid.orderstatusid::int,
    m_salesorderid.salelocationid::int,
    m.id::int,
    ((SELECT a.postcode FROM address a WHERE a.addressid = m_salesorderid.invoiceaddressid))::varchar,
    coalesce(m_productid.isagency, false)::boolean,
    coalesce((coalesce(m_productid.isagency, false) OR coalesce(m_productid.isvindies, false)), false)::boolean,
    coalesce(m_productid.isbiodynamic, false)::boolean,
    coalesce((m_salesorderid.stocktypeid = 3 AND m.salesorderlineid IS NOT NULL), false)::boolean,
    coalesce((m_salesorderid.stocktypeid IN (2, 5) AND m.salesorderlineid IS NOT NULL), false)::boolean,
    m.iscredit::boolean,
    m.isdelivery::boolean,
    coalesce((m_salesorderid.stocktypeid = 1 AND m.salesorderlineid IS NOT NULL), false)::boolean,
    coalesce(m_productid.isfinewine, false)::boolean,
    coalesce((NOT coalesce(m_productid.isagency, false) AND NOT coalesce(m_productid.isvindies, false)), false)::boolean,
    (NOT m.isdelivery)::boolean,
    coalesce(m_productid.isorganic, false)::boolean,
    coalesce(m_productid.issparkling, false)::boolean,
    coalesce((coalesce(m_salesorderid.isdispatchtilburydutypaid, false)), false)::boolean,
    coalesce(m_productid.isvegan, false)::boolean,
    coalesce(m_productid.isvegetarian, false)::boolean,
    coalesce(m_productid.isvindies, false)::boolean,
    coalesce((m.producttypeid = 4), false)::boolean,
    m.itemcostprice::numeric,
    (CASE WHEN m_salesorderid.stocktypeid = 1 THEN round(m.itemprice / (1 + coalesce(m.vatrate, 0)), 2) ELSE m.itemprice END)::numeric,
    m.itemqty::numeric,
    (round(coalesce(m.itemcostprice, 0) * coalesce(m.itemqty, 0), 2))::numeric,
    (coalesce(m.linepriceexcvat, round(m.itemprice * m.itemqty, 2)) - round(coalesce(m.itemcostprice, 0) * coalesce(m.itemqty, 0), 2))::numeric,
    (round((coalesce(m.linepriceexcvat, 0) - coalesce(m.itemcostprice, 0) * coalesce(m.itemqty, 0)) / nullif(m.linepriceexcvat, 0), 4))::numeric,
    m.linepriceexcvat::numeric,
    m.linepriceincvat::numeric,
    (CASE WHEN m.iscredit THEN 'Credit' WHEN m.isdelivery THEN 'Delivery' WHEN m.producttypeid = 4 THEN 'Gift Voucher' ELSE 'Sale' END)::varchar,
    p_maxproductstrength::numeric,
    p_minproductstrength::numeric,
    ((SELECT k.emailaddress FROM contact k WHERE k.contactid = m_salesorderid.ordercontactid))::varchar,
    m_salesorderid.orderdatetime::timestamp,
    ((SELECT s.orderstatusname FROM salesorderstatus s WHERE s.orderstatusid = m_salesorderid.orderstatusid))::varchar,
    ((SELECT r.paymentmethodid FROM clientreceipt r WHERE r.salesorderid = m_salesorderid.salesorderid ORDER BY r.clientreceiptid DESC LIMIT 1))::int,
    m_productid.producerid::int,
    m_productid_producerid.producername::varchar,
    m_productid.productcategoryid::int,
    m_productid_productcategoryid.productcategoryname::varchar,
    coalesce(fn_productfullname(m_productid.productid), m.deliverymethodname)::varchar,
    m.productid::int,
    m_productid.productstrength::numeric,
    m_productid.productsubcategoryid::int,
    m_productid_productsubcategoryid.productsubcategoryname::varchar,
    p_producttagid::int,
    m.producttypeid::int,
    m_producttypeid.producttypename::varchar,
    m_productid.regionid::int,
    m_salesorderid.salebyuid::int,
    m_salesorderid_salebyuid.displayname::varchar,
    m_salesorderid_salelocationid.locationname::varchar,
    m.salesordercreditlineid::int,
    m.salesorderid::int,
    m.salesorderlineid::int,
    (m_salesorderid.salesorderid)::int,
    m_salesorderid_sellingclientid.clientname::varchar,
    m_salesorderid.stocktypeid::int,
    m_salesorderid_stocktypeid.stocktypename::varchar,
    m_productid_supplierpriceid.supplierid::int,
    (CASE WHEN m_salesorderid.orderstatusid = 8 THEN 3 WHEN m_salesorderid.orderstatusid IN (1, 9) THEN 2 ELSE 1 END)::int,
    p_varietyid::int
  -- The order's sales lines, its credit lines (taking off what they credit, exc VAT as the credit line gives it,
  -- with no cost) and its delivery charge (at the delivery method's cost), so that an order's lines add up to its
  -- net total.
  FROM (SELECT l.salesorderlineid AS id, l.salesorderlineid, NULL::int AS salesordercreditlineid, false AS iscredit,
          false AS isdelivery, NULL::varchar AS deliverymethodname, l.salesorderid, l.clientid, l.clienttypeid, l.productid,
          l.producttypeid, l.dispatchlocationid, l.discpercent, l.itemqty, l.itemprice, l.vatrate, l.itemcostprice,
          l.linepriceexcvat, l.linepriceincvat, l.deliveryrotationno, l.dispatchrotationno, l.woocommercevoucherno
        FROM salesorderline l
        UNION ALL
        SELECT c.salesordercreditlineid, NULL, c.salesordercreditlineid, true, false, NULL, c.salesorderid, s.clientid,
          s.clienttypeid, c.productid, p.producttypeid, coalesce(c.dispatchlocationid, s.dispatchlocationid), NULL,
          -c.credititemqty, round(c.creditlinepriceexcvat / nullif(c.credititemqty, 0), 2), NULL, NULL,
          -c.creditlinepriceexcvat, -c.creditlinepriceincvat, c.rotationno, NULL, NULL
        FROM salesordercreditline c JOIN salesorder s ON s.salesorderid = c.salesorderid LEFT JOIN product p ON p.productid = c.productid
        UNION ALL
        SELECT s.salesorderid, NULL, NULL, false, true, d.deliverymethodname, s.salesorderid, s.clientid, s.clienttypeid, NULL,
          NULL, s.dispatchlocationid, NULL, 1, s.deliveryexcvat, NULL,
          coalesce(s.overridedeliverycost, fn_salesorder_calcdeliverycost(s.salesorderid), 0), s.deliveryexcvat,
          s.deliveryincvat, NULL, NULL, NULL
        FROM salesorder s LEFT JOIN deliverymethod d ON d.deliverymethodid = s.deliverymethodid
        WHERE coalesce(s.deliveryexcvat, 0) <> 0 OR coalesce(s.deliveryincvat, 0) <> 0) m
  LEFT JOIN client m_clientid ON m_clientid.clientid = m.clientid
  LEFT JOIN dbuser m_clientid_accountmanageruid ON m_clientid_accountmanageruid.dbuserid = m_clientid.accountmanageruid
  LEFT JOIN clienttype m_clienttypeid ON m_clienttypeid.clienttypeid = m.clienttypeid
  LEFT JOIN location m_dispatchlocationid ON m_dispatchlocationid.locationid = m.dispatchlocationid
  LEFT JOIN product m_productid ON m_productid.productid = m.productid
  LEFT JOIN colour m_productid_colourid ON m_productid_colourid.colourid = m_productid.colourid
  LEFT JOIN producer m_productid_producerid ON m_productid_producerid.producerid = m_productid.producerid
  LEFT JOIN productcategory m_productid_productcategoryid ON m_productid_productcategoryid.productcategoryid = m_productid.productcategoryid
  LEFT JOIN productsubcategory m_productid_productsubcategoryid ON m_productid_productsubcategoryid.productsubcategoryid = m_productid.productsubcategoryid
  LEFT JOIN supplierprice m_productid_supplierpriceid ON m_productid_supplierpriceid.supplierpriceid = m_productid.supplierpriceid
  LEFT JOIN producttype m_producttypeid ON m_producttypeid.producttypeid = m.producttypeid
  LEFT JOIN salesorder m_salesorderid ON m_salesorderid.salesorderid = m.salesorderid
  LEFT JOIN dbuser m_salesorderid_salebyuid ON m_salesorderid_salebyuid.dbuserid = m_salesorderid.salebyuid
  LEFT JOIN location m_salesorderid_salelocationid ON m_salesorderid_salelocationid.locationid = m_salesorderid.salelocationid
  LEFT JOIN client m_salesorderid_sellingclientid ON m_salesorderid_sellingclientid.clientid = m_salesorderid.sellingclientid
  LEFT JOIN stocktype m_salesorderid_stocktypeid ON m_salesorderid_stocktypeid.stocktypeid = m_salesorderid.stocktypeid
  WHERE (p_datefrom IS NULL OR m_salesorderid.orderdatetime >= p_datefrom::date)
    AND (p_dateto IS NULL OR m_salesorderid.orderdatetime < p_dateto::date + 1)
    AND (p_dbsearchtext IS NULL OR concat_ws(' ', m.deliveryrotationno, m.dispatchrotationno, m.woocommercevoucherno, (fn_productfullname(m_productid.productid)), m_clientid.clientname) ILIKE '%' || p_dbsearchtext || '%')
    AND (p_accountmanageruid IS NULL OR m_clientid.accountmanageruid = p_accountmanageruid)
    AND (p_clientid IS NULL OR m.clientid = p_clientid)
    AND (p_clientpricegroupid IS NULL OR m_clientid.clientpricegroupid = p_clientpricegroupid)
    AND (p_clienttypeid IS NULL OR m.clienttypeid = p_clienttypeid)
    AND (p_colourid IS NULL OR m_productid.colourid = p_colourid)
    AND (NOT coalesce(p_isbiodynamic, false) OR coalesce(m_productid.isbiodynamic, false))
    AND (NOT coalesce(p_iscredit, false) OR m.iscredit)
    AND (NOT coalesce(p_isfinewine, false) OR coalesce(m_productid.isfinewine, false))
    AND (NOT coalesce(p_isorganic, false) OR coalesce(m_productid.isorganic, false))
    AND (NOT coalesce(p_issparkling, false) OR coalesce(m_productid.issparkling, false))
    AND (p_paymentmethodid IS NULL OR ((SELECT r.paymentmethodid FROM clientreceipt r WHERE r.salesorderid = m_salesorderid.salesorderid ORDER BY r.clientreceiptid DESC LIMIT 1)) = p_paymentmethodid)
    AND (p_producerid IS NULL OR m_productid.producerid = p_producerid)
    AND (p_productcategoryid IS NULL OR m_productid.productcategoryid = p_productcategoryid)
    AND (p_productid IS NULL OR m.productid = p_productid)
    AND (p_productsubcategoryid IS NULL OR m_productid.productsubcategoryid = p_productsubcategoryid)
    AND (p_producttagid IS NULL OR EXISTS (SELECT 1 FROM producttagitem x WHERE x.productid = m.productid AND x.producttagid = p_producttagid))
    AND (p_producttypeid IS NULL OR m.producttypeid = p_producttypeid)
    AND (p_regionid IS NULL OR m_productid.regionid = p_regionid)
    AND (p_salebyuid IS NULL OR m_salesorderid.salebyuid = p_salebyuid)
    AND (p_stocktypeid IS NULL OR m_salesorderid.stocktypeid = p_stocktypeid)
    AND (p_supplierid IS NULL OR m_productid_supplierpriceid.supplierid = p_supplierid)
    AND (p_varietyid IS NULL OR EXISTS (SELECT 1 FROM productvariety x WHERE x.productid = m.productid AND x.varietyid = p_varietyid))
    AND (p_filterorderstatusid IS NULL OR m_salesorderid.orderstatusid = p_filterorderstatusid)
    AND (p_filtersalelocationid IS NULL OR m_salesorderid.salelocationid = p_filtersalelocationid)
    AND (NOT coalesce(p_isagency, false) OR coalesce(m_productid.isagency, false))
    AND (NOT coalesce(p_isvegan, false) OR coalesce(m_productid.isvegan, false))
    AND (NOT coalesce(p_isvegetarian, false) OR coalesce(m_productid.isvegetarian, false))
    AND (NOT coalesce(p_isvindies, false) OR coalesce(m_productid.isvindies, false))
    AND (NOT coalesce(p_isagencyorvindies, false) OR coalesce((coalesce(m_productid.isagency, false) OR coalesce(m_productid.isvindies, false)), false))
    AND (NOT coalesce(p_isnotagencyandnotvindies, false) OR coalesce((NOT coalesce(m_productid.isagency, false) AND NOT coalesce(m_productid.isvindies, false)), false))
    AND (NOT coalesce(p_isdelivery, false) OR m.isdelivery)
    AND (NOT coalesce(p_isnotdelivery, false) OR NOT m.isdelivery)
    AND (p_deliverymethodid IS NULL OR m_salesorderid.deliverymethodid = p_deliverymethodid)
    AND (p_maxproductstrength IS NULL OR EXISTS (SELECT 1 FROM product x WHERE x.productid = m.productid AND x.productstrength <= p_maxproductstrength))
    AND (p_minproductstrength IS NULL OR EXISTS (SELECT 1 FROM product x WHERE x.productid = m.productid AND x.productstrength >= p_minproductstrength))
    AND (p_dispatchlocationid IS NULL OR m.dispatchlocationid = p_dispatchlocationid)
    AND (NOT coalesce(p_istilburydispatch, false) OR coalesce((coalesce(m_salesorderid.isdispatchtilburydutypaid, false)), false))
  ORDER BY m.salesorderid DESC, m.isdelivery, m.iscredit, m.id DESC
$$;

CREATE FUNCTION usp_getsalesorderline_salesanalysis_emailaddress(p_datefrom timestamp DEFAULT NULL, p_dateto timestamp DEFAULT NULL, p_dbsearchtext varchar DEFAULT NULL, p_accountmanageruid int DEFAULT NULL, p_clientid int DEFAULT NULL, p_clientpricegroupid int DEFAULT NULL, p_clienttypeid int DEFAULT NULL, p_colourid int DEFAULT NULL, p_isbiodynamic boolean DEFAULT NULL, p_isfinewine boolean DEFAULT NULL, p_isorganic boolean DEFAULT NULL, p_issparkling boolean DEFAULT NULL, p_paymentmethodid int DEFAULT NULL, p_producerid int DEFAULT NULL, p_productcategoryid int DEFAULT NULL, p_productid int DEFAULT NULL, p_productsubcategoryid int DEFAULT NULL, p_producttagid int DEFAULT NULL, p_producttypeid int DEFAULT NULL, p_regionid int DEFAULT NULL, p_salebyuid int DEFAULT NULL, p_stocktypeid int DEFAULT NULL, p_supplierid int DEFAULT NULL, p_varietyid int DEFAULT NULL, p_filterorderstatusid int DEFAULT NULL, p_filtersalelocationid int DEFAULT NULL, p_isagency boolean DEFAULT NULL, p_isvegan boolean DEFAULT NULL, p_isvegetarian boolean DEFAULT NULL, p_isvindies boolean DEFAULT NULL, p_isagencyorvindies boolean DEFAULT NULL, p_isnotagencyandnotvindies boolean DEFAULT NULL, p_iscredit boolean DEFAULT NULL, p_isdelivery boolean DEFAULT NULL, p_isnotdelivery boolean DEFAULT NULL, p_deliverymethodid int DEFAULT NULL, p_maxproductstrength numeric DEFAULT NULL, p_minproductstrength numeric DEFAULT NULL, p_dispatchlocationid int DEFAULT NULL, p_istilburydispatch boolean DEFAULT NULL)
RETURNS TABLE ("ACCOUNTMANAGERUID" int, "CLIENTID" int, "CLIENTNAME" varchar, "CLIENTPRICEGROUPID" int, "CLIENTTYPEID" int, "COLOURID" int, "DELIVERYMETHODID" int, "DISPATCHLOCATIONID" int, "FILTERORDERSTATUSID" int, "FILTERSALELOCATIONID" int, "INVOICEPOSTCODE" varchar, "ISAGENCY" boolean, "ISAGENCYORVINDIES" boolean, "ISBIODYNAMIC" boolean, "ISCREDIT" boolean, "ISDELIVERY" boolean, "ISFINEWINE" boolean, "ISNOTAGENCYANDNOTVINDIES" boolean, "ISNOTDELIVERY" boolean, "ISORGANIC" boolean, "ISSPARKLING" boolean, "ISTILBURYDISPATCH" boolean, "ISVEGAN" boolean, "ISVEGETARIAN" boolean, "ISVINDIES" boolean, "MAXPRODUCTSTRENGTH" numeric, "MINPRODUCTSTRENGTH" numeric, "ORDERCONTACTEMAIL" varchar, "ORDERCONTACTFIRSTNAME" varchar, "ORDERCONTACTID" int, "ORDERCONTACTLASTNAME" varchar, "PAYMENTMETHODID" int, "PRODUCERID" int, "PRODUCTCATEGORYID" int, "PRODUCTID" int, "PRODUCTSUBCATEGORYID" int, "PRODUCTTAGID" int, "PRODUCTTYPEID" int, "REGIONID" int, "SALEBYUID" int, "STOCKTYPEID" int, "SUPPLIERID" int, "VARIETYID" int)
LANGUAGE sql STABLE AS $$
  SELECT DISTINCT ON (m_clientid.clientname, m.clientid, m_salesorderid.ordercontactid) m_clientid.accountmanageruid::int,
    m.clientid::int,
    m_clientid.clientname::varchar,
    m_clientid.clientpricegroupid::int,
    m.clienttypeid::int,
    m_productid.colourid::int,
    m_salesorderid.deliverymethodid::int,
    m.dispatchlocationid::int,
    m_salesorderid.orderstatusid::int,
    m_salesorderid.salelocationid::int,
    ((SELECT a.postcode FROM address a WHERE a.addressid = m_salesorderid.invoiceaddressid))::varchar,
    coalesce(m_productid.isagency, false)::boolean,
    coalesce((coalesce(m_productid.isagency, false) OR coalesce(m_productid.isvindies, false)), false)::boolean,
    coalesce(m_productid.isbiodynamic, false)::boolean,
    coalesce((false), false)::boolean,
    false::boolean,
    coalesce(m_productid.isfinewine, false)::boolean,
    coalesce((NOT coalesce(m_productid.isagency, false) AND NOT coalesce(m_productid.isvindies, false)), false)::boolean,
    true::boolean,
    coalesce(m_productid.isorganic, false)::boolean,
    coalesce(m_productid.issparkling, false)::boolean,
    coalesce((coalesce(m_salesorderid.isdispatchtilburydutypaid, false)), false)::boolean,
    coalesce(m_productid.isvegan, false)::boolean,
    coalesce(m_productid.isvegetarian, false)::boolean,
    coalesce(m_productid.isvindies, false)::boolean,
    p_maxproductstrength::numeric,
    p_minproductstrength::numeric,
    ((SELECT k.emailaddress FROM contact k WHERE k.contactid = m_salesorderid.ordercontactid))::varchar,
    m_salesorderid_ordercontactid.firstname::varchar,
    m_salesorderid.ordercontactid::int,
    m_salesorderid_ordercontactid.lastname::varchar,
    ((SELECT r.paymentmethodid FROM clientreceipt r WHERE r.salesorderid = m_salesorderid.salesorderid ORDER BY r.clientreceiptid DESC LIMIT 1))::int,
    m_productid.producerid::int,
    m_productid.productcategoryid::int,
    m.productid::int,
    m_productid.productsubcategoryid::int,
    p_producttagid::int,
    m.producttypeid::int,
    m_productid.regionid::int,
    m_salesorderid.salebyuid::int,
    m_salesorderid.stocktypeid::int,
    m_productid_supplierpriceid.supplierid::int,
    p_varietyid::int
  FROM salesorderline m
  LEFT JOIN client m_clientid ON m_clientid.clientid = m.clientid
  LEFT JOIN product m_productid ON m_productid.productid = m.productid
  LEFT JOIN supplierprice m_productid_supplierpriceid ON m_productid_supplierpriceid.supplierpriceid = m_productid.supplierpriceid
  LEFT JOIN salesorder m_salesorderid ON m_salesorderid.salesorderid = m.salesorderid
  LEFT JOIN contact m_salesorderid_ordercontactid ON m_salesorderid_ordercontactid.contactid = m_salesorderid.ordercontactid
  WHERE (p_datefrom IS NULL OR m_salesorderid.orderdatetime >= p_datefrom::date)
    AND (p_dateto IS NULL OR m_salesorderid.orderdatetime < p_dateto::date + 1)
    AND (p_dbsearchtext IS NULL OR concat_ws(' ', m.deliveryrotationno, m.dispatchrotationno, m.woocommercevoucherno, (fn_productfullname(m_productid.productid)), m_clientid.clientname) ILIKE '%' || p_dbsearchtext || '%')
    AND (p_accountmanageruid IS NULL OR m_clientid.accountmanageruid = p_accountmanageruid)
    AND (p_clientid IS NULL OR m.clientid = p_clientid)
    AND (p_clientpricegroupid IS NULL OR m_clientid.clientpricegroupid = p_clientpricegroupid)
    AND (p_clienttypeid IS NULL OR m.clienttypeid = p_clienttypeid)
    AND (p_colourid IS NULL OR m_productid.colourid = p_colourid)
    AND (NOT coalesce(p_isbiodynamic, false) OR coalesce(m_productid.isbiodynamic, false))
    AND (NOT coalesce(p_isfinewine, false) OR coalesce(m_productid.isfinewine, false))
    AND (NOT coalesce(p_isorganic, false) OR coalesce(m_productid.isorganic, false))
    AND (NOT coalesce(p_issparkling, false) OR coalesce(m_productid.issparkling, false))
    AND (p_paymentmethodid IS NULL OR ((SELECT r.paymentmethodid FROM clientreceipt r WHERE r.salesorderid = m_salesorderid.salesorderid ORDER BY r.clientreceiptid DESC LIMIT 1)) = p_paymentmethodid)
    AND (p_producerid IS NULL OR m_productid.producerid = p_producerid)
    AND (p_productcategoryid IS NULL OR m_productid.productcategoryid = p_productcategoryid)
    AND (p_productid IS NULL OR m.productid = p_productid)
    AND (p_productsubcategoryid IS NULL OR m_productid.productsubcategoryid = p_productsubcategoryid)
    AND (p_producttagid IS NULL OR EXISTS (SELECT 1 FROM producttagitem x WHERE x.productid = m.productid AND x.producttagid = p_producttagid))
    AND (p_producttypeid IS NULL OR m.producttypeid = p_producttypeid)
    AND (p_regionid IS NULL OR m_productid.regionid = p_regionid)
    AND (p_salebyuid IS NULL OR m_salesorderid.salebyuid = p_salebyuid)
    AND (p_stocktypeid IS NULL OR m_salesorderid.stocktypeid = p_stocktypeid)
    AND (p_supplierid IS NULL OR m_productid_supplierpriceid.supplierid = p_supplierid)
    AND (p_varietyid IS NULL OR EXISTS (SELECT 1 FROM productvariety x WHERE x.productid = m.productid AND x.varietyid = p_varietyid))
    AND (p_filterorderstatusid IS NULL OR m_salesorderid.orderstatusid = p_filterorderstatusid)
    AND (p_filtersalelocationid IS NULL OR m_salesorderid.salelocationid = p_filtersalelocationid)
    AND (NOT coalesce(p_isagency, false) OR coalesce(m_productid.isagency, false))
    AND (NOT coalesce(p_isvegan, false) OR coalesce(m_productid.isvegan, false))
    AND (NOT coalesce(p_isvegetarian, false) OR coalesce(m_productid.isvegetarian, false))
    AND (NOT coalesce(p_isvindies, false) OR coalesce(m_productid.isvindies, false))
    AND (NOT coalesce(p_isagencyorvindies, false) OR coalesce((coalesce(m_productid.isagency, false) OR coalesce(m_productid.isvindies, false)), false))
    AND (NOT coalesce(p_isnotagencyandnotvindies, false) OR coalesce((NOT coalesce(m_productid.isagency, false) AND NOT coalesce(m_productid.isvindies, false)), false))
    AND (NOT coalesce(p_iscredit, false) OR coalesce((false), false))
    -- Its rows are sales lines, none of them a delivery line.
    AND NOT coalesce(p_isdelivery, false)
    AND (p_deliverymethodid IS NULL OR m_salesorderid.deliverymethodid = p_deliverymethodid)
    AND (p_maxproductstrength IS NULL OR EXISTS (SELECT 1 FROM product x WHERE x.productid = m.productid AND x.productstrength <= p_maxproductstrength))
    AND (p_minproductstrength IS NULL OR EXISTS (SELECT 1 FROM product x WHERE x.productid = m.productid AND x.productstrength >= p_minproductstrength))
    AND (p_dispatchlocationid IS NULL OR m.dispatchlocationid = p_dispatchlocationid)
    AND (NOT coalesce(p_istilburydispatch, false) OR coalesce((coalesce(m_salesorderid.isdispatchtilburydutypaid, false)), false))
  ORDER BY m_clientid.clientname, m.clientid, m_salesorderid.ordercontactid, m.salesorderlineid DESC
$$;

CREATE FUNCTION usp_getsalesorderline_search(p_dbsearchtext varchar DEFAULT NULL, p_clientid int DEFAULT NULL, p_salesorderlineid int DEFAULT NULL, p_stocktypeid int DEFAULT NULL)
RETURNS TABLE ("CLIENTID" int, "ORDERDATETIME" timestamp, "ORDERLINESUMMARY" varchar, "PRODUCTCODE" varchar, "SALESORDERLINEID" int, "SALESORDERLINENOTEXT" varchar, "STOCKTYPEID" int)
LANGUAGE sql STABLE AS $$
  SELECT m.clientid::int,
    m_salesorderid.orderdatetime::timestamp,
    (concat('SO', m.salesorderid, '/', m.salesorderlineid, ': ', fn_productfullname(m.productid), ', ', to_char(m.itemqty, 'FM999999990.##'), ' x ', to_char(m.itemprice, 'FM999999990.00')))::varchar,
    m_productid.productcode::varchar,
    m.salesorderlineid::int,
    ('SO' || m.salesorderid || '/' || m.salesorderlineid)::varchar,
    m_salesorderid.stocktypeid::int
  FROM salesorderline m
  LEFT JOIN client m_clientid ON m_clientid.clientid = m.clientid
  LEFT JOIN product m_productid ON m_productid.productid = m.productid
  LEFT JOIN salesorder m_salesorderid ON m_salesorderid.salesorderid = m.salesorderid
  WHERE (p_dbsearchtext IS NULL OR concat_ws(' ', m.deliveryrotationno, m.dispatchrotationno, m.woocommercevoucherno, (fn_productfullname(m_productid.productid)), m_clientid.clientname) ILIKE '%' || p_dbsearchtext || '%')
    AND (p_clientid IS NULL OR m.clientid = p_clientid)
    AND (p_salesorderlineid IS NULL OR m.salesorderlineid = p_salesorderlineid)
    AND (p_stocktypeid IS NULL OR m_salesorderid.stocktypeid = p_stocktypeid)
  ORDER BY m.salesorderlineid DESC
$$;

CREATE FUNCTION usp_getsalesorderline_shortqty(p_orderdatefrom timestamp DEFAULT NULL, p_orderdateto timestamp DEFAULT NULL, p_accountmanageruid int DEFAULT NULL, p_clientid int DEFAULT NULL, p_productid int DEFAULT NULL, p_stocktypeid int DEFAULT NULL, p_filterorderstatusid int DEFAULT NULL, p_dispatchdatefrom timestamp DEFAULT NULL, p_dispatchdateto timestamp DEFAULT NULL, p_producerid int DEFAULT NULL, p_productcategoryid int DEFAULT NULL, p_producttypeid int DEFAULT NULL, p_supplierid int DEFAULT NULL)
RETURNS TABLE ("ACCOUNTMANAGERUID" int, "ACCOUNTMANAGERUSERDISPLAYNAME" varchar, "CLIENTID" int, "CLIENTNAME" varchar, "COMPOSITEDISPATCHDATE" date, "FILTERORDERSTATUSID" int, "ITEMQTY" numeric, "ORDERDATETIME" timestamp, "ORDERSTATUSNAME" varchar, "PRODUCERID" int, "PRODUCERNAME" varchar, "PRODUCTCATEGORYID" int, "PRODUCTCATEGORYNAME" varchar, "PRODUCTFULLNAME" varchar, "PRODUCTID" int, "PRODUCTTYPEID" int, "PRODUCTTYPENAME" varchar, "REQUESTEDQTY" numeric, "SALESORDERID" int, "SALESORDERLINEID" int, "SALESORDERLINENOTEXT" varchar, "SHORTQTY" numeric, "STOCKTYPEID" int, "STOCKTYPENAME" varchar, "SUPPLIERID" int, "TRAFFICLIGHTID" int)
LANGUAGE sql STABLE AS $$
  SELECT m_clientid.accountmanageruid::int,
    m_clientid_accountmanageruid.displayname::varchar,
    m.clientid::int,
    m_clientid.clientname::varchar,
    coalesce(m_salesorderid.lastdispatchdatetime::date, m_salesorderid.scheduleddispatchdate)::date,
    m_salesorderid.orderstatusid::int,
    m.itemqty::numeric,
    m_salesorderid.orderdatetime::timestamp,
    ((SELECT s.orderstatusname FROM salesorderstatus s WHERE s.orderstatusid = m_salesorderid.orderstatusid))::varchar,
    m_productid.producerid::int,
    m_productid_producerid.producername::varchar,
    m_productid.productcategoryid::int,
    m_productid_productcategoryid.productcategoryname::varchar,
    (fn_productfullname(m_productid.productid))::varchar,
    m.productid::int,
    m.producttypeid::int,
    m_producttypeid.producttypename::varchar,
    m.requestedqty::numeric,
    m.salesorderid::int,
    m.salesorderlineid::int,
    ('SO' || m.salesorderid || '/' || m.salesorderlineid)::varchar,
    (greatest(coalesce(m.requestedqty, 0) - coalesce(m.itemqty, 0), 0))::numeric,
    m_salesorderid.stocktypeid::int,
    m_salesorderid_stocktypeid.stocktypename::varchar,
    m_productid_supplierpriceid.supplierid::int,
    (CASE WHEN m_salesorderid.orderstatusid = 8 THEN 3 WHEN m_salesorderid.orderstatusid IN (1, 9) THEN 2 ELSE 1 END)::int
  FROM salesorderline m
  LEFT JOIN client m_clientid ON m_clientid.clientid = m.clientid
  LEFT JOIN dbuser m_clientid_accountmanageruid ON m_clientid_accountmanageruid.dbuserid = m_clientid.accountmanageruid
  LEFT JOIN product m_productid ON m_productid.productid = m.productid
  LEFT JOIN producer m_productid_producerid ON m_productid_producerid.producerid = m_productid.producerid
  LEFT JOIN productcategory m_productid_productcategoryid ON m_productid_productcategoryid.productcategoryid = m_productid.productcategoryid
  LEFT JOIN supplierprice m_productid_supplierpriceid ON m_productid_supplierpriceid.supplierpriceid = m_productid.supplierpriceid
  LEFT JOIN producttype m_producttypeid ON m_producttypeid.producttypeid = m.producttypeid
  LEFT JOIN salesorder m_salesorderid ON m_salesorderid.salesorderid = m.salesorderid
  LEFT JOIN stocktype m_salesorderid_stocktypeid ON m_salesorderid_stocktypeid.stocktypeid = m_salesorderid.stocktypeid
  WHERE (p_orderdatefrom IS NULL OR m_salesorderid.orderdatetime >= p_orderdatefrom::date)
    AND (p_orderdateto IS NULL OR m_salesorderid.orderdatetime < p_orderdateto::date + 1)
    AND (p_accountmanageruid IS NULL OR m_clientid.accountmanageruid = p_accountmanageruid)
    AND (p_clientid IS NULL OR m.clientid = p_clientid)
    AND (p_productid IS NULL OR m.productid = p_productid)
    AND (p_stocktypeid IS NULL OR m_salesorderid.stocktypeid = p_stocktypeid)
    AND (p_filterorderstatusid IS NULL OR m_salesorderid.orderstatusid = p_filterorderstatusid)
    AND (p_dispatchdatefrom IS NULL OR coalesce(m_salesorderid.lastdispatchdatetime::date, m_salesorderid.scheduleddispatchdate) >= p_dispatchdatefrom::date)
    AND (p_dispatchdateto IS NULL OR coalesce(m_salesorderid.lastdispatchdatetime::date, m_salesorderid.scheduleddispatchdate) < p_dispatchdateto::date + 1)
    AND (p_producerid IS NULL OR m_productid.producerid = p_producerid)
    AND (p_productcategoryid IS NULL OR m_productid.productcategoryid = p_productcategoryid)
    AND (p_producttypeid IS NULL OR m.producttypeid = p_producttypeid)
    AND (p_supplierid IS NULL OR m_productid_supplierpriceid.supplierid = p_supplierid)
    AND coalesce(m.requestedqty, 0) > coalesce(m.itemqty, 0)
  ORDER BY m.salesorderlineid DESC
$$;

CREATE FUNCTION usp_getsalesorderline_vcislist(p_salesorderid int DEFAULT NULL)
RETURNS TABLE ("CASEPRICEEXCVAT" numeric, "DISPATCHROTATIONNO" varchar, "ITEMQTY" numeric, "PRODUCTFULLNAME" varchar, "SALESORDERID" int, "SALESORDERLINEID" int)
LANGUAGE sql STABLE AS $$
  SELECT (round(m.itemprice * m.batchsize / CASE WHEN m_salesorderid.stocktypeid = 1 THEN 1 + coalesce(m.vatrate, 0) ELSE 1 END, 2))::numeric,
    m.dispatchrotationno::varchar,
    m.itemqty::numeric,
    (fn_productfullname(m_productid.productid))::varchar,
    m.salesorderid::int,
    m.salesorderlineid::int
  FROM salesorderline m
  LEFT JOIN product m_productid ON m_productid.productid = m.productid
  LEFT JOIN salesorder m_salesorderid ON m_salesorderid.salesorderid = m.salesorderid
  WHERE (p_salesorderid IS NULL OR m.salesorderid = p_salesorderid)
  ORDER BY m.salesorderlineid DESC
$$;

CREATE FUNCTION usp_getstocklocation(p_dispatchlocationid int DEFAULT NULL, p_locationid int DEFAULT NULL)
RETURNS TABLE ("DISPATCHLOCATIONID" int, "LOCATIONID" int, "STOCKLOCATIONID" int, "STOCKLOCATIONNAME" varchar)
LANGUAGE sql STABLE AS $$
  SELECT coalesce(m.dispatchlocationid, m.locationid)::int,
    m.locationid::int,
    m.stocklocationid::int,
    m.stocklocationname::varchar
  FROM stocklocation m
  WHERE (p_dispatchlocationid IS NULL OR coalesce(m.dispatchlocationid, m.locationid) = p_dispatchlocationid)
    AND (p_locationid IS NULL OR m.locationid = p_locationid)
  ORDER BY m.stocklocationname
$$;

CREATE FUNCTION usp_getstocktakeitem_invalidcorrectionlist(p_productid int DEFAULT NULL, p_stocktakeid int DEFAULT NULL)
RETURNS TABLE ("INVALIDQTY" numeric, "ITEMCOSTPRICE" numeric, "PRODUCTFULLNAME" varchar, "PRODUCTID" int, "STOCKTAKEID" int, "TOTALCORRECTEDDUTYPAIDSTOCKQTY" numeric, "TOTALDUTYPAIDPURCHASEQTY" numeric, "TOTALDUTYPAIDSTOCKQTY" numeric, "TOTALITEMQTYDIFFERENCE" numeric)
LANGUAGE sql STABLE AS $$
  -- Unpurchased corrections: per product of the stocktake, a counted surplus that would take the duty paid
  -- stock above all the duty paid stock ever delivered (less returns). Once the stocktake is confirmed its
  -- correction is already in the stock.
  SELECT (x.stockqty + CASE WHEN x.isconfirmed THEN 0 ELSE x.diff END - x.purchaseqty)::numeric,
    x.itemcostprice::numeric,
    (fn_productfullname(x.productid))::varchar,
    x.productid::int,
    x.stocktakeid::int,
    (x.stockqty + CASE WHEN x.isconfirmed THEN 0 ELSE x.diff END)::numeric,
    x.purchaseqty::numeric,
    x.stockqty::numeric,
    x.diff::numeric
  FROM (SELECT m.stocktakeid, m.productid, max(m.itemcostprice) AS itemcostprice,
          sum(coalesce(m.actualitemqty, 0) - coalesce(m.expecteditemqty, 0)) FILTER (WHERE m.actualitemqty IS NOT NULL) AS diff,
          EXISTS (SELECT 1 FROM stocktake s WHERE s.stocktakeid = m.stocktakeid AND s.confirmeddatetime IS NOT NULL) AS isconfirmed,
          coalesce((SELECT sum(cs.stockqty) FROM currentstock cs WHERE cs.productid = m.productid AND cs.stocktypeid = 1), 0) AS stockqty,
          coalesce((SELECT sum(mv.itemqty) FROM movement mv WHERE mv.productid = m.productid AND mv.stocktypeid = 1 AND mv.movementtypeid IN (8, 15, 18, 29)), 0) AS purchaseqty
        FROM stocktakeitem m
        WHERE (p_productid IS NULL OR m.productid = p_productid)
          AND (p_stocktakeid IS NULL OR m.stocktakeid = p_stocktakeid)
        GROUP BY m.stocktakeid, m.productid) x
  WHERE x.diff > 0 AND x.stockqty + CASE WHEN x.isconfirmed THEN 0 ELSE x.diff END > x.purchaseqty
  ORDER BY fn_productfullname(x.productid)
$$;

CREATE FUNCTION usp_getstocktake(p_stocktakeid int DEFAULT NULL)
RETURNS TABLE ("ADDEDDATETIME" timestamp, "HASINVALIDCORRECTION" boolean, "ISUNCONFIRMED" boolean, "LOCATIONID" int, "STOCKTAKEID" int, "STOCKTAKEITEMCOUNT" int, "STOCKTAKEITEMTOTALCOUNT" int, "STOCKTAKEITEM_INVALIDCORRECTIONCOUNT" int, "STOCKTAKETYPEID" int, "SUBTITLETEXT" varchar)
LANGUAGE sql STABLE AS $$
  SELECT m.addeddatetime::timestamp,
    (EXISTS (SELECT 1 FROM usp_getstocktakeitem_invalidcorrectionlist(NULL, m.stocktakeid)))::boolean,
    coalesce((m.confirmeddatetime IS NULL), false)::boolean,
    m.locationid::int,
    m.stocktakeid::int,
    ((SELECT count(*) FROM stocktakeitem i WHERE i.stocktakeid = m.stocktakeid))::int,
    ((SELECT count(*) FROM usp_getstocktakeitem_totals(NULL, NULL, NULL, NULL, m.stocktakeid)))::int,
    ((SELECT count(*) FROM usp_getstocktakeitem_invalidcorrectionlist(NULL, m.stocktakeid)))::int,
    m.stocktaketypeid::int,
    ('ST' || m.stocktakeid)::varchar
  FROM stocktake m
  WHERE (p_stocktakeid IS NULL OR m.stocktakeid = p_stocktakeid)
  ORDER BY m.stocktakeid DESC
$$;

CREATE FUNCTION usp_getstocktake_list()
RETURNS TABLE ("ADDEDBYUSERDISPLAYNAME" varchar, "ADDEDDATETIME" timestamp, "CONFIRMEDBYUSERDISPLAYNAME" varchar, "CONFIRMEDDATETIME" timestamp, "COSTPRICEDIFFERENCE" numeric, "ISUNCONFIRMED" boolean, "LOCATIONID" int, "LOCATIONNAME" varchar, "STOCKTAKEID" int, "STOCKTAKETYPENAME" varchar, "TOTALCOSTPRICE" numeric, "TRAFFICLIGHTID" int)
LANGUAGE sql STABLE AS $$
  SELECT ((SELECT u.displayname FROM dbuser u WHERE u.dbuserid = m.addedbyuid))::varchar,
    m.addeddatetime::timestamp,
    ((SELECT u.displayname FROM dbuser u WHERE u.dbuserid = m.confirmedbyuid))::varchar,
    m.confirmeddatetime::timestamp,
    ((SELECT sum((coalesce(i.actualitemqty, i.expecteditemqty, 0) - coalesce(i.expecteditemqty, 0)) * i.itemcostprice) FROM stocktakeitem i WHERE i.stocktakeid = m.stocktakeid))::numeric,
    coalesce((m.confirmeddatetime IS NULL), false)::boolean,
    m.locationid::int,
    m_locationid.locationname::varchar,
    m.stocktakeid::int,
    m_stocktaketypeid.stocktaketypename::varchar,
    ((SELECT sum(coalesce(i.actualitemqty, 0) * i.itemcostprice) FROM stocktakeitem i WHERE i.stocktakeid = m.stocktakeid))::numeric,
    (CASE WHEN m.confirmeddatetime IS NULL THEN 2 ELSE 1 END)::int
  FROM stocktake m
  LEFT JOIN location m_locationid ON m_locationid.locationid = m.locationid
  LEFT JOIN stocktaketype m_stocktaketypeid ON m_stocktaketypeid.stocktaketypeid = m.stocktaketypeid
  ORDER BY m.stocktakeid DESC
$$;

CREATE FUNCTION usp_getstocktakeitem(p_stocktakeitemid int DEFAULT NULL)
RETURNS TABLE ("ACTUALITEMQTY" numeric, "LOCATIONID" int, "PRODUCTID" int, "STOCKLOCATIONID" int, "STOCKTAKEID" int, "STOCKTAKEITEMID" int)
LANGUAGE sql STABLE AS $$
  SELECT m.actualitemqty::numeric,
    m.locationid::int,
    m.productid::int,
    m.stocklocationid::int,
    m.stocktakeid::int,
    m.stocktakeitemid::int
  FROM stocktakeitem m
  WHERE (p_stocktakeitemid IS NULL OR m.stocktakeitemid = p_stocktakeitemid)
  ORDER BY m.stocktakeitemid DESC
$$;

CREATE FUNCTION usp_getstocktakeitem_list(p_dbsearchtext varchar DEFAULT NULL, p_countbyuid int DEFAULT NULL, p_isnotasplanned boolean DEFAULT NULL, p_isnotemptylocation boolean DEFAULT NULL, p_productid int DEFAULT NULL, p_stocklocationid int DEFAULT NULL, p_stocktakeid int DEFAULT NULL)
RETURNS TABLE ("ACTUALITEMQTY" numeric, "COSTPRICEDIFFERENCE" numeric, "COUNTBYINITIALS" varchar, "COUNTBYUID" int, "COUNTDATETIME" timestamp, "EXPECTEDITEMQTY" numeric, "ISNOTASPLANNED" boolean, "ISNOTEMPTYLOCATION" boolean, "ITEMCOSTPRICE" numeric, "ITEMQTYDIFFERENCE" numeric, "LINECOSTPRICE" numeric, "LOCATIONID" int, "PRODUCTFULLNAME" varchar, "PRODUCTID" int, "STOCKLOCATIONID" int, "STOCKLOCATIONNAME" varchar, "STOCKTAKEID" int, "STOCKTAKEITEMID" int, "TRAFFICLIGHTID" int)
LANGUAGE sql STABLE AS $$
  SELECT m.actualitemqty::numeric,
    (round((m.actualitemqty - coalesce(m.expecteditemqty, 0)) * m.itemcostprice, 2))::numeric,
    ((SELECT u.userinitials FROM dbuser u WHERE u.dbuserid = m.countbyuid))::varchar,
    m.countbyuid::int,
    m.countdatetime::timestamp,
    m.expecteditemqty::numeric,
    coalesce((coalesce(m.actualitemqty, 0) <> coalesce(m.expecteditemqty, 0)), false)::boolean,
    coalesce((coalesce(m.expecteditemqty, 0) <> 0 OR coalesce(m.actualitemqty, 0) <> 0), false)::boolean,
    m.itemcostprice::numeric,
    (m.actualitemqty - coalesce(m.expecteditemqty, 0))::numeric,
    (round(coalesce(m.actualitemqty, 0) * m.itemcostprice, 2))::numeric,
    m.locationid::int,
    (fn_productfullname(m_productid.productid))::varchar,
    m.productid::int,
    m.stocklocationid::int,
    m_stocklocationid.stocklocationname::varchar,
    m.stocktakeid::int,
    m.stocktakeitemid::int,
    (CASE WHEN m.actualitemqty IS NULL THEN 2 WHEN m.actualitemqty <> coalesce(m.expecteditemqty, 0) THEN 3 ELSE 1 END)::int
  FROM stocktakeitem m
  LEFT JOIN location m_locationid ON m_locationid.locationid = m.locationid
  LEFT JOIN supplier m_locationid_supplierid ON m_locationid_supplierid.supplierid = m_locationid.supplierid
  LEFT JOIN product m_productid ON m_productid.productid = m.productid
  LEFT JOIN stocklocation m_stocklocationid ON m_stocklocationid.stocklocationid = m.stocklocationid
  WHERE (p_dbsearchtext IS NULL OR concat_ws(' ', (fn_productfullname(m_productid.productid)), m_locationid_supplierid.suppliername, m_stocklocationid.stocklocationname) ILIKE '%' || p_dbsearchtext || '%')
    AND (p_countbyuid IS NULL OR m.countbyuid = p_countbyuid)
    AND (NOT coalesce(p_isnotasplanned, false) OR coalesce((coalesce(m.actualitemqty, 0) <> coalesce(m.expecteditemqty, 0)), false))
    AND (NOT coalesce(p_isnotemptylocation, false) OR coalesce((coalesce(m.expecteditemqty, 0) <> 0 OR coalesce(m.actualitemqty, 0) <> 0), false))
    AND (p_productid IS NULL OR m.productid = p_productid)
    AND (p_stocklocationid IS NULL OR m.stocklocationid = p_stocklocationid)
    AND (p_stocktakeid IS NULL OR m.stocktakeid = p_stocktakeid)
  ORDER BY m.stocktakeitemid DESC
$$;

CREATE FUNCTION usp_getstocktakeitem_totals(p_dbsearchtext varchar DEFAULT NULL, p_isnotasplanned boolean DEFAULT NULL, p_isnotemptylocation boolean DEFAULT NULL, p_productid int DEFAULT NULL, p_stocktakeid int DEFAULT NULL)
RETURNS TABLE ("ACTUALITEMQTY" numeric, "COSTPRICEDIFFERENCE" numeric, "EXPECTEDITEMQTY" numeric, "ISNOTASPLANNED" boolean, "ISNOTEMPTYLOCATION" boolean, "ITEMCOSTPRICE" numeric, "ITEMQTYDIFFERENCE" numeric, "LINECOSTPRICE" numeric, "PRODUCTFULLNAME" varchar, "PRODUCTID" int, "STOCKTAKEID" int, "TRAFFICLIGHTID" int)
LANGUAGE sql STABLE AS $$
  SELECT sum(m.actualitemqty)::numeric,
    sum(round((m.actualitemqty - coalesce(m.expecteditemqty, 0)) * m.itemcostprice, 2))::numeric,
    sum(m.expecteditemqty)::numeric,
    coalesce((sum(coalesce(m.actualitemqty, 0)) <> sum(coalesce(m.expecteditemqty, 0))), false)::boolean,
    coalesce((sum(coalesce(m.expecteditemqty, 0)) <> 0 OR sum(coalesce(m.actualitemqty, 0)) <> 0), false)::boolean,
    max(m.itemcostprice)::numeric,
    sum(m.actualitemqty - coalesce(m.expecteditemqty, 0))::numeric,
    sum(round(coalesce(m.actualitemqty, 0) * m.itemcostprice, 2))::numeric,
    (fn_productfullname(m.productid))::varchar,
    m.productid::int,
    m.stocktakeid::int,
    (CASE WHEN sum(m.actualitemqty) IS NULL THEN 2 WHEN sum(m.actualitemqty - coalesce(m.expecteditemqty, 0)) <> 0 THEN 3 ELSE 1 END)::int
  FROM stocktakeitem m
  LEFT JOIN location m_locationid ON m_locationid.locationid = m.locationid
  LEFT JOIN supplier m_locationid_supplierid ON m_locationid_supplierid.supplierid = m_locationid.supplierid
  LEFT JOIN product m_productid ON m_productid.productid = m.productid
  LEFT JOIN stocklocation m_stocklocationid ON m_stocklocationid.stocklocationid = m.stocklocationid
  WHERE (p_dbsearchtext IS NULL OR concat_ws(' ', (fn_productfullname(m_productid.productid)), m_locationid_supplierid.suppliername, m_stocklocationid.stocklocationname) ILIKE '%' || p_dbsearchtext || '%')
    AND (NOT coalesce(p_isnotasplanned, false) OR coalesce((coalesce(m.actualitemqty, 0) <> coalesce(m.expecteditemqty, 0)), false))
    AND (NOT coalesce(p_isnotemptylocation, false) OR coalesce((coalesce(m.expecteditemqty, 0) <> 0 OR coalesce(m.actualitemqty, 0) <> 0), false))
    AND (p_productid IS NULL OR m.productid = p_productid)
    AND (p_stocktakeid IS NULL OR m.stocktakeid = p_stocktakeid)
  GROUP BY m.stocktakeid, m.productid
  ORDER BY max(m.stocktakeitemid) DESC
$$;

CREATE FUNCTION usp_getstocktarget(p_stocktargetid int DEFAULT NULL)
RETURNS TABLE ("DAYSSINCELASTSALE" int, "DEFAULTSTOCKLOCATIONID" int, "LAST90DAYSALESQTY" numeric, "LOCATIONID" int, "MAXQTY" numeric, "MINQTY" numeric, "PRODUCTID" int, "ROWVERSIONID" bigint, "SALESDAYS" int, "STOCKQTY" numeric, "STOCKTARGETID" int)
LANGUAGE sql STABLE AS $$
  SELECT ((SELECT current_date - max(s.invoicedate) FROM salesorderline l JOIN salesorder s ON s.salesorderid = l.salesorderid WHERE l.productid = m.productid AND s.dispatchlocationid = m.locationid AND s.orderstatusid IN (4, 5, 6, 7)))::int,
    m.defaultstocklocationid::int,
    ((SELECT sum(l.itemqty) FROM salesorderline l JOIN salesorder s ON s.salesorderid = l.salesorderid WHERE l.productid = m.productid AND s.dispatchlocationid = m.locationid AND s.orderstatusid IN (4, 5, 6, 7) AND s.invoicedate >= current_date - 90))::numeric,
    m.locationid::int,
    m.maxqty::numeric,
    m.minqty::numeric,
    m.productid::int,
    m.rowversionid::bigint,
    (90)::int,
    ((SELECT sum(cs.stockqty) FROM currentstock cs JOIN stocklocation sl ON sl.stocklocationid = cs.stocklocationid WHERE cs.productid = m.productid AND sl.locationid = m.locationid AND cs.clientid IS NULL))::numeric,
    m.stocktargetid::int
  FROM stocktarget m
  WHERE (p_stocktargetid IS NULL OR m.stocktargetid = p_stocktargetid)
  ORDER BY m.stocktargetid DESC
$$;

CREATE FUNCTION usp_getstocktarget_list(p_dbsearchtext varchar DEFAULT NULL, p_defaultstocklocationid int DEFAULT NULL, p_locationid int DEFAULT NULL, p_producerid int DEFAULT NULL, p_productid int DEFAULT NULL, p_supplierid int DEFAULT NULL)
RETURNS TABLE ("DAYSSINCELASTSALE" varchar, "DEFAULTSTOCKLOCATIONID" int, "DEFAULTSTOCKLOCATIONNAME" varchar, "LAST90DAYSALESQTY" numeric, "LOCATIONID" int, "LOCATIONNAME" varchar, "MAXQTY" numeric, "MINQTY" numeric, "PRODUCERID" int, "PRODUCTFULLNAME" varchar, "PRODUCTID" int, "SALESDAYS" int, "STOCKQTY" numeric, "STOCKTARGETID" int, "SUPPLIERID" int, "TRAFFICLIGHTID" int)
LANGUAGE sql STABLE AS $$
  SELECT ((SELECT current_date - max(s.invoicedate) FROM salesorderline l JOIN salesorder s ON s.salesorderid = l.salesorderid WHERE l.productid = m.productid AND s.dispatchlocationid = m.locationid AND s.orderstatusid IN (4, 5, 6, 7)))::varchar,
    m.defaultstocklocationid::int,
    m_defaultstocklocationid.stocklocationname::varchar,
    ((SELECT sum(l.itemqty) FROM salesorderline l JOIN salesorder s ON s.salesorderid = l.salesorderid WHERE l.productid = m.productid AND s.dispatchlocationid = m.locationid AND s.orderstatusid IN (4, 5, 6, 7) AND s.invoicedate >= current_date - 90))::numeric,
    m.locationid::int,
    m_locationid.locationname::varchar,
    m.maxqty::numeric,
    m.minqty::numeric,
    m_productid.producerid::int,
    (fn_productfullname(m_productid.productid))::varchar,
    m.productid::int,
    (90)::int,
    ((SELECT sum(cs.stockqty) FROM currentstock cs JOIN stocklocation sl ON sl.stocklocationid = cs.stocklocationid WHERE cs.productid = m.productid AND sl.locationid = m.locationid AND cs.clientid IS NULL))::numeric,
    m.stocktargetid::int,
    m_productid_supplierpriceid.supplierid::int,
    (CASE WHEN coalesce((SELECT sum(cs.stockqty) FROM currentstock cs JOIN stocklocation sl ON sl.stocklocationid = cs.stocklocationid WHERE cs.productid = m.productid AND sl.locationid = m.locationid AND cs.clientid IS NULL), 0) < coalesce(m.minqty, 0) THEN 3 ELSE 1 END)::int
  FROM stocktarget m
  LEFT JOIN stocklocation m_defaultstocklocationid ON m_defaultstocklocationid.stocklocationid = m.defaultstocklocationid
  LEFT JOIN location m_locationid ON m_locationid.locationid = m.locationid
  LEFT JOIN product m_productid ON m_productid.productid = m.productid
  LEFT JOIN supplierprice m_productid_supplierpriceid ON m_productid_supplierpriceid.supplierpriceid = m_productid.supplierpriceid
  LEFT JOIN supplier m_productid_supplierpriceid_supplierid ON m_productid_supplierpriceid_supplierid.supplierid = m_productid_supplierpriceid.supplierid
  WHERE (p_dbsearchtext IS NULL OR concat_ws(' ', (fn_productfullname(m_productid.productid)), m_productid_supplierpriceid_supplierid.suppliername) ILIKE '%' || p_dbsearchtext || '%')
    AND (p_defaultstocklocationid IS NULL OR m.defaultstocklocationid = p_defaultstocklocationid)
    AND (p_locationid IS NULL OR m.locationid = p_locationid)
    AND (p_producerid IS NULL OR m_productid.producerid = p_producerid)
    AND (p_productid IS NULL OR m.productid = p_productid)
    AND (p_supplierid IS NULL OR m_productid_supplierpriceid.supplierid = p_supplierid)
  ORDER BY m.stocktargetid DESC
$$;

CREATE FUNCTION usp_getsupplier(p_supplierid int DEFAULT NULL)
RETURNS TABLE ("ADDRESS1" varchar, "ADDRESS2" varchar, "ADDRESS3" varchar, "AWRSCODE" varchar, "BANKACCOUNTNO" varchar, "BANKADDRESS" varchar, "BANKNAME" varchar, "BANKSORTCODE" varchar, "CLIENTID" int, "CONTACTCOUNT" int, "CONTACTLOGCOUNT" int, "COUNTRY" varchar, "CURRENCYCODE" varchar, "CURRENCYID" int, "ISACTIVE" boolean, "MAINADDRESSID" int, "NOTES" varchar, "OPERATIONCOUNTRYID" int, "POSTCODE" varchar, "SAGEREF" varchar, "SUPPLIERID" int, "SUPPLIERNAME" varchar, "SUPPLIERSHORTNAME" varchar, "SUPPLIERTYPEID" int, "TOWN" varchar, "VATCOUNTRYID" int, "VATNO" varchar)
LANGUAGE sql STABLE AS $$
  SELECT ((SELECT a.address1 FROM address a WHERE a.addressid = m.mainaddressid))::varchar,
    ((SELECT a.address2 FROM address a WHERE a.addressid = m.mainaddressid))::varchar,
    ((SELECT a.address3 FROM address a WHERE a.addressid = m.mainaddressid))::varchar,
    m.awrscode::varchar,
    m.bankaccountno::varchar,
    m.bankaddress::varchar,
    m.bankname::varchar,
    m.banksortcode::varchar,
    m.clientid::int,
    ((SELECT count(*) FROM contact k WHERE k.supplierid = m.supplierid))::int,
    ((SELECT count(*) FROM contactlog k WHERE k.supplierid = m.supplierid))::int,
    ((SELECT a.country FROM address a WHERE a.addressid = m.mainaddressid))::varchar,
    m_currencyid.currencycode::varchar,
    m.currencyid::int,
    coalesce(m.isactive, false)::boolean,
    m.mainaddressid::int,
    m.notes::varchar,
    m.operationcountryid::int,
    ((SELECT a.postcode FROM address a WHERE a.addressid = m.mainaddressid))::varchar,
    fn_sage_supplierref(m.supplierid)::varchar,
    m.supplierid::int,
    m.suppliername::varchar,
    m.suppliershortname::varchar,
    m.suppliertypeid::int,
    ((SELECT a.town FROM address a WHERE a.addressid = m.mainaddressid))::varchar,
    m.vatcountryid::int,
    m.vatno::varchar
  FROM supplier m
  LEFT JOIN currency m_currencyid ON m_currencyid.currencyid = m.currencyid
  WHERE (p_supplierid IS NULL OR m.supplierid = p_supplierid)
  ORDER BY m.suppliername
$$;

CREATE FUNCTION usp_getsupplier_list(p_dbsearchtext varchar DEFAULT NULL, p_isactive boolean DEFAULT NULL, p_suppliertypeid int DEFAULT NULL, p_currencyid int DEFAULT NULL)
RETURNS TABLE ("AWRSCODE" varchar, "CURRENCYCODE" varchar, "CURRENCYID" int, "ISACTIVE" boolean, "SHORTADDRESSTEXT" varchar, "SUPPLIERID" int, "SUPPLIERNAME" varchar, "SUPPLIERTYPEID" int, "SUPPLIERTYPENAME" varchar)
LANGUAGE sql STABLE AS $$
  SELECT m.awrscode::varchar,
    m_currencyid.currencycode::varchar,
    m.currencyid::int,
    coalesce(m.isactive, false)::boolean,
    ((SELECT concat_ws(', ', a.address1, a.town, a.postcode) FROM address a WHERE a.addressid = m.mainaddressid))::varchar,
    m.supplierid::int,
    m.suppliername::varchar,
    m.suppliertypeid::int,
    m_suppliertypeid.suppliertypename::varchar
  FROM supplier m
  LEFT JOIN client m_clientid ON m_clientid.clientid = m.clientid
  LEFT JOIN currency m_currencyid ON m_currencyid.currencyid = m.currencyid
  LEFT JOIN suppliertype m_suppliertypeid ON m_suppliertypeid.suppliertypeid = m.suppliertypeid
  WHERE (p_dbsearchtext IS NULL OR concat_ws(' ', m.awrscode, m.bankaccountno, m.bankname, m.banksortcode, m.suppliername, m.suppliershortname, m.vatno, m_clientid.clientname) ILIKE '%' || p_dbsearchtext || '%')
    AND (NOT coalesce(p_isactive, false) OR coalesce(m.isactive, false))
    AND (p_suppliertypeid IS NULL OR m.suppliertypeid = p_suppliertypeid)
    AND (p_currencyid IS NULL OR m.currencyid = p_currencyid)
  ORDER BY m.suppliername
$$;

CREATE FUNCTION usp_getsupplier_search(p_dbsearchtext varchar DEFAULT NULL, p_isactive boolean DEFAULT NULL, p_supplierid int DEFAULT NULL)
RETURNS TABLE ("ISACTIVE" boolean, "SUPPLIERID" int, "SUPPLIERNAME" varchar, "SUPPLIERTYPENAME" varchar)
LANGUAGE sql STABLE AS $$
  SELECT coalesce(m.isactive, false)::boolean,
    m.supplierid::int,
    m.suppliername::varchar,
    m_suppliertypeid.suppliertypename::varchar
  FROM supplier m
  LEFT JOIN client m_clientid ON m_clientid.clientid = m.clientid
  LEFT JOIN suppliertype m_suppliertypeid ON m_suppliertypeid.suppliertypeid = m.suppliertypeid
  WHERE (p_dbsearchtext IS NULL OR concat_ws(' ', m.awrscode, m.bankaccountno, m.bankname, m.banksortcode, m.suppliername, m.suppliershortname, m.vatno, m_clientid.clientname) ILIKE '%' || p_dbsearchtext || '%')
    AND (NOT coalesce(p_isactive, false) OR coalesce(m.isactive, false))
    AND (p_supplierid IS NULL OR m.supplierid = p_supplierid)
  ORDER BY m.suppliername
$$;

CREATE FUNCTION usp_getsupplier_simplelist(p_isactive boolean DEFAULT NULL)
RETURNS TABLE ("SUPPLIERID" int, "SUPPLIERNAME" varchar)
LANGUAGE sql STABLE AS $$
  SELECT m.supplierid::int,
    m.suppliername::varchar
  FROM supplier m
  WHERE (NOT coalesce(p_isactive, false) OR coalesce(m.isactive, false))
  ORDER BY m.suppliername
$$;

CREATE FUNCTION usp_getsupplierinvoice(p_datefrom timestamp DEFAULT NULL, p_dateto timestamp DEFAULT NULL, p_dbsearchtext varchar DEFAULT NULL, p_currencyid int DEFAULT NULL, p_invoiceid int DEFAULT NULL, p_supplierid int DEFAULT NULL)
RETURNS TABLE ("CURRENCYCODE" varchar, "CURRENCYID" int, "INVOICEDATE" date, "INVOICEID" int, "INVOICENO" varchar, "NOTES" varchar, "SUPPLIERID" int, "SUPPLIERNAME" varchar, "TOTALEXCVAT" numeric, "TOTALINCVAT" numeric, "TOTALVAT" numeric)
LANGUAGE sql STABLE AS $$
  SELECT ((SELECT c.currencycode FROM currency c WHERE c.currencyid = m.currencyid))::varchar,
    m.currencyid::int,
    m.invoicedate::date,
    m.invoiceid::int,
    m.invoiceno::varchar,
    m.notes::varchar,
    m.supplierid::int,
    m_supplierid.suppliername::varchar,
    m.totalexcvat::numeric,
    m.totalincvat::numeric,
    m.totalvat::numeric
  FROM supplierinvoice m
  LEFT JOIN supplier m_supplierid ON m_supplierid.supplierid = m.supplierid
  LEFT JOIN client m_supplierid_clientid ON m_supplierid_clientid.clientid = m_supplierid.clientid
  WHERE (p_datefrom IS NULL OR m.invoicedate >= p_datefrom::date)
    AND (p_dateto IS NULL OR m.invoicedate <= p_dateto::date)
    AND (p_dbsearchtext IS NULL OR concat_ws(' ', m.invoiceno, m_supplierid.suppliername, m_supplierid_clientid.clientname) ILIKE '%' || p_dbsearchtext || '%')
    AND (p_currencyid IS NULL OR m.currencyid = p_currencyid)
    AND (p_invoiceid IS NULL OR m.invoiceid = p_invoiceid)
    AND (p_supplierid IS NULL OR m.supplierid = p_supplierid)
  ORDER BY m.supplierinvoiceid DESC
$$;

CREATE FUNCTION usp_getsupplierinvoice_balance(p_dbsearchtext varchar DEFAULT NULL, p_isnotreconcilled boolean DEFAULT NULL, p_supplierid int DEFAULT NULL, p_suppliertypeid int DEFAULT NULL, p_isactive boolean DEFAULT NULL, p_lastunallocatedpurchaseorderdatefrom timestamp DEFAULT NULL, p_lastunallocatedpurchaseorderdateto timestamp DEFAULT NULL)
RETURNS TABLE ("CURRENCYCODE" varchar, "ISACTIVE" boolean, "ISNOTRECONCILLED" boolean, "LASTPURCHASEORDERDATE" date, "LASTUNALLOCATEDPURCHASEORDERDATE" date, "SUPPLIERBALANCE" numeric, "SUPPLIERID" int, "SUPPLIERNAME" varchar, "SUPPLIERTYPEID" int, "SUPPLIERTYPENAME" varchar, "UNALLOCATEDINVOICEAMT" numeric, "UNALLOCATEDORDERAMT" numeric)
LANGUAGE sql STABLE AS $$
  SELECT m_currencyid.currencycode::varchar,
    coalesce(m.isactive, false)::boolean,
    coalesce(((coalesce((SELECT sum(coalesce(o.totalinccreditexcvat, 0) - coalesce((SELECT sum(r.allocatedamt) FROM supplierinvoicereconciliation r WHERE r.purchaseorderid = o.purchaseorderid), 0)) FROM purchaseorder o WHERE o.supplierid = m.supplierid AND o.orderstatusid IN (4, 5, 6, 7, 10) AND (NOT EXISTS (SELECT 1 FROM supplierinvoicereconciliation r WHERE r.purchaseorderid = o.purchaseorderid) OR coalesce(o.totalinccreditexcvat, 0) <> coalesce((SELECT sum(r.allocatedamt) FROM supplierinvoicereconciliation r WHERE r.purchaseorderid = o.purchaseorderid), 0))), 0)) <> 0 OR (coalesce((SELECT sum(coalesce(si.totalexcvat, 0) - coalesce((SELECT sum(r.allocatedamt) FROM supplierinvoicereconciliation r WHERE r.invoiceid = si.invoiceid), 0)) FROM supplierinvoice si WHERE si.supplierid = m.supplierid), 0)) <> 0), false)::boolean,
    ((SELECT max(o.orderdatetime) FROM purchaseorder o WHERE o.supplierid = m.supplierid AND o.orderstatusid <> 8))::date,
    ((SELECT max(o.orderdatetime) FROM purchaseorder o WHERE o.supplierid = m.supplierid AND o.orderstatusid IN (4, 5, 6, 7, 10) AND (NOT EXISTS (SELECT 1 FROM supplierinvoicereconciliation r WHERE r.purchaseorderid = o.purchaseorderid) OR coalesce(o.totalinccreditexcvat, 0) <> coalesce((SELECT sum(r.allocatedamt) FROM supplierinvoicereconciliation r WHERE r.purchaseorderid = o.purchaseorderid), 0))))::date,
    (coalesce((SELECT sum(coalesce(o.totalinccreditexcvat, 0) - coalesce((SELECT sum(r.allocatedamt) FROM supplierinvoicereconciliation r WHERE r.purchaseorderid = o.purchaseorderid), 0)) FROM purchaseorder o WHERE o.supplierid = m.supplierid AND o.orderstatusid IN (4, 5, 6, 7, 10) AND (NOT EXISTS (SELECT 1 FROM supplierinvoicereconciliation r WHERE r.purchaseorderid = o.purchaseorderid) OR coalesce(o.totalinccreditexcvat, 0) <> coalesce((SELECT sum(r.allocatedamt) FROM supplierinvoicereconciliation r WHERE r.purchaseorderid = o.purchaseorderid), 0))), 0) - coalesce((SELECT sum(coalesce(si.totalexcvat, 0) - coalesce((SELECT sum(r.allocatedamt) FROM supplierinvoicereconciliation r WHERE r.invoiceid = si.invoiceid), 0)) FROM supplierinvoice si WHERE si.supplierid = m.supplierid), 0))::numeric,
    m.supplierid::int,
    m.suppliername::varchar,
    m.suppliertypeid::int,
    m_suppliertypeid.suppliertypename::varchar,
    (coalesce((SELECT sum(coalesce(si.totalexcvat, 0) - coalesce((SELECT sum(r.allocatedamt) FROM supplierinvoicereconciliation r WHERE r.invoiceid = si.invoiceid), 0)) FROM supplierinvoice si WHERE si.supplierid = m.supplierid), 0))::numeric,
    (coalesce((SELECT sum(coalesce(o.totalinccreditexcvat, 0) - coalesce((SELECT sum(r.allocatedamt) FROM supplierinvoicereconciliation r WHERE r.purchaseorderid = o.purchaseorderid), 0)) FROM purchaseorder o WHERE o.supplierid = m.supplierid AND o.orderstatusid IN (4, 5, 6, 7, 10) AND (NOT EXISTS (SELECT 1 FROM supplierinvoicereconciliation r WHERE r.purchaseorderid = o.purchaseorderid) OR coalesce(o.totalinccreditexcvat, 0) <> coalesce((SELECT sum(r.allocatedamt) FROM supplierinvoicereconciliation r WHERE r.purchaseorderid = o.purchaseorderid), 0))), 0))::numeric
  FROM supplier m
  LEFT JOIN client m_clientid ON m_clientid.clientid = m.clientid
  LEFT JOIN currency m_currencyid ON m_currencyid.currencyid = m.currencyid
  LEFT JOIN suppliertype m_suppliertypeid ON m_suppliertypeid.suppliertypeid = m.suppliertypeid
  WHERE (p_dbsearchtext IS NULL OR concat_ws(' ', m.awrscode, m.bankaccountno, m.bankname, m.banksortcode, m.suppliername, m.suppliershortname, m.vatno, m_clientid.clientname) ILIKE '%' || p_dbsearchtext || '%')
    AND (NOT coalesce(p_isnotreconcilled, false) OR coalesce(((coalesce((SELECT sum(coalesce(o.totalinccreditexcvat, 0) - coalesce((SELECT sum(r.allocatedamt) FROM supplierinvoicereconciliation r WHERE r.purchaseorderid = o.purchaseorderid), 0)) FROM purchaseorder o WHERE o.supplierid = m.supplierid AND o.orderstatusid IN (4, 5, 6, 7, 10) AND (NOT EXISTS (SELECT 1 FROM supplierinvoicereconciliation r WHERE r.purchaseorderid = o.purchaseorderid) OR coalesce(o.totalinccreditexcvat, 0) <> coalesce((SELECT sum(r.allocatedamt) FROM supplierinvoicereconciliation r WHERE r.purchaseorderid = o.purchaseorderid), 0))), 0)) <> 0 OR (coalesce((SELECT sum(coalesce(si.totalexcvat, 0) - coalesce((SELECT sum(r.allocatedamt) FROM supplierinvoicereconciliation r WHERE r.invoiceid = si.invoiceid), 0)) FROM supplierinvoice si WHERE si.supplierid = m.supplierid), 0)) <> 0), false))
    AND (p_supplierid IS NULL OR m.supplierid = p_supplierid)
    AND (p_suppliertypeid IS NULL OR m.suppliertypeid = p_suppliertypeid)
    AND (NOT coalesce(p_isactive, false) OR coalesce(m.isactive, false))
    AND (p_lastunallocatedpurchaseorderdatefrom IS NULL OR ((SELECT max(o.orderdatetime) FROM purchaseorder o WHERE o.supplierid = m.supplierid AND o.orderstatusid IN (4, 5, 6, 7, 10) AND (NOT EXISTS (SELECT 1 FROM supplierinvoicereconciliation r WHERE r.purchaseorderid = o.purchaseorderid) OR coalesce(o.totalinccreditexcvat, 0) <> coalesce((SELECT sum(r.allocatedamt) FROM supplierinvoicereconciliation r WHERE r.purchaseorderid = o.purchaseorderid), 0)))) >= p_lastunallocatedpurchaseorderdatefrom::date)
    AND (p_lastunallocatedpurchaseorderdateto IS NULL OR ((SELECT max(o.orderdatetime) FROM purchaseorder o WHERE o.supplierid = m.supplierid AND o.orderstatusid IN (4, 5, 6, 7, 10) AND (NOT EXISTS (SELECT 1 FROM supplierinvoicereconciliation r WHERE r.purchaseorderid = o.purchaseorderid) OR coalesce(o.totalinccreditexcvat, 0) <> coalesce((SELECT sum(r.allocatedamt) FROM supplierinvoicereconciliation r WHERE r.purchaseorderid = o.purchaseorderid), 0)))) < p_lastunallocatedpurchaseorderdateto::date + 1)
  ORDER BY m.suppliername
$$;

CREATE FUNCTION usp_getsupplierinvoice_unallocated(p_supplierid int DEFAULT NULL)
RETURNS TABLE ("CURRENCYCODE" varchar, "INVOICEDATE" date, "INVOICEID" int, "INVOICENO" varchar, "ISSELECTED" boolean, "SUPPLIERID" int, "TOTALALLOCATEDAMT" numeric, "TOTALEXCVAT" numeric, "TOTALUNALLOCATEDAMT" numeric)
LANGUAGE sql STABLE AS $$
  SELECT ((SELECT c.currencycode FROM currency c WHERE c.currencyid = m.currencyid))::varchar,
    m.invoicedate::date,
    m.invoiceid::int,
    m.invoiceno::varchar,
    coalesce((false), false)::boolean,
    m.supplierid::int,
    (coalesce((SELECT sum(r.allocatedamt) FROM supplierinvoicereconciliation r WHERE r.invoiceid = m.invoiceid), 0))::numeric,
    m.totalexcvat::numeric,
    (coalesce(m.totalexcvat, 0) - coalesce((SELECT sum(r.allocatedamt) FROM supplierinvoicereconciliation r WHERE r.invoiceid = m.invoiceid), 0))::numeric
  FROM supplierinvoice m
  WHERE (p_supplierid IS NULL OR m.supplierid = p_supplierid)
    AND coalesce(m.totalexcvat, 0) <> coalesce((SELECT sum(r.allocatedamt) FROM supplierinvoicereconciliation r WHERE r.invoiceid = m.invoiceid), 0)
  ORDER BY m.supplierinvoiceid DESC
$$;

CREATE FUNCTION usp_getsupplierinvoicereconciliation(p_datefrom timestamp DEFAULT NULL, p_dateto timestamp DEFAULT NULL, p_purchaseorderid int DEFAULT NULL, p_supplierid int DEFAULT NULL)
RETURNS TABLE ("ALLOCATEDAMT" numeric, "CURRENCYCODE" varchar, "INVOICEDATE" date, "INVOICEID" int, "INVOICENO" varchar, "ORDERDATETIME" timestamp, "PURCHASEORDERID" int, "PURCHASEORDERNO" int, "SUPPLIERID" int, "SUPPLIERNAME" varchar, "TOTALEXCVAT" numeric, "TOTALINCVAT" numeric, "TOTALVAT" numeric)
LANGUAGE sql STABLE AS $$
  SELECT m.allocatedamt::numeric,
    ((SELECT c.currencycode FROM supplierinvoice si JOIN currency c ON c.currencyid = si.currencyid WHERE si.invoiceid = m.invoiceid))::varchar,
    ((SELECT si.invoicedate FROM supplierinvoice si WHERE si.invoiceid = m.invoiceid))::date,
    m.invoiceid::int,
    ((SELECT si.invoiceno FROM supplierinvoice si WHERE si.invoiceid = m.invoiceid))::varchar,
    m_purchaseorderid.orderdatetime::timestamp,
    m.purchaseorderid::int,
    (m_purchaseorderid.purchaseorderid)::int,
    m.supplierid::int,
    m_supplierid.suppliername::varchar,
    ((SELECT si.totalexcvat FROM supplierinvoice si WHERE si.invoiceid = m.invoiceid))::numeric,
    ((SELECT si.totalincvat FROM supplierinvoice si WHERE si.invoiceid = m.invoiceid))::numeric,
    ((SELECT si.totalvat FROM supplierinvoice si WHERE si.invoiceid = m.invoiceid))::numeric
  FROM supplierinvoicereconciliation m
  LEFT JOIN purchaseorder m_purchaseorderid ON m_purchaseorderid.purchaseorderid = m.purchaseorderid
  LEFT JOIN supplier m_supplierid ON m_supplierid.supplierid = m.supplierid
  WHERE (p_datefrom IS NULL OR m_purchaseorderid.orderdatetime >= p_datefrom::date)
    AND (p_dateto IS NULL OR m_purchaseorderid.orderdatetime < p_dateto::date + 1)
    AND (p_purchaseorderid IS NULL OR m.purchaseorderid = p_purchaseorderid)
    AND (p_supplierid IS NULL OR m.supplierid = p_supplierid)
  ORDER BY m.supplierinvoicereconciliationid DESC
$$;

CREATE FUNCTION usp_getsupplierprice(p_supplierpriceid int DEFAULT NULL)
RETURNS TABLE ("BATCHPRICE" numeric, "BATCHSIZE" int, "CURRENCYCODE" varchar, "PRODUCTFULLNAME" varchar, "PRODUCTID" int, "PRODUCTVOLUME" numeric, "STOCKTYPEID" int, "SUPPLIERID" int, "SUPPLIERPRICEID" int, "SUPPLIERQUOTEID" int)
LANGUAGE sql STABLE AS $$
  SELECT m.batchprice::numeric,
    m.batchsize::int,
    m_supplierid_currencyid.currencycode::varchar,
    (fn_productfullname(m_productid.productid))::varchar,
    m.productid::int,
    m_productid.productvolume::numeric,
    m.stocktypeid::int,
    m.supplierid::int,
    m.supplierpriceid::int,
    m.supplierquoteid::int
  FROM supplierprice m
  LEFT JOIN product m_productid ON m_productid.productid = m.productid
  LEFT JOIN supplier m_supplierid ON m_supplierid.supplierid = m.supplierid
  LEFT JOIN currency m_supplierid_currencyid ON m_supplierid_currencyid.currencyid = m_supplierid.currencyid
  WHERE (p_supplierpriceid IS NULL OR m.supplierpriceid = p_supplierpriceid)
  ORDER BY m.supplierpriceid DESC
$$;

CREATE FUNCTION usp_getsupplierprice_invalidimport()
RETURNS TABLE ("BATCHSIZE" int, "CURRENCYCODE" varchar, "ERRORMESSAGE" varchar, "PRODUCTFULLNAME" varchar, "PRODUCTVOLUME" numeric, "ROWNO" int, "STOCKTYPENAME" varchar, "SUPPLIERNAME" varchar, "SUPPLIERPRICEID" int, "SUPPLIERQUOTENAME" varchar)
LANGUAGE sql STABLE AS $$
  SELECT m_supplierpriceid.batchsize::int,
    ((SELECT c.currencycode FROM currency c WHERE c.currencyid = m_supplierpriceid_supplierquoteid.currencyid))::varchar,
    m.errormessage::varchar,
    (fn_productfullname(m_supplierpriceid_productid.productid))::varchar,
    m_supplierpriceid_productid.productvolume::numeric,
    m.rowno::int,
    m_supplierpriceid_stocktypeid.stocktypename::varchar,
    m_supplierpriceid_supplierid.suppliername::varchar,
    m.supplierpriceid::int,
    m_supplierpriceid_supplierquoteid.supplierquotename::varchar
  FROM supplierpriceimport m
  LEFT JOIN supplierprice m_supplierpriceid ON m_supplierpriceid.supplierpriceid = m.supplierpriceid
  LEFT JOIN product m_supplierpriceid_productid ON m_supplierpriceid_productid.productid = m_supplierpriceid.productid
  LEFT JOIN stocktype m_supplierpriceid_stocktypeid ON m_supplierpriceid_stocktypeid.stocktypeid = m_supplierpriceid.stocktypeid
  LEFT JOIN supplier m_supplierpriceid_supplierid ON m_supplierpriceid_supplierid.supplierid = m_supplierpriceid.supplierid
  LEFT JOIN supplierquote m_supplierpriceid_supplierquoteid ON m_supplierpriceid_supplierquoteid.supplierquoteid = m_supplierpriceid.supplierquoteid
  WHERE NOT coalesce(m.isvalid, false)
  ORDER BY m.supplierpriceimportid DESC
$$;

CREATE FUNCTION usp_getsupplierprice_list(p_dbsearchtext varchar DEFAULT NULL, p_batchsize int DEFAULT NULL, p_isactive boolean DEFAULT NULL, p_producerid int DEFAULT NULL, p_productid int DEFAULT NULL, p_producttypeid int DEFAULT NULL, p_stocktypeid int DEFAULT NULL, p_supplierid int DEFAULT NULL, p_supplierquoteid int DEFAULT NULL)
RETURNS TABLE ("BATCHPRICE" numeric, "BATCHSIZE" int, "CURRENCYCODE" varchar, "ISACTIVE" boolean, "PRODUCERID" int, "PRODUCTFULLNAME" varchar, "PRODUCTID" int, "PRODUCTTYPEID" int, "PRODUCTVOLUME" numeric, "STOCKTYPEID" int, "STOCKTYPENAME" varchar, "SUPPLIERID" int, "SUPPLIERNAME" varchar, "SUPPLIERPRICEID" int, "SUPPLIERQUOTEID" int, "SUPPLIERQUOTENAME" varchar)
LANGUAGE sql STABLE AS $$
  SELECT m.batchprice::numeric,
    m.batchsize::int,
    m_supplierid_currencyid.currencycode::varchar,
    coalesce(m_productid.isactive, false)::boolean,
    m_productid.producerid::int,
    (fn_productfullname(m_productid.productid))::varchar,
    m.productid::int,
    m_productid.producttypeid::int,
    m_productid.productvolume::numeric,
    m.stocktypeid::int,
    m_stocktypeid.stocktypename::varchar,
    m.supplierid::int,
    m_supplierid.suppliername::varchar,
    m.supplierpriceid::int,
    m.supplierquoteid::int,
    m_supplierquoteid.supplierquotename::varchar
  FROM supplierprice m
  LEFT JOIN product m_productid ON m_productid.productid = m.productid
  LEFT JOIN stocktype m_stocktypeid ON m_stocktypeid.stocktypeid = m.stocktypeid
  LEFT JOIN supplier m_supplierid ON m_supplierid.supplierid = m.supplierid
  LEFT JOIN client m_supplierid_clientid ON m_supplierid_clientid.clientid = m_supplierid.clientid
  LEFT JOIN currency m_supplierid_currencyid ON m_supplierid_currencyid.currencyid = m_supplierid.currencyid
  LEFT JOIN supplierquote m_supplierquoteid ON m_supplierquoteid.supplierquoteid = m.supplierquoteid
  WHERE (p_dbsearchtext IS NULL OR concat_ws(' ', (fn_productfullname(m_productid.productid)), m_supplierid.suppliername, m_supplierid_clientid.clientname) ILIKE '%' || p_dbsearchtext || '%')
    AND (p_batchsize IS NULL OR m.batchsize = p_batchsize)
    AND (NOT coalesce(p_isactive, false) OR coalesce(m_productid.isactive, false))
    AND (p_producerid IS NULL OR m_productid.producerid = p_producerid)
    AND (p_productid IS NULL OR m.productid = p_productid)
    AND (p_producttypeid IS NULL OR m_productid.producttypeid = p_producttypeid)
    AND (p_stocktypeid IS NULL OR m.stocktypeid = p_stocktypeid)
    AND (p_supplierid IS NULL OR m.supplierid = p_supplierid)
    AND (p_supplierquoteid IS NULL OR m.supplierquoteid = p_supplierquoteid)
  ORDER BY m.supplierpriceid DESC
$$;

CREATE FUNCTION usp_getsupplierprice_simplelist(p_isactive boolean DEFAULT NULL, p_productid int DEFAULT NULL, p_stocktypeid int DEFAULT NULL, p_supplierid int DEFAULT NULL)
RETURNS TABLE ("BATCHPRICE" numeric, "BATCHSIZE" int, "ISACTIVE" boolean, "PRODUCTID" int, "STOCKTYPEID" int, "SUPPLIERID" int, "SUPPLIERPRICETEXT" varchar, "SUPPLIERQUOTEID" int)
LANGUAGE sql STABLE AS $$
  SELECT m.batchprice::numeric,
    m.batchsize::int,
    coalesce(m_productid.isactive, false)::boolean,
    m.productid::int,
    m.stocktypeid::int,
    m.supplierid::int,
    (concat_ws(': ', (SELECT q.supplierquotename FROM supplierquote q WHERE q.supplierquoteid = m.supplierquoteid), to_char(m.batchprice / nullif(m.batchsize, 0), 'FM999999990.00') || ' (' || m.batchsize || ' x ' || to_char(m.batchprice, 'FM999999990.00') || ')'))::varchar,
    m.supplierquoteid::int
  FROM supplierprice m
  LEFT JOIN product m_productid ON m_productid.productid = m.productid
  WHERE (NOT coalesce(p_isactive, false) OR coalesce(m_productid.isactive, false))
    AND (p_productid IS NULL OR m.productid = p_productid)
    AND (p_stocktypeid IS NULL OR m.stocktypeid = p_stocktypeid)
    AND (p_supplierid IS NULL OR m.supplierid = p_supplierid)
  ORDER BY m.supplierpriceid DESC
$$;

CREATE FUNCTION usp_getsupplierprice_validimport()
RETURNS TABLE ("BATCHPRICE" numeric, "BATCHSIZE" int, "CURRENCYCODE" varchar, "ERRORMESSAGE" varchar, "ISVALID" boolean, "PRODUCTFULLNAME" varchar, "PRODUCTVOLUME" numeric, "ROWNO" int, "STOCKTYPENAME" varchar, "SUPPLIERNAME" varchar, "SUPPLIERPRICEID" int, "SUPPLIERQUOTENAME" varchar)
LANGUAGE sql STABLE AS $$
  SELECT m.batchprice::numeric,
    m_supplierpriceid.batchsize::int,
    ((SELECT c.currencycode FROM currency c WHERE c.currencyid = m_supplierpriceid_supplierquoteid.currencyid))::varchar,
    m.errormessage::varchar,
    coalesce(m.isvalid, false)::boolean,
    (fn_productfullname(m_supplierpriceid_productid.productid))::varchar,
    m_supplierpriceid_productid.productvolume::numeric,
    m.rowno::int,
    m_supplierpriceid_stocktypeid.stocktypename::varchar,
    m_supplierpriceid_supplierid.suppliername::varchar,
    m.supplierpriceid::int,
    m_supplierpriceid_supplierquoteid.supplierquotename::varchar
  FROM supplierpriceimport m
  LEFT JOIN supplierprice m_supplierpriceid ON m_supplierpriceid.supplierpriceid = m.supplierpriceid
  LEFT JOIN product m_supplierpriceid_productid ON m_supplierpriceid_productid.productid = m_supplierpriceid.productid
  LEFT JOIN stocktype m_supplierpriceid_stocktypeid ON m_supplierpriceid_stocktypeid.stocktypeid = m_supplierpriceid.stocktypeid
  LEFT JOIN supplier m_supplierpriceid_supplierid ON m_supplierpriceid_supplierid.supplierid = m_supplierpriceid.supplierid
  LEFT JOIN supplierquote m_supplierpriceid_supplierquoteid ON m_supplierpriceid_supplierquoteid.supplierquoteid = m_supplierpriceid.supplierquoteid
  WHERE m.isvalid
  ORDER BY m.supplierpriceimportid DESC
$$;

CREATE FUNCTION usp_getsupplierquote(p_currencyid int DEFAULT NULL, p_isactive boolean DEFAULT NULL, p_stocktypeid int DEFAULT NULL, p_supplierid int DEFAULT NULL, p_supplierquoteid int DEFAULT NULL)
RETURNS TABLE ("CURRENCYCODE" varchar, "CURRENCYID" int, "ISACTIVE" boolean, "ISBONDED" boolean, "STOCKTYPEID" int, "STOCKTYPENAME" varchar, "SUPPLIERID" int, "SUPPLIERNAME" varchar, "SUPPLIERPRICECOUNT" int, "SUPPLIERQUOTEID" int, "SUPPLIERQUOTENAME" varchar)
LANGUAGE sql STABLE AS $$
  SELECT m_currencyid.currencycode::varchar,
    m.currencyid::int,
    coalesce(m.isactive, false)::boolean,
    coalesce((m.stocktypeid = 3), false)::boolean,
    m.stocktypeid::int,
    m_stocktypeid.stocktypename::varchar,
    m.supplierid::int,
    m_supplierid.suppliername::varchar,
    ((SELECT count(*) FROM supplierprice sp WHERE sp.supplierquoteid = m.supplierquoteid))::int,
    m.supplierquoteid::int,
    m.supplierquotename::varchar
  FROM supplierquote m
  LEFT JOIN currency m_currencyid ON m_currencyid.currencyid = m.currencyid
  LEFT JOIN stocktype m_stocktypeid ON m_stocktypeid.stocktypeid = m.stocktypeid
  LEFT JOIN supplier m_supplierid ON m_supplierid.supplierid = m.supplierid
  WHERE (p_currencyid IS NULL OR m.currencyid = p_currencyid)
    AND (NOT coalesce(p_isactive, false) OR coalesce(m.isactive, false))
    AND (p_stocktypeid IS NULL OR m.stocktypeid = p_stocktypeid)
    AND (p_supplierid IS NULL OR m.supplierid = p_supplierid)
    AND (p_supplierquoteid IS NULL OR m.supplierquoteid = p_supplierquoteid)
  ORDER BY m.supplierquotename
$$;

CREATE FUNCTION usp_getsuppliertype()
RETURNS TABLE ("SUPPLIERTYPEID" int, "SUPPLIERTYPENAME" varchar)
LANGUAGE sql STABLE AS $$
  SELECT m.suppliertypeid::int,
    m.suppliertypename::varchar
  FROM suppliertype m
  ORDER BY m.suppliertypename
$$;

CREATE FUNCTION usp_savesalesorder(p_clientid int DEFAULT NULL, p_defaultdiscpercent numeric DEFAULT NULL, p_deliveryexcvat numeric DEFAULT NULL, p_deliverylocationid int DEFAULT NULL, p_dispatchlocationid int DEFAULT NULL, p_invoiceduedate timestamp DEFAULT NULL, p_salebyuid int DEFAULT NULL, p_salelocationid int DEFAULT NULL, INOUT p_salesorderid int DEFAULT NULL, p_sellingclientid int DEFAULT NULL, p_stocktypeid int DEFAULT NULL, p_woocommerceid int DEFAULT NULL, p_woocommerceno int DEFAULT NULL, p_deliveryincvat numeric DEFAULT NULL, p_clientporef varchar DEFAULT NULL, p_invoiceaddressid int DEFAULT NULL, p_ordercontactid int DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF p_clientid IS NULL THEN
    RAISE EXCEPTION '*Please select a client';
  END IF;
  IF coalesce(p_salesorderid, 0) = 0 THEN
    INSERT INTO salesorder (clientid, defaultdiscpercent, deliveryexcvat, deliverylocationid, dispatchlocationid, invoiceduedate, salebyuid, salelocationid, sellingclientid, stocktypeid, woocommerceid, woocommerceno, deliveryincvat, clientporef, invoiceaddressid, deliveryaddressid, ordercontactid, addedbyuid)
    VALUES (p_clientid, coalesce(p_defaultdiscpercent, (SELECT discpercent * 100 FROM client WHERE clientid = p_clientid)), p_deliveryexcvat, p_deliverylocationid, p_dispatchlocationid, p_invoiceduedate::date, p_salebyuid, p_salelocationid, p_sellingclientid, p_stocktypeid, p_woocommerceid, p_woocommerceno, p_deliveryincvat, p_clientporef, coalesce(p_invoiceaddressid, fn_client_mainaddressid(p_clientid, false)), fn_client_mainaddressid(p_clientid, true), p_ordercontactid, fn_currentdbuserid()) RETURNING salesorderid INTO p_salesorderid;
  ELSE
    UPDATE salesorder SET clientid = p_clientid, defaultdiscpercent = p_defaultdiscpercent, deliveryexcvat = p_deliveryexcvat, deliverylocationid = p_deliverylocationid, dispatchlocationid = p_dispatchlocationid, invoiceduedate = p_invoiceduedate::date, salebyuid = p_salebyuid, salelocationid = p_salelocationid, sellingclientid = p_sellingclientid, stocktypeid = p_stocktypeid, woocommerceid = p_woocommerceid, woocommerceno = p_woocommerceno, deliveryincvat = p_deliveryincvat, clientporef = p_clientporef, invoiceaddressid = coalesce(p_invoiceaddressid, fn_client_mainaddressid(p_clientid, false)), ordercontactid = p_ordercontactid, updateddatetime = localtimestamp, updatedbyuid = fn_currentdbuserid()
    WHERE salesorderid = p_salesorderid;
    IF NOT FOUND THEN
      RAISE EXCEPTION '*The sales order no longer exists';
    END IF;
  END IF;
  -- The order keeps its client's type and that type's parent (1 Retail, 3 Trade), which its screens read.
  UPDATE salesorder s SET clienttypeid = c.clienttypeid, parentclienttypeid = t.parentclienttypeid
  FROM client c LEFT JOIN clienttype t ON t.clienttypeid = c.clienttypeid
  WHERE s.salesorderid = p_salesorderid AND c.clientid = s.clientid;
END $$;

CREATE FUNCTION usp_savesalesorder_delivery(p_deliverycontactid int DEFAULT NULL, p_giftmsg varchar DEFAULT NULL, p_personalmsg varchar DEFAULT NULL, p_picklistmsg varchar DEFAULT NULL, INOUT p_salesorderid int DEFAULT NULL, p_scheduleddispatchdate timestamp DEFAULT NULL, p_deliveryfirstname varchar DEFAULT NULL, p_deliverylastname varchar DEFAULT NULL, p_deliverymethodid int DEFAULT NULL, p_overridedeliverycost numeric DEFAULT NULL, p_deliveryaddressid int DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  UPDATE salesorder SET deliverycontactid = p_deliverycontactid, giftmsg = p_giftmsg, personalmsg = p_personalmsg, picklistmsg = p_picklistmsg, scheduleddispatchdate = p_scheduleddispatchdate::date, deliveryfirstname = p_deliveryfirstname, deliverylastname = p_deliverylastname, deliverymethodid = p_deliverymethodid, overridedeliverycost = p_overridedeliverycost, deliveryaddressid = coalesce(p_deliveryaddressid, fn_client_mainaddressid(clientid, true)), updateddatetime = localtimestamp, updatedbyuid = fn_currentdbuserid()
  WHERE salesorderid = p_salesorderid;
  IF NOT FOUND THEN
    RAISE EXCEPTION '*The sales order no longer exists';
  END IF;
END $$;

CREATE FUNCTION usp_savesalesordercreditline(p_credititemprice numeric DEFAULT NULL, p_credititemqty numeric DEFAULT NULL, p_creditlinepriceexcvat numeric DEFAULT NULL, p_creditlinepriceincvat numeric DEFAULT NULL, p_creditlinepricevat numeric DEFAULT NULL, p_credittypeid int DEFAULT NULL, p_notes varchar DEFAULT NULL, p_privatenotes varchar DEFAULT NULL, p_productid int DEFAULT NULL, p_rotationno varchar DEFAULT NULL, INOUT p_salesordercreditlineid int DEFAULT NULL, p_salesorderid int DEFAULT NULL, p_salesorderlineid int DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF coalesce(p_salesordercreditlineid, 0) = 0 THEN
    INSERT INTO salesordercreditline (credititemprice, credititemqty, creditlinepriceexcvat, creditlinepriceincvat, creditlinepricevat, credittypeid, notes, privatenotes, productid, rotationno, salesorderid, salesorderlineid)
    VALUES (p_credititemprice, p_credititemqty, p_creditlinepriceexcvat, p_creditlinepriceincvat, p_creditlinepricevat, p_credittypeid, p_notes, p_privatenotes, p_productid, p_rotationno, p_salesorderid, p_salesorderlineid) RETURNING salesordercreditlineid INTO p_salesordercreditlineid;
  ELSE
    UPDATE salesordercreditline SET credititemprice = p_credititemprice, credititemqty = p_credititemqty, creditlinepriceexcvat = p_creditlinepriceexcvat, creditlinepriceincvat = p_creditlinepriceincvat, creditlinepricevat = p_creditlinepricevat, credittypeid = p_credittypeid, notes = p_notes, privatenotes = p_privatenotes, productid = p_productid, rotationno = p_rotationno, salesorderid = p_salesorderid, salesorderlineid = p_salesorderlineid
    WHERE salesordercreditlineid = p_salesordercreditlineid;
    IF NOT FOUND THEN
      RAISE EXCEPTION '*The sales order credit line no longer exists';
    END IF;
  END IF;
END $$;

CREATE FUNCTION usp_savesalesorderline_bonded(p_batchsize int DEFAULT NULL, p_deliveryrotationno varchar DEFAULT NULL, p_dispatchrotationno varchar DEFAULT NULL, p_itemlistprice numeric DEFAULT NULL, p_itemprice numeric DEFAULT NULL, p_itemqty numeric DEFAULT NULL, p_notes varchar DEFAULT NULL, p_productid int DEFAULT NULL, p_relatedpurchaseorderlineid int DEFAULT NULL, p_salesorderid int DEFAULT NULL, INOUT p_salesorderlineid int DEFAULT NULL, p_requestedqty numeric DEFAULT NULL, p_woocommerceid int DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF p_productid IS NULL THEN
    RAISE EXCEPTION '*Please select a product';
  END IF;
  -- A web order's line comes back with its shop line id when the import is retried: it updates that line.
  IF coalesce(p_salesorderlineid, 0) = 0 AND p_woocommerceid IS NOT NULL THEN
    SELECT salesorderlineid INTO p_salesorderlineid FROM salesorderline WHERE salesorderid = p_salesorderid AND woocommerceid = p_woocommerceid LIMIT 1;
  END IF;
  IF coalesce(p_salesorderlineid, 0) = 0 THEN
    INSERT INTO salesorderline (batchsize, deliveryrotationno, dispatchrotationno, itemlistprice, itemprice, itemqty, notes, productid, relatedpurchaseorderlineid, salesorderid, requestedqty, woocommerceid)
    VALUES (p_batchsize, p_deliveryrotationno, p_dispatchrotationno, p_itemlistprice, p_itemprice, p_itemqty, p_notes, p_productid, p_relatedpurchaseorderlineid, p_salesorderid, p_requestedqty, p_woocommerceid) RETURNING salesorderlineid INTO p_salesorderlineid;
  ELSE
    UPDATE salesorderline SET batchsize = p_batchsize, deliveryrotationno = p_deliveryrotationno, dispatchrotationno = p_dispatchrotationno, itemlistprice = p_itemlistprice, itemprice = p_itemprice, itemqty = p_itemqty, notes = p_notes, productid = p_productid, relatedpurchaseorderlineid = p_relatedpurchaseorderlineid, salesorderid = p_salesorderid, requestedqty = p_requestedqty, woocommerceid = p_woocommerceid
    WHERE salesorderlineid = p_salesorderlineid;
    IF NOT FOUND THEN
      RAISE EXCEPTION '*The sales order line no longer exists';
    END IF;
  END IF;
  UPDATE salesorderline l SET clientid = s.clientid, clienttypeid = s.clienttypeid,
    producttypeid = coalesce((SELECT p.producttypeid FROM product p WHERE p.productid = l.productid), l.producttypeid),
    dispatchlocationid = coalesce(l.dispatchlocationid, s.dispatchlocationid)
  FROM salesorder s WHERE l.salesorderlineid = p_salesorderlineid AND s.salesorderid = l.salesorderid;
END $$;

CREATE FUNCTION usp_savesalesorderline_broking(p_batchsize int DEFAULT NULL, p_brokingitemprice numeric DEFAULT NULL, p_itemprice numeric DEFAULT NULL, p_itemqty numeric DEFAULT NULL, p_notes varchar DEFAULT NULL, p_productid int DEFAULT NULL, p_salesorderid int DEFAULT NULL, INOUT p_salesorderlineid int DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF p_productid IS NULL THEN
    RAISE EXCEPTION '*Please select a product';
  END IF;
  IF coalesce(p_salesorderlineid, 0) = 0 THEN
    INSERT INTO salesorderline (batchsize, brokingitemprice, itemprice, itemqty, notes, productid, salesorderid)
    VALUES (p_batchsize, p_brokingitemprice, p_itemprice, p_itemqty, p_notes, p_productid, p_salesorderid) RETURNING salesorderlineid INTO p_salesorderlineid;
  ELSE
    UPDATE salesorderline SET batchsize = p_batchsize, brokingitemprice = p_brokingitemprice, itemprice = p_itemprice, itemqty = p_itemqty, notes = p_notes, productid = p_productid, salesorderid = p_salesorderid
    WHERE salesorderlineid = p_salesorderlineid;
    IF NOT FOUND THEN
      RAISE EXCEPTION '*The sales order line no longer exists';
    END IF;
  END IF;
  UPDATE salesorderline l SET clientid = s.clientid, clienttypeid = s.clienttypeid,
    producttypeid = coalesce((SELECT p.producttypeid FROM product p WHERE p.productid = l.productid), l.producttypeid),
    dispatchlocationid = coalesce(l.dispatchlocationid, s.dispatchlocationid)
  FROM salesorder s WHERE l.salesorderlineid = p_salesorderlineid AND s.salesorderid = l.salesorderid;
END $$;

CREATE FUNCTION usp_savesalesorderline_dutypaid(p_batchsize int DEFAULT NULL, p_itemlistprice numeric DEFAULT NULL, p_itemprice numeric DEFAULT NULL, p_itemqty numeric DEFAULT NULL, p_notes varchar DEFAULT NULL, p_productid int DEFAULT NULL, p_salesorderid int DEFAULT NULL, INOUT p_salesorderlineid int DEFAULT NULL, p_requestedqty numeric DEFAULT NULL, p_woocommerceid int DEFAULT NULL, p_dispatchrotationno varchar DEFAULT NULL, p_relatedpurchaseorderlineid int DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF p_productid IS NULL THEN
    RAISE EXCEPTION '*Please select a product';
  END IF;
  -- A web order's line comes back with its shop line id when the import is retried: it updates that line.
  IF coalesce(p_salesorderlineid, 0) = 0 AND p_woocommerceid IS NOT NULL THEN
    SELECT salesorderlineid INTO p_salesorderlineid FROM salesorderline WHERE salesorderid = p_salesorderid AND woocommerceid = p_woocommerceid LIMIT 1;
  END IF;
  IF coalesce(p_salesorderlineid, 0) = 0 THEN
    INSERT INTO salesorderline (batchsize, itemlistprice, itemprice, itemqty, notes, productid, salesorderid, requestedqty, woocommerceid, dispatchrotationno, relatedpurchaseorderlineid)
    VALUES (p_batchsize, p_itemlistprice, p_itemprice, p_itemqty, p_notes, p_productid, p_salesorderid, p_requestedqty, p_woocommerceid, p_dispatchrotationno, p_relatedpurchaseorderlineid) RETURNING salesorderlineid INTO p_salesorderlineid;
  ELSE
    UPDATE salesorderline SET batchsize = p_batchsize, itemlistprice = p_itemlistprice, itemprice = p_itemprice, itemqty = p_itemqty, notes = p_notes, productid = p_productid, salesorderid = p_salesorderid, requestedqty = p_requestedqty, woocommerceid = p_woocommerceid, dispatchrotationno = p_dispatchrotationno, relatedpurchaseorderlineid = p_relatedpurchaseorderlineid
    WHERE salesorderlineid = p_salesorderlineid;
    IF NOT FOUND THEN
      RAISE EXCEPTION '*The sales order line no longer exists';
    END IF;
  END IF;
  UPDATE salesorderline l SET clientid = s.clientid, clienttypeid = s.clienttypeid,
    producttypeid = coalesce((SELECT p.producttypeid FROM product p WHERE p.productid = l.productid), l.producttypeid),
    dispatchlocationid = coalesce(l.dispatchlocationid, s.dispatchlocationid)
  FROM salesorder s WHERE l.salesorderlineid = p_salesorderlineid AND s.salesorderid = l.salesorderid;
  PERFORM usp_processsalesorderline_calctotals(p_salesorderid);
  PERFORM usp_processsalesorder_calctotals(p_salesorderid);
END $$;

CREATE FUNCTION usp_savestocklocation(p_locationid int DEFAULT NULL, INOUT p_stocklocationid int DEFAULT NULL, p_stocklocationname varchar DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF coalesce(trim(p_stocklocationname), '') = '' THEN
    RAISE EXCEPTION '*Please enter the stock location name';
  END IF;
  IF p_locationid IS NULL THEN
    RAISE EXCEPTION '*Please select the depot';
  END IF;
  IF coalesce(p_stocklocationid, 0) = 0 THEN
    INSERT INTO stocklocation (locationid, stocklocationname)
    VALUES (p_locationid, p_stocklocationname) RETURNING stocklocationid INTO p_stocklocationid;
  ELSE
    UPDATE stocklocation SET locationid = p_locationid, stocklocationname = p_stocklocationname
    WHERE stocklocationid = p_stocklocationid;
    IF NOT FOUND THEN
      RAISE EXCEPTION '*The stock location no longer exists';
    END IF;
  END IF;
END $$;

CREATE FUNCTION usp_savestocktarget(p_defaultstocklocationid int DEFAULT NULL, p_locationid int DEFAULT NULL, p_maxqty numeric DEFAULT NULL, p_minqty numeric DEFAULT NULL, p_productid int DEFAULT NULL, INOUT p_stocktargetid int DEFAULT NULL, p_ismovestock boolean DEFAULT NULL, p_rowversionid bigint DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF coalesce(p_minqty, 0) > coalesce(p_maxqty, p_minqty, 0) THEN
    RAISE EXCEPTION '*The minimum quantity cannot be more than the maximum';
  END IF;
  IF coalesce(p_stocktargetid, 0) <> 0 AND p_rowversionid IS NOT NULL AND EXISTS (SELECT 1 FROM stocktarget WHERE stocktargetid = p_stocktargetid AND rowversionid IS DISTINCT FROM p_rowversionid) THEN
    RAISE EXCEPTION '*The stock target has been changed by someone else, please refresh it';
  END IF;
  IF coalesce(p_stocktargetid, 0) = 0 THEN
    INSERT INTO stocktarget (defaultstocklocationid, locationid, maxqty, minqty, productid, rowversionid)
    VALUES (p_defaultstocklocationid, p_locationid, p_maxqty, p_minqty, p_productid, 1) RETURNING stocktargetid INTO p_stocktargetid;
  ELSE
    UPDATE stocktarget SET defaultstocklocationid = p_defaultstocklocationid, locationid = p_locationid, maxqty = p_maxqty, minqty = p_minqty, productid = p_productid, rowversionid = coalesce(rowversionid, 0) + 1
    WHERE stocktargetid = p_stocktargetid;
    IF NOT FOUND THEN
      RAISE EXCEPTION '*The stock target no longer exists';
    END IF;
  END IF;
  IF coalesce(p_ismovestock, false) AND p_defaultstocklocationid IS NOT NULL THEN
    PERFORM fn_stock_movetodefault(p_productid, p_locationid, p_defaultstocklocationid);
  END IF;
END $$;

CREATE FUNCTION usp_savesupplier(p_bankaccountno varchar DEFAULT NULL, p_bankaddress varchar DEFAULT NULL, p_bankname varchar DEFAULT NULL, p_banksortcode varchar DEFAULT NULL, p_clientid int DEFAULT NULL, p_currencyid int DEFAULT NULL, p_isactive boolean DEFAULT NULL, p_mainaddressid int DEFAULT NULL, p_notes varchar DEFAULT NULL, p_operationcountryid int DEFAULT NULL, INOUT p_supplierid int DEFAULT NULL, p_suppliername varchar DEFAULT NULL, p_suppliershortname varchar DEFAULT NULL, p_suppliertypeid int DEFAULT NULL, p_vatcountryid int DEFAULT NULL, p_vatno varchar DEFAULT NULL, p_awrscode varchar DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF coalesce(trim(p_suppliername), '') = '' THEN
    RAISE EXCEPTION '*Please enter the supplier name';
  END IF;
  IF coalesce(p_supplierid, 0) = 0 THEN
    INSERT INTO supplier (bankaccountno, bankaddress, bankname, banksortcode, clientid, currencyid, isactive, mainaddressid, notes, operationcountryid, suppliername, suppliershortname, suppliertypeid, vatcountryid, vatno, awrscode)
    VALUES (p_bankaccountno, p_bankaddress, p_bankname, p_banksortcode, p_clientid, p_currencyid, p_isactive, p_mainaddressid, p_notes, p_operationcountryid, p_suppliername, p_suppliershortname, p_suppliertypeid, p_vatcountryid, p_vatno, p_awrscode) RETURNING supplierid INTO p_supplierid;
  ELSE
    UPDATE supplier SET bankaccountno = p_bankaccountno, bankaddress = p_bankaddress, bankname = p_bankname, banksortcode = p_banksortcode, clientid = p_clientid, currencyid = p_currencyid, isactive = p_isactive, mainaddressid = p_mainaddressid, notes = p_notes, operationcountryid = p_operationcountryid, suppliername = p_suppliername, suppliershortname = p_suppliershortname, suppliertypeid = p_suppliertypeid, vatcountryid = p_vatcountryid, vatno = p_vatno, awrscode = p_awrscode
    WHERE supplierid = p_supplierid;
    IF NOT FOUND THEN
      RAISE EXCEPTION '*The supplier no longer exists';
    END IF;
  END IF;
END $$;

-- A match allocates what is left of the invoice or of the order, whichever is the smaller; the rest stays unallocated.
CREATE FUNCTION usp_savesupplierinvoicereconciliation(p_invoiceid int DEFAULT NULL, INOUT p_purchaseorderid int DEFAULT NULL)
LANGUAGE plpgsql AS $$
DECLARE v_invoiceamt numeric; v_orderamt numeric;
BEGIN
  IF p_purchaseorderid IS NULL THEN
    RAISE EXCEPTION '*Please select the purchase order';
  END IF;
  v_invoiceamt := (SELECT coalesce(si.totalexcvat, 0) - coalesce((SELECT sum(r.allocatedamt) FROM supplierinvoicereconciliation r WHERE r.invoiceid = si.invoiceid), 0) FROM supplierinvoice si WHERE si.invoiceid = p_invoiceid);
  v_orderamt := (SELECT coalesce(o.totalinccreditexcvat, 0) - coalesce((SELECT sum(r.allocatedamt) FROM supplierinvoicereconciliation r WHERE r.purchaseorderid = o.purchaseorderid), 0) FROM purchaseorder o WHERE o.purchaseorderid = p_purchaseorderid);
  UPDATE supplierinvoicereconciliation SET allocatedamt = allocatedamt + CASE WHEN abs(v_invoiceamt) < abs(v_orderamt) THEN v_invoiceamt ELSE v_orderamt END
  WHERE invoiceid = p_invoiceid AND purchaseorderid = p_purchaseorderid;
  IF NOT FOUND THEN
    INSERT INTO supplierinvoicereconciliation (invoiceid, purchaseorderid, supplierid, allocatedamt)
    VALUES (p_invoiceid, p_purchaseorderid, (SELECT supplierid FROM purchaseorder WHERE purchaseorderid = p_purchaseorderid),
      CASE WHEN abs(v_invoiceamt) < abs(v_orderamt) THEN v_invoiceamt ELSE v_orderamt END);
  END IF;
END $$;

-- A price takes its supplier and stock type from its quote; a new price becomes its product's supplier
-- price (Product Details shows it, and purchase order lines offer the product for that supplier).
CREATE FUNCTION usp_savesupplierprice(p_batchprice numeric DEFAULT NULL, p_batchsize int DEFAULT NULL, p_productid int DEFAULT NULL, INOUT p_supplierpriceid int DEFAULT NULL, p_supplierquoteid int DEFAULT NULL)
LANGUAGE plpgsql AS $$
DECLARE q supplierquote;
BEGIN
  SELECT * INTO q FROM supplierquote WHERE supplierquoteid = p_supplierquoteid;
  IF NOT FOUND THEN
    RAISE EXCEPTION '*Please select the supplier quote';
  END IF;
  IF coalesce(p_supplierpriceid, 0) = 0 THEN
    INSERT INTO supplierprice (batchprice, batchsize, productid, stocktypeid, supplierid, supplierquoteid)
    VALUES (p_batchprice, p_batchsize, p_productid, q.stocktypeid, q.supplierid, p_supplierquoteid) RETURNING supplierpriceid INTO p_supplierpriceid;
    UPDATE product SET supplierpriceid = p_supplierpriceid WHERE productid = p_productid;
  ELSE
    UPDATE supplierprice SET batchprice = p_batchprice, batchsize = p_batchsize, productid = p_productid, stocktypeid = q.stocktypeid,
      supplierid = q.supplierid, supplierquoteid = p_supplierquoteid
    WHERE supplierpriceid = p_supplierpriceid;
    IF NOT FOUND THEN
      RAISE EXCEPTION '*The supplier price no longer exists';
    END IF;
    UPDATE product p SET supplierpriceid = (SELECT max(s.supplierpriceid) FROM supplierprice s WHERE s.productid = p.productid)
    WHERE p.supplierpriceid = p_supplierpriceid AND p.productid IS DISTINCT FROM p_productid;
    UPDATE product SET supplierpriceid = p_supplierpriceid WHERE productid = p_productid AND supplierpriceid IS NULL;
  END IF;
END $$;

CREATE FUNCTION usp_savesupplierprice_update(p_batchprice numeric DEFAULT NULL, p_batchsize int DEFAULT NULL, p_productid int DEFAULT NULL, INOUT p_supplierpriceid int DEFAULT NULL, p_supplierquoteid int DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF coalesce(p_supplierpriceid, 0) = 0 THEN
    INSERT INTO supplierprice (batchprice, batchsize, productid, supplierquoteid)
    VALUES (p_batchprice, p_batchsize, p_productid, p_supplierquoteid) RETURNING supplierpriceid INTO p_supplierpriceid;
  ELSE
    UPDATE supplierprice SET batchprice = p_batchprice, batchsize = p_batchsize, productid = p_productid, supplierquoteid = p_supplierquoteid
    WHERE supplierpriceid = p_supplierpriceid;
    IF NOT FOUND THEN
      RAISE EXCEPTION '*The supplier price no longer exists';
    END IF;
  END IF;
END $$;

CREATE FUNCTION usp_savesupplierpriceimport(p_batchprice numeric DEFAULT NULL, p_isvalid boolean DEFAULT NULL, INOUT p_supplierpriceid int DEFAULT NULL, p_errormessage varchar DEFAULT NULL, p_rowno int DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF p_supplierpriceid IS NULL THEN
    RAISE EXCEPTION '*Please select the supplier price';
  END IF;
  UPDATE supplierpriceimport SET batchprice = p_batchprice, isvalid = p_isvalid, errormessage = p_errormessage, rowno = p_rowno WHERE supplierpriceid = p_supplierpriceid;
  IF NOT FOUND THEN
    INSERT INTO supplierpriceimport (batchprice, isvalid, supplierpriceid, errormessage, rowno) VALUES (p_batchprice, p_isvalid, p_supplierpriceid, p_errormessage, p_rowno);
  END IF;
END $$;

CREATE FUNCTION usp_savesupplierquote(p_isactive boolean DEFAULT NULL, p_stocktypeid int DEFAULT NULL, p_supplierid int DEFAULT NULL, INOUT p_supplierquoteid int DEFAULT NULL, p_supplierquotename varchar DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF p_supplierid IS NULL THEN
    RAISE EXCEPTION '*Please select a supplier';
  END IF;
  IF coalesce(p_supplierquoteid, 0) = 0 THEN
    -- A quote is in its supplier's currency.
    INSERT INTO supplierquote (isactive, stocktypeid, supplierid, supplierquotename, currencyid)
    VALUES (p_isactive, p_stocktypeid, p_supplierid, p_supplierquotename, (SELECT currencyid FROM supplier WHERE supplierid = p_supplierid))
    RETURNING supplierquoteid INTO p_supplierquoteid;
  ELSE
    UPDATE supplierquote SET isactive = p_isactive, stocktypeid = p_stocktypeid, supplierid = p_supplierid, supplierquotename = p_supplierquotename,
      currencyid = (SELECT currencyid FROM supplier WHERE supplierid = p_supplierid)
    WHERE supplierquoteid = p_supplierquoteid;
    IF NOT FOUND THEN
      RAISE EXCEPTION '*The supplier quote no longer exists';
    END IF;
    -- Its prices take the quote's stock type and supplier, as usp_savesupplierprice gives them.
    UPDATE supplierprice SET stocktypeid = p_stocktypeid, supplierid = p_supplierid WHERE supplierquoteid = p_supplierquoteid;
  END IF;
END $$;

CREATE FUNCTION usp_savesuppliertype(INOUT p_suppliertypeid int DEFAULT NULL, p_suppliertypename varchar DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF coalesce(p_suppliertypeid, 0) = 0 THEN
    INSERT INTO suppliertype (suppliertypename)
    VALUES (p_suppliertypename) RETURNING suppliertypeid INTO p_suppliertypeid;
  ELSE
    UPDATE suppliertype SET suppliertypename = p_suppliertypename
    WHERE suppliertypeid = p_suppliertypeid;
    IF NOT FOUND THEN
      RAISE EXCEPTION '*The supplier type no longer exists';
    END IF;
  END IF;
END $$;
