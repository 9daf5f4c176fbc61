-- Get procedures of the fixed look-ups that nearly every screen fills its lists from (other prefix,
-- written here with the look-up seed).

CREATE FUNCTION usp_getactionfilter()
RETURNS TABLE ("ACTIONFILTERID" int, "ACTIONFILTERNAME" varchar)
LANGUAGE sql STABLE AS $$
  SELECT * FROM (VALUES (1, 'Today'::varchar), (2, '7 Days'), (3, '30 Days'), (4, 'All')) v
$$;

CREATE FUNCTION usp_getactionpriority()
RETURNS TABLE ("ACTIONPRIORITYID" int, "ACTIONPRIORITYNAME" varchar)
LANGUAGE sql STABLE AS $$ SELECT actionpriorityid, actionpriorityname FROM actionpriority ORDER BY actionpriorityid $$;

CREATE FUNCTION usp_getbondedpicklisttype()
RETURNS TABLE ("BONDEDPICKLISTTYPEID" int, "BONDEDPICKLISTTYPENAME" varchar, "HASCLIENT" boolean, "HASTOLOCATION" boolean)
LANGUAGE sql STABLE AS $$
  SELECT bondedpicklisttypeid, bondedpicklisttypename, coalesce(hasclient, false), coalesce(hastolocation, false)
  FROM bondedpicklisttype ORDER BY bondedpicklisttypeid
$$;

CREATE FUNCTION usp_getcommtype()
RETURNS TABLE ("COMMTYPEID" int, "COMMTYPENAME" varchar)
LANGUAGE sql STABLE AS $$ SELECT commtypeid, commtypename FROM commtype ORDER BY commtypeid $$;

CREATE FUNCTION usp_getcontactlogstatus()
RETURNS TABLE ("CONTACTLOGSTATUSID" int, "CONTACTLOGSTATUSNAME" varchar)
LANGUAGE sql STABLE AS $$ SELECT contactlogstatusid, contactlogstatusname FROM contactlogstatus ORDER BY contactlogstatusid $$;

CREATE FUNCTION usp_getcreditfromtype()
RETURNS TABLE ("CREDITFROMTYPEID" int, "CREDITFROMTYPENAME" varchar)
LANGUAGE sql STABLE AS $$ SELECT creditfromtypeid, creditfromtypename FROM creditfromtype ORDER BY creditfromtypeid $$;

CREATE FUNCTION usp_getdeliverycosttype()
RETURNS TABLE ("DELIVERYCOSTTYPEID" int, "DELIVERYCOSTTYPENAME" varchar, "ISITEMCOST" boolean, "ISBATCHCOST" boolean,
  "ISBANDCOST" boolean, "ISFLATCOST" boolean)
LANGUAGE sql STABLE AS $$
  SELECT deliverycosttypeid, deliverycosttypename, deliverycosttypeid = 1, deliverycosttypeid = 2, deliverycosttypeid = 3,
    deliverycosttypeid = 4
  FROM deliverycosttype ORDER BY deliverycosttypeid
$$;

CREATE FUNCTION usp_getdeliveryservicelevel()
RETURNS TABLE ("DELIVERYSERVICELEVELID" int, "DELIVERYSERVICELEVELNAME" varchar)
LANGUAGE sql STABLE AS $$ SELECT deliveryservicelevelid, deliveryservicelevelname FROM deliveryservicelevel ORDER BY deliveryservicelevelid $$;

CREATE FUNCTION usp_getdeliverystatus()
RETURNS TABLE ("DELIVERYSTATUSID" int, "DELIVERYSTATUSNAME" varchar)
LANGUAGE sql STABLE AS $$ SELECT deliverystatusid, deliverystatusname FROM deliverystatus ORDER BY deliverystatusid $$;

CREATE FUNCTION usp_getdirectdebitscheduletype(p_isdirectdebit boolean DEFAULT false, p_isnotcomposite boolean DEFAULT false)
RETURNS TABLE ("DIRECTDEBITSCHEDULETYPEID" int, "DIRECTDEBITSCHEDULETYPENAME" varchar, "ISDIRECTDEBIT" boolean, "ISNOTCOMPOSITE" boolean)
LANGUAGE sql STABLE AS $$
  SELECT * FROM (
    SELECT directdebitscheduletypeid, directdebitscheduletypename, directdebitscheduletypeid <> 5, true
    FROM directdebitscheduletype
    UNION ALL SELECT -1, 'All Direct Debits'::varchar, true, false) d
  WHERE (NOT coalesce(p_isdirectdebit, false) OR d.directdebitscheduletypeid <> 5)
    AND (NOT coalesce(p_isnotcomposite, false) OR d.directdebitscheduletypeid > 0)
  ORDER BY 1
$$;

CREATE FUNCTION usp_getlocationtype()
RETURNS TABLE ("LOCATIONTYPEID" int, "LOCATIONTYPENAME" varchar)
LANGUAGE sql STABLE AS $$ SELECT locationtypeid, locationtypename FROM locationtype ORDER BY locationtypeid $$;

CREATE FUNCTION usp_getmovementtype()
RETURNS TABLE ("MOVEMENTTYPEID" int, "MOVEMENTTYPENAME" varchar)
LANGUAGE sql STABLE AS $$ SELECT movementtypeid, movementtypename FROM movementtype ORDER BY movementtypename $$;

CREATE FUNCTION usp_getpaymentmethod(p_isinsertable boolean DEFAULT false, p_isnonvoucher boolean DEFAULT false,
  p_isprocess boolean DEFAULT false)
RETURNS TABLE ("PAYMENTMETHODID" int, "PAYMENTMETHODNAME" varchar, "ISINSERTABLE" boolean, "ISNONVOUCHER" boolean, "ISPROCESS" boolean)
LANGUAGE sql STABLE AS $$
  SELECT paymentmethodid, paymentmethodname, coalesce(isinsertable, false), coalesce(isnonvoucher, false), coalesce(isprocess, false)
  FROM paymentmethod
  WHERE (NOT coalesce(p_isinsertable, false) OR isinsertable) AND (NOT coalesce(p_isnonvoucher, false) OR isnonvoucher)
    AND (NOT coalesce(p_isprocess, false) OR isprocess)
  ORDER BY paymentmethodid
$$;

CREATE FUNCTION usp_getpurchaseorderstatus(p_isuseroption boolean DEFAULT false)
RETURNS TABLE ("ORDERSTATUSID" int, "ORDERSTATUSNAME" varchar, "ISUSEROPTION" boolean)
LANGUAGE sql STABLE AS $$
  SELECT orderstatusid, orderstatusname, isuseroption FROM purchaseorderstatus
  WHERE NOT coalesce(p_isuseroption, false) OR isuseroption ORDER BY orderstatusid
$$;

CREATE FUNCTION usp_getsalesorderstatus()
RETURNS TABLE ("ORDERSTATUSID" int, "ORDERSTATUSNAME" varchar)
LANGUAGE sql STABLE AS $$ SELECT orderstatusid, orderstatusname FROM salesorderstatus ORDER BY orderstatusid $$;

CREATE FUNCTION usp_getstocktype(p_isnotbrokingbonded boolean DEFAULT false, p_isnotdutyonly boolean DEFAULT false,
  p_ispurchaseorder boolean DEFAULT false, p_stocktypeid int DEFAULT NULL, p_isnotbondedinbonddelivery boolean DEFAULT false,
  p_isdutypaidorbonded boolean DEFAULT false)
RETURNS TABLE ("STOCKTYPEID" int, "STOCKTYPENAME" varchar, "ISNOTBROKINGBONDED" boolean, "ISNOTDUTYONLY" boolean,
  "ISPURCHASEORDER" boolean, "ISNOTBONDEDINBONDDELIVERY" boolean, "ISDUTYPAIDORBONDED" boolean,
  "ISDUTYONLYORBROKINGDUTYPAID" boolean)
LANGUAGE sql STABLE AS $$
  SELECT * FROM (
    SELECT stocktypeid, stocktypename, stocktypeid <> 5 AS "ISNOTBROKINGBONDED", stocktypeid <> 4 AS "ISNOTDUTYONLY",
      stocktypeid IN (1, 3, 4, -1) AS "ISPURCHASEORDER", stocktypeid <> -1 AS "ISNOTBONDEDINBONDDELIVERY",
      stocktypeid IN (1, 3) AS "ISDUTYPAIDORBONDED", stocktypeid IN (2, 4) AS "ISDUTYONLYORBROKINGDUTYPAID"
    FROM (SELECT stocktypeid, stocktypename FROM stocktype UNION ALL SELECT -1, 'Bonded In Bond Delivery'::varchar) t) s
  WHERE (p_stocktypeid IS NULL OR s.stocktypeid = p_stocktypeid)
    AND (NOT coalesce(p_isnotbrokingbonded, false) OR s."ISNOTBROKINGBONDED")
    AND (NOT coalesce(p_isnotdutyonly, false) OR s."ISNOTDUTYONLY")
    AND (NOT coalesce(p_ispurchaseorder, false) OR s."ISPURCHASEORDER")
    AND (NOT coalesce(p_isnotbondedinbonddelivery, false) OR s."ISNOTBONDEDINBONDDELIVERY")
    AND (NOT coalesce(p_isdutypaidorbonded, false) OR s."ISDUTYPAIDORBONDED")
  ORDER BY s.stocktypeid
$$;

CREATE FUNCTION usp_getstocktaketype()
RETURNS TABLE ("STOCKTAKETYPEID" int, "STOCKTAKETYPENAME" varchar)
LANGUAGE sql STABLE AS $$ SELECT stocktaketypeid, stocktaketypename FROM stocktaketype ORDER BY stocktaketypeid $$;

CREATE FUNCTION usp_getcolour()
RETURNS TABLE ("COLOURID" int, "COLOURNAME" varchar)
LANGUAGE sql STABLE AS $$ SELECT colourid, colourname FROM colour ORDER BY colourname $$;

CREATE FUNCTION usp_getcurrency(p_currencyid int DEFAULT NULL)
RETURNS TABLE ("CURRENCYID" int, "CURRENCYCODE" varchar, "CURRENCYNAME" varchar, "EXCHANGERATE" numeric, "SAGECURRENCY" int)
LANGUAGE sql STABLE AS $$
  SELECT currencyid, currencycode, currencyname, exchangerate, sagecurrency FROM currency
  WHERE p_currencyid IS NULL OR currencyid = p_currencyid ORDER BY currencyid
$$;

CREATE FUNCTION usp_gettitle()
RETURNS TABLE ("TITLEID" int, "TITLENAME" varchar)
LANGUAGE sql STABLE AS $$ SELECT titleid, titlename FROM title ORDER BY titleid $$;

CREATE FUNCTION usp_getvattype()
RETURNS TABLE ("VATTYPEID" int, "VATTYPENAME" varchar, "SORTORDER" int)
LANGUAGE sql STABLE AS $$ SELECT vattypeid, vattypename, sortorder FROM vattype ORDER BY sortorder, vattypeid $$;
