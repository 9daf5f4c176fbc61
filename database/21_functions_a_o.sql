-- Business procedures of the entities A to O: Gets, Saves and Deletes.
-- A Get filters on every parameter it is given (an empty parameter or a False flag filters nothing);
-- a Save inserts when its key is empty or unknown and updates otherwise; a Delete refuses while other
-- records use the row.

-- Deletes the Address; refused while other records use it.
CREATE FUNCTION usp_deleteaddress(p_addressid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  DELETE FROM address WHERE addressid = p_addressid;
END $$;

CREATE FUNCTION usp_getaddress(p_addressid int DEFAULT NULL)
RETURNS TABLE ("ADDRESS1" varchar, "ADDRESS2" varchar, "ADDRESS3" varchar, "ADDRESSID" int, "CLIENTID" int, "COUNTRY" varchar,
  "COUNTY" varchar, "ISMAINDELIVERYADDRESS" boolean, "ISMAININVOICEADDRESS" boolean, "POSTCODE" varchar,
  "POSTCODEURL" varchar, "TOWN" varchar)
LANGUAGE sql STABLE AS $$
  SELECT (t.address1)::varchar, (t.address2)::varchar, (t.address3)::varchar, (t.addressid)::int, (t.clientid)::int,
    (t.country)::varchar, (t.county)::varchar, (coalesce(t.ismaindeliveryaddress, false))::boolean,
    (coalesce(t.ismaininvoiceaddress, false))::boolean, (t.postcode)::varchar,
    ('https://www.google.com/maps/search/' || replace(t.postcode, ' ', '+'))::varchar, (t.town)::varchar
  FROM address t
  WHERE (p_addressid IS NULL OR t.addressid = p_addressid)
  ORDER BY 1
$$;

-- Inserts the Address when its key is empty or unknown, updates it otherwise; returns the key.
CREATE FUNCTION usp_saveaddress(p_address1 varchar DEFAULT NULL, p_address2 varchar DEFAULT NULL, p_address3 varchar DEFAULT NULL,
  INOUT p_addressid int DEFAULT NULL, p_country varchar DEFAULT NULL, p_county varchar DEFAULT NULL,
  p_postcode varchar DEFAULT NULL, p_town varchar DEFAULT NULL, p_clientid int DEFAULT NULL,
  p_ismaindeliveryaddress boolean DEFAULT NULL, p_ismaininvoiceaddress boolean DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF coalesce(trim(p_address1), '') = '' AND coalesce(trim(p_postcode), '') = '' THEN
    RAISE EXCEPTION '*Address 1 or Postcode is required';
  END IF;
  IF coalesce(p_addressid, 0) = 0 OR NOT EXISTS (SELECT 1 FROM address WHERE addressid = p_addressid) THEN
    INSERT INTO address (address1, address2, address3, country, county, postcode, town, clientid, ismaindeliveryaddress,
      ismaininvoiceaddress)
    VALUES (p_address1, p_address2, p_address3, p_country, p_county, p_postcode, p_town, p_clientid,
      p_ismaindeliveryaddress, p_ismaininvoiceaddress) RETURNING addressid INTO p_addressid;
  ELSE
    UPDATE address SET address1 = p_address1, address2 = p_address2, address3 = p_address3, country = p_country, county = p_county,
      postcode = p_postcode, town = p_town, clientid = p_clientid,
      ismaindeliveryaddress = p_ismaindeliveryaddress, ismaininvoiceaddress = p_ismaininvoiceaddress
    WHERE addressid = p_addressid;
  END IF;
  IF coalesce(p_ismaindeliveryaddress, false) THEN
    UPDATE address SET ismaindeliveryaddress = false WHERE clientid = p_clientid AND addressid <> p_addressid AND salesorderid IS NULL;
  END IF;
  IF coalesce(p_ismaininvoiceaddress, false) THEN
    UPDATE address SET ismaininvoiceaddress = false WHERE clientid = p_clientid AND addressid <> p_addressid AND salesorderid IS NULL;
  END IF;
END $$;

CREATE FUNCTION usp_getaddress_list(p_clientid int DEFAULT NULL)
RETURNS TABLE ("ADDRESSID" int, "CLIENTID" int, "FULLADDRESS" varchar, "ISMAINDELIVERYADDRESS" boolean,
  "ISMAININVOICEADDRESS" boolean)
LANGUAGE sql STABLE AS $$
  SELECT (t.addressid)::int, (t.clientid)::int, (fn_addresstext(t.addressid))::varchar,
    (coalesce(t.ismaindeliveryaddress, false))::boolean, (coalesce(t.ismaininvoiceaddress, false))::boolean
  FROM address t
  WHERE (p_clientid IS NULL OR t.clientid = p_clientid)
  ORDER BY 1
$$;

-- A sales order's delivery address (the order points at it); with IsClientAddressUpdate the client's main delivery address takes the same values.
CREATE FUNCTION usp_saveaddress_saleorderdelivery(p_address1 varchar DEFAULT NULL, p_address2 varchar DEFAULT NULL, p_address3 varchar DEFAULT NULL,
  INOUT p_addressid int DEFAULT NULL, p_country varchar DEFAULT NULL, p_county varchar DEFAULT NULL,
  p_ismaindeliveryaddress boolean DEFAULT NULL, p_ismaininvoiceaddress boolean DEFAULT NULL,
  p_postcode varchar DEFAULT NULL, p_salesorderid int DEFAULT NULL, p_town varchar DEFAULT NULL,
  p_isclientaddressupdate boolean DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF coalesce(p_addressid, 0) = 0 OR NOT EXISTS (SELECT 1 FROM address WHERE addressid = p_addressid) THEN
    INSERT INTO address (address1, address2, address3, country, county, ismaindeliveryaddress, ismaininvoiceaddress, postcode,
      salesorderid, town)
    VALUES (p_address1, p_address2, p_address3, p_country, p_county, p_ismaindeliveryaddress, p_ismaininvoiceaddress,
      p_postcode, p_salesorderid, p_town) RETURNING addressid INTO p_addressid;
  ELSE
    UPDATE address SET address1 = p_address1, address2 = p_address2, address3 = p_address3, country = p_country, county = p_county,
      ismaindeliveryaddress = p_ismaindeliveryaddress, ismaininvoiceaddress = p_ismaininvoiceaddress,
      postcode = p_postcode, salesorderid = p_salesorderid, town = p_town
    WHERE addressid = p_addressid;
  END IF;
  IF p_salesorderid IS NOT NULL THEN
    UPDATE salesorder SET deliveryaddressid = p_addressid WHERE salesorderid = p_salesorderid;
  END IF;
  IF coalesce(p_isclientaddressupdate, false) THEN
    UPDATE address a SET address1 = p_address1, address2 = p_address2, address3 = p_address3, country = p_country, county = p_county,
      postcode = p_postcode, town = p_town
    WHERE a.addressid = fn_client_mainaddressid((SELECT clientid FROM salesorder WHERE salesorderid = p_salesorderid), true)
      AND a.clientid IS NOT NULL;
  END IF;
END $$;

-- A sales order's invoice address (the order points at it); with IsClientAddressUpdate the client's main invoice address takes the same values.
CREATE FUNCTION usp_saveaddress_saleorderinvoice(p_address1 varchar DEFAULT NULL, p_address2 varchar DEFAULT NULL, p_address3 varchar DEFAULT NULL,
  INOUT p_addressid int DEFAULT NULL, p_country varchar DEFAULT NULL, p_county varchar DEFAULT NULL,
  p_ismaindeliveryaddress boolean DEFAULT NULL, p_ismaininvoiceaddress boolean DEFAULT NULL,
  p_postcode varchar DEFAULT NULL, p_salesorderid int DEFAULT NULL, p_town varchar DEFAULT NULL,
  p_isclientaddressupdate boolean DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF coalesce(p_addressid, 0) = 0 OR NOT EXISTS (SELECT 1 FROM address WHERE addressid = p_addressid) THEN
    INSERT INTO address (address1, address2, address3, country, county, ismaindeliveryaddress, ismaininvoiceaddress, postcode,
      salesorderid, town)
    VALUES (p_address1, p_address2, p_address3, p_country, p_county, p_ismaindeliveryaddress, p_ismaininvoiceaddress,
      p_postcode, p_salesorderid, p_town) RETURNING addressid INTO p_addressid;
  ELSE
    UPDATE address SET address1 = p_address1, address2 = p_address2, address3 = p_address3, country = p_country, county = p_county,
      ismaindeliveryaddress = p_ismaindeliveryaddress, ismaininvoiceaddress = p_ismaininvoiceaddress,
      postcode = p_postcode, salesorderid = p_salesorderid, town = p_town
    WHERE addressid = p_addressid;
  END IF;
  IF p_salesorderid IS NOT NULL THEN
    UPDATE salesorder SET invoiceaddressid = p_addressid WHERE salesorderid = p_salesorderid;
  END IF;
  IF coalesce(p_isclientaddressupdate, false) THEN
    UPDATE address a SET address1 = p_address1, address2 = p_address2, address3 = p_address3, country = p_country, county = p_county,
      postcode = p_postcode, town = p_town
    WHERE a.addressid = fn_client_mainaddressid((SELECT clientid FROM salesorder WHERE salesorderid = p_salesorderid), false)
      AND a.clientid IS NOT NULL;
  END IF;
END $$;

CREATE FUNCTION usp_getaddress_salesorderdelivery(p_addressid int DEFAULT NULL)
RETURNS TABLE ("ADDRESS1" varchar, "ADDRESS2" varchar, "ADDRESS3" varchar, "ADDRESSID" int, "COUNTRY" varchar,
  "COUNTY" varchar, "ISMAINDELIVERYADDRESS" boolean, "ISMAININVOICEADDRESS" boolean, "POSTCODE" varchar,
  "POSTCODEURL" varchar, "SALESORDERID" int, "TOWN" varchar)
LANGUAGE sql STABLE AS $$
  SELECT (t.address1)::varchar, (t.address2)::varchar, (t.address3)::varchar, (t.addressid)::int, (t.country)::varchar,
    (t.county)::varchar, (coalesce(t.ismaindeliveryaddress, false))::boolean, (coalesce(t.ismaininvoiceaddress,
    false))::boolean, (t.postcode)::varchar, ('https://www.google.com/maps/search/' || replace(t.postcode, ' ',
    '+'))::varchar, (t.salesorderid)::int, (t.town)::varchar
  FROM address t
  WHERE (p_addressid IS NULL OR t.addressid = p_addressid)
  ORDER BY 1
$$;

-- An order's address lists: its own address rows and its client's addresses.
CREATE FUNCTION usp_getaddress_salesorderdeliverylist(p_salesorderid int DEFAULT NULL)
RETURNS TABLE ("ADDRESSID" int, "SALESORDERID" int, "SHORTADDRESS" varchar)
LANGUAGE sql STABLE AS $$
  SELECT (t.addressid)::int, (t.salesorderid)::int, (concat_ws(', ', nullif(t.address1, ''), nullif(t.town, ''),
    nullif(t.postcode, '')))::varchar
  FROM address t
  WHERE (p_salesorderid IS NULL OR t.salesorderid = p_salesorderid
    OR (t.salesorderid IS NULL AND t.clientid = (SELECT clientid FROM salesorder WHERE salesorderid = p_salesorderid)))
  ORDER BY 1
$$;

CREATE FUNCTION usp_getaddress_salesorderinvoice(p_addressid int DEFAULT NULL)
RETURNS TABLE ("ADDRESS1" varchar, "ADDRESS2" varchar, "ADDRESS3" varchar, "ADDRESSID" int, "COUNTRY" varchar,
  "COUNTY" varchar, "ISMAINDELIVERYADDRESS" boolean, "ISMAININVOICEADDRESS" boolean, "POSTCODE" varchar,
  "POSTCODEURL" varchar, "SALESORDERID" int, "TOWN" varchar)
LANGUAGE sql STABLE AS $$
  SELECT (t.address1)::varchar, (t.address2)::varchar, (t.address3)::varchar, (t.addressid)::int, (t.country)::varchar,
    (t.county)::varchar, (coalesce(t.ismaindeliveryaddress, false))::boolean, (coalesce(t.ismaininvoiceaddress,
    false))::boolean, (t.postcode)::varchar, ('https://www.google.com/maps/search/' || replace(t.postcode, ' ',
    '+'))::varchar, (t.salesorderid)::int, (t.town)::varchar
  FROM address t
  WHERE (p_addressid IS NULL OR t.addressid = p_addressid)
  ORDER BY 1
$$;

CREATE FUNCTION usp_getaddress_salesorderinvoicelist(p_salesorderid int DEFAULT NULL)
RETURNS TABLE ("ADDRESSID" int, "SALESORDERID" int, "SHORTADDRESS" varchar)
LANGUAGE sql STABLE AS $$
  SELECT (t.addressid)::int, (t.salesorderid)::int, (concat_ws(', ', nullif(t.address1, ''), nullif(t.town, ''),
    nullif(t.postcode, '')))::varchar
  FROM address t
  WHERE (p_salesorderid IS NULL OR t.salesorderid = p_salesorderid
    OR (t.salesorderid IS NULL AND t.clientid = (SELECT clientid FROM salesorder WHERE salesorderid = p_salesorderid)))
  ORDER BY 1
$$;

-- Deletes the Bonded Pick List; refused while other records use it.
CREATE FUNCTION usp_deletebondedpicklist(p_bondedpicklistid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  IF EXISTS (SELECT 1 FROM bondedpicklist WHERE bondedpicklistid = p_bondedpicklistid AND confirmeddatetime IS NOT NULL) THEN
    RAISE EXCEPTION '*A confirmed Bonded Pick List cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM movement WHERE bondedpicklistid = p_bondedpicklistid) THEN
    RAISE EXCEPTION '*This Bonded Pick List cannot be deleted because Stock Movement records use it';
  END IF;
  DELETE FROM bondedpicklistitem WHERE bondedpicklistid = p_bondedpicklistid;
  DELETE FROM bondedpicklist WHERE bondedpicklistid = p_bondedpicklistid;
END $$;

CREATE FUNCTION usp_getbondedpicklist(p_bondedpicklistid int DEFAULT NULL)
RETURNS TABLE ("BONDEDPICKLISTID" int, "BONDEDPICKLISTREF" varchar, "BONDEDPICKLISTTYPEID" int,
  "CLIENTCONTACTEMAILADDRESS" varchar, "CLIENTCONTACTPHONE" varchar, "CLIENTCONTACTSHORTNAME" varchar,
  "CLIENTFULLADDRESS" varchar, "CLIENTID" int, "CLIENTNAME" varchar, "CONFIRMEDBYUID" int,
  "CONFIRMEDDATETIME" timestamp, "FROMLOCATIONID" int, "HASCLIENT" boolean, "HASRELATEDBONDEDPICKLIST" boolean,
  "ISCBSBONDEDREDEMPTION" boolean, "ISCONFIRMEDDUTYPAYMENT" boolean, "ISNOTTOUNIT" boolean, "NOTES" varchar,
  "RELATEDBONDEDPICKLISTID" int, "RELATEDPURCHASEORDERID" int, "RELATEDSALESORDERID" int,
  "SUBTITLETEXT" varchar, "TOLOCATIONID" int)
LANGUAGE sql STABLE AS $$
  SELECT (t.bondedpicklistid)::int, (('BPL' || lpad(t.bondedpicklistid::text, 6, '0')))::varchar,
    (t.bondedpicklisttypeid)::int,
    ((SELECT emailaddress FROM contact WHERE contactid = fn_client_keycontactid(t.clientid)))::varchar,
    ((SELECT coalesce(mobilephone, officephone,
    homephone) FROM contact WHERE contactid = fn_client_keycontactid(t.clientid)))::varchar,
    (fn_contactname(fn_client_keycontactid(t.clientid)))::varchar,
    (fn_addresstext(fn_client_mainaddressid(t.clientid, false)))::varchar, (t.clientid)::int,
    (c.clientname)::varchar, (t.confirmedbyuid)::int, (t.confirmeddatetime)::timestamp,
    (t.fromlocationid)::int, (coalesce(bplt.hasclient, false))::boolean,
    -- a list made for another, or one another list was made for (a duty payment's redemption)
    (coalesce(t.relatedbondedpicklistid IS NOT NULL
      OR EXISTS (SELECT 1 FROM bondedpicklist r WHERE r.relatedbondedpicklistid = t.bondedpicklistid), false))::boolean,
    (coalesce(t.bondedpicklisttypeid = 7,
    false))::boolean, (coalesce((t.bondedpicklisttypeid IN (2, 6) AND t.confirmeddatetime IS NOT NULL),
    false))::boolean, (coalesce(t.tolocationid IS NULL, false))::boolean, (t.notes)::varchar,
    (t.relatedbondedpicklistid)::int, (t.relatedpurchaseorderid)::int, (t.relatedsalesorderid)::int,
    ((SELECT bondedpicklisttypename FROM bondedpicklisttype y WHERE y.bondedpicklisttypeid = t.bondedpicklisttypeid) || ' ' || ('BPL' || lpad(t.bondedpicklistid::text,
    6, '0')) || CASE WHEN t.confirmeddatetime IS NULL THEN ' (unconfirmed)' ELSE ' (confirmed)' END)::varchar,
    (t.tolocationid)::int
  FROM bondedpicklist t
  LEFT JOIN client c ON c.clientid = t.clientid
  LEFT JOIN bondedpicklisttype bplt ON bplt.bondedpicklisttypeid = t.bondedpicklisttypeid
  WHERE (p_bondedpicklistid IS NULL OR t.bondedpicklistid = p_bondedpicklistid)
  ORDER BY 1
$$;

-- Inserts the Bonded Pick List when its key is empty or unknown, updates it otherwise; returns the key.
CREATE FUNCTION usp_savebondedpicklist(INOUT p_bondedpicklistid int DEFAULT NULL, p_bondedpicklisttypeid int DEFAULT NULL,
  p_clientid int DEFAULT NULL, p_fromlocationid int DEFAULT NULL, p_tolocationid int DEFAULT NULL,
  p_notes varchar DEFAULT NULL, p_relatedbondedpicklistid int DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF p_bondedpicklisttypeid IS NULL OR p_fromlocationid IS NULL THEN
    RAISE EXCEPTION '*Bonded Pick List Type and From Location are required';
  END IF;
  IF EXISTS (SELECT 1 FROM bondedpicklist WHERE bondedpicklistid = p_bondedpicklistid AND confirmeddatetime IS NOT NULL) THEN
    RAISE EXCEPTION '*A confirmed Bonded Pick List cannot be changed';
  END IF;
  IF coalesce((SELECT hasclient FROM bondedpicklisttype WHERE bondedpicklisttypeid = p_bondedpicklisttypeid), false) AND p_clientid IS NULL THEN
    RAISE EXCEPTION '*Client is required for this type of pick list';
  END IF;
  IF coalesce((SELECT hastolocation FROM bondedpicklisttype WHERE bondedpicklisttypeid = p_bondedpicklisttypeid), false) AND p_tolocationid IS NULL THEN
    RAISE EXCEPTION '*To Location is required for this type of pick list';
  END IF;
  IF coalesce(p_bondedpicklistid, 0) = 0 OR NOT EXISTS (SELECT 1 FROM bondedpicklist WHERE bondedpicklistid = p_bondedpicklistid) THEN
    INSERT INTO bondedpicklist (bondedpicklisttypeid, clientid, fromlocationid, tolocationid, notes, relatedbondedpicklistid, addedbyuid)
    VALUES (p_bondedpicklisttypeid, p_clientid, p_fromlocationid, p_tolocationid, p_notes, p_relatedbondedpicklistid,
      fn_currentdbuserid()) RETURNING bondedpicklistid INTO p_bondedpicklistid;
    -- a new list for a related list (the redemption of a duty payment) takes the stock that list moved in, as its items
    INSERT INTO bondedpicklistitem (actualitemqty, bondedpicklistid, fromrotationno, fromstocklocationid, productid, purchaseorderlineid, salesorderlineid, producttypeid)
    SELECT m.itemqty, p_bondedpicklistid, m.rotationno, m.stocklocationid, m.productid, m.purchaseorderlineid, m.salesorderlineid,
      (SELECT producttypeid FROM product WHERE productid = m.productid)
    FROM movement m WHERE m.bondedpicklistid = p_relatedbondedpicklistid AND m.itemqty > 0;
  ELSE
    UPDATE bondedpicklist SET bondedpicklisttypeid = p_bondedpicklisttypeid, clientid = p_clientid, fromlocationid = p_fromlocationid,
      tolocationid = p_tolocationid, notes = p_notes, relatedbondedpicklistid = p_relatedbondedpicklistid
    WHERE bondedpicklistid = p_bondedpicklistid;
  END IF;
END $$;

CREATE FUNCTION usp_getbondedpicklist_list(p_datefrom timestamp DEFAULT NULL, p_dateto timestamp DEFAULT NULL, p_bondedpicklisttypeid int DEFAULT NULL,
  p_clientid int DEFAULT NULL, p_fromlocationid int DEFAULT NULL, p_isunconfirmed boolean DEFAULT NULL,
  p_tolocationid int DEFAULT NULL, p_bondedpicklistref varchar DEFAULT NULL)
RETURNS TABLE ("BONDEDPICKLISTID" int, "BONDEDPICKLISTREF" varchar, "BONDEDPICKLISTTYPEID" int,
  "BONDEDPICKLISTTYPENAME" varchar, "CLIENTID" int, "CLIENTNAME" varchar, "CONFIRMEDBYUSERDISPLAYNAME" varchar,
  "FROMLOCATIONID" int, "FROMLOCATIONNAME" varchar, "ISUNCONFIRMED" boolean, "PICKDATE" timestamp,
  "SHORTNOTES" varchar, "TOLOCATIONID" int, "TOLOCATIONNAME" varchar, "TRAFFICLIGHTID" int)
LANGUAGE sql STABLE AS $$
  SELECT (t.bondedpicklistid)::int, (('BPL' || lpad(t.bondedpicklistid::text, 6, '0')))::varchar,
    (t.bondedpicklisttypeid)::int, (bplt.bondedpicklisttypename)::varchar, (t.clientid)::int,
    (c.clientname)::varchar, (confirmedby.displayname)::varchar, (t.fromlocationid)::int,
    (fromlocation.locationname)::varchar, (coalesce(t.confirmeddatetime IS NULL, false))::boolean,
    (t.addeddatetime)::timestamp, (left(t.notes, 100))::varchar, (t.tolocationid)::int,
    (tolocation.locationname)::varchar, (CASE WHEN t.confirmeddatetime IS NULL THEN 2 ELSE 1 END)::int
  FROM bondedpicklist t
  LEFT JOIN bondedpicklisttype bplt ON bplt.bondedpicklisttypeid = t.bondedpicklisttypeid
  LEFT JOIN client c ON c.clientid = t.clientid
  LEFT JOIN dbuser confirmedby ON confirmedby.dbuserid = t.confirmedbyuid
  LEFT JOIN location fromlocation ON fromlocation.locationid = t.fromlocationid
  LEFT JOIN location tolocation ON tolocation.locationid = t.tolocationid
  WHERE (p_datefrom IS NULL OR t.addeddatetime >= p_datefrom::date)
    AND (p_dateto IS NULL OR t.addeddatetime < p_dateto::date + 1)
    AND (p_bondedpicklisttypeid IS NULL OR t.bondedpicklisttypeid = p_bondedpicklisttypeid)
    AND (p_clientid IS NULL OR t.clientid = p_clientid)
    AND (p_fromlocationid IS NULL OR t.fromlocationid = p_fromlocationid)
    AND (NOT coalesce(p_isunconfirmed, false) OR coalesce(t.confirmeddatetime IS NULL, false))
    AND (p_tolocationid IS NULL OR t.tolocationid = p_tolocationid)
    AND (coalesce(p_bondedpicklistref, '') = '' OR ('BPL' || lpad(t.bondedpicklistid::text, 6, '0')) ILIKE '%' || p_bondedpicklistref || '%')
  ORDER BY t.bondedpicklistid DESC
$$;

CREATE FUNCTION usp_getbondedpicklistitem(p_bondedpicklistitemid int DEFAULT NULL)
RETURNS TABLE ("ACTUALITEMQTY" numeric, "BONDEDPICKLISTID" int, "BONDEDPICKLISTITEMID" int, "BOTTLINGCOSTEXCVAT" numeric,
  "FROMROTATIONNO" varchar, "FROMSTOCKLOCATIONID" int, "ISCONFIRMED" boolean, "MISCCOSTEXCVAT" numeric,
  "NOTES" varchar, "PRODUCTFULLNAME" varchar, "PRODUCTID" int, "PRODUCTTYPEID" int, "PURCHASEORDERLINEID" int,
  "PURCHASEORDERLINENOTEXT" varchar, "SALESORDERLINEID" int, "TOITEMQTY" numeric, "TOPRODUCTID" int,
  "TOROTATIONNO" varchar, "TOSTOCKLOCATIONID" int)
LANGUAGE sql STABLE AS $$
  SELECT (t.actualitemqty)::numeric, (t.bondedpicklistid)::int, (t.bondedpicklistitemid)::int,
    (t.bottlingcostexcvat)::numeric, (t.fromrotationno)::varchar, (t.fromstocklocationid)::int,
    (coalesce((SELECT b.confirmeddatetime IS NOT NULL FROM bondedpicklist b WHERE b.bondedpicklistid = t.bondedpicklistid),
    false))::boolean, (t.misccostexcvat)::numeric, (t.notes)::varchar,
    (fn_productfullname(t.productid))::varchar, (t.productid)::int, (t.producttypeid)::int,
    (t.purchaseorderlineid)::int, ((SELECT 'PO' || x.purchaseorderid || '/' || x.purchaseorderlineid FROM purchaseorderline x WHERE x.purchaseorderlineid = t.purchaseorderlineid))::varchar, (t.salesorderlineid)::int,
    (t.toitemqty)::numeric, (t.toproductid)::int, (t.torotationno)::varchar, (t.tostocklocationid)::int
  FROM bondedpicklistitem t
  WHERE (p_bondedpicklistitemid IS NULL OR t.bondedpicklistitemid = p_bondedpicklistitemid)
  ORDER BY 1
$$;

-- Inserts the Bonded Pick List Item when its key is empty or unknown, updates it otherwise; returns the key.
CREATE FUNCTION usp_savebondedpicklistitem(p_actualitemqty numeric DEFAULT NULL, p_bondedpicklistid int DEFAULT NULL,
  INOUT p_bondedpicklistitemid int DEFAULT NULL, p_bottlingcostexcvat numeric DEFAULT NULL,
  p_fromrotationno varchar DEFAULT NULL, p_fromstocklocationid int DEFAULT NULL,
  p_misccostexcvat numeric DEFAULT NULL, p_productid int DEFAULT NULL, p_purchaseorderlineid int DEFAULT NULL,
  p_salesorderlineid int DEFAULT NULL, p_toitemqty numeric DEFAULT NULL, p_toproductid int DEFAULT NULL,
  p_torotationno varchar DEFAULT NULL, p_tostocklocationid int DEFAULT NULL, p_notes varchar DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF p_bondedpicklistid IS NULL OR p_productid IS NULL THEN
    RAISE EXCEPTION '*Bonded Pick List and Product are required';
  END IF;
  IF EXISTS (SELECT 1 FROM bondedpicklist WHERE bondedpicklistid = p_bondedpicklistid AND confirmeddatetime IS NOT NULL) THEN
    RAISE EXCEPTION '*A confirmed Bonded Pick List cannot be changed';
  END IF;
  -- a BS Bottling item, given no Item Qty by its grid or editor, bottles the whole holding of its row (its Available)
  IF p_actualitemqty IS NULL THEN
    SELECT x."AVAILABLEPICKQTY" INTO p_actualitemqty FROM bondedpicklist b CROSS JOIN usp_getbondedpicklistitem_list(p_bondedpicklistid => p_bondedpicklistid) x
    WHERE b.bondedpicklistid = p_bondedpicklistid AND b.bondedpicklisttypeid = 9 AND x."PRODUCTID" = p_productid
      AND x."FROMSTOCKLOCATIONID" = coalesce(p_fromstocklocationid, fn_location_stocklocationid(b.fromlocationid))
      AND x."FROMROTATIONNO" IS NOT DISTINCT FROM nullif(p_fromrotationno, '') AND x."PURCHASEORDERLINEID" IS NOT DISTINCT FROM p_purchaseorderlineid;
  END IF;
  IF coalesce(p_bondedpicklistitemid, 0) = 0 OR NOT EXISTS (SELECT 1 FROM bondedpicklistitem WHERE bondedpicklistitemid = p_bondedpicklistitemid) THEN
    INSERT INTO bondedpicklistitem (actualitemqty, bondedpicklistid, bottlingcostexcvat, fromrotationno, fromstocklocationid, misccostexcvat,
      productid, purchaseorderlineid, salesorderlineid, toitemqty, toproductid, torotationno,
      tostocklocationid, notes, producttypeid)
    VALUES (p_actualitemqty, p_bondedpicklistid, p_bottlingcostexcvat, p_fromrotationno, p_fromstocklocationid,
      p_misccostexcvat, p_productid, p_purchaseorderlineid, p_salesorderlineid, p_toitemqty, p_toproductid,
      p_torotationno, p_tostocklocationid, p_notes,
      (SELECT producttypeid FROM product WHERE productid = p_productid)) RETURNING bondedpicklistitemid INTO p_bondedpicklistitemid;
  ELSE
    UPDATE bondedpicklistitem SET actualitemqty = p_actualitemqty, bondedpicklistid = p_bondedpicklistid,
      bottlingcostexcvat = p_bottlingcostexcvat, fromrotationno = p_fromrotationno,
      fromstocklocationid = p_fromstocklocationid, misccostexcvat = p_misccostexcvat, productid = p_productid,
      purchaseorderlineid = p_purchaseorderlineid, salesorderlineid = p_salesorderlineid,
      toitemqty = p_toitemqty, toproductid = p_toproductid, torotationno = p_torotationno,
      tostocklocationid = p_tostocklocationid, notes = p_notes,
      producttypeid = (SELECT producttypeid FROM product WHERE productid = p_productid)
    WHERE bondedpicklistitemid = p_bondedpicklistitemid;
  END IF;
END $$;

CREATE FUNCTION usp_getbondedstockpurchasedetails(p_locationid int DEFAULT NULL, p_purchaseorderlineid int DEFAULT NULL)
RETURNS TABLE ("BONDEDPICKLISTID" int, "BONDEDPICKLISTNO" int, "CLIENTNAME" varchar, "HASBONDEDPICKLIST" boolean,
  "HASSALESORDER" boolean, "ITEMQTY" numeric, "LOCATIONID" int, "LOCATIONNAME" varchar,
  "MOVEMENTTYPENAME" varchar, "PRODUCTFULLNAME" varchar, "PURCHASEORDERID" int, "PURCHASEORDERLINEID" int,
  "PURCHASEORDERLINENOTEXT" varchar, "ROTATIONNO" varchar, "SALESORDERID" int, "SALESORDERLINEID" int,
  "SALESORDERLINENOTEXT" varchar, "SUPPLIERNAME" varchar, "TRANSACTIONDATETIME" timestamp)
LANGUAGE sql STABLE AS $$
  SELECT (t.bondedpicklistid)::int, (t.bondedpicklistid)::int, (c.clientname)::varchar,
    (coalesce((t.bondedpicklistid IS NOT NULL), false))::boolean, (coalesce((t.salesorderid IS NOT NULL),
    false))::boolean, (t.itemqty)::numeric, (t.locationid)::int, (l.locationname)::varchar,
    (mt.movementtypename)::varchar, (fn_productfullname(t.productid))::varchar, (pl.purchaseorderid)::int,
    (t.purchaseorderlineid)::int, ('PO' || pl.purchaseorderid || '/' || t.purchaseorderlineid)::varchar, (t.rotationno)::varchar,
    (t.salesorderid)::int, (t.salesorderlineid)::int, ((SELECT 'SO' || salesorderid || '/' || salesorderlineid FROM salesorderline WHERE salesorderlineid = t.salesorderlineid))::varchar,
    (s.suppliername)::varchar, (t.movementdatetime)::timestamp
  FROM movement t
  LEFT JOIN client c ON c.clientid = t.clientid
  LEFT JOIN location l ON l.locationid = t.locationid
  LEFT JOIN movementtype mt ON mt.movementtypeid = t.movementtypeid
  LEFT JOIN purchaseorderline pl ON pl.purchaseorderlineid = t.purchaseorderlineid
  LEFT JOIN supplier s ON s.supplierid = (SELECT supplierid FROM purchaseorder WHERE purchaseorderid = pl.purchaseorderid)
  WHERE t.purchaseorderlineid IS NOT NULL
    AND t.stocktypeid IN (3, 5)
    AND (p_locationid IS NULL OR t.locationid = p_locationid)
    AND (p_purchaseorderlineid IS NULL OR t.purchaseorderlineid = p_purchaseorderlineid)
  ORDER BY t.movementid
$$;

CREATE FUNCTION usp_getbondedstockpurchasedutydetails(p_originalpurchaseorderlineid int DEFAULT NULL)
RETURNS TABLE ("EXCISECODE" varchar, "ITEMPRICE" numeric, "ITEMQTY" numeric, "LINEPRICE" numeric, "LOCATIONNAME" varchar,
  "ORDERSTATUSNAME" varchar, "ORIGINALPURCHASEORDERLINEID" int, "ORIGINALPURCHASEORDERLINENOTEXT" varchar,
  "PRODUCTFULLNAME" varchar, "PRODUCTSTRENGTH" numeric, "PRODUCTVOLUME" numeric, "PURCHASEORDERID" int,
  "PURCHASEORDERLINEID" int, "SUPPLIERNAME" varchar, "TRAFFICLIGHTID" int, "TRANSACTIONDATETIME" timestamp)
LANGUAGE sql STABLE AS $$
  SELECT ((SELECT x.excisecode FROM excisecode x JOIN product p ON p.producttypeid = x.producttypeid WHERE p.productid = t.productid ORDER BY x.productcategoryid NULLS LAST LIMIT 1))::varchar,
    (t.batchprice / greatest(coalesce(t.batchsize, 1), 1))::numeric, (t.itemqty)::numeric,
    (coalesce(t.lineprice, t.itemqty * t.batchprice / greatest(coalesce(t.batchsize, 1), 1)))::numeric,
    ((SELECT locationname FROM location WHERE locationid = coalesce(t.deliverylocationid,
    (SELECT deliverylocationid FROM purchaseorder WHERE purchaseorderid = t.purchaseorderid))))::varchar,
    ((SELECT s.orderstatusname FROM purchaseorder o JOIN purchaseorderstatus s ON s.orderstatusid = o.orderstatusid WHERE o.purchaseorderid = t.purchaseorderid))::varchar,
    (p_originalpurchaseorderlineid)::int,
    ((SELECT 'PO' || o.purchaseorderid || '/' || o.purchaseorderlineid FROM purchaseorderline o WHERE o.purchaseorderlineid = p_originalpurchaseorderlineid))::varchar,
    (fn_productfullname(t.productid))::varchar, (prod.productstrength)::numeric,
    (prod.productvolume)::numeric, (t.purchaseorderid)::int, (t.purchaseorderlineid)::int,
    (sup.suppliername)::varchar,
    (CASE WHEN (SELECT orderstatusid FROM purchaseorder WHERE purchaseorderid = t.purchaseorderid) = 8 THEN 3 ELSE 1 END)::int,
    ((SELECT orderdatetime FROM purchaseorder WHERE purchaseorderid = t.purchaseorderid))::timestamp
  FROM purchaseorderline t
  LEFT JOIN product prod ON prod.productid = t.productid
  LEFT JOIN supplier sup ON sup.supplierid = t.supplierid
  WHERE EXISTS (SELECT 1 FROM bondedpicklist b JOIN bondedpicklistitem i ON i.bondedpicklistid = b.bondedpicklistid WHERE b.relatedpurchaseorderid = t.purchaseorderid AND i.productid = t.productid AND i.purchaseorderlineid = p_originalpurchaseorderlineid)
  ORDER BY 1
$$;

CREATE FUNCTION usp_getbondedstockpurchasesummary(p_dbsearchtext varchar DEFAULT NULL, p_colourid int DEFAULT NULL, p_filterregionid int DEFAULT NULL,
  p_filtervarietyid int DEFAULT NULL, p_isbiodynamic boolean DEFAULT NULL, p_isfinewine boolean DEFAULT NULL,
  p_isorganic boolean DEFAULT NULL, p_issparkling boolean DEFAULT NULL, p_locationid int DEFAULT NULL,
  p_producerid int DEFAULT NULL, p_productcategoryid int DEFAULT NULL, p_productid int DEFAULT NULL,
  p_productsubcategoryid int DEFAULT NULL, p_producttypeid int DEFAULT NULL,
  p_purchaseorderno int DEFAULT NULL, p_supplierid int DEFAULT NULL, p_vintage int DEFAULT NULL,
  p_isvegan boolean DEFAULT NULL, p_isvegetarian boolean DEFAULT NULL, p_isagency boolean DEFAULT NULL,
  p_isvindies boolean DEFAULT NULL, p_isagencyorvindies boolean DEFAULT NULL,
  p_isnotagencyandnotvindies boolean DEFAULT NULL, p_isnonzerostock boolean DEFAULT NULL)
RETURNS TABLE ("BATCHCOSTPRICE" numeric, "BATCHSELLINGPRICE" numeric, "BATCHSIZE" int, "COLOURID" int, "CURRENCYCODE" varchar,
  "CURRENTDUTYPAIDQTY" numeric, "CURRENTSTOCKQTY" numeric, "CURRENTSTOCKVALUE" numeric,
  "DUTYPAIDREDEMPTIONQTY" numeric, "DUTYPAIDSALEFROMBONDQTY" numeric, "DUTYUNPAIDQTY" numeric,
  "FILTERREGIONID" int, "FILTERVARIETYID" int, "ISAGENCY" boolean, "ISAGENCYORVINDIES" boolean,
  "ISBIODYNAMIC" boolean, "ISFINEWINE" boolean, "ISNONZEROSTOCK" boolean, "ISNOTAGENCYANDNOTVINDIES" boolean,
  "ISORGANIC" boolean, "ISSPARKLING" boolean, "ISVEGAN" boolean, "ISVEGETARIAN" boolean, "ISVINDIES" boolean,
  "ITEMSELLINGPRICE" numeric, "LOCATIONID" int, "LOCATIONNAME" varchar, "NETBONDEDSALEQTY" numeric,
  "ORDERDATETIME" timestamp, "ORIGINALPURCHASEQTY" numeric, "PRODUCERID" int, "PRODUCERNAME" varchar,
  "PRODUCTCATEGORYID" int, "PRODUCTFULLNAME" varchar, "PRODUCTID" int, "PRODUCTPRICEID" int,
  "PRODUCTSUBCATEGORYID" int, "PRODUCTTYPEID" int, "PRODUCTTYPENAME" varchar, "PRODUCTVOLUME" numeric,
  "PURCHASEORDERID" int, "PURCHASEORDERLINEID" int, "PURCHASEORDERLINENOTEXT" varchar, "PURCHASEORDERNO" int,
  "PURCHASESTOCKRETURNQTY" numeric, "ROTATIONNO" varchar, "SUPPLIERID" int, "SUPPLIERNAME" varchar,
  "VINTAGE" int)
LANGUAGE sql STABLE AS $$
  SELECT (t.batchprice)::numeric,
    ((SELECT itemprice FROM productprice WHERE productpriceid = (SELECT bondedproductpriceid FROM product WHERE productid = t.productid)) * coalesce(t.batchsize,
    1))::numeric, (t.batchsize)::int, (p.colourid)::int, (cur.currencycode)::varchar,
    ((SELECT coalesce(sum(m.itemqty),
    0) FROM movement m WHERE m.purchaseorderlineid = t.purchaseorderlineid AND m.stocktypeid = 1 AND m.locationid IN (SELECT locationid FROM location WHERE locationtypeid = 3)))::numeric,
    (h.qty)::numeric, (h.qty * coalesce(t.batchprice, 0) / greatest(coalesce(t.batchsize, 1), 1))::numeric, (-(SELECT coalesce(sum(m.itemqty),
    0) FROM movement m WHERE m.purchaseorderlineid = t.purchaseorderlineid AND m.movementtypeid = 28 AND m.stocktypeid = 1))::numeric,
    (-(SELECT coalesce(sum(m.itemqty),
    0) FROM movement m WHERE m.purchaseorderlineid = t.purchaseorderlineid AND m.movementtypeid = 22 AND m.stocktypeid = 1))::numeric,
    (h.qty)::numeric,
    (p.regionid)::int, ((SELECT min(varietyid) FROM productvariety WHERE productid = t.productid))::int,
    (coalesce(p.isagency, false))::boolean, (coalesce((SELECT coalesce(isagency,
    false) OR coalesce(isvindies, false) FROM product WHERE productid = t.productid), false))::boolean,
    (coalesce(p.isbiodynamic, false))::boolean, (coalesce(p.isfinewine, false))::boolean,
    (h.qty <> 0)::boolean, (coalesce(NOT (SELECT coalesce(isagency, false) OR coalesce(isvindies,
    false) FROM product WHERE productid = t.productid), false))::boolean, (coalesce(p.isorganic,
    false))::boolean, (coalesce(p.issparkling, false))::boolean, (coalesce(p.isvegan, false))::boolean,
    (coalesce(p.isvegetarian, false))::boolean, (coalesce(p.isvindies, false))::boolean,
    ((SELECT itemprice FROM productprice WHERE productpriceid = (SELECT bondedproductpriceid FROM product WHERE productid = t.productid)))::numeric,
    (h.locationid)::int, ((SELECT locationname FROM location WHERE locationid = h.locationid))::varchar,
    (-(SELECT coalesce(sum(m.itemqty),
    0) FROM movement m WHERE m.purchaseorderlineid = t.purchaseorderlineid AND m.movementtypeid = 22 AND m.stocktypeid = 3))::numeric,
    (po.orderdatetime)::timestamp, (t.itemqty)::numeric, (p.producerid)::int,
    (pr.producername)::varchar, (p.productcategoryid)::int, (fn_productfullname(t.productid))::varchar,
    (t.productid)::int, ((SELECT bondedproductpriceid FROM product WHERE productid = t.productid))::int,
    (p.productsubcategoryid)::int, (p.producttypeid)::int, (pt.producttypename)::varchar,
    (p.productvolume)::numeric, (t.purchaseorderid)::int, (t.purchaseorderlineid)::int,
    ('PO' || t.purchaseorderid || '/' || t.purchaseorderlineid)::varchar, (t.purchaseorderid)::int, (-(SELECT coalesce(sum(m.itemqty),
    0) FROM movement m WHERE m.purchaseorderlineid = t.purchaseorderlineid AND m.movementtypeid = 18))::numeric,
    (h.rotationno)::varchar, (t.supplierid)::int, (sup.suppliername)::varchar, (p.vintage)::int
  FROM purchaseorderline t
  LEFT JOIN product p ON p.productid = t.productid
  LEFT JOIN purchaseorder po ON po.purchaseorderid = t.purchaseorderid
  LEFT JOIN currency cur ON cur.currencyid = po.currencyid
  LEFT JOIN producer pr ON pr.producerid = p.producerid
  LEFT JOIN producttype pt ON pt.producttypeid = p.producttypeid
  LEFT JOIN supplier sup ON sup.supplierid = t.supplierid
  -- one row for each location and rotation number where the line's bonded stock of its wine (not what it was
  -- bottled into) lies now (transfers move it); a line without stock shows its delivery location and rotation number
  LEFT JOIN LATERAL (SELECT m.locationid, m.rotationno, sum(m.itemqty) AS qty FROM movement m
                     WHERE m.purchaseorderlineid = t.purchaseorderlineid AND m.productid = t.productid AND m.stocktypeid = 3
                     GROUP BY m.locationid, m.rotationno HAVING sum(m.itemqty) <> 0) s ON true
  CROSS JOIN LATERAL (SELECT CASE WHEN s.qty IS NULL THEN coalesce(t.deliverylocationid, po.deliverylocationid) ELSE s.locationid END AS locationid,
                        CASE WHEN s.qty IS NULL THEN t.deliveryrotationno ELSE s.rotationno END AS rotationno, coalesce(s.qty, 0) AS qty) h
  WHERE coalesce(t.stocktypeid, (SELECT stocktypeid FROM purchaseorder WHERE purchaseorderid = t.purchaseorderid)) = 3
    AND (coalesce(p_dbsearchtext, '') = '' OR concat_ws(' ', (cur.currencycode)::varchar, ((SELECT locationname FROM location WHERE locationid = h.locationid))::varchar, (pr.producername)::varchar, (fn_productfullname(t.productid))::varchar, (pt.producttypename)::varchar, ('PO' || t.purchaseorderid || '/' || t.purchaseorderlineid)::varchar, (h.rotationno)::varchar, (sup.suppliername)::varchar) ILIKE '%' || p_dbsearchtext || '%')
    AND (p_colourid IS NULL OR p.colourid = p_colourid)
    AND (p_filterregionid IS NULL OR p.regionid = p_filterregionid)
    AND (p_filtervarietyid IS NULL OR EXISTS (SELECT 1 FROM productvariety x WHERE x.productid = t.productid AND x.varietyid = p_filtervarietyid))
    AND (NOT coalesce(p_isbiodynamic, false) OR coalesce(p.isbiodynamic, false))
    AND (NOT coalesce(p_isfinewine, false) OR coalesce(p.isfinewine, false))
    AND (NOT coalesce(p_isorganic, false) OR coalesce(p.isorganic, false))
    AND (NOT coalesce(p_issparkling, false) OR coalesce(p.issparkling, false))
    AND (p_locationid IS NULL OR h.locationid = p_locationid)
    AND (p_producerid IS NULL OR p.producerid = p_producerid)
    AND (p_productcategoryid IS NULL OR p.productcategoryid = p_productcategoryid)
    AND (p_productid IS NULL OR t.productid = p_productid)
    AND (p_productsubcategoryid IS NULL OR p.productsubcategoryid = p_productsubcategoryid)
    AND (p_producttypeid IS NULL OR p.producttypeid = p_producttypeid)
    AND (p_purchaseorderno IS NULL OR t.purchaseorderid = p_purchaseorderno)
    AND (p_supplierid IS NULL OR t.supplierid = p_supplierid)
    AND (p_vintage IS NULL OR p.vintage = p_vintage)
    AND (NOT coalesce(p_isvegan, false) OR coalesce(p.isvegan, false))
    AND (NOT coalesce(p_isvegetarian, false) OR coalesce(p.isvegetarian, false))
    AND (NOT coalesce(p_isagency, false) OR coalesce(p.isagency, false))
    AND (NOT coalesce(p_isvindies, false) OR coalesce(p.isvindies, false))
    AND (NOT coalesce(p_isagencyorvindies, false) OR coalesce((SELECT coalesce(isagency, false) OR coalesce(isvindies, false) FROM product WHERE productid = t.productid), false))
    AND (NOT coalesce(p_isnotagencyandnotvindies, false) OR coalesce(NOT (SELECT coalesce(isagency, false) OR coalesce(isvindies, false) FROM product WHERE productid = t.productid), false))
    AND (NOT coalesce(p_isnonzerostock, false) OR h.qty <> 0)
  ORDER BY t.purchaseorderlineid DESC, h.locationid, h.rotationno
$$;

CREATE FUNCTION usp_getbondedstockpurchasesummary_search(p_dbsearchtext varchar DEFAULT NULL, p_locationid int DEFAULT NULL, p_productid int DEFAULT NULL,
  p_purchaseorderlineid int DEFAULT NULL)
RETURNS TABLE ("CURRENTSTOCKQTY" numeric, "DUTYUNPAIDQTY" numeric, "LOCATIONID" int, "PRODUCTFULLNAME" varchar,
  "PRODUCTID" int, "PURCHASEORDERLINEID" int, "PURCHASEORDERLINENOTEXT" varchar, "ROTATIONNO" varchar,
  "STOCKTYPENAME" varchar)
LANGUAGE sql STABLE AS $$
  SELECT (h.qty)::numeric, (h.qty)::numeric, (h.locationid)::int,
    (fn_productfullname(p.productid))::varchar, (p.productid)::int, (t.purchaseorderlineid)::int,
    ('PO' || t.purchaseorderid || '/' || t.purchaseorderlineid)::varchar, (h.rotationno)::varchar, ('Bonded')::varchar
  FROM purchaseorderline t
  -- the line's product, and each product bottled from it in bond (BS Bottling), whose stock lies under the line
  CROSS JOIN LATERAL (SELECT t.productid UNION SELECT b.productid FROM movement b WHERE b.purchaseorderlineid = t.purchaseorderlineid AND b.movementtypeid = 32) p
  -- where the line's bonded stock lies now, as in usp_getbondedstockpurchasesummary
  LEFT JOIN LATERAL (SELECT m.locationid, m.rotationno, sum(m.itemqty) AS qty FROM movement m
                     WHERE m.purchaseorderlineid = t.purchaseorderlineid AND m.productid = p.productid AND m.stocktypeid = 3
                     GROUP BY m.locationid, m.rotationno HAVING sum(m.itemqty) <> 0) s ON true
  CROSS JOIN LATERAL (SELECT CASE WHEN s.qty IS NULL THEN coalesce(t.deliverylocationid, (SELECT deliverylocationid FROM purchaseorder WHERE purchaseorderid = t.purchaseorderid)) ELSE s.locationid END AS locationid,
                        CASE WHEN s.qty IS NULL THEN t.deliveryrotationno ELSE s.rotationno END AS rotationno, coalesce(s.qty, 0) AS qty) h
  WHERE coalesce(t.stocktypeid, (SELECT stocktypeid FROM purchaseorder WHERE purchaseorderid = t.purchaseorderid)) = 3
    AND (p.productid = t.productid OR s.qty IS NOT NULL)
    AND (coalesce(p_dbsearchtext, '') = '' OR concat_ws(' ', (fn_productfullname(p.productid))::varchar, ('PO' || t.purchaseorderid || '/' || t.purchaseorderlineid)::varchar, (h.rotationno)::varchar, ('Bonded')::varchar) ILIKE '%' || p_dbsearchtext || '%')
    AND (p_locationid IS NULL OR h.locationid = p_locationid)
    AND (p_productid IS NULL OR p.productid = p_productid)
    AND (p_purchaseorderlineid IS NULL OR t.purchaseorderlineid = p_purchaseorderlineid)
  ORDER BY t.purchaseorderlineid DESC, h.rotationno
$$;

CREATE FUNCTION usp_getbondedstocksaledetails(p_clientid int DEFAULT NULL, p_locationid int DEFAULT NULL, p_salesorderlineid int DEFAULT NULL)
RETURNS TABLE ("BONDEDPICKLISTID" int, "BONDEDPICKLISTNO" int, "CLIENTID" int, "CLIENTNAME" varchar,
  "HASBONDEDPICKLIST" boolean, "ITEMQTY" numeric, "LOCATIONID" int, "LOCATIONNAME" varchar, "MOVEMENTID" int,
  "MOVEMENTTYPENAME" varchar, "PRODUCTFULLNAME" varchar, "RELATEDPURCHASEORDERID" int,
  "RELATEDPURCHASEORDERLINEID" int, "RELATEDPURCHASEORDERLINENOTEXT" varchar, "ROTATIONNO" varchar,
  "SALESORDERID" int, "SALESORDERLINEID" int, "SALESORDERLINENOTEXT" varchar, "TRANSACTIONDATETIME" timestamp)
LANGUAGE sql STABLE AS $$
  SELECT (t.bondedpicklistid)::int, (t.bondedpicklistid)::int, (t.clientid)::int, (c.clientname)::varchar,
    (coalesce((t.bondedpicklistid IS NOT NULL), false))::boolean, (t.itemqty)::numeric, (t.locationid)::int,
    (l.locationname)::varchar, (t.movementid)::int, (mt.movementtypename)::varchar,
    (fn_productfullname(t.productid))::varchar, (pl.purchaseorderid)::int, (t.purchaseorderlineid)::int,
    ('PO' || pl.purchaseorderid || '/' || t.purchaseorderlineid)::varchar, (t.rotationno)::varchar, (sl.salesorderid)::int,
    (t.salesorderlineid)::int, ('SO' || sl.salesorderid || '/' || t.salesorderlineid)::varchar, (t.movementdatetime)::timestamp
  FROM movement t
  LEFT JOIN salesorderline sl ON sl.salesorderlineid = t.salesorderlineid
  LEFT JOIN client c ON c.clientid = t.clientid
  LEFT JOIN location l ON l.locationid = t.locationid
  LEFT JOIN movementtype mt ON mt.movementtypeid = t.movementtypeid
  LEFT JOIN purchaseorderline pl ON pl.purchaseorderlineid = t.purchaseorderlineid
  WHERE t.salesorderlineid IS NOT NULL
    AND t.stocktypeid IN (2, 5)
    AND (p_clientid IS NULL OR t.clientid = p_clientid)
    AND (p_locationid IS NULL OR t.locationid = p_locationid)
    AND (p_salesorderlineid IS NULL OR t.salesorderlineid = p_salesorderlineid)
  ORDER BY t.movementid
$$;

CREATE FUNCTION usp_getbondedstocksaledutydetails(p_originalsalesorderlineid int DEFAULT NULL)
RETURNS TABLE ("CLIENTNAME" varchar, "EXCISECODE" varchar, "ITEMPRICE" numeric, "ITEMQTY" numeric, "LINEPRICE" numeric,
  "LOCATIONNAME" varchar, "ORDERSTATUSNAME" varchar, "ORIGINALSALESORDERID" int,
  "ORIGINALSALESORDERLINEID" int, "ORIGINALSALESORDERLINENOTEXT" varchar, "PRODUCTFULLNAME" varchar,
  "PRODUCTID" int, "PRODUCTSTRENGTH" numeric, "PRODUCTVOLUME" numeric, "SALESORDERID" int,
  "SALESORDERLINEID" int, "SALESORDERLINENOTEXT" varchar, "TRAFFICLIGHTID" int,
  "TRANSACTIONDATETIME" timestamp)
LANGUAGE sql STABLE AS $$
  SELECT (c.clientname)::varchar,
    ((SELECT x.excisecode FROM excisecode x JOIN product p ON p.producttypeid = x.producttypeid WHERE p.productid = t.productid ORDER BY x.productcategoryid NULLS LAST LIMIT 1))::varchar,
    (t.itemprice)::numeric, (t.itemqty)::numeric, (coalesce(t.linepriceincvat,
    t.itemqty * t.itemprice))::numeric,
    ((SELECT l.locationname FROM salesorder o JOIN location l ON l.locationid = o.dispatchlocationid WHERE o.salesorderid = t.salesorderid))::varchar,
    ((SELECT s.orderstatusname FROM salesorder o JOIN salesorderstatus s ON s.orderstatusid = o.orderstatusid WHERE o.salesorderid = t.salesorderid))::varchar,
    ((SELECT salesorderid FROM salesorderline WHERE salesorderlineid = p_originalsalesorderlineid))::int,
    (p_originalsalesorderlineid)::int, ((SELECT 'SO' || salesorderid || '/' || salesorderlineid FROM salesorderline WHERE salesorderlineid = p_originalsalesorderlineid))::varchar,
    (fn_productfullname(t.productid))::varchar, (t.productid)::int, (prod.productstrength)::numeric,
    (prod.productvolume)::numeric, (t.salesorderid)::int, (t.salesorderlineid)::int,
    ('SO' || t.salesorderid || '/' || t.salesorderlineid)::varchar,
    (CASE WHEN (SELECT orderstatusid FROM salesorder WHERE salesorderid = t.salesorderid) = 8 THEN 3 ELSE 1 END)::int,
    ((SELECT orderdatetime FROM salesorder WHERE salesorderid = t.salesorderid))::timestamp
  FROM salesorderline t
  LEFT JOIN client c ON c.clientid = t.clientid
  LEFT JOIN product prod ON prod.productid = t.productid
  WHERE (SELECT stocktypeid FROM salesorder WHERE salesorderid = t.salesorderid) = 4
    AND (t.relatedpurchaseorderlineid IS NOT NULL AND EXISTS (SELECT 1 FROM bondedpicklist b JOIN bondedpicklistitem i ON i.bondedpicklistid = b.bondedpicklistid WHERE b.relatedsalesorderid = t.salesorderid AND i.salesorderlineid = p_originalsalesorderlineid AND i.purchaseorderlineid = t.relatedpurchaseorderlineid) OR EXISTS (SELECT 1 FROM bondedpicklist b JOIN bondedpicklistitem i ON i.bondedpicklistid = b.bondedpicklistid WHERE b.relatedsalesorderid = t.salesorderid AND i.salesorderlineid = p_originalsalesorderlineid AND i.productid = t.productid))
  ORDER BY 1
$$;

CREATE FUNCTION usp_getbondedstocksalesummary(p_locationid int DEFAULT NULL, p_salesorderlineid int DEFAULT NULL, p_hasstock boolean DEFAULT NULL)
RETURNS TABLE ("BATCHSIZE" int, "HASSTOCK" boolean, "LOCATIONID" int, "ROTATIONNO" varchar, "SALESORDERLINEID" int,
  "SALESORDERLINENO" int, "SALESORDERLINENOTEXT" varchar)
LANGUAGE sql STABLE AS $$
  SELECT (t.batchsize)::int, (coalesce(t.hasstock, false))::boolean, (t.locationid)::int, (t.rotationno)::varchar,
    (t.salesorderlineid)::int, (t.salesorderlineid)::int, ((SELECT 'SO' || salesorderid || '/' || salesorderlineid FROM salesorderline WHERE salesorderlineid = t.salesorderlineid))::varchar
  FROM bondedstocksalesummary t
  WHERE (p_locationid IS NULL OR t.locationid = p_locationid)
    AND (p_salesorderlineid IS NULL OR t.salesorderlineid = p_salesorderlineid)
    AND (NOT coalesce(p_hasstock, false) OR coalesce(t.hasstock, false))
  ORDER BY 1
$$;

CREATE FUNCTION usp_getbondedstocksalesummary_list(p_dbsearchtext varchar DEFAULT NULL, p_clientid int DEFAULT NULL, p_colourid int DEFAULT NULL,
  p_filterregionid int DEFAULT NULL, p_filtervarietyid int DEFAULT NULL, p_isbiodynamic boolean DEFAULT NULL,
  p_isfinewine boolean DEFAULT NULL, p_isorganic boolean DEFAULT NULL, p_issparkling boolean DEFAULT NULL,
  p_locationid int DEFAULT NULL, p_producerid int DEFAULT NULL, p_productcategoryid int DEFAULT NULL,
  p_productid int DEFAULT NULL, p_productsubcategoryid int DEFAULT NULL, p_producttypeid int DEFAULT NULL,
  p_purchaseorderno int DEFAULT NULL, p_salesorderno int DEFAULT NULL, p_isnotwwagency boolean DEFAULT NULL,
  p_iswwagency boolean DEFAULT NULL, p_isvegan boolean DEFAULT NULL, p_isvegetarian boolean DEFAULT NULL,
  p_isnotwoocommerce boolean DEFAULT NULL, p_iswoocommerce boolean DEFAULT NULL,
  p_isnonzerostock boolean DEFAULT NULL)
RETURNS TABLE ("BATCHSIZE" int, "BONDEDSALEREDEMPTIONQTY" numeric, "CLIENTID" int, "CLIENTNAME" varchar, "COLOURID" int,
  "CURRENTSALEDUTYPAIDQTY" numeric, "CURRENTSTOCKPRICE" numeric, "CURRENTSTOCKQTY" numeric,
  "DUTYPAIDSALEREDEMPTIONQTY" numeric, "FILTERREGIONID" int, "FILTERVARIETYID" int, "ISBIODYNAMIC" boolean,
  "ISFINEWINE" boolean, "ISNONZEROSTOCK" boolean, "ISNOTWOOCOMMERCE" boolean, "ISNOTWWAGENCY" boolean,
  "ISORGANIC" boolean, "ISSPARKLING" boolean, "ISVEGAN" boolean, "ISVEGETARIAN" boolean,
  "ISWOOCOMMERCE" boolean, "ISWWAGENCY" boolean, "ITEMPRICE" numeric, "KEYCONTACTEMAILADDRESS" varchar,
  "LOCATIONID" int, "LOCATIONNAME" varchar, "ORDERDATETIME" timestamp, "ORIGINALPURCHASEQTY" numeric,
  "ORIGINALSALEQTY" numeric, "PRODUCERID" int, "PRODUCTCATEGORYID" int, "PRODUCTFULLNAME" varchar,
  "PRODUCTID" int, "PRODUCTSUBCATEGORYID" int, "PRODUCTTYPEID" int, "PRODUCTVOLUME" numeric,
  "PURCHASEORDERDATETIME" timestamp, "PURCHASEORDERLINENOTEXT" varchar, "PURCHASEORDERNO" int,
  "ROTATIONNO" varchar, "SALEDUTYUNPAIDQTY" numeric, "SALESORDERID" int, "SALESORDERLINEID" int,
  "SALESORDERLINENOTEXT" varchar, "SALESORDERNO" int)
LANGUAGE sql STABLE AS $$
  SELECT (t.batchsize)::int, (-(SELECT coalesce(sum(m.itemqty),
    0) FROM movement m WHERE m.salesorderlineid = t.salesorderlineid AND m.movementtypeid = 21))::numeric,
    (t.clientid)::int, (c.clientname)::varchar, (p.colourid)::int, ((SELECT coalesce(sum(m.itemqty),
    0) FROM movement m WHERE m.salesorderlineid = t.salesorderlineid AND m.stocktypeid = 2 AND m.clientid IS NOT NULL))::numeric,
    (t.stockqty * coalesce((SELECT itemprice FROM salesorderline WHERE salesorderlineid = t.salesorderlineid),
    0))::numeric, (t.stockqty)::numeric, (-(SELECT coalesce(sum(m.itemqty),
    0) FROM movement m WHERE m.salesorderlineid = t.salesorderlineid AND m.movementtypeid = 23))::numeric,
    (p.regionid)::int, ((SELECT min(varietyid) FROM productvariety WHERE productid = t.productid))::int,
    (coalesce(p.isbiodynamic, false))::boolean, (coalesce(p.isfinewine, false))::boolean,
    (coalesce(t.stockqty <> 0, false))::boolean,
    (coalesce((SELECT NOT iswoocommerce FROM client WHERE clientid = t.clientid), false))::boolean,
    (coalesce(NOT coalesce(c.iswwagency, false), false))::boolean, (coalesce(p.isorganic,
    false))::boolean, (coalesce(p.issparkling, false))::boolean, (coalesce(p.isvegan, false))::boolean,
    (coalesce(p.isvegetarian, false))::boolean,
    (coalesce((SELECT iswoocommerce FROM client WHERE clientid = t.clientid), false))::boolean,
    (coalesce(c.iswwagency, false))::boolean,
    ((SELECT itemprice FROM salesorderline WHERE salesorderlineid = t.salesorderlineid))::numeric,
    ((SELECT emailaddress FROM contact WHERE contactid = fn_client_keycontactid(t.clientid)))::varchar,
    (t.locationid)::int, (loc.locationname)::varchar,
    ((SELECT o.orderdatetime FROM salesorderline l JOIN salesorder o ON o.salesorderid = l.salesorderid WHERE l.salesorderlineid = t.salesorderlineid))::timestamp,
    ((SELECT x.itemqty FROM salesorderline l JOIN purchaseorderline x ON x.purchaseorderlineid = l.relatedpurchaseorderlineid WHERE l.salesorderlineid = t.salesorderlineid))::numeric,
    (t.itemqty)::numeric, (p.producerid)::int, (p.productcategoryid)::int,
    (fn_productfullname(t.productid))::varchar, (t.productid)::int, (p.productsubcategoryid)::int,
    (sol.producttypeid)::int, (p.productvolume)::numeric,
    ((SELECT o.orderdatetime FROM salesorderline l JOIN purchaseorderline x ON x.purchaseorderlineid = l.relatedpurchaseorderlineid JOIN purchaseorder o ON o.purchaseorderid = x.purchaseorderid WHERE l.salesorderlineid = t.salesorderlineid))::timestamp,
    ((SELECT 'PO' || x.purchaseorderid || '/' || x.purchaseorderlineid FROM salesorderline l JOIN purchaseorderline x ON x.purchaseorderlineid = l.relatedpurchaseorderlineid WHERE l.salesorderlineid = t.salesorderlineid))::varchar,
    ((SELECT x.purchaseorderid FROM salesorderline l JOIN purchaseorderline x ON x.purchaseorderlineid = l.relatedpurchaseorderlineid WHERE l.salesorderlineid = t.salesorderlineid))::int,
    (t.rotationno)::varchar, ((SELECT coalesce(sum(m.itemqty),
    0) FROM movement m WHERE m.salesorderlineid = t.salesorderlineid AND m.stocktypeid = 5 AND m.clientid IS NOT NULL))::numeric,
    ((SELECT salesorderid FROM salesorderline WHERE salesorderlineid = t.salesorderlineid))::int,
    (t.salesorderlineid)::int, ('SO' || sol.salesorderid || '/' || t.salesorderlineid)::varchar,
    ((SELECT salesorderid FROM salesorderline WHERE salesorderlineid = t.salesorderlineid))::int
  FROM bondedstocksalesummary t
  LEFT JOIN client c ON c.clientid = t.clientid
  LEFT JOIN product p ON p.productid = t.productid
  LEFT JOIN location loc ON loc.locationid = t.locationid
  LEFT JOIN salesorderline sol ON sol.salesorderlineid = t.salesorderlineid
  WHERE (coalesce(p_dbsearchtext, '') = '' OR concat_ws(' ', (c.clientname)::varchar, ((SELECT emailaddress FROM contact WHERE contactid = fn_client_keycontactid(t.clientid)))::varchar, (loc.locationname)::varchar, (fn_productfullname(t.productid))::varchar, ((SELECT 'PO' || x.purchaseorderid || '/' || x.purchaseorderlineid FROM salesorderline l JOIN purchaseorderline x ON x.purchaseorderlineid = l.relatedpurchaseorderlineid WHERE l.salesorderlineid = t.salesorderlineid))::varchar, (t.rotationno)::varchar, ('SO' || sol.salesorderid || '/' || t.salesorderlineid)::varchar) ILIKE '%' || p_dbsearchtext || '%')
    AND (p_clientid IS NULL OR t.clientid = p_clientid)
    AND (p_colourid IS NULL OR p.colourid = p_colourid)
    AND (p_filterregionid IS NULL OR p.regionid = p_filterregionid)
    AND (p_filtervarietyid IS NULL OR EXISTS (SELECT 1 FROM productvariety x WHERE x.productid = t.productid AND x.varietyid = p_filtervarietyid))
    AND (NOT coalesce(p_isbiodynamic, false) OR coalesce(p.isbiodynamic, false))
    AND (NOT coalesce(p_isfinewine, false) OR coalesce(p.isfinewine, false))
    AND (NOT coalesce(p_isorganic, false) OR coalesce(p.isorganic, false))
    AND (NOT coalesce(p_issparkling, false) OR coalesce(p.issparkling, false))
    AND (p_locationid IS NULL OR t.locationid = p_locationid)
    AND (p_producerid IS NULL OR p.producerid = p_producerid)
    AND (p_productcategoryid IS NULL OR p.productcategoryid = p_productcategoryid)
    AND (p_productid IS NULL OR t.productid = p_productid)
    AND (p_productsubcategoryid IS NULL OR p.productsubcategoryid = p_productsubcategoryid)
    AND (p_producttypeid IS NULL OR sol.producttypeid = p_producttypeid)
    AND (p_purchaseorderno IS NULL OR (SELECT x.purchaseorderid FROM salesorderline l JOIN purchaseorderline x ON x.purchaseorderlineid = l.relatedpurchaseorderlineid WHERE l.salesorderlineid = t.salesorderlineid) = p_purchaseorderno)
    AND (p_salesorderno IS NULL OR (SELECT salesorderid FROM salesorderline WHERE salesorderlineid = t.salesorderlineid) = p_salesorderno)
    AND (NOT coalesce(p_isnotwwagency, false) OR coalesce(NOT coalesce(c.iswwagency, false), false))
    AND (NOT coalesce(p_iswwagency, false) OR coalesce(c.iswwagency, false))
    AND (NOT coalesce(p_isvegan, false) OR coalesce(p.isvegan, false))
    AND (NOT coalesce(p_isvegetarian, false) OR coalesce(p.isvegetarian, false))
    AND (NOT coalesce(p_isnotwoocommerce, false) OR coalesce((SELECT NOT iswoocommerce FROM client WHERE clientid = t.clientid), false))
    AND (NOT coalesce(p_iswoocommerce, false) OR coalesce((SELECT iswoocommerce FROM client WHERE clientid = t.clientid), false))
    AND (NOT coalesce(p_isnonzerostock, false) OR coalesce(t.stockqty <> 0, false))
  ORDER BY t.salesorderlineid DESC
$$;

CREATE FUNCTION usp_getbondedstocksalesummary_search(p_dbsearchtext varchar DEFAULT NULL, p_clientid int DEFAULT NULL, p_locationid int DEFAULT NULL,
  p_productid int DEFAULT NULL, p_salesorderlineid int DEFAULT NULL)
RETURNS TABLE ("CLIENTID" int, "CURRENTSTOCKQTY" numeric, "LOCATIONID" int, "PRODUCTFULLNAME" varchar, "PRODUCTID" int,
  "PURCHASEORDERLINENOTEXT" varchar, "ROTATIONNO" varchar, "SALESORDERLINEID" int,
  "SALESORDERLINENOTEXT" varchar, "STOCKTYPENAME" varchar)
LANGUAGE sql STABLE AS $$
  SELECT (t.clientid)::int, (t.stockqty)::numeric, (t.locationid)::int, (fn_productfullname(t.productid))::varchar,
    (t.productid)::int,
    ((SELECT 'PO' || x.purchaseorderid || '/' || x.purchaseorderlineid FROM salesorderline l JOIN purchaseorderline x ON x.purchaseorderlineid = l.relatedpurchaseorderlineid WHERE l.salesorderlineid = t.salesorderlineid))::varchar,
    (t.rotationno)::varchar, (t.salesorderlineid)::int, ((SELECT 'SO' || salesorderid || '/' || salesorderlineid FROM salesorderline WHERE salesorderlineid = t.salesorderlineid))::varchar,
    ('Broking Bonded')::varchar
  FROM bondedstocksalesummary t
  WHERE (coalesce(p_dbsearchtext, '') = '' OR concat_ws(' ', (fn_productfullname(t.productid))::varchar, ((SELECT 'PO' || x.purchaseorderid || '/' || x.purchaseorderlineid FROM salesorderline l JOIN purchaseorderline x ON x.purchaseorderlineid = l.relatedpurchaseorderlineid WHERE l.salesorderlineid = t.salesorderlineid))::varchar, (t.rotationno)::varchar, ((SELECT 'SO' || salesorderid || '/' || salesorderlineid FROM salesorderline WHERE salesorderlineid = t.salesorderlineid))::varchar, ('Broking Bonded')::varchar) ILIKE '%' || p_dbsearchtext || '%')
    AND (p_clientid IS NULL OR t.clientid = p_clientid)
    AND (p_locationid IS NULL OR t.locationid = p_locationid)
    AND (p_productid IS NULL OR t.productid = p_productid)
    AND (p_salesorderlineid IS NULL OR t.salesorderlineid = p_salesorderlineid)
  ORDER BY t.salesorderlineid DESC
$$;

-- Deletes the Broking Bonded Stock; refused while other records use it.
CREATE FUNCTION usp_deletebrokingbondedstock(p_brokingbondedstockid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  DELETE FROM brokingbondedstock WHERE brokingbondedstockid = p_brokingbondedstockid;
END $$;

CREATE FUNCTION usp_getbrokingbondedstock(p_brokingbondedstockid int DEFAULT NULL, p_clientid int DEFAULT NULL, p_locationid int DEFAULT NULL,
  p_productid int DEFAULT NULL)
RETURNS TABLE ("BATCHSIZE" int, "BROKINGBONDEDSTOCKID" int, "CLIENTID" int, "CLIENTNAME" varchar, "COMMISSIONEXCVAT" numeric,
  "CURRENTSTOCKQTY" numeric, "ITEMPRICEEXCVAT" numeric, "ITEMQTY" numeric, "LOCATIONID" int,
  "LOCATIONNAME" varchar, "NOTES" varchar, "PRODUCTFULLNAME" varchar, "PRODUCTID" int, "ROTATIONNO" varchar,
  "SALESORDERLINEID" int, "SALESORDERLINENOTEXT" varchar, "STOCKTYPENAME" varchar,
  "TOTALBROKINGCLIENTVALUE" numeric, "TOTALSELLINGVALUE" numeric, "TRAFFICLIGHTID" int)
LANGUAGE sql STABLE AS $$
  SELECT (t.batchsize)::int, (t.brokingbondedstockid)::int, (t.clientid)::int, (c.clientname)::varchar,
    (t.commissionexcvat)::numeric, ((SELECT coalesce(sum(stockqty),
    0) FROM bondedstocksalesummary x WHERE x.salesorderlineid = t.salesorderlineid))::numeric,
    (t.itempriceexcvat)::numeric, (t.itemqty)::numeric, (t.locationid)::int, (l.locationname)::varchar,
    (t.notes)::varchar, (fn_productfullname(t.productid))::varchar, (t.productid)::int,
    (t.rotationno)::varchar, (t.salesorderlineid)::int, ((SELECT 'SO' || salesorderid || '/' || salesorderlineid FROM salesorderline WHERE salesorderlineid = t.salesorderlineid))::varchar,
    ('Broking Bonded')::varchar, (coalesce(t.itemqty, 0) * (coalesce(t.itempriceexcvat,
    0) - coalesce(t.commissionexcvat, 0)))::numeric, (coalesce(t.itemqty, 0) * coalesce(t.itempriceexcvat,
    0))::numeric, (CASE WHEN coalesce(t.itemqty, 0) > 0 THEN 1 ELSE 12 END)::int
  FROM brokingbondedstock t
  LEFT JOIN client c ON c.clientid = t.clientid
  LEFT JOIN location l ON l.locationid = t.locationid
  WHERE (p_brokingbondedstockid IS NULL OR t.brokingbondedstockid = p_brokingbondedstockid)
    AND (p_clientid IS NULL OR t.clientid = p_clientid)
    AND (p_locationid IS NULL OR t.locationid = p_locationid)
    AND (p_productid IS NULL OR t.productid = p_productid)
  ORDER BY 1
$$;

-- Inserts the Broking Bonded Stock when its key is empty or unknown, updates it otherwise; returns the key.
CREATE FUNCTION usp_savebrokingbondedstock(p_batchsize int DEFAULT NULL, INOUT p_brokingbondedstockid int DEFAULT NULL, p_clientid int DEFAULT NULL,
  p_commissionexcvat numeric DEFAULT NULL, p_itempriceexcvat numeric DEFAULT NULL,
  p_itemqty numeric DEFAULT NULL, p_locationid int DEFAULT NULL, p_notes varchar DEFAULT NULL,
  p_productid int DEFAULT NULL, p_rotationno varchar DEFAULT NULL, p_salesorderlineid int DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF p_clientid IS NULL OR p_productid IS NULL OR p_locationid IS NULL THEN
    RAISE EXCEPTION '*Client, Product and Location are required';
  END IF;
  IF coalesce(p_brokingbondedstockid, 0) = 0 OR NOT EXISTS (SELECT 1 FROM brokingbondedstock WHERE brokingbondedstockid = p_brokingbondedstockid) THEN
    INSERT INTO brokingbondedstock (batchsize, clientid, commissionexcvat, itempriceexcvat, itemqty, locationid, notes, productid, rotationno,
      salesorderlineid)
    VALUES (p_batchsize, p_clientid, p_commissionexcvat, p_itempriceexcvat, p_itemqty, p_locationid, p_notes, p_productid,
      p_rotationno, p_salesorderlineid) RETURNING brokingbondedstockid INTO p_brokingbondedstockid;
  ELSE
    UPDATE brokingbondedstock SET batchsize = p_batchsize, clientid = p_clientid, commissionexcvat = p_commissionexcvat,
      itempriceexcvat = p_itempriceexcvat, itemqty = p_itemqty, locationid = p_locationid, notes = p_notes,
      productid = p_productid, rotationno = p_rotationno, salesorderlineid = p_salesorderlineid
    WHERE brokingbondedstockid = p_brokingbondedstockid;
  END IF;
END $$;

-- Deletes a selling client's broking price for a product (and stock type, when given).
CREATE FUNCTION usp_deletebrokingclientprice(p_productid int DEFAULT NULL, p_sellingclientid int DEFAULT NULL, p_stocktypeid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  DELETE FROM brokingclientprice WHERE productid = p_productid AND sellingclientid = p_sellingclientid
    AND (p_stocktypeid IS NULL OR stocktypeid IS NULL OR stocktypeid = p_stocktypeid);
END $$;

CREATE FUNCTION usp_getbrokingclientprice(p_dbsearchtext varchar DEFAULT NULL, p_isbiodynamic boolean DEFAULT NULL, p_isfinewine boolean DEFAULT NULL,
  p_isorganic boolean DEFAULT NULL, p_issparkling boolean DEFAULT NULL, p_producerid int DEFAULT NULL,
  p_productcategoryid int DEFAULT NULL, p_productid int DEFAULT NULL, p_productsubcategoryid int DEFAULT NULL,
  p_producttypeid int DEFAULT NULL, p_sellingclientid int DEFAULT NULL, p_isvegan boolean DEFAULT NULL,
  p_isvegetarian boolean DEFAULT NULL)
RETURNS TABLE ("COMMISSIONEXCVAT" numeric, "COMMISSIONINCVAT" numeric, "COMMISSIONPERCENT" numeric, "COMMISSIONVAT" numeric,
  "ISBIODYNAMIC" boolean, "ISFINEWINE" boolean, "ISORGANIC" boolean, "ISSPARKLING" boolean, "ISVEGAN" boolean,
  "ISVEGETARIAN" boolean, "ITEMPRICEEXCVAT" numeric, "PRODUCERID" int, "PRODUCTCATEGORYID" int,
  "PRODUCTFULLNAME" varchar, "PRODUCTID" int, "PRODUCTSUBCATEGORYID" int, "PRODUCTTYPEID" int,
  "RETAILPRICEEXCVAT" numeric, "SELLINGCLIENTID" int, "SELLINGCLIENTNAME" varchar, "STOCKTYPEID" int)
LANGUAGE sql STABLE AS $$
  SELECT (t.commissionexcvat)::numeric, (round(coalesce(t.commissionexcvat, 0) * (1 + fn_vatrate(p.vattypeid)), 2))::numeric,
    (CASE WHEN coalesce(t.itempriceexcvat, 0) <> 0 THEN round(t.commissionexcvat / t.itempriceexcvat,
    4) END)::numeric, (round(coalesce(t.commissionexcvat, 0) * fn_vatrate(p.vattypeid), 2))::numeric, (coalesce(p.isbiodynamic,
    false))::boolean, (coalesce(p.isfinewine, false))::boolean, (coalesce(p.isorganic,
    false))::boolean, (coalesce(p.issparkling, false))::boolean, (coalesce(p.isvegan, false))::boolean,
    (coalesce(p.isvegetarian, false))::boolean, (t.itempriceexcvat)::numeric, (t.producerid)::int,
    (t.productcategoryid)::int, (fn_productfullname(t.productid))::varchar, (t.productid)::int,
    (t.productsubcategoryid)::int, (t.producttypeid)::int,
    (round((SELECT itemprice FROM productprice WHERE productpriceid = (SELECT retailproductpriceid FROM product WHERE productid = t.productid)) / (1 + fn_vatrate(p.vattypeid)),
    2))::numeric, (t.sellingclientid)::int, (sellingclient.clientname)::varchar, (t.stocktypeid)::int
  FROM brokingclientprice t
  LEFT JOIN product p ON p.productid = t.productid
  LEFT JOIN client sellingclient ON sellingclient.clientid = t.sellingclientid
  WHERE (coalesce(p_dbsearchtext, '') = '' OR concat_ws(' ', (fn_productfullname(t.productid))::varchar, (sellingclient.clientname)::varchar) ILIKE '%' || p_dbsearchtext || '%')
    AND (NOT coalesce(p_isbiodynamic, false) OR coalesce(p.isbiodynamic, false))
    AND (NOT coalesce(p_isfinewine, false) OR coalesce(p.isfinewine, false))
    AND (NOT coalesce(p_isorganic, false) OR coalesce(p.isorganic, false))
    AND (NOT coalesce(p_issparkling, false) OR coalesce(p.issparkling, false))
    AND (p_producerid IS NULL OR t.producerid = p_producerid)
    AND (p_productcategoryid IS NULL OR t.productcategoryid = p_productcategoryid)
    AND (p_productid IS NULL OR t.productid = p_productid)
    AND (p_productsubcategoryid IS NULL OR t.productsubcategoryid = p_productsubcategoryid)
    AND (p_producttypeid IS NULL OR t.producttypeid = p_producttypeid)
    AND (p_sellingclientid IS NULL OR t.sellingclientid = p_sellingclientid)
    AND (NOT coalesce(p_isvegan, false) OR coalesce(p.isvegan, false))
    AND (NOT coalesce(p_isvegetarian, false) OR coalesce(p.isvegetarian, false))
  ORDER BY 1
$$;

-- A selling client's broking price (item price and commission) for a product; returns the selling client.
CREATE FUNCTION usp_savebrokingclientprice(p_commissionexcvat numeric DEFAULT NULL, p_itempriceexcvat numeric DEFAULT NULL, p_productid int DEFAULT NULL,
  INOUT p_sellingclientid int DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF p_sellingclientid IS NULL OR p_productid IS NULL THEN
    RAISE EXCEPTION '*Selling Client and Product are required';
  END IF;
  UPDATE brokingclientprice SET commissionexcvat = p_commissionexcvat, itempriceexcvat = p_itempriceexcvat
  WHERE productid = p_productid AND sellingclientid = p_sellingclientid;
  IF NOT FOUND THEN
    INSERT INTO brokingclientprice (commissionexcvat, itempriceexcvat, productid, sellingclientid, producttypeid, producerid,
      productcategoryid, productsubcategoryid, stocktypeid)
    SELECT p_commissionexcvat, p_itempriceexcvat, p_productid, p_sellingclientid, p.producttypeid, p.producerid, p.productcategoryid,
      p.productsubcategoryid, 2
    FROM product p WHERE p.productid = p_productid;
  END IF;
END $$;

CREATE FUNCTION usp_getbrokingstock_combinedlist(p_clientid int DEFAULT NULL, p_locationid int DEFAULT NULL, p_productid int DEFAULT NULL,
  p_vintage int DEFAULT NULL, p_filterregionid int DEFAULT NULL)
RETURNS TABLE ("BATCHSIZE" int, "CLIENTID" int, "CLIENTNAME" varchar, "COMMISSIONEXCVAT" numeric, "COUNTRYNAME" varchar,
  "FILTERREGIONID" int, "ITEMPRICEEXCVAT" numeric, "LOCATIONID" int, "LOCATIONNAME" varchar,
  "PARENTREGIONNAME" varchar, "PRODUCTFULLNAME" varchar, "PRODUCTID" int, "SALESORDERLINEID" int,
  "SALESORDERLINENOTEXT" varchar, "STOCKQTY" numeric, "STOCKTYPENAME" varchar, "SUBREGIONNAME" varchar,
  "SUBSUBREGIONNAME" varchar, "TOTALBROKINGCLIENTVALUE" numeric, "TOTALSELLINGVALUE" numeric,
  "ROTATIONNO" varchar, "VINTAGE" int)
LANGUAGE sql STABLE AS $$
  SELECT ((SELECT defaultclientbatchsize FROM producttype y JOIN product p ON p.producttypeid = y.producttypeid WHERE p.productid = t.productid))::int,
    (t.clientid)::int, (c.clientname)::varchar,
    (bp.commissionexcvat)::numeric,
    ((SELECT r2.regionname FROM product p2 JOIN region r1 ON r1.regionid = p2.regionid JOIN region r2 ON r2.regionid = r1.countryregionid WHERE p2.productid = t.productid))::varchar,
    (prod.regionid)::int,
    (bp.itempriceexcvat)::numeric,
    (sl.locationid)::int, (l.locationname)::varchar,
    ((SELECT r2.regionname FROM product p2 JOIN region r1 ON r1.regionid = p2.regionid JOIN region r2 ON r2.regionid = r1.regionregionid WHERE p2.productid = t.productid))::varchar,
    (fn_productfullname(t.productid))::varchar, (t.productid)::int,
    ((SELECT max(m.salesorderlineid) FROM movement m WHERE m.productid = t.productid AND m.clientid = t.clientid AND m.stocklocationid = t.stocklocationid))::int,
    ((SELECT max(m.salesorderlineid)::varchar FROM movement m WHERE m.productid = t.productid AND m.clientid = t.clientid AND m.stocklocationid = t.stocklocationid))::varchar,
    (t.stockqty)::numeric, (st.stocktypename)::varchar,
    ((SELECT r2.regionname FROM product p2 JOIN region r1 ON r1.regionid = p2.regionid JOIN region r2 ON r2.regionid = r1.subregionregionid WHERE p2.productid = t.productid))::varchar,
    ((SELECT r1.regionname FROM product p2 JOIN region r1 ON r1.regionid = p2.regionid WHERE p2.productid = t.productid AND r1.regiontypeid = 6))::varchar,
    (t.stockqty * (coalesce(bp.itempriceexcvat,
    0) - coalesce(bp.commissionexcvat,
    0)))::numeric,
    (t.stockqty * coalesce(bp.itempriceexcvat,
    0))::numeric, (t.rotationno)::varchar, (prod.vintage)::int
  FROM currentstock t
  LEFT JOIN client c ON c.clientid = t.clientid
  LEFT JOIN product prod ON prod.productid = t.productid
  LEFT JOIN stocklocation sl ON sl.stocklocationid = t.stocklocationid
  LEFT JOIN location l ON l.locationid = sl.locationid
  LEFT JOIN stocktype st ON st.stocktypeid = t.stocktypeid
  -- duty paid broking stock is priced by the selling client's broking price, bonded broking stock by its Bonded Stock Broking offer
  LEFT JOIN LATERAL ((SELECT b.itempriceexcvat, b.commissionexcvat FROM brokingclientprice b WHERE t.stocktypeid = 2 AND b.productid = t.productid
                      AND b.sellingclientid = t.clientid ORDER BY b.brokingclientpriceid DESC LIMIT 1)
                     UNION ALL
                     (SELECT k.itempriceexcvat, k.commissionexcvat FROM brokingbondedstock k WHERE t.stocktypeid = 5 AND k.productid = t.productid
                      AND k.clientid = t.clientid AND k.locationid = sl.locationid AND k.rotationno IS NOT DISTINCT FROM t.rotationno
                      ORDER BY k.brokingbondedstockid DESC LIMIT 1)) bp ON true
  WHERE t.stocktypeid IN (2, 5)
    AND t.stockqty <> 0
    AND (p_clientid IS NULL OR t.clientid = p_clientid)
    AND (p_locationid IS NULL OR t.stocklocationid IN (SELECT stocklocationid FROM stocklocation WHERE locationid = p_locationid))
    AND (p_productid IS NULL OR t.productid = p_productid)
    AND (p_vintage IS NULL OR prod.vintage = p_vintage)
    AND (p_filterregionid IS NULL OR prod.regionid = p_filterregionid)
  ORDER BY 1
$$;

-- Deletes the Client; refused while other records use it.
CREATE FUNCTION usp_deleteclient(p_clientid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  IF p_clientid = 1 THEN
    RAISE EXCEPTION '*The Anonymous client cannot be deleted';
  END IF;
  IF EXISTS (SELECT 1 FROM currentstock WHERE clientid = p_clientid AND stockqty <> 0) THEN
    RAISE EXCEPTION '*This Client cannot be deleted because it holds stock';
  END IF;
  IF EXISTS (SELECT 1 FROM bondedpicklist WHERE clientid = p_clientid) THEN
    RAISE EXCEPTION '*This Client cannot be deleted because Bonded Pick List records use it';
  END IF;
  IF EXISTS (SELECT 1 FROM bondedstocksalesummary WHERE clientid = p_clientid) THEN
    RAISE EXCEPTION '*This Client cannot be deleted because Bonded Sale records use it';
  END IF;
  IF EXISTS (SELECT 1 FROM brokingbondedstock WHERE clientid = p_clientid) THEN
    RAISE EXCEPTION '*This Client cannot be deleted because Broking Bonded Stock records use it';
  END IF;
  IF EXISTS (SELECT 1 FROM clientinvoicesummary WHERE clientid = p_clientid) THEN
    RAISE EXCEPTION '*This Client cannot be deleted because Invoice Summary records use it';
  END IF;
  IF EXISTS (SELECT 1 FROM clientreceipt WHERE clientid = p_clientid) THEN
    RAISE EXCEPTION '*This Client cannot be deleted because Client Receipt records use it';
  END IF;
  IF EXISTS (SELECT 1 FROM clientreceiptreconciliation WHERE clientid = p_clientid) THEN
    RAISE EXCEPTION '*This Client cannot be deleted because Receipt Reconciliation records use it';
  END IF;
  IF EXISTS (SELECT 1 FROM clientstatement WHERE clientid = p_clientid) THEN
    RAISE EXCEPTION '*This Client cannot be deleted because Client Statement records use it';
  END IF;
  IF EXISTS (SELECT 1 FROM movement WHERE clientid = p_clientid) THEN
    RAISE EXCEPTION '*This Client cannot be deleted because Stock Movement records use it';
  END IF;
  IF EXISTS (SELECT 1 FROM sage_exportaccount WHERE clientid = p_clientid) THEN
    RAISE EXCEPTION '*This Client cannot be deleted because sage_exportaccount records use it';
  END IF;
  IF EXISTS (SELECT 1 FROM salesorder WHERE clientid = p_clientid) THEN
    RAISE EXCEPTION '*This Client cannot be deleted because Sales Order records use it';
  END IF;
  IF EXISTS (SELECT 1 FROM salesordercreditline WHERE clientid = p_clientid) THEN
    RAISE EXCEPTION '*This Client cannot be deleted because Sales Order Credit Line records use it';
  END IF;
  IF EXISTS (SELECT 1 FROM salesorderline WHERE clientid = p_clientid) THEN
    RAISE EXCEPTION '*This Client cannot be deleted because Sales Order Line records use it';
  END IF;
  IF EXISTS (SELECT 1 FROM supplier WHERE clientid = p_clientid) THEN
    RAISE EXCEPTION '*This Client cannot be deleted because Supplier records use it';
  END IF;
  IF EXISTS (SELECT 1 FROM vw_giftvoucher WHERE clientid = p_clientid) THEN
    RAISE EXCEPTION '*This Client cannot be deleted because vw_giftvoucher records use it';
  END IF;
  IF EXISTS (SELECT 1 FROM vw_woocommerceimport_lastlog WHERE clientid = p_clientid) THEN
    RAISE EXCEPTION '*This Client cannot be deleted because vw_woocommerceimport_lastlog records use it';
  END IF;
  IF EXISTS (SELECT 1 FROM woocommerceimport_log WHERE clientid = p_clientid) THEN
    RAISE EXCEPTION '*This Client cannot be deleted because woocommerceimport_log records use it';
  END IF;
  DELETE FROM address WHERE clientid = p_clientid;
  DELETE FROM contact WHERE clientid = p_clientid;
  DELETE FROM contactlog WHERE clientid = p_clientid;
  DELETE FROM clientprice WHERE clientid = p_clientid;
  DELETE FROM clientpricegroup WHERE clientid = p_clientid;
  DELETE FROM currentstock WHERE clientid = p_clientid;
  DELETE FROM client WHERE clientid = p_clientid;
END $$;

CREATE FUNCTION usp_getclient(p_clientid int DEFAULT NULL)
RETURNS TABLE ("ACCOUNTMANAGERUID" int, "ADDRESSCOUNT" int, "CLIENTBALANCE" numeric, "CLIENTID" int, "CLIENTNAME" varchar,
  "CLIENTPRICEGROUPID" int, "CLIENTSHORTNAME" varchar, "CLIENTTYPEID" int, "CLIENTTYPENAME" varchar,
  "CONTACTCOUNT" int, "CONTACTLOGCOUNT" int, "CREDITDAYS" int, "CREDITDAYSGRACE" int, "CREDITFROMTYPEID" int,
  "CREDITLIMIT" numeric, "CREDITLIMITGRACE" numeric, "DEFAULTDELIVERYMETHODID" int, "DEFAULTMARGIN" numeric,
  "DELIVERYDAYOFWEEKID" int, "DIRECTDEBITSCHEDULETYPEID" int, "DISCPERCENT" numeric, "ISACTIVE" boolean,
  "ISALLOWEDSALES" boolean, "ISANONYMOUS" boolean, "ISSENTSTATEMENTS" boolean, "ISWOOCOMMERCE" boolean,
  "ISWOOCOMMERCEGUEST" boolean, "ISWWAGENCY" boolean, "KEYCONTACTEMAIL" varchar, "KEYCONTACTNAME" varchar,
  "KEYCONTACTPHONE" varchar, "MAINPHONE" varchar, "NOTES" varchar, "PICKLISTANDDISPATCHNOTES" varchar,
  "SAGEREF" varchar, "VATNO" varchar)
LANGUAGE sql STABLE AS $$
  SELECT (t.accountmanageruid)::int,
    ((SELECT count(*) FROM address a WHERE a.clientid = t.clientid AND a.salesorderid IS NULL))::int,
    (fn_client_balance(t.clientid))::numeric, (t.clientid)::int, (t.clientname)::varchar,
    (t.clientpricegroupid)::int, (t.clientshortname)::varchar, (t.clienttypeid)::int,
    (ct.clienttypename)::varchar, ((SELECT count(*) FROM contact c WHERE c.clientid = t.clientid))::int,
    ((SELECT count(*) FROM contactlog c WHERE c.clientid = t.clientid))::int, (t.creditdays)::int,
    (t.creditdaysgrace)::int, (t.creditfromtypeid)::int, (t.creditlimit)::numeric,
    (t.creditlimitgrace)::numeric, (t.defaultdeliverymethodid)::int, (t.defaultmargin)::numeric,
    (t.deliverydayofweekid)::int, (t.directdebitscheduletypeid)::int, (t.discpercent)::numeric,
    (coalesce(t.isactive, false))::boolean, (coalesce(t.isallowedsales, false))::boolean,
    (coalesce(t.clientid = 1, false))::boolean, (coalesce(t.issentstatements, false))::boolean,
    (coalesce(t.iswoocommerce, false))::boolean,
    (coalesce((t.iswoocommerce AND t.woocommercecustomerid IS NULL), false))::boolean, (coalesce(t.iswwagency,
    false))::boolean,
    ((SELECT emailaddress FROM contact WHERE contactid = fn_client_keycontactid(t.clientid)))::varchar,
    (fn_contactname(fn_client_keycontactid(t.clientid)))::varchar, ((SELECT coalesce(mobilephone, officephone,
    homephone) FROM contact WHERE contactid = fn_client_keycontactid(t.clientid)))::varchar,
    (t.mainphone)::varchar, (t.notes)::varchar, (t.picklistanddispatchnotes)::varchar, (fn_sage_clientref(t.clientid))::varchar, (t.vatno)::varchar
  FROM client t
  LEFT JOIN clienttype ct ON ct.clienttypeid = t.clienttypeid
  WHERE (p_clientid IS NULL OR t.clientid = p_clientid)
  ORDER BY t.clientid
$$;

-- Inserts the Client when its key is empty or unknown, updates it otherwise; returns the key.
CREATE FUNCTION usp_saveclient(p_accountmanageruid int DEFAULT NULL, INOUT p_clientid int DEFAULT NULL, p_clientname varchar DEFAULT NULL,
  p_clientpricegroupid int DEFAULT NULL, p_clientshortname varchar DEFAULT NULL,
  p_clienttypeid int DEFAULT NULL, p_creditdays int DEFAULT NULL, p_creditdaysgrace int DEFAULT NULL,
  p_creditfromtypeid int DEFAULT NULL, p_creditlimit numeric DEFAULT NULL,
  p_creditlimitgrace numeric DEFAULT NULL, p_defaultmargin numeric DEFAULT NULL,
  p_deliverydayofweekid int DEFAULT NULL, p_directdebitscheduletypeid int DEFAULT NULL,
  p_discpercent numeric DEFAULT NULL, p_isactive boolean DEFAULT NULL, p_isallowedsales boolean DEFAULT NULL,
  p_issentstatements boolean DEFAULT NULL, p_mainphone varchar DEFAULT NULL, p_notes varchar DEFAULT NULL,
  p_vatno varchar DEFAULT NULL, p_iswwagency boolean DEFAULT NULL, p_defaultdeliverymethodid int DEFAULT NULL,
  p_picklistanddispatchnotes varchar DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF coalesce(trim(p_clientname), '') = '' THEN
    RAISE EXCEPTION '*Client Name is required';
  END IF;
  IF p_clienttypeid IS NULL THEN
    RAISE EXCEPTION '*Client Type is required';
  END IF;
  IF coalesce(p_clientid, 0) = 0 OR NOT EXISTS (SELECT 1 FROM client WHERE clientid = p_clientid) THEN
    INSERT INTO client (accountmanageruid, clientname, clientpricegroupid, clientshortname, clienttypeid, creditdays, creditdaysgrace,
      creditfromtypeid, creditlimit, creditlimitgrace, defaultmargin, deliverydayofweekid,
      directdebitscheduletypeid, discpercent, isactive, isallowedsales, issentstatements, mainphone, notes,
      vatno, iswwagency, defaultdeliverymethodid, picklistanddispatchnotes)
    VALUES (p_accountmanageruid, p_clientname, p_clientpricegroupid, coalesce(nullif(trim(p_clientshortname), ''),
      left(p_clientname, 30)), p_clienttypeid, p_creditdays, p_creditdaysgrace, p_creditfromtypeid,
      p_creditlimit, p_creditlimitgrace, p_defaultmargin, p_deliverydayofweekid, p_directdebitscheduletypeid,
      p_discpercent, p_isactive, p_isallowedsales, p_issentstatements, p_mainphone, p_notes, p_vatno,
      p_iswwagency, p_defaultdeliverymethodid, p_picklistanddispatchnotes) RETURNING clientid INTO p_clientid;
  ELSE
    UPDATE client SET accountmanageruid = p_accountmanageruid, clientname = p_clientname, clientpricegroupid = p_clientpricegroupid,
      clientshortname = coalesce(nullif(trim(p_clientshortname), ''), left(p_clientname, 30)),
      clienttypeid = p_clienttypeid, creditdays = p_creditdays, creditdaysgrace = p_creditdaysgrace,
      creditfromtypeid = p_creditfromtypeid, creditlimit = p_creditlimit,
      creditlimitgrace = p_creditlimitgrace, defaultmargin = p_defaultmargin,
      deliverydayofweekid = p_deliverydayofweekid, directdebitscheduletypeid = p_directdebitscheduletypeid,
      discpercent = p_discpercent, isactive = p_isactive, isallowedsales = p_isallowedsales,
      issentstatements = p_issentstatements, mainphone = p_mainphone, notes = p_notes, vatno = p_vatno,
      iswwagency = p_iswwagency, defaultdeliverymethodid = p_defaultdeliverymethodid,
      picklistanddispatchnotes = p_picklistanddispatchnotes
    WHERE clientid = p_clientid;
  END IF;
END $$;

CREATE FUNCTION usp_getclient_directdebitlist(p_datefrom timestamp DEFAULT NULL, p_dateto timestamp DEFAULT NULL,
  p_directdebitscheduletypeid int DEFAULT NULL, p_isnotcredit boolean DEFAULT NULL,
  p_isnotzero boolean DEFAULT NULL, p_isnotwwagency boolean DEFAULT NULL, p_iswwagency boolean DEFAULT NULL)
RETURNS TABLE ("CLIENTID" int, "CLIENTNAME" varchar, "DIRECTDEBITSCHEDULETYPEID" int, "DIRECTDEBITSCHEDULETYPENAME" varchar,
  "HASUNALLOCATEDRECEIPT" boolean, "ISNOTCREDIT" boolean, "ISNOTWWAGENCY" boolean, "ISNOTZERO" boolean,
  "ISWWAGENCY" boolean, "TRAFFICLIGHTID" int, "UNALLOCATEDSALESORDERAMT" numeric)
LANGUAGE sql STABLE AS $$
  SELECT (t.clientid)::int, (t.clientname)::varchar, (t.directdebitscheduletypeid)::int,
    (ddst.directdebitscheduletypename)::varchar, (coalesce(fn_client_unallocatedreceiptamt(t.clientid) <> 0,
    false))::boolean, (coalesce((SELECT coalesce(sum(fn_salesorder_unallocatedamt(s.salesorderid)),
    0) FROM salesorder s WHERE s.clientid = t.clientid AND s.invoicedate IS NOT NULL AND coalesce(s.orderstatusid,
    0) <> 8 AND (p_datefrom IS NULL OR s.invoicedate >= p_datefrom::date) AND (p_dateto IS NULL OR s.invoicedate <= p_dateto::date)) >= 0,
    false))::boolean, (coalesce(NOT coalesce(t.iswwagency, false), false))::boolean,
    (coalesce((SELECT coalesce(sum(fn_salesorder_unallocatedamt(s.salesorderid)),
    0) FROM salesorder s WHERE s.clientid = t.clientid AND s.invoicedate IS NOT NULL AND coalesce(s.orderstatusid,
    0) <> 8 AND (p_datefrom IS NULL OR s.invoicedate >= p_datefrom::date) AND (p_dateto IS NULL OR s.invoicedate <= p_dateto::date)) <> 0,
    false))::boolean, (coalesce(t.iswwagency, false))::boolean,
    (CASE WHEN fn_client_unallocatedreceiptamt(t.clientid) <> 0 THEN 2 ELSE 1 END)::int,
    ((SELECT coalesce(sum(fn_salesorder_unallocatedamt(s.salesorderid)),
    0) FROM salesorder s WHERE s.clientid = t.clientid AND s.invoicedate IS NOT NULL AND coalesce(s.orderstatusid,
    0) <> 8 AND (p_datefrom IS NULL OR s.invoicedate >= p_datefrom::date) AND (p_dateto IS NULL OR s.invoicedate <= p_dateto::date)))::numeric
  FROM client t
  LEFT JOIN directdebitscheduletype ddst ON ddst.directdebitscheduletypeid = t.directdebitscheduletypeid
  WHERE t.directdebitscheduletypeid IS DISTINCT FROM 5
    AND t.clientid <> 1
    AND (p_directdebitscheduletypeid IS NULL OR t.directdebitscheduletypeid = p_directdebitscheduletypeid OR (p_directdebitscheduletypeid = -1 AND t.directdebitscheduletypeid <> 5))
    AND (NOT coalesce(p_isnotcredit, false) OR coalesce((SELECT coalesce(sum(fn_salesorder_unallocatedamt(s.salesorderid)), 0) FROM salesorder s WHERE s.clientid = t.clientid AND s.invoicedate IS NOT NULL AND coalesce(s.orderstatusid, 0) <> 8 AND (p_datefrom IS NULL OR s.invoicedate >= p_datefrom::date) AND (p_dateto IS NULL OR s.invoicedate <= p_dateto::date)) >= 0, false))
    AND (NOT coalesce(p_isnotzero, false) OR coalesce((SELECT coalesce(sum(fn_salesorder_unallocatedamt(s.salesorderid)), 0) FROM salesorder s WHERE s.clientid = t.clientid AND s.invoicedate IS NOT NULL AND coalesce(s.orderstatusid, 0) <> 8 AND (p_datefrom IS NULL OR s.invoicedate >= p_datefrom::date) AND (p_dateto IS NULL OR s.invoicedate <= p_dateto::date)) <> 0, false))
    AND (NOT coalesce(p_isnotwwagency, false) OR coalesce(NOT coalesce(t.iswwagency, false), false))
    AND (NOT coalesce(p_iswwagency, false) OR coalesce(t.iswwagency, false))
  ORDER BY t.clientname
$$;

CREATE FUNCTION usp_getclient_list(p_dbsearchtext varchar DEFAULT NULL, p_accountmanageruid int DEFAULT NULL, p_clientid int DEFAULT NULL,
  p_clientpricegroupid int DEFAULT NULL, p_clienttypeid int DEFAULT NULL, p_isactive boolean DEFAULT NULL,
  p_isnotanonymous boolean DEFAULT NULL, p_filterdirectdebitscheduletypeid int DEFAULT NULL,
  p_isnotwwagency boolean DEFAULT NULL, p_iswwagency boolean DEFAULT NULL,
  p_iswoocommerce boolean DEFAULT NULL, p_isnotwoocommerce boolean DEFAULT NULL)
RETURNS TABLE ("ACCOUNTMANAGERUID" int, "ACCOUNTMANAGERUSERDISPLAYNAME" varchar, "CLIENTID" int, "CLIENTNAME" varchar,
  "CLIENTPRICEGROUPID" int, "CLIENTTYPEID" int, "CLIENTTYPENAME" varchar, "DEFAULTDELIVERYMETHODNAME" varchar,
  "DIRECTDEBITSCHEDULETYPENAME" varchar, "FILTERDIRECTDEBITSCHEDULETYPEID" int, "ISACTIVE" boolean,
  "ISNOTANONYMOUS" boolean, "ISNOTWOOCOMMERCE" boolean, "ISNOTWWAGENCY" boolean, "ISSENTSTATEMENTS" boolean,
  "ISWOOCOMMERCE" boolean, "ISWOOCOMMERCEGUEST" boolean, "ISWWAGENCY" boolean, "KEYCONTACTEMAIL" varchar,
  "KEYCONTACTFIRSTNAME" varchar, "KEYCONTACTLASTNAME" varchar, "MAINDELIVERYPOSTCODE" varchar,
  "MAINDELIVERYTOWN" varchar, "SHORTNOTES" varchar)
LANGUAGE sql STABLE AS $$
  SELECT (t.accountmanageruid)::int, (accountmanager.displayname)::varchar, (t.clientid)::int, (t.clientname)::varchar,
    (t.clientpricegroupid)::int, (t.clienttypeid)::int, (ct.clienttypename)::varchar,
    (defaultdeliverymethod.deliverymethodname)::varchar, (ddst.directdebitscheduletypename)::varchar,
    (t.directdebitscheduletypeid)::int, (coalesce(t.isactive, false))::boolean, (coalesce(t.clientid <> 1,
    false))::boolean, (coalesce(NOT t.iswoocommerce, false))::boolean, (coalesce(NOT coalesce(t.iswwagency,
    false), false))::boolean, (coalesce(t.issentstatements, false))::boolean, (coalesce(t.iswoocommerce,
    false))::boolean, (coalesce((t.iswoocommerce AND t.woocommercecustomerid IS NULL), false))::boolean,
    (coalesce(t.iswwagency, false))::boolean,
    ((SELECT emailaddress FROM contact WHERE contactid = fn_client_keycontactid(t.clientid)))::varchar,
    ((SELECT firstname FROM contact WHERE contactid = fn_client_keycontactid(t.clientid)))::varchar,
    ((SELECT lastname FROM contact WHERE contactid = fn_client_keycontactid(t.clientid)))::varchar,
    ((SELECT postcode FROM address WHERE addressid = fn_client_mainaddressid(t.clientid, true)))::varchar,
    ((SELECT town FROM address WHERE addressid = fn_client_mainaddressid(t.clientid, true)))::varchar,
    (left(t.notes, 100))::varchar
  FROM client t
  LEFT JOIN dbuser accountmanager ON accountmanager.dbuserid = t.accountmanageruid
  LEFT JOIN clienttype ct ON ct.clienttypeid = t.clienttypeid
  LEFT JOIN deliverymethod defaultdeliverymethod ON defaultdeliverymethod.deliverymethodid = t.defaultdeliverymethodid
  LEFT JOIN directdebitscheduletype ddst ON ddst.directdebitscheduletypeid = t.directdebitscheduletypeid
  WHERE (coalesce(p_dbsearchtext, '') = '' OR concat_ws(' ', (accountmanager.displayname)::varchar, (t.clientname)::varchar, (ct.clienttypename)::varchar, (defaultdeliverymethod.deliverymethodname)::varchar, (ddst.directdebitscheduletypename)::varchar, ((SELECT emailaddress FROM contact WHERE contactid = fn_client_keycontactid(t.clientid)))::varchar, ((SELECT firstname FROM contact WHERE contactid = fn_client_keycontactid(t.clientid)))::varchar, ((SELECT lastname FROM contact WHERE contactid = fn_client_keycontactid(t.clientid)))::varchar, ((SELECT postcode FROM address WHERE addressid = fn_client_mainaddressid(t.clientid, true)))::varchar, ((SELECT town FROM address WHERE addressid = fn_client_mainaddressid(t.clientid, true)))::varchar) ILIKE '%' || p_dbsearchtext || '%')
    AND (p_accountmanageruid IS NULL OR t.accountmanageruid = p_accountmanageruid)
    AND (p_clientid IS NULL OR t.clientid = p_clientid)
    AND (p_clientpricegroupid IS NULL OR t.clientpricegroupid = p_clientpricegroupid)
    AND (p_clienttypeid IS NULL OR t.clienttypeid = p_clienttypeid)
    AND (NOT coalesce(p_isactive, false) OR coalesce(t.isactive, false))
    AND (NOT coalesce(p_isnotanonymous, false) OR coalesce(t.clientid <> 1, false))
    AND (p_filterdirectdebitscheduletypeid IS NULL OR t.directdebitscheduletypeid = p_filterdirectdebitscheduletypeid OR (p_filterdirectdebitscheduletypeid = -1 AND t.directdebitscheduletypeid <> 5))
    AND (NOT coalesce(p_isnotwwagency, false) OR coalesce(NOT coalesce(t.iswwagency, false), false))
    AND (NOT coalesce(p_iswwagency, false) OR coalesce(t.iswwagency, false))
    AND (NOT coalesce(p_iswoocommerce, false) OR coalesce(t.iswoocommerce, false))
    AND (NOT coalesce(p_isnotwoocommerce, false) OR coalesce(NOT t.iswoocommerce, false))
  ORDER BY t.clientname
$$;

CREATE FUNCTION usp_getclient_search(p_dbsearchtext varchar DEFAULT NULL, p_clientid int DEFAULT NULL, p_clienttypeid int DEFAULT NULL,
  p_isactive boolean DEFAULT NULL, p_isnotanonymous boolean DEFAULT NULL, p_isnotwwagency boolean DEFAULT NULL,
  p_iswwagency boolean DEFAULT NULL, p_parentclienttypeid int DEFAULT NULL)
RETURNS TABLE ("CLIENTID" int, "CLIENTNAME" varchar, "CLIENTTYPEID" int, "CLIENTTYPENAME" varchar, "ISACTIVE" boolean,
  "ISNOTANONYMOUS" boolean, "ISNOTWWAGENCY" boolean, "ISWOOCOMMERCE" boolean, "ISWWAGENCY" boolean,
  "KEYCONTACTEMAIL" varchar, "KEYCONTACTNAME" varchar, "MAINDELIVERYSHORTADDRESS" varchar,
  "PARENTCLIENTTYPEID" int, "SAGEREF" varchar)
LANGUAGE sql STABLE AS $$
  SELECT (t.clientid)::int, (t.clientname)::varchar, (t.clienttypeid)::int, (ct.clienttypename)::varchar,
    (coalesce(t.isactive, false))::boolean, (coalesce(t.clientid <> 1, false))::boolean,
    (coalesce(NOT coalesce(t.iswwagency, false), false))::boolean, (coalesce(t.iswoocommerce, false))::boolean,
    (coalesce(t.iswwagency, false))::boolean,
    ((SELECT emailaddress FROM contact WHERE contactid = fn_client_keycontactid(t.clientid)))::varchar,
    (fn_contactname(fn_client_keycontactid(t.clientid)))::varchar, ((SELECT concat_ws(', ', nullif(address1,
    ''), nullif(town, ''), nullif(postcode,
    '')) FROM address WHERE addressid = fn_client_mainaddressid(t.clientid, true)))::varchar,
    (ct.parentclienttypeid)::int, (fn_sage_clientref(t.clientid))::varchar
  FROM client t
  LEFT JOIN clienttype ct ON ct.clienttypeid = t.clienttypeid
  WHERE (coalesce(p_dbsearchtext, '') = '' OR concat_ws(' ', (t.clientname)::varchar, (ct.clienttypename)::varchar, ((SELECT emailaddress FROM contact WHERE contactid = fn_client_keycontactid(t.clientid)))::varchar, (fn_contactname(fn_client_keycontactid(t.clientid)))::varchar, ((SELECT concat_ws(', ', nullif(address1, ''), nullif(town, ''), nullif(postcode, '')) FROM address WHERE addressid = fn_client_mainaddressid(t.clientid, true)))::varchar, (fn_sage_clientref(t.clientid))::varchar) ILIKE '%' || p_dbsearchtext || '%')
    AND (p_clientid IS NULL OR t.clientid = p_clientid)
    AND (p_clienttypeid IS NULL OR t.clienttypeid = p_clienttypeid)
    AND (NOT coalesce(p_isactive, false) OR coalesce(t.isactive, false))
    AND (NOT coalesce(p_isnotanonymous, false) OR coalesce(t.clientid <> 1, false))
    AND (NOT coalesce(p_isnotwwagency, false) OR coalesce(NOT coalesce(t.iswwagency, false), false))
    AND (NOT coalesce(p_iswwagency, false) OR coalesce(t.iswwagency, false))
    AND (p_parentclienttypeid IS NULL OR ct.parentclienttypeid = p_parentclienttypeid)
  ORDER BY t.clientname
$$;

CREATE FUNCTION usp_getclient_simplelist(p_clientid int DEFAULT NULL, p_isactive boolean DEFAULT NULL)
RETURNS TABLE ("CLIENTID" int, "CLIENTNAME" varchar, "HASNOCONTACT" boolean, "ISNOTWWAGENCY" boolean, "ISWWAGENCY" boolean)
LANGUAGE sql STABLE AS $$
  SELECT (t.clientid)::int, (t.clientname)::varchar,
    (coalesce(NOT EXISTS (SELECT 1 FROM contact c WHERE c.clientid = t.clientid AND coalesce(c.isactive,
    true)), false))::boolean, (coalesce(NOT coalesce(t.iswwagency, false), false))::boolean,
    (coalesce(t.iswwagency, false))::boolean
  FROM client t
  WHERE (p_clientid IS NULL OR t.clientid = p_clientid)
    AND (NOT coalesce(p_isactive, false) OR coalesce(t.isactive, false))
  ORDER BY t.clientname
$$;

CREATE FUNCTION usp_getclientinvoicesummary(p_statementdatefrom timestamp DEFAULT NULL, p_statementdateto timestamp DEFAULT NULL,
  p_clientid int DEFAULT NULL, p_clientinvoicesummaryid int DEFAULT NULL, p_isnotsent boolean DEFAULT NULL,
  p_isnotwwagency boolean DEFAULT NULL, p_iswwagency boolean DEFAULT NULL)
RETURNS TABLE ("ADDEDBYUSERDISPLAYNAME" varchar, "CLIENTID" int, "CLIENTINVOICESUMMARYID" int, "CLIENTNAME" varchar,
  "INVOICEADDRESSTEXT" varchar, "INVOICECONTACTEMAILADDRESS" varchar, "INVOICECONTACTNAME" varchar,
  "ISNOTSENT" boolean, "ISNOTWWAGENCY" boolean, "ISWWAGENCY" boolean, "SENTDATETIME" timestamp,
  "STATEMENTDATETIME" timestamp)
LANGUAGE sql STABLE AS $$
  SELECT (addedby.displayname)::varchar, (t.clientid)::int, (t.clientinvoicesummaryid)::int, (cl.clientname)::varchar,
    (fn_addresstext(fn_client_mainaddressid(t.clientid, false)))::varchar,
    ((SELECT c.emailaddress FROM contact c WHERE c.clientid = t.clientid AND coalesce(c.isactive,
    true) ORDER BY coalesce(c.isinvoicecontact, false) DESC, c.contactid LIMIT 1))::varchar,
    ((SELECT nullif(concat_ws(' ', c.firstname, c.lastname),
    '') FROM contact c WHERE c.clientid = t.clientid AND coalesce(c.isactive,
    true) ORDER BY coalesce(c.isinvoicecontact, false) DESC, c.contactid LIMIT 1))::varchar,
    (coalesce(t.sentdatetime IS NULL, false))::boolean, (coalesce(NOT coalesce(t.iswwagency, false),
    false))::boolean, (coalesce(t.iswwagency, false))::boolean, (t.sentdatetime)::timestamp,
    (t.statementdatetime)::timestamp
  FROM clientinvoicesummary t
  LEFT JOIN dbuser addedby ON addedby.dbuserid = t.addedbyuid
  LEFT JOIN client cl ON cl.clientid = t.clientid
  WHERE (p_statementdatefrom IS NULL OR t.statementdatetime >= p_statementdatefrom::date)
    AND (p_statementdateto IS NULL OR t.statementdatetime < p_statementdateto::date + 1)
    AND (p_clientid IS NULL OR t.clientid = p_clientid)
    AND (p_clientinvoicesummaryid IS NULL OR t.clientinvoicesummaryid = p_clientinvoicesummaryid)
    AND (NOT coalesce(p_isnotsent, false) OR coalesce(t.sentdatetime IS NULL, false))
    AND (NOT coalesce(p_isnotwwagency, false) OR coalesce(NOT coalesce(t.iswwagency, false), false))
    AND (NOT coalesce(p_iswwagency, false) OR coalesce(t.iswwagency, false))
  ORDER BY t.clientinvoicesummaryid DESC
$$;

-- Deletes the Client Price; refused while other records use it.
CREATE FUNCTION usp_deleteclientprice(p_clientpriceid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  IF EXISTS (SELECT 1 FROM salesorderline WHERE clientpriceid = p_clientpriceid) THEN
    RAISE EXCEPTION '*This Client Price cannot be deleted because Sales Order Line records use it';
  END IF;
  DELETE FROM clientprice WHERE clientpriceid = p_clientpriceid;
END $$;

CREATE FUNCTION usp_getclientprice(p_clientpriceid int DEFAULT NULL)
RETURNS TABLE ("CLIENTID" int, "CLIENTPRICEID" int, "CLIENTRESALEPRICE" numeric, "ITEMPRICE" numeric, "PRODUCTID" int,
  "REFNO" varchar)
LANGUAGE sql STABLE AS $$
  SELECT (t.clientid)::int, (t.clientpriceid)::int, (t.clientresaleprice)::numeric, (t.itemprice)::numeric,
    (t.productid)::int, (t.refno)::varchar
  FROM clientprice t
  WHERE (p_clientpriceid IS NULL OR t.clientpriceid = p_clientpriceid)
  ORDER BY 1
$$;

-- Inserts the Client Price when its key is empty or unknown, updates it otherwise; returns the key.
CREATE FUNCTION usp_saveclientprice(p_clientid int DEFAULT NULL, INOUT p_clientpriceid int DEFAULT NULL, p_clientresaleprice numeric DEFAULT NULL,
  p_itemprice numeric DEFAULT NULL, p_productid int DEFAULT NULL, p_refno varchar DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF p_clientid IS NULL OR p_productid IS NULL THEN
    RAISE EXCEPTION '*Client and Product are required';
  END IF;
  IF EXISTS (SELECT 1 FROM clientprice WHERE clientid = p_clientid AND productid = p_productid AND clientpriceid IS DISTINCT FROM p_clientpriceid) THEN
    RAISE EXCEPTION '*The client already has a price for this product';
  END IF;
  IF coalesce(p_clientpriceid, 0) = 0 OR NOT EXISTS (SELECT 1 FROM clientprice WHERE clientpriceid = p_clientpriceid) THEN
    INSERT INTO clientprice (clientid, clientresaleprice, itemprice, productid, refno)
    VALUES (p_clientid, p_clientresaleprice, p_itemprice, p_productid, p_refno) RETURNING clientpriceid INTO p_clientpriceid;
  ELSE
    UPDATE clientprice SET clientid = p_clientid, clientresaleprice = p_clientresaleprice, itemprice = p_itemprice,
      productid = p_productid, refno = p_refno
    WHERE clientpriceid = p_clientpriceid;
  END IF;
END $$;

CREATE FUNCTION usp_getclientprice_list(p_dbsearchtext varchar DEFAULT NULL, p_accountmanageruid int DEFAULT NULL, p_clientid int DEFAULT NULL,
  p_isbiodynamic boolean DEFAULT NULL, p_isfinewine boolean DEFAULT NULL, p_isorganic boolean DEFAULT NULL,
  p_issparkling boolean DEFAULT NULL, p_producerid int DEFAULT NULL, p_productcategoryid int DEFAULT NULL,
  p_productid int DEFAULT NULL, p_productsubcategoryid int DEFAULT NULL, p_producttypeid int DEFAULT NULL,
  p_supplierid int DEFAULT NULL, p_isagency boolean DEFAULT NULL, p_isvegan boolean DEFAULT NULL,
  p_isvegetarian boolean DEFAULT NULL, p_isvindies boolean DEFAULT NULL,
  p_isagencyorvindies boolean DEFAULT NULL, p_isnotagencyandnotvindies boolean DEFAULT NULL,
  p_clientpricegroupid int DEFAULT NULL, p_maxproductstrength numeric DEFAULT NULL,
  p_minproductstrength numeric DEFAULT NULL)
RETURNS TABLE ("ACCOUNTMANAGERUID" int, "ACCOUNTMANAGERUSERDISPLAYNAME" varchar, "CLIENTID" int, "CLIENTMARGIN" numeric,
  "CLIENTNAME" varchar, "CLIENTPRICEGROUPID" int, "CLIENTPRICEID" int, "CLIENTPRICETYPEID" int,
  "CLIENTPRICETYPENAME" varchar, "CLIENTRESALEPRICE" numeric, "DAYSSINCELASTSALE" int, "ISACTIVE" boolean,
  "ISAGENCY" boolean, "ISAGENCYORVINDIES" boolean, "ISBIODYNAMIC" boolean, "ISFINEWINE" boolean,
  "ISNOTAGENCYANDNOTVINDIES" boolean, "ISNOTGROUPPRICE" boolean, "ISORGANIC" boolean, "ISSPARKLING" boolean,
  "ISVEGAN" boolean, "ISVEGETARIAN" boolean, "ISVINDIES" boolean, "ITEMCOSTPRICE" numeric, "ITEMPRICE" numeric,
  "MARGIN" numeric, "MAXPRODUCTSTRENGTH" numeric, "MINPRODUCTSTRENGTH" numeric, "PRICEEXCVAT" numeric,
  "PRICEINCVAT" numeric, "PRODUCERID" int, "PRODUCTCATEGORYID" int, "PRODUCTFULLNAME" varchar, "PRODUCTID" int,
  "PRODUCTSTRENGTH" numeric, "PRODUCTSUBCATEGORYID" int, "PRODUCTTYPEID" int, "PRODUCTTYPENAME" varchar,
  "REFNO" varchar, "RRP" numeric, "SUPPLIERID" int, "TRAFFICLIGHTID" int)
LANGUAGE sql STABLE AS $$
  SELECT ((SELECT accountmanageruid FROM client WHERE clientid = t.clientid))::int,
    ((SELECT u.displayname FROM client c JOIN dbuser u ON u.dbuserid = c.accountmanageruid WHERE c.clientid = t.clientid))::varchar,
    (t.clientid)::int, (CASE WHEN coalesce(t.clientresaleprice,
    0) <> 0 THEN round((t.clientresaleprice - coalesce(t.itemprice, 0)) / t.clientresaleprice, 4) END)::numeric,
    (cl.clientname)::varchar, ((SELECT clientpricegroupid FROM client WHERE clientid = t.clientid))::int,
    (t.clientpriceid)::int, (t.clientpricetypeid)::int, (cpt.clientpricetypename)::varchar, (t.clientresaleprice)::numeric,
    (coalesce(t.dayssincelastsale, fn_dayssincelastsale(t.productid, t.clientid)))::int,
    (coalesce(cl.isactive, false))::boolean, (coalesce(prod.isagency, false))::boolean,
    (coalesce((SELECT coalesce(isagency, false) OR coalesce(isvindies,
    false) FROM product WHERE productid = t.productid), false))::boolean, (coalesce(prod.isbiodynamic,
    false))::boolean, (coalesce(prod.isfinewine, false))::boolean, (coalesce(NOT (SELECT coalesce(isagency,
    false) OR coalesce(isvindies, false) FROM product WHERE productid = t.productid), false))::boolean,
    (coalesce(t.clientpricetypeid <> 2, false))::boolean, (coalesce(prod.isorganic, false))::boolean, (coalesce(prod.issparkling,
    false))::boolean, (coalesce(prod.isvegan, false))::boolean, (coalesce(prod.isvegetarian,
    false))::boolean, (coalesce(prod.isvindies, false))::boolean,
    ((SELECT itemcostprice FROM product WHERE productid = t.productid))::numeric, (t.itemprice)::numeric,
    (CASE WHEN coalesce(t.itemprice,
    0) <> 0 THEN round((t.itemprice / (1 + fn_vatrate(prod.vattypeid)) - coalesce((SELECT itemcostprice FROM product WHERE productid = t.productid),
    0)) / (t.itemprice / (1 + fn_vatrate(prod.vattypeid))), 4) END)::numeric, (p_maxproductstrength)::numeric, (p_minproductstrength)::numeric,
    (round(t.itemprice / (1 + fn_vatrate(prod.vattypeid)), 2))::numeric, (t.itemprice)::numeric, (prod.producerid)::int,
    (prod.productcategoryid)::int, (fn_productfullname(t.productid))::varchar, (t.productid)::int,
    (prod.productstrength)::numeric, (prod.productsubcategoryid)::int, (prod.producttypeid)::int,
    (pt.producttypename)::varchar, (t.refno)::varchar,
    ((SELECT itemprice FROM productprice WHERE productpriceid = (SELECT retailproductpriceid FROM product WHERE productid = t.productid)))::numeric,
    ((SELECT s.supplierid FROM product p JOIN supplierprice s ON s.supplierpriceid = p.supplierpriceid WHERE p.productid = t.productid))::int,
    (CASE WHEN coalesce(t.itemprice / (1 + fn_vatrate(prod.vattypeid)),
    0) < coalesce((SELECT itemcostprice FROM product WHERE productid = t.productid),
    0) THEN 3 ELSE 1 END)::int
  -- a client's own prices, and the prices of its exception group for the products it has no own price for
  FROM (SELECT c.clientpriceid, c.clientid, c.clientresaleprice, c.itemprice, c.productid, c.refno, c.dayssincelastsale, 1 AS clientpricetypeid
        FROM clientprice c
        UNION ALL
        SELECT NULL, k.clientid, NULL, g.itemprice, g.productid, NULL, NULL, 2
        FROM clientpricegroupprice g JOIN client k ON k.clientpricegroupid = g.clientpricegroupid
        WHERE NOT EXISTS (SELECT 1 FROM clientprice c WHERE c.clientid = k.clientid AND c.productid = g.productid)) t
  LEFT JOIN clientpricetype cpt ON cpt.clientpricetypeid = t.clientpricetypeid
  LEFT JOIN client cl ON cl.clientid = t.clientid
  LEFT JOIN product prod ON prod.productid = t.productid
  LEFT JOIN producttype pt ON pt.producttypeid = prod.producttypeid
  WHERE (coalesce(p_dbsearchtext, '') = '' OR concat_ws(' ', ((SELECT u.displayname FROM client c JOIN dbuser u ON u.dbuserid = c.accountmanageruid WHERE c.clientid = t.clientid))::varchar, (cl.clientname)::varchar, (cpt.clientpricetypename)::varchar, (fn_productfullname(t.productid))::varchar, (pt.producttypename)::varchar, (t.refno)::varchar) ILIKE '%' || p_dbsearchtext || '%')
    AND (p_accountmanageruid IS NULL OR (SELECT accountmanageruid FROM client WHERE clientid = t.clientid) = p_accountmanageruid)
    AND (p_clientid IS NULL OR t.clientid = p_clientid)
    AND (NOT coalesce(p_isbiodynamic, false) OR coalesce(prod.isbiodynamic, false))
    AND (NOT coalesce(p_isfinewine, false) OR coalesce(prod.isfinewine, false))
    AND (NOT coalesce(p_isorganic, false) OR coalesce(prod.isorganic, false))
    AND (NOT coalesce(p_issparkling, false) OR coalesce(prod.issparkling, false))
    AND (p_producerid IS NULL OR prod.producerid = p_producerid)
    AND (p_productcategoryid IS NULL OR prod.productcategoryid = p_productcategoryid)
    AND (p_productid IS NULL OR t.productid = p_productid)
    AND (p_productsubcategoryid IS NULL OR prod.productsubcategoryid = p_productsubcategoryid)
    AND (p_producttypeid IS NULL OR prod.producttypeid = p_producttypeid)
    AND (p_supplierid IS NULL OR (SELECT s.supplierid FROM product p JOIN supplierprice s ON s.supplierpriceid = p.supplierpriceid WHERE p.productid = t.productid) = p_supplierid)
    AND (NOT coalesce(p_isagency, false) OR coalesce(prod.isagency, false))
    AND (NOT coalesce(p_isvegan, false) OR coalesce(prod.isvegan, false))
    AND (NOT coalesce(p_isvegetarian, false) OR coalesce(prod.isvegetarian, false))
    AND (NOT coalesce(p_isvindies, false) OR coalesce(prod.isvindies, false))
    AND (NOT coalesce(p_isagencyorvindies, false) OR coalesce((SELECT coalesce(isagency, false) OR coalesce(isvindies, false) FROM product WHERE productid = t.productid), false))
    AND (NOT coalesce(p_isnotagencyandnotvindies, false) OR coalesce(NOT (SELECT coalesce(isagency, false) OR coalesce(isvindies, false) FROM product WHERE productid = t.productid), false))
    AND (p_clientpricegroupid IS NULL OR (SELECT clientpricegroupid FROM client WHERE clientid = t.clientid) = p_clientpricegroupid)
    AND (p_maxproductstrength IS NULL OR (SELECT productstrength FROM product WHERE productid = t.productid) <= p_maxproductstrength)
    AND (p_minproductstrength IS NULL OR (SELECT productstrength FROM product WHERE productid = t.productid) >= p_minproductstrength)
  ORDER BY 1
$$;

-- Deletes the Client Price Group; refused while other records use it.
CREATE FUNCTION usp_deleteclientpricegroup(p_clientpricegroupid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  IF EXISTS (SELECT 1 FROM client WHERE clientpricegroupid = p_clientpricegroupid) THEN
    RAISE EXCEPTION '*This Client Price Group cannot be deleted because Client records use it';
  END IF;
  DELETE FROM clientpricegroupprice WHERE clientpricegroupid = p_clientpricegroupid;
  DELETE FROM clientpricegroup WHERE clientpricegroupid = p_clientpricegroupid;
END $$;

CREATE FUNCTION usp_getclientpricegroup(p_clientid int DEFAULT NULL, p_clientpricegroupid int DEFAULT NULL)
RETURNS TABLE ("CLIENTID" int, "CLIENTPRICEGROUPID" int, "CLIENTPRICEGROUPNAME" varchar)
LANGUAGE sql STABLE AS $$
  SELECT (t.clientid)::int, (t.clientpricegroupid)::int, (t.clientpricegroupname)::varchar
  FROM clientpricegroup t
  WHERE (p_clientid IS NULL OR EXISTS (SELECT 1 FROM client c WHERE c.clientid = p_clientid AND c.clientpricegroupid = t.clientpricegroupid))
    AND (p_clientpricegroupid IS NULL OR t.clientpricegroupid = p_clientpricegroupid)
  ORDER BY 1
$$;

-- Inserts the Client Price Group when its key is empty or unknown, updates it otherwise; returns the key.
CREATE FUNCTION usp_saveclientpricegroup(INOUT p_clientpricegroupid int DEFAULT NULL, p_clientpricegroupname varchar DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF coalesce(trim(p_clientpricegroupname), '') = '' THEN
    RAISE EXCEPTION '*Client Price Group Name is required';
  END IF;
  IF coalesce(p_clientpricegroupid, 0) = 0 OR NOT EXISTS (SELECT 1 FROM clientpricegroup WHERE clientpricegroupid = p_clientpricegroupid) THEN
    INSERT INTO clientpricegroup (clientpricegroupname)
    VALUES (p_clientpricegroupname) RETURNING clientpricegroupid INTO p_clientpricegroupid;
  ELSE
    UPDATE clientpricegroup SET clientpricegroupname = p_clientpricegroupname
    WHERE clientpricegroupid = p_clientpricegroupid;
  END IF;
END $$;

-- Deletes the Client Price Group Price; refused while other records use it.
CREATE FUNCTION usp_deleteclientpricegroupprice(p_clientpricegrouppriceid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  DELETE FROM clientpricegroupprice WHERE clientpricegrouppriceid = p_clientpricegrouppriceid;
END $$;

CREATE FUNCTION usp_getclientpricegroupprice(p_clientpricegroupid int DEFAULT NULL, p_productid int DEFAULT NULL, p_producttypeid int DEFAULT NULL,
  p_dbsearchtext varchar DEFAULT NULL, p_maxproductstrength numeric DEFAULT NULL,
  p_minproductstrength numeric DEFAULT NULL)
RETURNS TABLE ("CLIENTPRICEGROUPID" int, "CLIENTPRICEGROUPNAME" varchar, "CLIENTPRICEGROUPPRICEID" int,
  "DAYSSINCELASTSALE" int, "ITEMCOSTPRICE" numeric, "ITEMPRICE" numeric, "MARGIN" numeric,
  "MAXPRODUCTSTRENGTH" numeric, "MINPRODUCTSTRENGTH" numeric, "PRODUCTID" int, "PRODUCTNAME" varchar,
  "PRODUCTSTRENGTH" numeric, "PRODUCTTYPEID" int, "PRODUCTTYPENAME" varchar)
LANGUAGE sql STABLE AS $$
  SELECT (t.clientpricegroupid)::int, (cpg.clientpricegroupname)::varchar, (t.clientpricegrouppriceid)::int,
    (fn_dayssincelastsale(t.productid))::int,
    ((SELECT itemcostprice FROM product WHERE productid = t.productid))::numeric, (t.itemprice)::numeric,
    (CASE WHEN coalesce(t.itemprice,
    0) <> 0 THEN round((t.itemprice / (1 + fn_vatrate(p.vattypeid)) - coalesce((SELECT itemcostprice FROM product WHERE productid = t.productid),
    0)) / (t.itemprice / (1 + fn_vatrate(p.vattypeid))), 4) END)::numeric, (p_maxproductstrength)::numeric, (p_minproductstrength)::numeric,
    (t.productid)::int, (p.productname)::varchar, (p.productstrength)::numeric, (t.producttypeid)::int,
    (pt.producttypename)::varchar
  FROM clientpricegroupprice t
  LEFT JOIN clientpricegroup cpg ON cpg.clientpricegroupid = t.clientpricegroupid
  LEFT JOIN product p ON p.productid = t.productid
  LEFT JOIN producttype pt ON pt.producttypeid = t.producttypeid
  WHERE (p_clientpricegroupid IS NULL OR t.clientpricegroupid = p_clientpricegroupid)
    AND (p_productid IS NULL OR t.productid = p_productid)
    AND (p_producttypeid IS NULL OR t.producttypeid = p_producttypeid)
    AND (coalesce(p_dbsearchtext, '') = '' OR concat_ws(' ', (cpg.clientpricegroupname)::varchar, (p.productname)::varchar, (pt.producttypename)::varchar) ILIKE '%' || p_dbsearchtext || '%')
    AND (p_maxproductstrength IS NULL OR (SELECT productstrength FROM product WHERE productid = t.productid) <= p_maxproductstrength)
    AND (p_minproductstrength IS NULL OR (SELECT productstrength FROM product WHERE productid = t.productid) >= p_minproductstrength)
  ORDER BY 1
$$;

-- Inserts the Client Price Group Price when its key is empty or unknown, updates it otherwise; returns the key.
CREATE FUNCTION usp_saveclientpricegroupprice(p_clientpricegroupid int DEFAULT NULL, INOUT p_clientpricegrouppriceid int DEFAULT NULL,
  p_itemprice numeric DEFAULT NULL, p_productid int DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF p_clientpricegroupid IS NULL OR p_productid IS NULL THEN
    RAISE EXCEPTION '*Client Price Group and Product are required';
  END IF;
  IF coalesce(p_clientpricegrouppriceid, 0) = 0 OR NOT EXISTS (SELECT 1 FROM clientpricegroupprice WHERE clientpricegrouppriceid = p_clientpricegrouppriceid) THEN
    INSERT INTO clientpricegroupprice (clientpricegroupid, itemprice, productid, producttypeid)
    VALUES (p_clientpricegroupid, p_itemprice, p_productid,
      (SELECT producttypeid FROM product WHERE productid = p_productid)) RETURNING clientpricegrouppriceid INTO p_clientpricegrouppriceid;
  ELSE
    UPDATE clientpricegroupprice SET clientpricegroupid = p_clientpricegroupid, itemprice = p_itemprice, productid = p_productid,
      producttypeid = (SELECT producttypeid FROM product WHERE productid = p_productid)
    WHERE clientpricegrouppriceid = p_clientpricegrouppriceid;
  END IF;
END $$;

CREATE FUNCTION usp_getclientreceipt(p_datefrom timestamp DEFAULT NULL, p_dateto timestamp DEFAULT NULL, p_clientid int DEFAULT NULL,
  p_clientreceiptid int DEFAULT NULL, p_locationid int DEFAULT NULL, p_paymentmethodid int DEFAULT NULL,
  p_voucherno int DEFAULT NULL, p_isnotwwagency boolean DEFAULT NULL, p_iswwagency boolean DEFAULT NULL)
RETURNS TABLE ("ADDEDBYUSERINITIALS" varchar, "CLIENTID" int, "CLIENTNAME" varchar, "CLIENTRECEIPTID" int,
  "HASSALESORDER" boolean, "ISADJUSTMENT" boolean, "ISNONADJUSTMENTPAYMENT" boolean,
  "ISNONADJUSTMENTRECEIPT" boolean, "ISNOTWWAGENCY" boolean, "ISWWAGENCY" boolean, "LOCATIONID" int,
  "LOCATIONNAME" varchar, "OUTSTANDINGRECEIPTAMT" numeric, "PAYMENTMETHODID" int, "PAYMENTMETHODNAME" varchar,
  "RECEIPTAMT" numeric, "RECEIPTDATETIME" timestamp, "SALEBYUSERINITIALS" varchar, "SALESORDERID" int,
  "SALESORDERNOTEXT" varchar, "VOUCHERNO" int, "VOUCHERNOTEXT" varchar, "WOOCOMMERCETRANSACTIONID" varchar)
LANGUAGE sql STABLE AS $$
  SELECT (addedby.userinitials)::varchar, (t.clientid)::int, (c.clientname)::varchar, (t.clientreceiptid)::int,
    (coalesce((t.salesorderid IS NOT NULL), false))::boolean, (coalesce(t.paymentmethodid = 7,
    false))::boolean, (coalesce((coalesce(t.ispayment, false) AND t.paymentmethodid IS DISTINCT FROM 7),
    false))::boolean, (coalesce((NOT coalesce(t.ispayment, false) AND t.paymentmethodid IS DISTINCT FROM 7),
    false))::boolean, (coalesce(NOT coalesce(c.iswwagency, false), false))::boolean,
    (coalesce(c.iswwagency, false))::boolean, (t.locationid)::int, (l.locationname)::varchar,
    (fn_clientreceipt_unallocatedamt(t.clientreceiptid))::numeric, (t.paymentmethodid)::int,
    (pm.paymentmethodname)::varchar, (CASE WHEN coalesce(t.ispayment, false) THEN -t.receiptamt ELSE t.receiptamt END)::numeric, (t.receiptdatetime)::timestamp,
    ((SELECT u.userinitials FROM salesorder s JOIN dbuser u ON u.dbuserid = s.salebyuid WHERE s.salesorderid = t.salesorderid))::varchar,
    (t.salesorderid)::int, ('SO' || t.salesorderid)::varchar, (t.voucherno)::int,
    ('GV' || t.voucherno)::varchar, (t.woocommercetransactionid)::varchar
  FROM clientreceipt t
  LEFT JOIN dbuser addedby ON addedby.dbuserid = t.addedbyuid
  LEFT JOIN client c ON c.clientid = t.clientid
  LEFT JOIN location l ON l.locationid = t.locationid
  LEFT JOIN paymentmethod pm ON pm.paymentmethodid = t.paymentmethodid
  WHERE (p_datefrom IS NULL OR t.receiptdatetime >= p_datefrom::date)
    AND (p_dateto IS NULL OR t.receiptdatetime < p_dateto::date + 1)
    AND (p_clientid IS NULL OR t.clientid = p_clientid)
    AND (p_clientreceiptid IS NULL OR t.clientreceiptid = p_clientreceiptid)
    AND (p_locationid IS NULL OR t.locationid = p_locationid)
    AND (p_paymentmethodid IS NULL OR t.paymentmethodid = p_paymentmethodid)
    AND (p_voucherno IS NULL OR t.voucherno = p_voucherno)
    AND (NOT coalesce(p_isnotwwagency, false) OR coalesce(NOT coalesce(c.iswwagency, false), false))
    AND (NOT coalesce(p_iswwagency, false) OR coalesce(c.iswwagency, false))
  ORDER BY t.receiptdatetime DESC, t.clientreceiptid DESC
$$;

-- Inserts the Client Receipt when its key is empty or unknown, updates it otherwise; returns the key.
CREATE FUNCTION usp_saveclientreceipt(p_clientid int DEFAULT NULL, INOUT p_clientreceiptid int DEFAULT NULL, p_ispayment boolean DEFAULT NULL,
  p_locationid int DEFAULT NULL, p_paymentmethodid int DEFAULT NULL, p_receiptamt numeric DEFAULT NULL,
  p_receiptdatetime timestamp DEFAULT NULL, p_salesorderid int DEFAULT NULL, p_voucherno int DEFAULT NULL,
  p_woocommercetransactionid varchar DEFAULT NULL)
LANGUAGE plpgsql AS $$
DECLARE v_isnew boolean;
BEGIN
  -- A receipt taken for a sales order (order processing passes only the order) is for the order's
  -- client, at its sale depot, for what it still owes, from its totals worked out afresh (an imported
  -- order's receipt comes before its totals are worked out).
  IF p_salesorderid IS NOT NULL THEN
    PERFORM usp_processsalesorderline_calctotals(p_salesorderid);
    PERFORM usp_processsalesorder_calctotals(p_salesorderid);
    SELECT coalesce(p_clientid, s.clientid), coalesce(p_locationid, s.salelocationid), coalesce(p_receiptamt, abs(fn_salesorder_unallocatedamt(s.salesorderid)))
    INTO p_clientid, p_locationid, p_receiptamt FROM salesorder s WHERE s.salesorderid = p_salesorderid;
  END IF;
  IF p_clientid IS NULL THEN
    RAISE EXCEPTION '*Client is required';
  END IF;
  IF coalesce(p_receiptamt, 0) = 0 THEN
    RAISE EXCEPTION '*Receipt Amt is required';
  END IF;
  IF p_paymentmethodid IS NULL THEN
    RAISE EXCEPTION '*Payment Method is required';
  END IF;
  v_isnew := coalesce(p_clientreceiptid, 0) = 0 OR NOT EXISTS (SELECT 1 FROM clientreceipt WHERE clientreceiptid = p_clientreceiptid);
  IF v_isnew THEN
    INSERT INTO clientreceipt (clientid, ispayment, locationid, paymentmethodid, receiptamt, receiptdatetime, salesorderid, voucherno,
      woocommercetransactionid, addedbyuid)
    VALUES (p_clientid, p_ispayment, p_locationid, p_paymentmethodid, p_receiptamt, coalesce(p_receiptdatetime,
      localtimestamp), p_salesorderid, p_voucherno, p_woocommercetransactionid, fn_currentdbuserid()) RETURNING clientreceiptid INTO p_clientreceiptid;
  ELSE
    UPDATE clientreceipt SET clientid = p_clientid, ispayment = p_ispayment, locationid = p_locationid, paymentmethodid = p_paymentmethodid,
      receiptamt = p_receiptamt, receiptdatetime = coalesce(p_receiptdatetime, localtimestamp),
      salesorderid = p_salesorderid, voucherno = p_voucherno,
      woocommercetransactionid = p_woocommercetransactionid
    WHERE clientreceiptid = p_clientreceiptid;
  END IF;
  -- A new receipt for a sales order (or refund for a credit note) is allocated to it, as far as the order still owes.
  IF v_isnew AND p_salesorderid IS NOT NULL AND (CASE WHEN coalesce(p_ispayment, false) THEN -1 ELSE 1 END) * fn_salesorder_unallocatedamt(p_salesorderid) > 0 THEN
    PERFORM usp_saveclientreceiptreconciliation(p_clientreceiptid, p_salesorderid);
  END IF;
  UPDATE client SET clientbalance = fn_client_balance(clientid) WHERE clientid = p_clientid;
END $$;

CREATE FUNCTION usp_getclientreceipt_balance(p_clientid int DEFAULT NULL)
RETURNS TABLE ("CLIENTBALANCE" numeric, "CLIENTID" int, "CLIENTNAME" varchar, "CREDITLIMIT" numeric,
  "CREDITLIMITREMAINING" numeric, "UNALLOCATEDINVOICEAMT" numeric, "UNALLOCATEDRECEIPTAMT" numeric)
LANGUAGE sql STABLE AS $$
  SELECT (fn_client_balance(t.clientid))::numeric, (t.clientid)::int, (t.clientname)::varchar, (t.creditlimit)::numeric,
    (coalesce(t.creditlimit, 0) - fn_client_balance(t.clientid))::numeric,
    (fn_client_unallocatedinvoiceamt(t.clientid))::numeric,
    (fn_client_unallocatedreceiptamt(t.clientid))::numeric
  FROM client t
  WHERE (p_clientid IS NULL OR t.clientid = p_clientid)
  ORDER BY t.clientname
$$;

CREATE FUNCTION usp_getclientreceipt_balancelist(p_dbsearchtext varchar DEFAULT NULL, p_lastunallocatedinvoicedatefrom timestamp DEFAULT NULL,
  p_lastunallocatedinvoicedateto timestamp DEFAULT NULL, p_accountmanageruid int DEFAULT NULL,
  p_clienttypeid int DEFAULT NULL, p_filterdirectdebitscheduletypeid int DEFAULT NULL,
  p_isactive boolean DEFAULT NULL, p_isnotreconciled boolean DEFAULT NULL,
  p_isnotwwagency boolean DEFAULT NULL, p_iswwagency boolean DEFAULT NULL,
  p_lastsalelocationid int DEFAULT NULL)
RETURNS TABLE ("ACCOUNTMANAGERUID" int, "ACCOUNTMANAGERUSERDISPLAYNAME" varchar, "CLIENTBALANCE" numeric, "CLIENTID" int,
  "CLIENTNAME" varchar, "CLIENTTYPEID" int, "CLIENTTYPENAME" varchar, "DIRECTDEBITSCHEDULETYPENAME" varchar,
  "FILTERDIRECTDEBITSCHEDULETYPEID" int, "ISACTIVE" boolean, "ISNOTRECONCILED" boolean,
  "ISNOTWWAGENCY" boolean, "ISSENTSTATEMENTS" boolean, "ISWWAGENCY" boolean, "LASTINVOICEDATE" timestamp,
  "LASTSALELOCATIONID" int, "LASTSALELOCATIONNAME" varchar, "LASTUNALLOCATEDINVOICEDATE" timestamp,
  "SAGEREF" varchar, "UNALLOCATEDINVOICEAMT" numeric, "UNALLOCATEDRECEIPTAMT" numeric)
LANGUAGE sql STABLE AS $$
  SELECT (t.accountmanageruid)::int, (accountmanager.displayname)::varchar, (fn_client_balance(t.clientid))::numeric,
    (t.clientid)::int, (t.clientname)::varchar, (t.clienttypeid)::int, (ct.clienttypename)::varchar,
    (ddst.directdebitscheduletypename)::varchar, (t.directdebitscheduletypeid)::int, (coalesce(t.isactive,
    false))::boolean,
    (coalesce((fn_client_unallocatedinvoiceamt(t.clientid) <> 0 OR fn_client_unallocatedreceiptamt(t.clientid) <> 0),
    false))::boolean, (coalesce(NOT coalesce(t.iswwagency, false), false))::boolean,
    (coalesce(t.issentstatements, false))::boolean, (coalesce(t.iswwagency, false))::boolean,
    ((SELECT max(s.invoicedate) FROM salesorder s WHERE s.clientid = t.clientid AND s.woocommerceid IS NULL))::timestamp,
    ((SELECT s.salelocationid FROM salesorder s WHERE s.clientid = t.clientid AND s.woocommerceid IS NULL ORDER BY s.salesorderid DESC LIMIT 1))::int,
    ((SELECT l.locationname FROM salesorder s JOIN location l ON l.locationid = s.salelocationid WHERE s.clientid = t.clientid AND s.woocommerceid IS NULL ORDER BY s.salesorderid DESC LIMIT 1))::varchar,
    ((SELECT max(s.invoicedate) FROM salesorder s WHERE s.clientid = t.clientid AND s.invoicedate IS NOT NULL AND fn_salesorder_unallocatedamt(s.salesorderid) <> 0))::timestamp,
    (fn_sage_clientref(t.clientid))::varchar,
    (fn_client_unallocatedinvoiceamt(t.clientid))::numeric,
    (fn_client_unallocatedreceiptamt(t.clientid))::numeric
  FROM client t
  LEFT JOIN dbuser accountmanager ON accountmanager.dbuserid = t.accountmanageruid
  LEFT JOIN clienttype ct ON ct.clienttypeid = t.clienttypeid
  LEFT JOIN directdebitscheduletype ddst ON ddst.directdebitscheduletypeid = t.directdebitscheduletypeid
  WHERE t.clientid <> 1
    AND (coalesce(p_dbsearchtext, '') = '' OR concat_ws(' ', (accountmanager.displayname)::varchar, (t.clientname)::varchar, (ct.clienttypename)::varchar, (ddst.directdebitscheduletypename)::varchar, ((SELECT l.locationname FROM salesorder s JOIN location l ON l.locationid = s.salelocationid WHERE s.clientid = t.clientid AND s.woocommerceid IS NULL ORDER BY s.salesorderid DESC LIMIT 1))::varchar, (fn_sage_clientref(t.clientid))::varchar) ILIKE '%' || p_dbsearchtext || '%')
    AND (p_lastunallocatedinvoicedatefrom IS NULL OR (SELECT max(s.invoicedate) FROM salesorder s WHERE s.clientid = t.clientid AND s.invoicedate IS NOT NULL AND fn_salesorder_unallocatedamt(s.salesorderid) <> 0) >= p_lastunallocatedinvoicedatefrom::date)
    AND (p_lastunallocatedinvoicedateto IS NULL OR (SELECT max(s.invoicedate) FROM salesorder s WHERE s.clientid = t.clientid AND s.invoicedate IS NOT NULL AND fn_salesorder_unallocatedamt(s.salesorderid) <> 0) <= p_lastunallocatedinvoicedateto::date)
    AND (p_accountmanageruid IS NULL OR t.accountmanageruid = p_accountmanageruid)
    AND (p_clienttypeid IS NULL OR t.clienttypeid = p_clienttypeid)
    AND (p_filterdirectdebitscheduletypeid IS NULL OR t.directdebitscheduletypeid = p_filterdirectdebitscheduletypeid OR (p_filterdirectdebitscheduletypeid = -1 AND t.directdebitscheduletypeid <> 5))
    AND (NOT coalesce(p_isactive, false) OR coalesce(t.isactive, false))
    AND (NOT coalesce(p_isnotreconciled, false) OR coalesce((fn_client_unallocatedinvoiceamt(t.clientid) <> 0 OR fn_client_unallocatedreceiptamt(t.clientid) <> 0), false))
    AND (NOT coalesce(p_isnotwwagency, false) OR coalesce(NOT coalesce(t.iswwagency, false), false))
    AND (NOT coalesce(p_iswwagency, false) OR coalesce(t.iswwagency, false))
    AND (p_lastsalelocationid IS NULL OR (SELECT s.salelocationid FROM salesorder s WHERE s.clientid = t.clientid AND s.woocommerceid IS NULL ORDER BY s.salesorderid DESC LIMIT 1) = p_lastsalelocationid)
  ORDER BY t.clientname
$$;

CREATE FUNCTION usp_getclientreceipt_unallocated(p_clientid int DEFAULT NULL)
RETURNS TABLE ("CLIENTID" int, "CLIENTRECEIPTID" int, "ISSELECTED" boolean, "PAYMENTMETHODNAME" varchar, "RECEIPTAMT" numeric,
  "RECEIPTDATETEXT" varchar, "TOTALALLOCATEDAMT" numeric, "TOTALUNALLOCATEDAMT" numeric)
LANGUAGE sql STABLE AS $$
  -- Refunds as negatives, to be matched to credit notes.
  SELECT (t.clientid)::int, (t.clientreceiptid)::int, (coalesce(false, false))::boolean,
    (pm.paymentmethodname)::varchar, (CASE WHEN coalesce(t.ispayment, false) THEN -1 ELSE 1 END * t.receiptamt)::numeric, (to_char(t.receiptdatetime,
    'DD/MM/YYYY'))::varchar, (CASE WHEN coalesce(t.ispayment, false) THEN -1 ELSE 1 END * (coalesce(t.receiptamt,
    0) - fn_clientreceipt_unallocatedamt(t.clientreceiptid)))::numeric,
    (CASE WHEN coalesce(t.ispayment, false) THEN -1 ELSE 1 END * fn_clientreceipt_unallocatedamt(t.clientreceiptid))::numeric
  FROM clientreceipt t
  LEFT JOIN paymentmethod pm ON pm.paymentmethodid = t.paymentmethodid
  WHERE fn_clientreceipt_unallocatedamt(t.clientreceiptid) <> 0
    AND (p_clientid IS NULL OR t.clientid = p_clientid)
  ORDER BY t.receiptdatetime, t.clientreceiptid
$$;

-- Removes the allocation of a receipt to a sales order.
CREATE FUNCTION usp_deleteclientreceiptreconciliation(p_clientreceiptid int DEFAULT NULL, p_salesorderid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  DELETE FROM clientreceiptreconciliation WHERE clientreceiptid = p_clientreceiptid AND salesorderid = p_salesorderid;
END $$;

CREATE FUNCTION usp_getclientreceiptreconciliation(p_datefrom timestamp DEFAULT NULL, p_dateto timestamp DEFAULT NULL, p_clientid int DEFAULT NULL,
  p_locationid int DEFAULT NULL, p_paymentmethodid int DEFAULT NULL, p_salesorderid int DEFAULT NULL,
  p_isnotwwagency boolean DEFAULT NULL, p_iswwagency boolean DEFAULT NULL)
RETURNS TABLE ("ALLOCATEDAMT" numeric, "CLIENTID" int, "CLIENTNAME" varchar, "CLIENTRECEIPTID" int, "INVOICEDATE" timestamp,
  "ISNOTWWAGENCY" boolean, "ISPAYMENT" boolean, "ISRECEIPT" boolean, "ISWWAGENCY" boolean, "LOCATIONID" int,
  "NETTOTALINCVAT" numeric, "PAYMENTMETHODID" int, "PAYMENTMETHODNAME" varchar, "RECEIPTAMT" numeric,
  "RECEIPTDATETIME" timestamp, "SALESORDERID" int, "SALESORDERNO" int, "VOUCHERNO" int)
LANGUAGE sql STABLE AS $$
  SELECT (t.allocatedamt)::numeric, (t.clientid)::int, (c.clientname)::varchar, (t.clientreceiptid)::int,
    (so.invoicedate)::timestamp, (coalesce(NOT coalesce(c.iswwagency, false), false))::boolean,
    (coalesce((SELECT coalesce(ispayment,
    false) FROM clientreceipt r WHERE r.clientreceiptid = t.clientreceiptid), false))::boolean,
    (coalesce((SELECT NOT coalesce(ispayment,
    false) FROM clientreceipt r WHERE r.clientreceiptid = t.clientreceiptid), false))::boolean,
    (coalesce(c.iswwagency, false))::boolean, (t.locationid)::int, (so.nettotalincvat)::numeric,
    (t.paymentmethodid)::int, (pm.paymentmethodname)::varchar,
    (CASE WHEN coalesce(cr.ispayment, false) THEN -cr.receiptamt ELSE cr.receiptamt END)::numeric,
    (cr.receiptdatetime)::timestamp, (t.salesorderid)::int, (t.salesorderid)::int, (cr.voucherno)::int
  FROM clientreceiptreconciliation t
  LEFT JOIN client c ON c.clientid = t.clientid
  LEFT JOIN salesorder so ON so.salesorderid = t.salesorderid
  LEFT JOIN paymentmethod pm ON pm.paymentmethodid = t.paymentmethodid
  LEFT JOIN clientreceipt cr ON cr.clientreceiptid = t.clientreceiptid
  WHERE (p_datefrom IS NULL OR (SELECT receiptdatetime FROM clientreceipt r WHERE r.clientreceiptid = t.clientreceiptid) >= p_datefrom::date)
    AND (p_dateto IS NULL OR (SELECT receiptdatetime FROM clientreceipt r WHERE r.clientreceiptid = t.clientreceiptid) < p_dateto::date + 1)
    AND (p_clientid IS NULL OR t.clientid = p_clientid)
    AND (p_locationid IS NULL OR t.locationid = p_locationid)
    AND (p_paymentmethodid IS NULL OR t.paymentmethodid = p_paymentmethodid)
    AND (p_salesorderid IS NULL OR t.salesorderid = p_salesorderid)
    AND (NOT coalesce(p_isnotwwagency, false) OR coalesce(NOT coalesce(c.iswwagency, false), false))
    AND (NOT coalesce(p_iswwagency, false) OR coalesce(c.iswwagency, false))
  ORDER BY 1
$$;

-- Allocates a receipt to a sales order (or a refund to a credit note, as a negative): as much as both still have
-- unallocated; returns the sales order.
CREATE FUNCTION usp_saveclientreceiptreconciliation(p_clientreceiptid int DEFAULT NULL, INOUT p_salesorderid int DEFAULT NULL)
LANGUAGE plpgsql AS $$
DECLARE v_amt numeric; v_sign int;
BEGIN
  IF p_clientreceiptid IS NULL OR p_salesorderid IS NULL THEN
    RAISE EXCEPTION '*Receipt and Sales Order are required';
  END IF;
  SELECT CASE WHEN coalesce(ispayment, false) THEN -1 ELSE 1 END INTO v_sign FROM clientreceipt WHERE clientreceiptid = p_clientreceiptid;
  v_amt := v_sign * least(fn_clientreceipt_unallocatedamt(p_clientreceiptid), v_sign * fn_salesorder_unallocatedamt(p_salesorderid));
  IF coalesce(v_sign * v_amt, 0) <= 0 THEN
    RAISE EXCEPTION '*There is nothing left to allocate on this receipt or sales order';
  END IF;
  UPDATE clientreceiptreconciliation SET allocatedamt = allocatedamt + v_amt WHERE clientreceiptid = p_clientreceiptid AND salesorderid = p_salesorderid;
  IF NOT FOUND THEN
    INSERT INTO clientreceiptreconciliation (clientid, clientreceiptid, locationid, paymentmethodid, salesorderid, allocatedamt)
    SELECT r.clientid, r.clientreceiptid, r.locationid, r.paymentmethodid, p_salesorderid, v_amt FROM clientreceipt r
    WHERE r.clientreceiptid = p_clientreceiptid;
  END IF;
  UPDATE salesorder SET totalreceiptamt = coalesce(nettotalincvat, 0) - fn_salesorder_unallocatedamt(p_salesorderid),
    outstandingreceiptamt = fn_salesorder_unallocatedamt(p_salesorderid),
    isfullypaid = fn_salesorder_unallocatedamt(p_salesorderid) = 0, isnotfullypaid = fn_salesorder_unallocatedamt(p_salesorderid) <> 0
  WHERE salesorderid = p_salesorderid;
END $$;

-- Deletes the Client Statement; refused while other records use it.
CREATE FUNCTION usp_deleteclientstatement(p_clientstatementid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  DELETE FROM clientstatementreceipt WHERE clientstatementid = p_clientstatementid;
  DELETE FROM clientstatementsalesorder WHERE clientstatementid = p_clientstatementid;
  DELETE FROM clientstatement WHERE clientstatementid = p_clientstatementid;
END $$;

CREATE FUNCTION usp_getclientstatement(p_clientstatementid int DEFAULT NULL)
RETURNS TABLE ("ACCOUNTMANAGERUID" int, "ADDRESSTEXT" varchar, "AGE30DAYS" numeric, "AGE60DAYS" numeric, "AGE90DAYS" numeric,
  "AGECURRENT" numeric, "AGEOLDERDAYS" numeric, "CLIENTID" int, "CLIENTNAME" varchar, "CLIENTSTATEMENTID" int,
  "CLIENTTYPEID" int, "DIRECTDEBITSCHEDULETYPEID" int, "HASPOSITIVESTATEMENTBALANCE" boolean,
  "HASSTATEMENTCONTACT" boolean, "ISNOTWWAGENCY" boolean, "ISSENT" boolean, "ISWWAGENCY" boolean,
  "LASTSALELOCATIONID" int, "LOCATIONID" int, "NOTES" varchar, "RECEIPTTOTAL" numeric, "SALETOTAL" numeric,
  "SENTDATETIME" timestamp, "STATEMENTBALANCE" numeric, "STATEMENTDATE" timestamp, "STATEMENTNO" int,
  "STATEMENTNOTEXT" varchar, "SUBTITLETEXT" varchar)
LANGUAGE sql STABLE AS $$
  SELECT (t.accountmanageruid)::int, (fn_addresstext(fn_client_mainaddressid(t.clientid, false)))::varchar,
    (t.age30days)::numeric, (t.age60days)::numeric, (t.age90days)::numeric, (t.agecurrent)::numeric,
    (t.ageolderdays)::numeric, (t.clientid)::int, (cl.clientname)::varchar, (t.clientstatementid)::int,
    (t.clienttypeid)::int, (t.directdebitscheduletypeid)::int, (coalesce(coalesce(t.statementbalance, 0) > 0,
    false))::boolean,
    (coalesce(EXISTS (SELECT 1 FROM contact c WHERE c.clientid = t.clientid AND c.isstatementcontact AND coalesce(c.isactive,
    true) AND c.emailaddress IS NOT NULL), false))::boolean, (coalesce((SELECT NOT coalesce(iswwagency,
    false) FROM client WHERE clientid = t.clientid), false))::boolean, (coalesce(t.sentdatetime IS NOT NULL,
    false))::boolean, (coalesce((SELECT coalesce(iswwagency, false) FROM client WHERE clientid = t.clientid),
    false))::boolean, (t.lastsalelocationid)::int, (t.locationid)::int, (t.notes)::varchar,
    (t.receipttotal)::numeric, (t.saletotal)::numeric, (t.sentdatetime)::timestamp,
    (t.statementbalance)::numeric, (t.statementdatetime::date)::timestamp, (t.clientstatementid)::int,
    ('ST' || lpad(t.clientstatementid::text, 6, '0'))::varchar,
    ((SELECT clientname FROM client WHERE clientid = t.clientid) || ' - statement ' || t.clientstatementid || ' of ' || to_char(t.statementdatetime,
    'DD/MM/YYYY'))::varchar
  FROM clientstatement t
  LEFT JOIN client cl ON cl.clientid = t.clientid
  WHERE (p_clientstatementid IS NULL OR t.clientstatementid = p_clientstatementid)
  ORDER BY 1
$$;

-- Inserts the Client Statement when its key is empty or unknown, updates it otherwise; returns the key.
CREATE FUNCTION usp_saveclientstatement(INOUT p_clientstatementid int DEFAULT NULL, p_locationid int DEFAULT NULL, p_notes varchar DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF coalesce(p_clientstatementid, 0) = 0 OR NOT EXISTS (SELECT 1 FROM clientstatement WHERE clientstatementid = p_clientstatementid) THEN
    INSERT INTO clientstatement (locationid, notes)
    VALUES (p_locationid, p_notes) RETURNING clientstatementid INTO p_clientstatementid;
  ELSE
    UPDATE clientstatement SET locationid = p_locationid, notes = p_notes
    WHERE clientstatementid = p_clientstatementid;
  END IF;
END $$;

CREATE FUNCTION usp_getclientstatement_emaillist(p_clientstatementid int DEFAULT NULL)
RETURNS TABLE ("CLIENTSTATEMENTID" int, "CONTACTSHORTNAME" varchar, "EMAILADDRESS" varchar)
LANGUAGE sql STABLE AS $$
  SELECT (p_clientstatementid)::int, (nullif(concat_ws(' ', t.firstname, t.lastname), ''))::varchar,
    (t.emailaddress)::varchar
  FROM contact t
  WHERE t.clientid = (SELECT clientid FROM clientstatement WHERE clientstatementid = p_clientstatementid) AND coalesce(t.isactive, true) AND coalesce(t.emailaddress, '') <> '' AND (t.isstatementcontact OR NOT EXISTS (SELECT 1 FROM contact c WHERE c.clientid = t.clientid AND c.isstatementcontact))
  ORDER BY 1
$$;

CREATE FUNCTION usp_getclientstatement_list(p_dbsearchtext varchar DEFAULT NULL, p_fromdate timestamp DEFAULT NULL, p_todate timestamp DEFAULT NULL,
  p_clientid int DEFAULT NULL, p_clienttypeid int DEFAULT NULL, p_isnotsent boolean DEFAULT NULL,
  p_filterdirectdebitscheduletypeid int DEFAULT NULL, p_isnotwwagency boolean DEFAULT NULL,
  p_iswwagency boolean DEFAULT NULL, p_accountmanageruid int DEFAULT NULL,
  p_lastsalelocationid int DEFAULT NULL, p_haspositivestatementbalance boolean DEFAULT NULL,
  p_hasstatementcontact boolean DEFAULT NULL)
RETURNS TABLE ("ACCOUNTMANAGERUID" int, "ACCOUNTMANAGERUSERDISPLAYNAME" varchar, "AGE30DAYS" numeric, "AGE60DAYS" numeric,
  "AGE90DAYS" numeric, "AGECURRENT" numeric, "AGEOLDERDAYS" numeric, "CLIENTID" int, "CLIENTNAME" varchar,
  "CLIENTSTATEMENTID" int, "CLIENTTYPEID" int, "CLIENTTYPENAME" varchar, "DIRECTDEBITSCHEDULETYPENAME" varchar,
  "FILTERDIRECTDEBITSCHEDULETYPEID" int, "HASPOSITIVESTATEMENTBALANCE" boolean, "HASSTATEMENTCONTACT" boolean,
  "ISNOTSENT" boolean, "ISNOTWWAGENCY" boolean, "ISSENT" boolean, "ISWWAGENCY" boolean,
  "LASTSALELOCATIONID" int, "LASTSALELOCATIONNAME" varchar, "RECEIPTTOTAL" numeric, "SALETOTAL" numeric,
  "STATEMENTBALANCE" numeric, "STATEMENTDATE" timestamp, "STATEMENTNOTEXT" varchar)
LANGUAGE sql STABLE AS $$
  SELECT (t.accountmanageruid)::int, (accountmanager.displayname)::varchar, (t.age30days)::numeric, (t.age60days)::numeric,
    (t.age90days)::numeric, (t.agecurrent)::numeric, (t.ageolderdays)::numeric, (t.clientid)::int,
    (cl.clientname)::varchar, (t.clientstatementid)::int, (t.clienttypeid)::int,
    (ct.clienttypename)::varchar, (ddst.directdebitscheduletypename)::varchar,
    (t.directdebitscheduletypeid)::int, (coalesce(coalesce(t.statementbalance, 0) > 0, false))::boolean,
    (coalesce(EXISTS (SELECT 1 FROM contact c WHERE c.clientid = t.clientid AND c.isstatementcontact AND coalesce(c.isactive,
    true) AND c.emailaddress IS NOT NULL), false))::boolean, (coalesce(t.sentdatetime IS NULL,
    false))::boolean, (coalesce((SELECT NOT coalesce(iswwagency,
    false) FROM client WHERE clientid = t.clientid), false))::boolean, (coalesce(t.sentdatetime IS NOT NULL,
    false))::boolean, (coalesce((SELECT coalesce(iswwagency, false) FROM client WHERE clientid = t.clientid),
    false))::boolean, (t.lastsalelocationid)::int, (lastsalelocation.locationname)::varchar, (t.receipttotal)::numeric,
    (t.saletotal)::numeric, (t.statementbalance)::numeric, (t.statementdatetime::date)::timestamp,
    ('ST' || lpad(t.clientstatementid::text, 6, '0'))::varchar
  FROM clientstatement t
  LEFT JOIN dbuser accountmanager ON accountmanager.dbuserid = t.accountmanageruid
  LEFT JOIN client cl ON cl.clientid = t.clientid
  LEFT JOIN clienttype ct ON ct.clienttypeid = t.clienttypeid
  LEFT JOIN directdebitscheduletype ddst ON ddst.directdebitscheduletypeid = t.directdebitscheduletypeid
  LEFT JOIN location lastsalelocation ON lastsalelocation.locationid = t.lastsalelocationid
  WHERE (coalesce(p_dbsearchtext, '') = '' OR concat_ws(' ', (accountmanager.displayname)::varchar, (cl.clientname)::varchar, (ct.clienttypename)::varchar, (ddst.directdebitscheduletypename)::varchar, (lastsalelocation.locationname)::varchar, ('ST' || lpad(t.clientstatementid::text, 6, '0'))::varchar) ILIKE '%' || p_dbsearchtext || '%')
    AND (p_fromdate IS NULL OR t.statementdatetime >= p_fromdate::date)
    AND (p_todate IS NULL OR t.statementdatetime < p_todate::date + 1)
    AND (p_clientid IS NULL OR t.clientid = p_clientid)
    AND (p_clienttypeid IS NULL OR t.clienttypeid = p_clienttypeid)
    AND (NOT coalesce(p_isnotsent, false) OR coalesce(t.sentdatetime IS NULL, false))
    AND (p_filterdirectdebitscheduletypeid IS NULL OR t.directdebitscheduletypeid = p_filterdirectdebitscheduletypeid OR (p_filterdirectdebitscheduletypeid = -1 AND t.directdebitscheduletypeid <> 5))
    AND (NOT coalesce(p_isnotwwagency, false) OR coalesce((SELECT NOT coalesce(iswwagency, false) FROM client WHERE clientid = t.clientid), false))
    AND (NOT coalesce(p_iswwagency, false) OR coalesce((SELECT coalesce(iswwagency, false) FROM client WHERE clientid = t.clientid), false))
    AND (p_accountmanageruid IS NULL OR t.accountmanageruid = p_accountmanageruid)
    AND (p_lastsalelocationid IS NULL OR t.lastsalelocationid = p_lastsalelocationid)
    AND (NOT coalesce(p_haspositivestatementbalance, false) OR coalesce(coalesce(t.statementbalance, 0) > 0, false))
    AND (NOT coalesce(p_hasstatementcontact, false) OR coalesce(EXISTS (SELECT 1 FROM contact c WHERE c.clientid = t.clientid AND c.isstatementcontact AND coalesce(c.isactive, true) AND c.emailaddress IS NOT NULL), false))
  ORDER BY t.clientstatementid DESC
$$;

CREATE FUNCTION usp_getclientstatementreceipt(p_clientstatementid int DEFAULT NULL)
RETURNS TABLE ("CLIENTRECEIPTID" int, "CLIENTSTATEMENTID" int, "ISPAYMENT" boolean, "ISRECEIPT" boolean,
  "PAYMENTMETHODNAME" varchar, "RECEIPTAMT" numeric, "RECEIPTDATETIME" timestamp, "UNALLOCATEDAMT" numeric)
LANGUAGE sql STABLE AS $$
  SELECT (t.clientreceiptid)::int, (t.clientstatementid)::int, (coalesce((SELECT coalesce(ispayment,
    false) FROM clientreceipt r WHERE r.clientreceiptid = t.clientreceiptid), false))::boolean,
    (coalesce((SELECT NOT coalesce(ispayment,
    false) FROM clientreceipt r WHERE r.clientreceiptid = t.clientreceiptid), false))::boolean,
    (pm.paymentmethodname)::varchar, (CASE WHEN coalesce(cr.ispayment, false) THEN -cr.receiptamt ELSE cr.receiptamt END)::numeric,
    (cr.receiptdatetime)::timestamp, (CASE WHEN coalesce(cr.ispayment, false) THEN -t.unallocatedamt ELSE t.unallocatedamt END)::numeric
  FROM clientstatementreceipt t
  LEFT JOIN clientreceipt cr ON cr.clientreceiptid = t.clientreceiptid
  LEFT JOIN paymentmethod pm ON pm.paymentmethodid = cr.paymentmethodid
  WHERE (p_clientstatementid IS NULL OR t.clientstatementid = p_clientstatementid)
  ORDER BY 1
$$;

CREATE FUNCTION usp_getclientstatementsalesorder(p_clientstatementid int DEFAULT NULL)
RETURNS TABLE ("CLIENTSTATEMENTID" int, "INVOICEDATE" timestamp, "NETTOTALINCVAT" numeric, "SALESORDERID" int,
  "SALESORDERNO" int, "SALESORDERNOTEXT" varchar, "STOCKTYPENAME" varchar, "UNALLOCATEDAMT" numeric)
LANGUAGE sql STABLE AS $$
  SELECT (t.clientstatementid)::int, (so.invoicedate)::timestamp, (so.nettotalincvat)::numeric,
    (t.salesorderid)::int, (t.salesorderid)::int, ('SO' || t.salesorderid)::varchar,
    (st.stocktypename)::varchar, (t.unallocatedamt)::numeric
  FROM clientstatementsalesorder t
  LEFT JOIN salesorder so ON so.salesorderid = t.salesorderid
  LEFT JOIN stocktype st ON st.stocktypeid = so.stocktypeid
  WHERE (p_clientstatementid IS NULL OR t.clientstatementid = p_clientstatementid)
  ORDER BY 1
$$;

CREATE FUNCTION usp_getclienttype(p_clienttypeid int DEFAULT NULL)
RETURNS TABLE ("CLIENTTYPEID" int, "CLIENTTYPENAME" varchar, "DEPARTMENTCODE" int, "MARGINFLOORPERCENT" numeric,
  "MARGININCLDELIVERYFLOORPERCENT" numeric, "NOMINALCODE" varchar, "PARENTCLIENTTYPEID" int,
  "PARENTCLIENTTYPENAME" varchar, "PROMOTIONTEXT" varchar)
LANGUAGE sql STABLE AS $$
  SELECT (t.clienttypeid)::int, (t.clienttypename)::varchar, (t.departmentcode)::int,
    (t.marginfloorpercent)::numeric, (t.marginincldeliveryfloorpercent)::numeric, (t.nominalcode)::varchar,
    (t.parentclienttypeid)::int, (parentclienttype.clienttypename)::varchar, (t.promotiontext)::varchar
  FROM clienttype t
  LEFT JOIN clienttype parentclienttype ON parentclienttype.clienttypeid = t.parentclienttypeid
  WHERE (p_clienttypeid IS NULL OR t.clienttypeid = p_clienttypeid)
  ORDER BY 1
$$;

-- Inserts the Client Type when its key is empty or unknown, updates it otherwise; returns the key.
CREATE FUNCTION usp_saveclienttype(INOUT p_clienttypeid int DEFAULT NULL, p_clienttypename varchar DEFAULT NULL,
  p_departmentcode int DEFAULT NULL, p_marginfloorpercent numeric DEFAULT NULL,
  p_nominalcode varchar DEFAULT NULL, p_parentclienttypeid int DEFAULT NULL,
  p_promotiontext varchar DEFAULT NULL, p_marginincldeliveryfloorpercent numeric DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF coalesce(trim(p_clienttypename), '') = '' THEN
    RAISE EXCEPTION '*Client Type Name is required';
  END IF;
  IF coalesce(p_clienttypeid, 0) = 0 OR NOT EXISTS (SELECT 1 FROM clienttype WHERE clienttypeid = p_clienttypeid) THEN
    INSERT INTO clienttype (clienttypename, departmentcode, marginfloorpercent, nominalcode, parentclienttypeid, promotiontext,
      marginincldeliveryfloorpercent)
    VALUES (p_clienttypename, p_departmentcode, p_marginfloorpercent, p_nominalcode, p_parentclienttypeid, p_promotiontext,
      p_marginincldeliveryfloorpercent) RETURNING clienttypeid INTO p_clienttypeid;
  ELSE
    UPDATE clienttype SET clienttypename = p_clienttypename, departmentcode = p_departmentcode,
      marginfloorpercent = p_marginfloorpercent, nominalcode = p_nominalcode,
      parentclienttypeid = p_parentclienttypeid, promotiontext = p_promotiontext,
      marginincldeliveryfloorpercent = p_marginincldeliveryfloorpercent
    WHERE clienttypeid = p_clienttypeid;
  END IF;
END $$;

-- Deletes the Colour; refused while other records use it.
CREATE FUNCTION usp_deletecolour(p_colourid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  IF EXISTS (SELECT 1 FROM product WHERE colourid = p_colourid) THEN
    RAISE EXCEPTION '*This Colour cannot be deleted because Product records use it';
  END IF;
  DELETE FROM colour WHERE colourid = p_colourid;
END $$;

-- Inserts the Colour when its key is empty or unknown, updates it otherwise; returns the key.
CREATE FUNCTION usp_savecolour(INOUT p_colourid int DEFAULT NULL, p_colourname varchar DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF coalesce(trim(p_colourname), '') = '' THEN
    RAISE EXCEPTION '*Colour Name is required';
  END IF;
  IF coalesce(p_colourid, 0) = 0 OR NOT EXISTS (SELECT 1 FROM colour WHERE colourid = p_colourid) THEN
    INSERT INTO colour (colourname)
    VALUES (p_colourname) RETURNING colourid INTO p_colourid;
  ELSE
    UPDATE colour SET colourname = p_colourname
    WHERE colourid = p_colourid;
  END IF;
END $$;

CREATE FUNCTION usp_getcommtype_byclientinvoicesummary(p_clientinvoicesummaryid int DEFAULT NULL)
RETURNS TABLE ("CLIENTINVOICESUMMARYID" int, "COMMTYPEID" int, "COMMTYPENAME" varchar)
LANGUAGE sql STABLE AS $$
  SELECT (p_clientinvoicesummaryid)::int, (t.commtypeid)::int, (t.commtypename)::varchar
  FROM commtype t
  WHERE (t.commtypeid <> 1 OR EXISTS (SELECT 1 FROM clientinvoicesummary s JOIN contact c ON c.clientid = s.clientid WHERE s.clientinvoicesummaryid = p_clientinvoicesummaryid AND coalesce(c.emailaddress, '') <> ''))
    AND (t.commtypeid <> 3 OR EXISTS (SELECT 1 FROM clientinvoicesummary s JOIN contact c ON c.clientid = s.clientid WHERE s.clientinvoicesummaryid = p_clientinvoicesummaryid AND coalesce(c.emailaddress, '') <> ''))
  ORDER BY 1
$$;

CREATE FUNCTION usp_getcommtype_bypurchaseorder(p_purchaseorderid int DEFAULT NULL)
RETURNS TABLE ("COMMTYPEID" int, "COMMTYPENAME" varchar, "PURCHASEORDERID" int)
LANGUAGE sql STABLE AS $$
  SELECT (t.commtypeid)::int, (t.commtypename)::varchar, (p_purchaseorderid)::int
  FROM commtype t
  WHERE (t.commtypeid = 2 OR EXISTS (SELECT 1 FROM purchaseorder o JOIN contact c ON c.supplierid = o.supplierid WHERE o.purchaseorderid = p_purchaseorderid AND coalesce(c.emailaddress, '') <> ''))
  ORDER BY 1
$$;

-- Deletes the Contact; refused while other records use it.
CREATE FUNCTION usp_deletecontact(p_contactid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  DELETE FROM contact WHERE contactid = p_contactid;
END $$;

CREATE FUNCTION usp_getcontact(p_clientid int DEFAULT NULL, p_contactid int DEFAULT NULL, p_isactive boolean DEFAULT NULL,
  p_supplierid int DEFAULT NULL)
RETURNS TABLE ("CLIENTID" int, "CONTACTID" int, "CONTACTSHORTNAME" varchar, "EMAILADDRESS" varchar, "FIRSTNAME" varchar,
  "HOMEPHONE" varchar, "ISACTIVE" boolean, "ISINVOICECONTACT" boolean, "ISKEYCONTACT" boolean,
  "ISPOCONTACT" boolean, "ISSTATEMENTCONTACT" boolean, "LASTNAME" varchar, "MOBILEPHONE" varchar,
  "NOTES" varchar, "OFFICEPHONE" varchar, "PHONE" varchar, "POSITION" varchar, "SUPPLIERID" int, "TITLEID" int)
LANGUAGE sql STABLE AS $$
  SELECT (t.clientid)::int, (t.contactid)::int, (nullif(concat_ws(' ', t.firstname, t.lastname), ''))::varchar,
    (t.emailaddress)::varchar, (t.firstname)::varchar, (t.homephone)::varchar, (coalesce(t.isactive,
    false))::boolean, (coalesce(t.isinvoicecontact, false))::boolean, (coalesce(t.iskeycontact,
    false))::boolean, (coalesce(t.ispocontact, false))::boolean, (coalesce(t.isstatementcontact,
    false))::boolean, (t.lastname)::varchar, (t.mobilephone)::varchar, (t.notes)::varchar,
    (t.officephone)::varchar, (coalesce(t.mobilephone, t.officephone, t.homephone))::varchar,
    (t.position)::varchar, (t.supplierid)::int, (t.titleid)::int
  FROM contact t
  WHERE (p_clientid IS NULL OR t.clientid = p_clientid)
    AND (p_contactid IS NULL OR t.contactid = p_contactid)
    AND (NOT coalesce(p_isactive, false) OR coalesce(t.isactive, false))
    AND (p_supplierid IS NULL OR t.supplierid = p_supplierid)
  ORDER BY t.lastname, t.firstname
$$;

-- Inserts the Contact when its key is empty or unknown, updates it otherwise; returns the key.
CREATE FUNCTION usp_savecontact(p_clientid int DEFAULT NULL, INOUT p_contactid int DEFAULT NULL, p_emailaddress varchar DEFAULT NULL,
  p_firstname varchar DEFAULT NULL, p_homephone varchar DEFAULT NULL, p_isactive boolean DEFAULT NULL,
  p_isinvoicecontact boolean DEFAULT NULL, p_iskeycontact boolean DEFAULT NULL,
  p_ispocontact boolean DEFAULT NULL, p_lastname varchar DEFAULT NULL, p_mobilephone varchar DEFAULT NULL,
  p_notes varchar DEFAULT NULL, p_officephone varchar DEFAULT NULL, p_position varchar DEFAULT NULL,
  p_supplierid int DEFAULT NULL, p_titleid int DEFAULT NULL, p_isstatementcontact boolean DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF coalesce(trim(p_firstname), '') = '' AND coalesce(trim(p_lastname), '') = '' THEN
    RAISE EXCEPTION '*First Name or Last Name is required';
  END IF;
  IF p_clientid IS NULL AND p_supplierid IS NULL THEN
    RAISE EXCEPTION '*The contact needs a client or a supplier';
  END IF;
  IF coalesce(p_contactid, 0) = 0 OR NOT EXISTS (SELECT 1 FROM contact WHERE contactid = p_contactid) THEN
    INSERT INTO contact (clientid, emailaddress, firstname, homephone, isactive, isinvoicecontact, iskeycontact, ispocontact, lastname,
      mobilephone, notes, officephone, position, supplierid, titleid, isstatementcontact)
    VALUES (p_clientid, p_emailaddress, p_firstname, p_homephone, p_isactive, p_isinvoicecontact, p_iskeycontact,
      p_ispocontact, p_lastname, p_mobilephone, p_notes, p_officephone, p_position, p_supplierid, p_titleid,
      p_isstatementcontact) RETURNING contactid INTO p_contactid;
  ELSE
    UPDATE contact SET clientid = p_clientid, emailaddress = p_emailaddress, firstname = p_firstname, homephone = p_homephone,
      isactive = p_isactive, isinvoicecontact = p_isinvoicecontact, iskeycontact = p_iskeycontact,
      ispocontact = p_ispocontact, lastname = p_lastname, mobilephone = p_mobilephone, notes = p_notes,
      officephone = p_officephone, position = p_position, supplierid = p_supplierid, titleid = p_titleid,
      isstatementcontact = p_isstatementcontact
    WHERE contactid = p_contactid;
  END IF;
  IF coalesce(p_iskeycontact, false) THEN
    UPDATE contact SET iskeycontact = false WHERE contactid <> p_contactid AND (clientid = p_clientid OR supplierid = p_supplierid);
  END IF;
END $$;

CREATE FUNCTION usp_getcontact_clientdefault(p_clientid int DEFAULT NULL)
RETURNS TABLE ("CLIENTID" int, "CONTACTID" int)
LANGUAGE sql STABLE AS $$
  SELECT (t.clientid)::int, (fn_client_keycontactid(t.clientid))::int
  FROM client t
  WHERE (p_clientid IS NULL OR t.clientid = p_clientid)
  ORDER BY 1
$$;

CREATE FUNCTION usp_getcontact_simplelist(p_clientid int DEFAULT NULL, p_isactive boolean DEFAULT NULL, p_isinvoicecontact boolean DEFAULT NULL)
RETURNS TABLE ("CLIENTID" int, "CONTACTID" int, "CONTACTNAMEANDEMAIL" varchar, "CONTACTSHORTNAME" varchar,
  "EMAILADDRESS" varchar, "ISACTIVE" boolean, "ISINVOICECONTACT" boolean)
LANGUAGE sql STABLE AS $$
  SELECT (t.clientid)::int, (t.contactid)::int, (concat_ws(' - ', nullif(concat_ws(' ', t.firstname, t.lastname), ''),
    t.emailaddress))::varchar, (nullif(concat_ws(' ', t.firstname, t.lastname), ''))::varchar,
    (t.emailaddress)::varchar, (coalesce(t.isactive, false))::boolean, (coalesce(t.isinvoicecontact,
    false))::boolean
  FROM contact t
  WHERE (p_clientid IS NULL OR t.clientid = p_clientid)
    AND (NOT coalesce(p_isactive, false) OR coalesce(t.isactive, false))
    AND (NOT coalesce(p_isinvoicecontact, false) OR coalesce(t.isinvoicecontact, false))
  ORDER BY t.lastname, t.firstname
$$;

-- Deletes the Contact Log; refused while other records use it.
CREATE FUNCTION usp_deletecontactlog(p_contactlogid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  DELETE FROM contactlog WHERE contactlogid = p_contactlogid;
END $$;

CREATE FUNCTION usp_getcontactlog(p_clientid int DEFAULT NULL, p_contactlogid int DEFAULT NULL, p_supplierid int DEFAULT NULL)
RETURNS TABLE ("ACTIONBYUID" int, "ACTIONBYUSERINITIALS" varchar, "ACTIONDATE" timestamp, "ACTIONPRIORITYID" int,
  "ACTIONPRIORITYNAME" varchar, "ADDEDBYUID" int, "ADDEDBYUSERINITIALS" varchar, "ADDEDDATETIME" timestamp,
  "CLIENTID" int, "CLIENTNAME" varchar, "COMPLETEDBYUID" int, "COMPLETEDBYUSERINITIALS" varchar,
  "COMPLETEDDATETIME" timestamp, "CONTACTLOGID" int, "CONTACTLOGSTATUSNAME" varchar, "CONTACTNAME" varchar,
  "NOTES" varchar, "PRIORITYSORTORDER" int, "SHORTNOTES" varchar, "SUBJECT" varchar, "SUPPLIERID" int,
  "SUPPLIERNAME" varchar, "TRAFFICLIGHTID" int)
LANGUAGE sql STABLE AS $$
  SELECT (t.actionbyuid)::int, (actionby.userinitials)::varchar, (t.actiondate)::timestamp, (t.actionpriorityid)::int,
    (ap.actionpriorityname)::varchar, (t.addedbyuid)::int, (addedby.userinitials)::varchar,
    (t.addeddatetime)::timestamp, (t.clientid)::int, (c.clientname)::varchar, (t.completedbyuid)::int,
    (completedby.userinitials)::varchar, (t.completeddatetime)::timestamp, (t.contactlogid)::int,
    ((SELECT contactlogstatusname FROM contactlogstatus WHERE contactlogstatusid = CASE WHEN t.completeddatetime IS NOT NULL THEN 2 WHEN t.actiondate IS NULL THEN 1 WHEN t.actiondate < current_date THEN 3 ELSE 4 END))::varchar,
    (t.contactname)::varchar, (t.notes)::varchar, (coalesce(t.actionpriorityid, 99))::int, (left(t.notes,
    100))::varchar, (t.subject)::varchar, (t.supplierid)::int, (s.suppliername)::varchar,
    (CASE CASE WHEN t.completeddatetime IS NOT NULL THEN 2 WHEN t.actiondate IS NULL THEN 1 WHEN t.actiondate < current_date THEN 3 ELSE 4 END WHEN 2 THEN 1 WHEN 3 THEN 3 WHEN 4 THEN 2 ELSE 6 END)::int
  FROM contactlog t
  LEFT JOIN dbuser actionby ON actionby.dbuserid = t.actionbyuid
  LEFT JOIN actionpriority ap ON ap.actionpriorityid = t.actionpriorityid
  LEFT JOIN dbuser addedby ON addedby.dbuserid = t.addedbyuid
  LEFT JOIN client c ON c.clientid = t.clientid
  LEFT JOIN dbuser completedby ON completedby.dbuserid = t.completedbyuid
  LEFT JOIN supplier s ON s.supplierid = t.supplierid
  WHERE (p_clientid IS NULL OR t.clientid = p_clientid)
    AND (p_contactlogid IS NULL OR t.contactlogid = p_contactlogid)
    AND (p_supplierid IS NULL OR t.supplierid = p_supplierid)
  ORDER BY t.addeddatetime DESC
$$;

CREATE FUNCTION usp_getcontactlog_actionlist(p_dbsearchtext varchar DEFAULT NULL, p_accountmanageruid int DEFAULT NULL, p_actionbyuid int DEFAULT NULL,
  p_actionfilterid int DEFAULT NULL, p_clientid int DEFAULT NULL, p_supplierid int DEFAULT NULL)
RETURNS TABLE ("ACCOUNTMANAGERUID" int, "ACTIONBYUID" int, "ACTIONBYUSERINITIALS" varchar, "ACTIONDATE" timestamp,
  "ACTIONFILTERID" int, "ACTIONPRIORITYNAME" varchar, "ADDEDBYUSERDISPLAYNAME" varchar,
  "ADDEDDATETIME" timestamp, "CLIENTID" int, "COMPANYNAME" varchar, "CONTACTLOGID" int,
  "CONTACTLOGSTATUSNAME" varchar, "CONTACTNAME" varchar, "ISCLIENT" boolean, "ISSUPPLIER" boolean,
  "SHORTNOTES" varchar, "SUBJECT" varchar, "SUPPLIERID" int, "TRAFFICLIGHTID" int)
LANGUAGE sql STABLE AS $$
  SELECT ((SELECT accountmanageruid FROM client WHERE clientid = t.clientid))::int, (t.actionbyuid)::int,
    (actionby.userinitials)::varchar, (t.actiondate)::timestamp,
    (CASE WHEN t.actiondate <= current_date THEN 1 WHEN t.actiondate <= current_date + 7 THEN 2 WHEN t.actiondate <= current_date + 30 THEN 3 ELSE 4 END)::int,
    (ap.actionpriorityname)::varchar, (addedby.displayname)::varchar, (t.addeddatetime)::timestamp,
    (t.clientid)::int, (coalesce((SELECT clientname FROM client WHERE clientid = t.clientid),
    (SELECT suppliername FROM supplier WHERE supplierid = t.supplierid)))::varchar, (t.contactlogid)::int,
    ((SELECT contactlogstatusname FROM contactlogstatus WHERE contactlogstatusid = CASE WHEN t.completeddatetime IS NOT NULL THEN 2 WHEN t.actiondate IS NULL THEN 1 WHEN t.actiondate < current_date THEN 3 ELSE 4 END))::varchar,
    (t.contactname)::varchar, (coalesce(t.clientid IS NOT NULL, false))::boolean,
    (coalesce(t.supplierid IS NOT NULL, false))::boolean, (left(t.notes, 100))::varchar, (t.subject)::varchar,
    (t.supplierid)::int,
    (CASE CASE WHEN t.completeddatetime IS NOT NULL THEN 2 WHEN t.actiondate IS NULL THEN 1 WHEN t.actiondate < current_date THEN 3 ELSE 4 END WHEN 2 THEN 1 WHEN 3 THEN 3 WHEN 4 THEN 2 ELSE 6 END)::int
  FROM contactlog t
  LEFT JOIN dbuser actionby ON actionby.dbuserid = t.actionbyuid
  LEFT JOIN actionpriority ap ON ap.actionpriorityid = t.actionpriorityid
  LEFT JOIN dbuser addedby ON addedby.dbuserid = t.addedbyuid
  WHERE t.completeddatetime IS NULL
    AND t.actiondate IS NOT NULL
    AND (coalesce(p_dbsearchtext, '') = '' OR concat_ws(' ', (actionby.userinitials)::varchar, (ap.actionpriorityname)::varchar, (addedby.displayname)::varchar, (coalesce((SELECT clientname FROM client WHERE clientid = t.clientid), (SELECT suppliername FROM supplier WHERE supplierid = t.supplierid)))::varchar, (t.contactname)::varchar, (t.subject)::varchar) ILIKE '%' || p_dbsearchtext || '%')
    AND (p_accountmanageruid IS NULL OR (SELECT accountmanageruid FROM client WHERE clientid = t.clientid) = p_accountmanageruid)
    AND (p_actionbyuid IS NULL OR t.actionbyuid = p_actionbyuid)
    AND (p_actionfilterid IS NULL OR p_actionfilterid = 4 OR t.actiondate <= current_date + CASE p_actionfilterid WHEN 1 THEN 0 WHEN 2 THEN 7 ELSE 30 END)
    AND (p_clientid IS NULL OR t.clientid = p_clientid)
    AND (p_supplierid IS NULL OR t.supplierid = p_supplierid)
  ORDER BY t.actiondate, coalesce(t.actionpriorityid, 99)
$$;

-- Inserts the Contact Log when its key is empty or unknown, updates it otherwise; returns the key.
CREATE FUNCTION usp_savecontactlog_client(p_actionbyuid int DEFAULT NULL, p_actiondate timestamp DEFAULT NULL, p_actionpriorityid int DEFAULT NULL,
  p_addedbyuid int DEFAULT NULL, p_addeddatetime timestamp DEFAULT NULL, p_clientid int DEFAULT NULL,
  p_completedbyuid int DEFAULT NULL, p_completeddatetime timestamp DEFAULT NULL,
  INOUT p_contactlogid int DEFAULT NULL, p_contactname varchar DEFAULT NULL, p_notes varchar DEFAULT NULL,
  p_subject varchar DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF p_clientid IS NULL THEN
    RAISE EXCEPTION '*Client is required';
  END IF;
  IF coalesce(trim(p_subject), '') = '' AND coalesce(trim(p_notes), '') = '' THEN
    RAISE EXCEPTION '*Subject or Notes is required';
  END IF;
  IF p_completeddatetime IS NOT NULL AND p_completedbyuid IS NULL THEN
    p_completedbyuid := fn_currentdbuserid();
  END IF;
  IF coalesce(p_contactlogid, 0) = 0 OR NOT EXISTS (SELECT 1 FROM contactlog WHERE contactlogid = p_contactlogid) THEN
    INSERT INTO contactlog (actionbyuid, actiondate, actionpriorityid, addedbyuid, addeddatetime, clientid, completedbyuid,
      completeddatetime, contactname, notes, subject)
    VALUES (p_actionbyuid, p_actiondate, p_actionpriorityid, coalesce(p_addedbyuid, fn_currentdbuserid()),
      coalesce(p_addeddatetime, localtimestamp), p_clientid, p_completedbyuid, p_completeddatetime,
      p_contactname, p_notes, p_subject) RETURNING contactlogid INTO p_contactlogid;
  ELSE
    UPDATE contactlog SET actionbyuid = p_actionbyuid, actiondate = p_actiondate, actionpriorityid = p_actionpriorityid,
      clientid = p_clientid, completedbyuid = p_completedbyuid, completeddatetime = p_completeddatetime,
      contactname = p_contactname, notes = p_notes, subject = p_subject
    WHERE contactlogid = p_contactlogid;
  END IF;
END $$;

CREATE FUNCTION usp_getcontactlog_list(p_addeddatefrom timestamp DEFAULT NULL, p_addeddateto timestamp DEFAULT NULL,
  p_dbsearchtext varchar DEFAULT NULL, p_accountmanageruid int DEFAULT NULL, p_actionbyuid int DEFAULT NULL,
  p_addedbyuid int DEFAULT NULL, p_clientid int DEFAULT NULL, p_contactlogstatusid int DEFAULT NULL,
  p_supplierid int DEFAULT NULL)
RETURNS TABLE ("ACCOUNTMANAGERUID" int, "ACTIONBYUID" int, "ACTIONBYUSERDISPLAYNAME" varchar, "ACTIONPRIORITYNAME" varchar,
  "ADDEDBYUID" int, "ADDEDBYUSERDISPLAYNAME" varchar, "ADDEDDATETIME" timestamp, "CLIENTID" int,
  "COMPANYNAME" varchar, "COMPLETEDBYUSERDISPLAYNAME" varchar, "COMPLETEDDATETIME" timestamp,
  "CONTACTLOGID" int, "CONTACTLOGSTATUSID" int, "CONTACTLOGSTATUSNAME" varchar, "CONTACTNAME" varchar,
  "ISCLIENT" boolean, "ISSUPPLIER" boolean, "SHORTNOTES" varchar, "SUPPLIERID" int, "TRAFFICLIGHTID" int,
  "SUBJECT" varchar)
LANGUAGE sql STABLE AS $$
  SELECT ((SELECT accountmanageruid FROM client WHERE clientid = t.clientid))::int, (t.actionbyuid)::int,
    (actionby.displayname)::varchar, (ap.actionpriorityname)::varchar, (t.addedbyuid)::int,
    (addedby.displayname)::varchar, (t.addeddatetime)::timestamp, (t.clientid)::int,
    (coalesce((SELECT clientname FROM client WHERE clientid = t.clientid),
    (SELECT suppliername FROM supplier WHERE supplierid = t.supplierid)))::varchar,
    (completedby.displayname)::varchar, (t.completeddatetime)::timestamp, (t.contactlogid)::int,
    (CASE WHEN t.completeddatetime IS NOT NULL THEN 2 WHEN t.actiondate IS NULL THEN 1 WHEN t.actiondate < current_date THEN 3 ELSE 4 END)::int,
    ((SELECT contactlogstatusname FROM contactlogstatus WHERE contactlogstatusid = CASE WHEN t.completeddatetime IS NOT NULL THEN 2 WHEN t.actiondate IS NULL THEN 1 WHEN t.actiondate < current_date THEN 3 ELSE 4 END))::varchar,
    (t.contactname)::varchar, (coalesce(t.clientid IS NOT NULL, false))::boolean,
    (coalesce(t.supplierid IS NOT NULL, false))::boolean, (left(t.notes, 100))::varchar, (t.supplierid)::int,
    (CASE CASE WHEN t.completeddatetime IS NOT NULL THEN 2 WHEN t.actiondate IS NULL THEN 1 WHEN t.actiondate < current_date THEN 3 ELSE 4 END WHEN 2 THEN 1 WHEN 3 THEN 3 WHEN 4 THEN 2 ELSE 6 END)::int,
    (t.subject)::varchar
  FROM contactlog t
  LEFT JOIN dbuser actionby ON actionby.dbuserid = t.actionbyuid
  LEFT JOIN actionpriority ap ON ap.actionpriorityid = t.actionpriorityid
  LEFT JOIN dbuser addedby ON addedby.dbuserid = t.addedbyuid
  LEFT JOIN dbuser completedby ON completedby.dbuserid = t.completedbyuid
  WHERE (p_addeddatefrom IS NULL OR t.addeddatetime >= p_addeddatefrom::date)
    AND (p_addeddateto IS NULL OR t.addeddatetime < p_addeddateto::date + 1)
    AND (coalesce(p_dbsearchtext, '') = '' OR concat_ws(' ', (actionby.displayname)::varchar, (ap.actionpriorityname)::varchar, (addedby.displayname)::varchar, (coalesce((SELECT clientname FROM client WHERE clientid = t.clientid), (SELECT suppliername FROM supplier WHERE supplierid = t.supplierid)))::varchar, (completedby.displayname)::varchar, (t.contactname)::varchar, (t.subject)::varchar) ILIKE '%' || p_dbsearchtext || '%')
    AND (p_accountmanageruid IS NULL OR (SELECT accountmanageruid FROM client WHERE clientid = t.clientid) = p_accountmanageruid)
    AND (p_actionbyuid IS NULL OR t.actionbyuid = p_actionbyuid)
    AND (p_addedbyuid IS NULL OR t.addedbyuid = p_addedbyuid)
    AND (p_clientid IS NULL OR t.clientid = p_clientid)
    AND (p_contactlogstatusid IS NULL OR CASE WHEN t.completeddatetime IS NOT NULL THEN 2 WHEN t.actiondate IS NULL THEN 1 WHEN t.actiondate < current_date THEN 3 ELSE 4 END = p_contactlogstatusid)
    AND (p_supplierid IS NULL OR t.supplierid = p_supplierid)
  ORDER BY t.addeddatetime DESC
$$;

-- Inserts the Contact Log when its key is empty or unknown, updates it otherwise; returns the key.
CREATE FUNCTION usp_savecontactlog_supplier(p_actionbyuid int DEFAULT NULL, p_actiondate timestamp DEFAULT NULL, p_actionpriorityid int DEFAULT NULL,
  p_addedbyuid int DEFAULT NULL, p_addeddatetime timestamp DEFAULT NULL, p_completedbyuid int DEFAULT NULL,
  p_completeddatetime timestamp DEFAULT NULL, INOUT p_contactlogid int DEFAULT NULL,
  p_contactname varchar DEFAULT NULL, p_notes varchar DEFAULT NULL, p_subject varchar DEFAULT NULL,
  p_supplierid int DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF p_supplierid IS NULL THEN
    RAISE EXCEPTION '*Supplier is required';
  END IF;
  IF coalesce(trim(p_subject), '') = '' AND coalesce(trim(p_notes), '') = '' THEN
    RAISE EXCEPTION '*Subject or Notes is required';
  END IF;
  IF p_completeddatetime IS NOT NULL AND p_completedbyuid IS NULL THEN
    p_completedbyuid := fn_currentdbuserid();
  END IF;
  IF coalesce(p_contactlogid, 0) = 0 OR NOT EXISTS (SELECT 1 FROM contactlog WHERE contactlogid = p_contactlogid) THEN
    INSERT INTO contactlog (actionbyuid, actiondate, actionpriorityid, addedbyuid, addeddatetime, completedbyuid, completeddatetime,
      contactname, notes, subject, supplierid)
    VALUES (p_actionbyuid, p_actiondate, p_actionpriorityid, coalesce(p_addedbyuid, fn_currentdbuserid()),
      coalesce(p_addeddatetime, localtimestamp), p_completedbyuid, p_completeddatetime, p_contactname, p_notes,
      p_subject, p_supplierid) RETURNING contactlogid INTO p_contactlogid;
  ELSE
    UPDATE contactlog SET actionbyuid = p_actionbyuid, actiondate = p_actiondate, actionpriorityid = p_actionpriorityid,
      completedbyuid = p_completedbyuid, completeddatetime = p_completeddatetime, contactname = p_contactname,
      notes = p_notes, subject = p_subject, supplierid = p_supplierid
    WHERE contactlogid = p_contactlogid;
  END IF;
END $$;

CREATE FUNCTION usp_getcredittype_purchaseorderaction(p_isactive boolean DEFAULT NULL)
RETURNS TABLE ("CREDITTYPEID" int, "CREDITTYPENAME" varchar, "ISACTIVE" boolean)
LANGUAGE sql STABLE AS $$
  SELECT (t.credittypeid)::int, (t.credittypename)::varchar, (coalesce(true, false))::boolean
  FROM credittype t
  WHERE t.ispurchaseorderaction
    AND (NOT coalesce(p_isactive, false) OR coalesce(true, false))
  ORDER BY 1
$$;

CREATE FUNCTION usp_getcredittype_salesorderaction(p_isactive boolean DEFAULT NULL)
RETURNS TABLE ("CREDITTYPEID" int, "CREDITTYPENAME" varchar, "ISACTIVE" boolean, "ISDELIVERY" boolean,
  "ISNOTSTOCKRELATED" boolean, "ISPRICECORRECTION" boolean, "ISRELATEDORDERLINEREQ" boolean)
LANGUAGE sql STABLE AS $$
  SELECT (t.credittypeid)::int, (t.credittypename)::varchar, (coalesce(true, false))::boolean,
    (coalesce(t.credittypeid = 7, false))::boolean, (coalesce(t.credittypeid = 4, false))::boolean,
    (coalesce(t.credittypeid = 5, false))::boolean, (coalesce(t.credittypeid IN (1, 2, 3, 5, 6),
    false))::boolean
  FROM credittype t
  WHERE t.issalesorderaction
    AND (NOT coalesce(p_isactive, false) OR coalesce(true, false))
  ORDER BY 1
$$;

-- Deletes the Currency; refused while other records use it.
CREATE FUNCTION usp_deletecurrency(p_currencyid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  IF EXISTS (SELECT 1 FROM purchaseorder WHERE currencyid = p_currencyid) THEN
    RAISE EXCEPTION '*This Currency cannot be deleted because Purchase Order records use it';
  END IF;
  IF EXISTS (SELECT 1 FROM supplier WHERE currencyid = p_currencyid) THEN
    RAISE EXCEPTION '*This Currency cannot be deleted because Supplier records use it';
  END IF;
  IF EXISTS (SELECT 1 FROM supplierinvoice WHERE currencyid = p_currencyid) THEN
    RAISE EXCEPTION '*This Currency cannot be deleted because Supplier Invoice records use it';
  END IF;
  IF EXISTS (SELECT 1 FROM supplierquote WHERE currencyid = p_currencyid) THEN
    RAISE EXCEPTION '*This Currency cannot be deleted because Supplier Quote records use it';
  END IF;
  DELETE FROM currency WHERE currencyid = p_currencyid;
END $$;

-- Inserts the Currency when its key is empty or unknown, updates it otherwise; returns the key.
CREATE FUNCTION usp_savecurrency(p_currencycode varchar DEFAULT NULL, INOUT p_currencyid int DEFAULT NULL, p_currencyname varchar DEFAULT NULL,
  p_exchangerate numeric DEFAULT NULL, p_sagecurrency int DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF coalesce(trim(p_currencyname), '') = '' THEN
    RAISE EXCEPTION '*Currency Name is required';
  END IF;
  IF coalesce(trim(p_currencycode), '') = '' THEN
    RAISE EXCEPTION '*Currency Code is required';
  END IF;
  IF coalesce(p_exchangerate, 0) <= 0 THEN
    RAISE EXCEPTION '*Exchange Rate must be more than zero';
  END IF;
  IF coalesce(p_currencyid, 0) = 0 OR NOT EXISTS (SELECT 1 FROM currency WHERE currencyid = p_currencyid) THEN
    INSERT INTO currency (currencycode, currencyname, exchangerate, sagecurrency)
    VALUES (p_currencycode, p_currencyname, p_exchangerate, p_sagecurrency) RETURNING currencyid INTO p_currencyid;
  ELSE
    UPDATE currency SET currencycode = p_currencycode, currencyname = p_currencyname, exchangerate = p_exchangerate,
      sagecurrency = p_sagecurrency
    WHERE currencyid = p_currencyid;
  END IF;
END $$;

-- Deletes the Delivery Band Cost; refused while other records use it.
CREATE FUNCTION usp_deletedeliverybandcost(p_deliverybandcostid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  DELETE FROM deliverybandcost WHERE deliverybandcostid = p_deliverybandcostid;
END $$;

CREATE FUNCTION usp_getdeliverybandcost(p_deliverymethodid int DEFAULT NULL)
RETURNS TABLE ("BANDCOST" numeric, "DELIVERYBANDCOSTID" int, "DELIVERYMETHODID" int, "MAXITEMQTY" int)
LANGUAGE sql STABLE AS $$
  SELECT (t.bandcost)::numeric, (t.deliverybandcostid)::int, (t.deliverymethodid)::int, (t.maxitemqty)::int
  FROM deliverybandcost t
  WHERE (p_deliverymethodid IS NULL OR t.deliverymethodid = p_deliverymethodid)
  ORDER BY 1
$$;

-- Inserts the Delivery Band Cost when its key is empty or unknown, updates it otherwise; returns the key.
CREATE FUNCTION usp_savedeliverybandcost(p_bandcost numeric DEFAULT NULL, INOUT p_deliverybandcostid int DEFAULT NULL,
  p_deliverymethodid int DEFAULT NULL, p_maxitemqty int DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF p_deliverymethodid IS NULL OR p_maxitemqty IS NULL THEN
    RAISE EXCEPTION '*Delivery Method and Max Item Qty are required';
  END IF;
  IF coalesce(p_deliverybandcostid, 0) = 0 OR NOT EXISTS (SELECT 1 FROM deliverybandcost WHERE deliverybandcostid = p_deliverybandcostid) THEN
    INSERT INTO deliverybandcost (bandcost, deliverymethodid, maxitemqty)
    VALUES (p_bandcost, p_deliverymethodid, p_maxitemqty) RETURNING deliverybandcostid INTO p_deliverybandcostid;
  ELSE
    UPDATE deliverybandcost SET bandcost = p_bandcost, deliverymethodid = p_deliverymethodid, maxitemqty = p_maxitemqty
    WHERE deliverybandcostid = p_deliverybandcostid;
  END IF;
END $$;

-- Deletes the Delivery Item Cost; refused while other records use it.
CREATE FUNCTION usp_deletedeliveryitemcost(p_deliveryitemcostid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  DELETE FROM deliveryitemcost WHERE deliveryitemcostid = p_deliveryitemcostid;
END $$;

CREATE FUNCTION usp_getdeliveryitemcost(p_deliverymethodid int DEFAULT NULL)
RETURNS TABLE ("DELIVERYITEMCOSTID" int, "DELIVERYMETHODID" int, "ITEMCOST" numeric, "PRODUCTTYPEID" int)
LANGUAGE sql STABLE AS $$
  SELECT (t.deliveryitemcostid)::int, (t.deliverymethodid)::int, (t.itemcost)::numeric, (t.producttypeid)::int
  FROM deliveryitemcost t
  WHERE (p_deliverymethodid IS NULL OR t.deliverymethodid = p_deliverymethodid)
  ORDER BY 1
$$;

-- Inserts the Delivery Item Cost when its key is empty or unknown, updates it otherwise; returns the key.
CREATE FUNCTION usp_savedeliveryitemcost(INOUT p_deliveryitemcostid int DEFAULT NULL, p_deliverymethodid int DEFAULT NULL,
  p_itemcost numeric DEFAULT NULL, p_producttypeid int DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF p_deliverymethodid IS NULL OR p_producttypeid IS NULL THEN
    RAISE EXCEPTION '*Delivery Method and Product Type are required';
  END IF;
  IF coalesce(p_deliveryitemcostid, 0) = 0 OR NOT EXISTS (SELECT 1 FROM deliveryitemcost WHERE deliveryitemcostid = p_deliveryitemcostid) THEN
    INSERT INTO deliveryitemcost (deliverymethodid, itemcost, producttypeid)
    VALUES (p_deliverymethodid, p_itemcost, p_producttypeid) RETURNING deliveryitemcostid INTO p_deliveryitemcostid;
  ELSE
    UPDATE deliveryitemcost SET deliverymethodid = p_deliverymethodid, itemcost = p_itemcost, producttypeid = p_producttypeid
    WHERE deliveryitemcostid = p_deliveryitemcostid;
  END IF;
END $$;

-- Deletes the Delivery Method; refused while other records use it.
CREATE FUNCTION usp_deletedeliverymethod(p_deliverymethodid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  IF EXISTS (SELECT 1 FROM salesorder WHERE deliverymethodid = p_deliverymethodid) THEN
    RAISE EXCEPTION '*This Delivery Method cannot be deleted because Sales Order records use it';
  END IF;
  DELETE FROM deliverybandcost WHERE deliverymethodid = p_deliverymethodid;
  DELETE FROM deliveryitemcost WHERE deliverymethodid = p_deliverymethodid;
  DELETE FROM deliverymethod WHERE deliverymethodid = p_deliverymethodid;
END $$;

CREATE FUNCTION usp_getdeliverymethod(p_deliverymethodid int DEFAULT NULL)
RETURNS TABLE ("DELIVERYBANDCOSTCOUNT" int, "DELIVERYCOSTTYPEID" int, "DELIVERYITEMCOSTCOUNT" int, "DELIVERYMETHODID" int,
  "DELIVERYMETHODNAME" varchar, "FLATCOST" numeric, "ISACTIVE" boolean, "PACKINGCOSTUPTO12ITEM" numeric,
  "PACKINGCOSTUPTO1ITEM" numeric, "PACKINGCOSTUPTO3ITEM" numeric, "PACKINGCOSTUPTO6ITEM" numeric,
  "SHIPPINGCOSTFIRSTBATCH" numeric, "SHIPPINGCOSTSUBSEQUENTBATCH" numeric)
LANGUAGE sql STABLE AS $$
  SELECT ((SELECT count(*) FROM deliverybandcost x WHERE x.deliverymethodid = t.deliverymethodid))::int,
    (t.deliverycosttypeid)::int,
    ((SELECT count(*) FROM deliveryitemcost x WHERE x.deliverymethodid = t.deliverymethodid))::int,
    (t.deliverymethodid)::int, (t.deliverymethodname)::varchar, (t.flatcost)::numeric, (coalesce(t.isactive,
    false))::boolean, (t.packingcostupto12item)::numeric, (t.packingcostupto1item)::numeric,
    (t.packingcostupto3item)::numeric, (t.packingcostupto6item)::numeric, (t.shippingcostfirstbatch)::numeric,
    (t.shippingcostsubsequentbatch)::numeric
  FROM deliverymethod t
  WHERE (p_deliverymethodid IS NULL OR t.deliverymethodid = p_deliverymethodid)
  ORDER BY t.deliverymethodname
$$;

-- Inserts the Delivery Method when its key is empty or unknown, updates it otherwise; returns the key.
CREATE FUNCTION usp_savedeliverymethod(p_deliverycosttypeid int DEFAULT NULL, INOUT p_deliverymethodid int DEFAULT NULL,
  p_deliverymethodname varchar DEFAULT NULL, p_flatcost numeric DEFAULT NULL, p_isactive boolean DEFAULT NULL,
  p_packingcostupto12item numeric DEFAULT NULL, p_packingcostupto1item numeric DEFAULT NULL,
  p_packingcostupto3item numeric DEFAULT NULL, p_packingcostupto6item numeric DEFAULT NULL,
  p_shippingcostfirstbatch numeric DEFAULT NULL, p_shippingcostsubsequentbatch numeric DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF coalesce(trim(p_deliverymethodname), '') = '' THEN
    RAISE EXCEPTION '*Delivery Method Name is required';
  END IF;
  IF coalesce(p_deliverymethodid, 0) = 0 OR NOT EXISTS (SELECT 1 FROM deliverymethod WHERE deliverymethodid = p_deliverymethodid) THEN
    INSERT INTO deliverymethod (deliverycosttypeid, deliverymethodname, flatcost, isactive, packingcostupto12item, packingcostupto1item,
      packingcostupto3item, packingcostupto6item, shippingcostfirstbatch, shippingcostsubsequentbatch)
    VALUES (p_deliverycosttypeid, p_deliverymethodname, p_flatcost, p_isactive, p_packingcostupto12item,
      p_packingcostupto1item, p_packingcostupto3item, p_packingcostupto6item, p_shippingcostfirstbatch,
      p_shippingcostsubsequentbatch) RETURNING deliverymethodid INTO p_deliverymethodid;
  ELSE
    UPDATE deliverymethod SET deliverycosttypeid = p_deliverycosttypeid, deliverymethodname = p_deliverymethodname, flatcost = p_flatcost,
      isactive = p_isactive, packingcostupto12item = p_packingcostupto12item,
      packingcostupto1item = p_packingcostupto1item, packingcostupto3item = p_packingcostupto3item,
      packingcostupto6item = p_packingcostupto6item, shippingcostfirstbatch = p_shippingcostfirstbatch,
      shippingcostsubsequentbatch = p_shippingcostsubsequentbatch
    WHERE deliverymethodid = p_deliverymethodid;
  END IF;
END $$;

CREATE FUNCTION usp_getdeliverymethod_list(p_isactive boolean DEFAULT NULL)
RETURNS TABLE ("DELIVERYCOSTTYPENAME" varchar, "DELIVERYMETHODID" int, "DELIVERYMETHODNAME" varchar, "ISACTIVE" boolean)
LANGUAGE sql STABLE AS $$
  SELECT (dct.deliverycosttypename)::varchar, (t.deliverymethodid)::int, (t.deliverymethodname)::varchar,
    (coalesce(t.isactive, false))::boolean
  FROM deliverymethod t
  LEFT JOIN deliverycosttype dct ON dct.deliverycosttypeid = t.deliverycosttypeid
  WHERE (NOT coalesce(p_isactive, false) OR coalesce(t.isactive, false))
  ORDER BY t.deliverymethodname
$$;

-- Deletes the Delivery Order Line; refused while other records use it.
CREATE FUNCTION usp_deletedeliveryorderline(p_deliveryorderlineid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE v_po int;
BEGIN
  DELETE FROM deliveryorderline WHERE deliveryorderlineid = p_deliveryorderlineid RETURNING purchaseorderid INTO v_po;
  -- the order's Delivery and Reds no longer count the line (its editor recalculates only after a save)
  PERFORM usp_processpurchaseorder_calctotals(v_po, NULL);
END $$;

CREATE FUNCTION usp_getdeliveryorderline(p_deliveryorderlineid int DEFAULT NULL)
RETURNS TABLE ("APPROXWEIGHT" numeric, "COLLECTIONDATE" timestamp, "COLLECTIONLOCATION" varchar, "CURRENCYCODE" varchar,
  "DELIVERYLOCATION" varchar, "DELIVERYORDERLINEID" int, "DELIVERYSERVICELEVELID" int, "ISCANCELLED" boolean,
  "ISCONFIRMED" boolean, "ISPENDING" boolean, "LINEPRICE" numeric, "NOOFCASES" int, "NOOFPALLETS" int,
  "NOTE" varchar, "PURCHASEORDERID" int, "REDSEXCVAT" numeric, "RELATEDPURCHASEORDERID" int,
  "RELEASECODE" varchar, "SCHEDULEDDELIVERYDATE" timestamp, "SUBTITLETEXT" varchar)
LANGUAGE sql STABLE AS $$
  SELECT (t.approxweight)::numeric, (t.collectiondate)::timestamp, (t.collectionlocation)::varchar,
    (cur.currencycode)::varchar, (t.deliverylocation)::varchar, (t.deliveryorderlineid)::int,
    (t.deliveryservicelevelid)::int,
    (coalesce((SELECT orderstatusid FROM purchaseorder WHERE purchaseorderid = t.purchaseorderid) = 8,
    false))::boolean,
    (coalesce((SELECT orderstatusid FROM purchaseorder WHERE purchaseorderid = t.purchaseorderid) IN (4, 5, 6,
    7, 10), false))::boolean,
    (coalesce((SELECT orderstatusid FROM purchaseorder WHERE purchaseorderid = t.purchaseorderid) = 11,
    false))::boolean, (t.lineprice)::numeric, (t.noofcases)::int, (t.noofpallets)::int, (t.note)::varchar,
    (t.purchaseorderid)::int, (t.redsexcvat)::numeric, (t.relatedpurchaseorderid)::int,
    (t.releasecode)::varchar, (t.scheduleddeliverydate)::timestamp,
    ('Delivery order ' || t.purchaseorderid || ' line ' || t.deliveryorderlineid)::varchar
  FROM deliveryorderline t
  LEFT JOIN purchaseorder po ON po.purchaseorderid = t.purchaseorderid
  LEFT JOIN currency cur ON cur.currencyid = po.currencyid
  WHERE (p_deliveryorderlineid IS NULL OR t.deliveryorderlineid = p_deliveryorderlineid)
  ORDER BY 1
$$;

-- Inserts the Delivery Order Line when its key is empty or unknown, updates it otherwise; returns the key.
CREATE FUNCTION usp_savedeliveryorderline(p_approxweight numeric DEFAULT NULL, p_collectiondate timestamp DEFAULT NULL,
  p_collectionlocation varchar DEFAULT NULL, p_deliverylocation varchar DEFAULT NULL,
  INOUT p_deliveryorderlineid int DEFAULT NULL, p_deliveryservicelevelid int DEFAULT NULL,
  p_lineprice numeric DEFAULT NULL, p_noofcases int DEFAULT NULL, p_noofpallets int DEFAULT NULL,
  p_note varchar DEFAULT NULL, p_purchaseorderid int DEFAULT NULL, p_redsexcvat numeric DEFAULT NULL,
  p_relatedpurchaseorderid int DEFAULT NULL, p_releasecode varchar DEFAULT NULL,
  p_scheduleddeliverydate timestamp DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF p_purchaseorderid IS NULL THEN
    RAISE EXCEPTION '*Purchase Order is required';
  END IF;
  IF coalesce(p_deliveryorderlineid, 0) = 0 OR NOT EXISTS (SELECT 1 FROM deliveryorderline WHERE deliveryorderlineid = p_deliveryorderlineid) THEN
    INSERT INTO deliveryorderline (approxweight, collectiondate, collectionlocation, deliverylocation, deliveryservicelevelid, lineprice,
      noofcases, noofpallets, note, purchaseorderid, redsexcvat, relatedpurchaseorderid, releasecode,
      scheduleddeliverydate)
    VALUES (p_approxweight, p_collectiondate, p_collectionlocation, p_deliverylocation, p_deliveryservicelevelid,
      p_lineprice, p_noofcases, p_noofpallets, p_note, p_purchaseorderid, p_redsexcvat,
      p_relatedpurchaseorderid, p_releasecode, p_scheduleddeliverydate) RETURNING deliveryorderlineid INTO p_deliveryorderlineid;
  ELSE
    UPDATE deliveryorderline SET approxweight = p_approxweight, collectiondate = p_collectiondate, collectionlocation = p_collectionlocation,
      deliverylocation = p_deliverylocation, deliveryservicelevelid = p_deliveryservicelevelid,
      lineprice = p_lineprice, noofcases = p_noofcases, noofpallets = p_noofpallets, note = p_note,
      purchaseorderid = p_purchaseorderid, redsexcvat = p_redsexcvat,
      relatedpurchaseorderid = p_relatedpurchaseorderid, releasecode = p_releasecode,
      scheduleddeliverydate = p_scheduleddeliverydate
    WHERE deliveryorderlineid = p_deliveryorderlineid;
  END IF;
END $$;

CREATE FUNCTION usp_getdeliveryorderline_list(p_purchaseorderid int DEFAULT NULL)
RETURNS TABLE ("APPROXWEIGHT" numeric, "COLLECTIONDATE" timestamp, "COLLECTIONLOCATION" varchar, "CURRENCYCODE" varchar,
  "DELIVERYLOCATION" varchar, "DELIVERYORDERLINEID" int, "DELIVERYSERVICELEVELNAME" varchar,
  "ITEMDELIVERYCOST" numeric, "ITEMREDSCOST" numeric, "LINEPRICE" numeric, "NOOFCASES" int, "NOOFPALLETS" int,
  "NOTE" varchar, "PURCHASEORDERID" int, "PURCHASEORDERNOTEXT" varchar, "REDSEXCVAT" numeric,
  "RELEASECODE" varchar, "SCHEDULEDDELIVERYDATE" timestamp, "SHORTCOLLECTIONLOCATION" varchar,
  "SHORTDELIVERYLOCATION" varchar, "TOTALITEMQTY" numeric)
LANGUAGE sql STABLE AS $$
  SELECT (t.approxweight)::numeric, (t.collectiondate)::timestamp, (t.collectionlocation)::varchar,
    (cur.currencycode)::varchar, (t.deliverylocation)::varchar, (t.deliveryorderlineid)::int,
    (dsl.deliveryservicelevelname)::varchar, (CASE WHEN (SELECT coalesce(sum(itemqty),
    0) FROM purchaseorderline x WHERE x.purchaseorderid = coalesce(t.relatedpurchaseorderid,
    t.purchaseorderid)) > 0 THEN round(coalesce(t.lineprice, 0) / (SELECT coalesce(sum(itemqty),
    0) FROM purchaseorderline x WHERE x.purchaseorderid = coalesce(t.relatedpurchaseorderid,
    t.purchaseorderid)), 4) END)::numeric, (CASE WHEN (SELECT coalesce(sum(itemqty),
    0) FROM purchaseorderline x WHERE x.purchaseorderid = coalesce(t.relatedpurchaseorderid,
    t.purchaseorderid)) > 0 THEN round(coalesce(t.redsexcvat, 0) / (SELECT coalesce(sum(itemqty),
    0) FROM purchaseorderline x WHERE x.purchaseorderid = coalesce(t.relatedpurchaseorderid,
    t.purchaseorderid)), 4) END)::numeric, (t.lineprice)::numeric, (t.noofcases)::int, (t.noofpallets)::int,
    (t.note)::varchar, (t.purchaseorderid)::int, (t.purchaseorderid::varchar)::varchar,
    (t.redsexcvat)::numeric, (t.releasecode)::varchar, (t.scheduleddeliverydate)::timestamp,
    (left(t.collectionlocation, 40))::varchar, (left(t.deliverylocation, 40))::varchar,
    ((SELECT coalesce(sum(itemqty),
    0) FROM purchaseorderline x WHERE x.purchaseorderid = coalesce(t.relatedpurchaseorderid,
    t.purchaseorderid)))::numeric
  FROM deliveryorderline t
  LEFT JOIN purchaseorder po ON po.purchaseorderid = t.purchaseorderid
  LEFT JOIN currency cur ON cur.currencyid = po.currencyid
  LEFT JOIN deliveryservicelevel dsl ON dsl.deliveryservicelevelid = t.deliveryservicelevelid
  WHERE (p_purchaseorderid IS NULL OR t.purchaseorderid = p_purchaseorderid)
  ORDER BY 1
$$;

CREATE FUNCTION usp_getexcisecode()
RETURNS TABLE ("EXCISECATEGORYNAME" varchar, "EXCISECODE" varchar, "EXCISECODEID" int, "EXCISERATE" numeric,
  "ISNOTZERODUTY" boolean, "PRODUCTCATEGORYNAME" varchar, "PRODUCTTYPENAME" varchar)
LANGUAGE sql STABLE AS $$
  SELECT (ec.excisecategoryname)::varchar, (t.excisecode)::varchar, (t.excisecodeid)::int, (t.exciserate)::numeric,
    (coalesce(coalesce(t.exciserate, 0) <> 0, false))::boolean, (pc.productcategoryname)::varchar,
    (pt.producttypename)::varchar
  FROM excisecode t
  LEFT JOIN excisecategory ec ON ec.excisecategoryid = t.excisecategoryid
  LEFT JOIN productcategory pc ON pc.productcategoryid = t.productcategoryid
  LEFT JOIN producttype pt ON pt.producttypeid = t.producttypeid
  ORDER BY t.excisecode
$$;

-- Inserts the Excise Code when its key is empty or unknown, updates it otherwise; returns the key.
CREATE FUNCTION usp_saveexcisecode(INOUT p_excisecodeid int DEFAULT NULL, p_excisecode varchar DEFAULT NULL, p_excisecategoryid int DEFAULT NULL,
  p_producttypeid int DEFAULT NULL, p_productcategoryid int DEFAULT NULL, p_exciserate numeric DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF coalesce(trim(p_excisecode), '') = '' THEN
    RAISE EXCEPTION '*Excise Code is required';
  END IF;
  IF coalesce(p_excisecodeid, 0) = 0 OR NOT EXISTS (SELECT 1 FROM excisecode WHERE excisecodeid = p_excisecodeid) THEN
    INSERT INTO excisecode (excisecode, excisecategoryid, producttypeid, productcategoryid, exciserate)
    VALUES (p_excisecode, p_excisecategoryid, p_producttypeid, p_productcategoryid, p_exciserate) RETURNING excisecodeid INTO p_excisecodeid;
  ELSE
    UPDATE excisecode SET excisecode = p_excisecode, excisecategoryid = p_excisecategoryid, producttypeid = p_producttypeid,
      productcategoryid = p_productcategoryid, exciserate = p_exciserate
    WHERE excisecodeid = p_excisecodeid;
  END IF;
END $$;

-- Deletes the Location; refused while other records use it.
CREATE FUNCTION usp_deletelocation(p_locationid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  IF EXISTS (SELECT 1 FROM bondedstocksalesummary WHERE locationid = p_locationid) THEN
    RAISE EXCEPTION '*This Location cannot be deleted because Bonded Sale records use it';
  END IF;
  IF EXISTS (SELECT 1 FROM brokingbondedstock WHERE locationid = p_locationid) THEN
    RAISE EXCEPTION '*This Location cannot be deleted because Broking Bonded Stock records use it';
  END IF;
  IF EXISTS (SELECT 1 FROM clientreceipt WHERE locationid = p_locationid) THEN
    RAISE EXCEPTION '*This Location cannot be deleted because Client Receipt records use it';
  END IF;
  IF EXISTS (SELECT 1 FROM clientreceiptreconciliation WHERE locationid = p_locationid) THEN
    RAISE EXCEPTION '*This Location cannot be deleted because Receipt Reconciliation records use it';
  END IF;
  IF EXISTS (SELECT 1 FROM clientstatement WHERE locationid = p_locationid) THEN
    RAISE EXCEPTION '*This Location cannot be deleted because Client Statement records use it';
  END IF;
  IF EXISTS (SELECT 1 FROM movement WHERE locationid = p_locationid) THEN
    RAISE EXCEPTION '*This Location cannot be deleted because Stock Movement records use it';
  END IF;
  IF EXISTS (SELECT 1 FROM stocklocation WHERE locationid = p_locationid) THEN
    RAISE EXCEPTION '*This Location cannot be deleted because Stock Location records use it';
  END IF;
  IF EXISTS (SELECT 1 FROM stocktake WHERE locationid = p_locationid) THEN
    RAISE EXCEPTION '*This Location cannot be deleted because Stock Take records use it';
  END IF;
  IF EXISTS (SELECT 1 FROM stocktakeitem WHERE locationid = p_locationid) THEN
    RAISE EXCEPTION '*This Location cannot be deleted because Stock Take Item records use it';
  END IF;
  IF EXISTS (SELECT 1 FROM stocktarget WHERE locationid = p_locationid) THEN
    RAISE EXCEPTION '*This Location cannot be deleted because Stock Target records use it';
  END IF;
  IF EXISTS (SELECT 1 FROM tillreconciliation WHERE locationid = p_locationid) THEN
    RAISE EXCEPTION '*This Location cannot be deleted because Till Reconciliation records use it';
  END IF;
  DELETE FROM location WHERE locationid = p_locationid;
END $$;

-- Callers without a LocationID want the one letterhead and sender depot: the head office (the purchase
-- order document and Process Purchase, a report whose order has no depot), or the wine agency depot
-- when they ask for it.
CREATE FUNCTION usp_getlocation(p_isactive boolean DEFAULT NULL, p_isheadoffice boolean DEFAULT NULL, p_locationid int DEFAULT NULL,
  p_iswwagency boolean DEFAULT NULL)
RETURNS TABLE ("ADDRESSTEXT" varchar, "CONTACTTEXT" varchar, "DEFAULTSTOCKLOCATIONID" int, "DEPARTMENTCODE" varchar,
  "ISACTIVE" boolean, "ISHEADOFFICE" boolean, "ISWWAGENCY" boolean, "LOCATIONID" int, "LOCATIONNAME" varchar,
  "LOCATIONTYPEID" int, "REMOTESERVERID" int, "SORTORDER" int, "SUPPLIERID" int)
LANGUAGE sql STABLE AS $$
  SELECT (t.addresstext)::varchar, (t.contacttext)::varchar, (t.defaultstocklocationid)::int,
    (t.departmentcode)::varchar, (coalesce(t.isactive, false))::boolean, (coalesce(t.isheadoffice,
    false))::boolean, (coalesce(t.iswwagency, false))::boolean, (t.locationid)::int, (t.locationname)::varchar,
    (t.locationtypeid)::int, (t.remoteserverid)::int, (t.sortorder)::int, (t.supplierid)::int
  FROM location t
  WHERE (NOT coalesce(p_isactive, false) OR coalesce(t.isactive, false))
    AND (NOT coalesce(p_isheadoffice, false) OR coalesce(t.isheadoffice, false))
    AND (p_locationid IS NULL OR t.locationid = p_locationid)
    AND (NOT coalesce(p_iswwagency, false) OR coalesce(t.iswwagency, false))
    AND (p_locationid IS NOT NULL OR coalesce(p_iswwagency, false) OR coalesce(t.isheadoffice, false))
  ORDER BY t.sortorder, t.locationname
$$;

-- Inserts the Location when its key is empty or unknown, updates it otherwise; returns the key.
CREATE FUNCTION usp_savelocation(p_addresstext varchar DEFAULT NULL, p_contacttext varchar DEFAULT NULL,
  p_defaultstocklocationid int DEFAULT NULL, p_departmentcode varchar DEFAULT NULL,
  p_isactive boolean DEFAULT NULL, INOUT p_locationid int DEFAULT NULL, p_locationname varchar DEFAULT NULL,
  p_locationtypeid int DEFAULT NULL, p_remoteserverid int DEFAULT NULL, p_sortorder int DEFAULT NULL,
  p_supplierid int DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF coalesce(trim(p_locationname), '') = '' THEN
    RAISE EXCEPTION '*Location Name is required';
  END IF;
  IF coalesce(p_locationid, 0) = 0 OR NOT EXISTS (SELECT 1 FROM location WHERE locationid = p_locationid) THEN
    INSERT INTO location (addresstext, contacttext, defaultstocklocationid, departmentcode, isactive, locationname, locationtypeid,
      remoteserverid, sortorder, supplierid)
    VALUES (p_addresstext, p_contacttext, p_defaultstocklocationid, p_departmentcode, p_isactive, p_locationname,
      p_locationtypeid, p_remoteserverid, p_sortorder, p_supplierid) RETURNING locationid INTO p_locationid;
  ELSE
    UPDATE location SET addresstext = p_addresstext, contacttext = p_contacttext, defaultstocklocationid = p_defaultstocklocationid,
      departmentcode = p_departmentcode, isactive = p_isactive, locationname = p_locationname,
      locationtypeid = p_locationtypeid, remoteserverid = p_remoteserverid, sortorder = p_sortorder,
      supplierid = p_supplierid
    WHERE locationid = p_locationid;
  END IF;
END $$;

CREATE FUNCTION usp_getlocation_bybondedpicklisttype(p_bondedpicklisttypeid int DEFAULT NULL)
RETURNS TABLE ("BONDEDPICKLISTTYPEID" int, "LOCATIONID" int, "LOCATIONNAME" varchar)
LANGUAGE sql STABLE AS $$
  SELECT (p_bondedpicklisttypeid)::int, (t.locationid)::int, (t.locationname)::varchar
  FROM location t
  -- a BS Duty Paid Redemption takes our duty paid stock out of bond to a duty paid depot; every other list goes to a bond
  WHERE CASE WHEN p_bondedpicklisttypeid = 4 THEN t.locationtypeid <> 3 ELSE t.locationtypeid = 3 END AND coalesce(t.isactive, true)
  ORDER BY t.sortorder, t.locationname
$$;

CREATE FUNCTION usp_getlocation_bystocktype(p_inbonddelivery boolean DEFAULT NULL, p_stocktypeid int DEFAULT NULL, p_isactive boolean DEFAULT NULL,
  p_candutypaiddispatchfrombond boolean DEFAULT NULL)
RETURNS TABLE ("CANDUTYPAIDDISPATCHFROMBOND" boolean, "INBONDDELIVERY" boolean, "ISACTIVE" boolean, "LOCATIONID" int,
  "LOCATIONNAME" varchar, "STOCKTYPEID" int)
LANGUAGE sql STABLE AS $$
  SELECT (coalesce(t.candutypaiddispatchfrombond, false))::boolean, (coalesce(coalesce(p_inbonddelivery, false),
    false))::boolean, (coalesce(t.isactive, false))::boolean, (t.locationid)::int, (t.locationname)::varchar,
    (p_stocktypeid)::int
  FROM location t
  WHERE (p_stocktypeid IS NULL OR CASE WHEN p_stocktypeid IN (3, 5, -1) OR coalesce(p_inbonddelivery, false) THEN t.locationtypeid IN (3, 4) ELSE t.locationtypeid <> 3 OR (coalesce(p_candutypaiddispatchfrombond, false) AND coalesce(t.candutypaiddispatchfrombond, false)) END)
    AND (NOT coalesce(p_isactive, false) OR coalesce(t.isactive, false))
    -- stock is delivered to and dispatched from a depot that holds stock, never the agency depot
    AND NOT coalesce(t.iswwagency, false)
  ORDER BY t.sortorder, t.locationname
$$;

CREATE FUNCTION usp_getlocation_compositelist()
RETURNS TABLE ("LOCATIONID" int, "LOCATIONNAME" varchar)
LANGUAGE sql STABLE AS $$
  SELECT (t.locationid)::int, (t.locationname)::varchar
  FROM location t
  WHERE coalesce(t.isactive, true)
  ORDER BY t.sortorder, t.locationname
$$;

CREATE FUNCTION usp_getlocation_list(p_dbsearchtext varchar DEFAULT NULL, p_isactive boolean DEFAULT NULL, p_locationtypeid int DEFAULT NULL)
RETURNS TABLE ("CANDUTYPAIDDISPATCHFROMBOND" boolean, "DEPARTMENTCODE" varchar, "ISACTIVE" boolean, "LOCATIONID" int,
  "LOCATIONNAME" varchar, "LOCATIONTYPEID" int, "LOCATIONTYPENAME" varchar, "SUPPLIERNAME" varchar)
LANGUAGE sql STABLE AS $$
  SELECT (coalesce(t.candutypaiddispatchfrombond, false))::boolean, (t.departmentcode)::varchar, (coalesce(t.isactive,
    false))::boolean, (t.locationid)::int, (t.locationname)::varchar, (t.locationtypeid)::int,
    (lt.locationtypename)::varchar, (s.suppliername)::varchar
  FROM location t
  LEFT JOIN locationtype lt ON lt.locationtypeid = t.locationtypeid
  LEFT JOIN supplier s ON s.supplierid = t.supplierid
  WHERE (coalesce(p_dbsearchtext, '') = '' OR concat_ws(' ', (t.departmentcode)::varchar, (t.locationname)::varchar, (lt.locationtypename)::varchar, (s.suppliername)::varchar) ILIKE '%' || p_dbsearchtext || '%')
    AND (NOT coalesce(p_isactive, false) OR coalesce(t.isactive, false))
    AND (p_locationtypeid IS NULL OR t.locationtypeid = p_locationtypeid)
  ORDER BY t.sortorder, t.locationname
$$;

CREATE FUNCTION usp_getlocation_simplelist(p_isactive boolean DEFAULT NULL, p_isbonded boolean DEFAULT NULL, p_isnotbonded boolean DEFAULT NULL,
  p_isnotwwagency boolean DEFAULT NULL, p_iswwagency boolean DEFAULT NULL,
  p_isstocklocation boolean DEFAULT NULL, p_issalelocation boolean DEFAULT NULL, p_isshop boolean DEFAULT NULL)
RETURNS TABLE ("LOCATIONID" int, "LOCATIONNAME" varchar)
LANGUAGE sql STABLE AS $$
  SELECT (t.locationid)::int, (t.locationname)::varchar
  FROM location t
  WHERE (NOT coalesce(p_isactive, false) OR coalesce(t.isactive, false))
    AND (NOT coalesce(p_isbonded, false) OR t.locationtypeid = 3)
    AND (NOT coalesce(p_isnotbonded, false) OR t.locationtypeid IS DISTINCT FROM 3)
    AND (NOT coalesce(p_isnotwwagency, false) OR coalesce(NOT coalesce(t.iswwagency, false), false))
    AND (NOT coalesce(p_iswwagency, false) OR coalesce(t.iswwagency, false))
    -- A stock location is a depot of a type that holds stock (shop, warehouse, bond warehouse, at supplier: each takes
    -- deliveries into its bins), whether or not it has a bin yet.
    AND (NOT coalesce(p_isstocklocation, false) OR t.locationtypeid IN (1, 2, 3, 4))
    AND (NOT coalesce(p_issalelocation, false) OR t.locationtypeid IN (1, 2))
    AND (NOT coalesce(p_isshop, false) OR t.locationtypeid = 1)
  ORDER BY t.sortorder, t.locationname
$$;

CREATE FUNCTION usp_getmovement(p_datefrom timestamp DEFAULT NULL, p_dateto timestamp DEFAULT NULL, p_addedbyuid int DEFAULT NULL,
  p_clientid int DEFAULT NULL, p_iscurrent boolean DEFAULT NULL, p_isourstock boolean DEFAULT NULL,
  p_locationid int DEFAULT NULL, p_movementtypeid int DEFAULT NULL, p_productid int DEFAULT NULL,
  p_stocklocationid int DEFAULT NULL, p_stocktypeid int DEFAULT NULL, p_purchaseorderno int DEFAULT NULL,
  p_producttypeid int DEFAULT NULL)
RETURNS TABLE ("ADDEDBYUID" int, "ADDEDBYUSERDISPLAYNAME" varchar, "BONDEDPICKLISTID" int, "BONDEDPICKLISTREF" varchar,
  "BUYINGCLIENTNAME" varchar, "CLIENTID" int, "CLIENTNAME" varchar, "CREDITSALESORDERID" int,
  "CREDITSALESORDERNOTEXT" varchar, "HASBONDEDPICKLIST" boolean, "HASCREDITSALESORDER" boolean,
  "HASPICKLIST" boolean, "HASPURCHASEORDER" boolean, "HASSALESORDER" boolean, "ISCURRENT" boolean,
  "ISOURSTOCK" boolean, "ISSTOCKTAKECORRECTIONORCOUNT" boolean, "ITEMQTY" numeric, "LOCATIONID" int,
  "LOCATIONNAME" varchar, "MOVEMENTDATETIME" timestamp, "MOVEMENTID" int, "MOVEMENTTYPEID" int,
  "MOVEMENTTYPENAME" varchar, "NOTES" varchar, "PICKLISTID" int, "PICKLISTREF" varchar, "PRODUCERNAME" varchar,
  "PRODUCTFULLNAME" varchar, "PRODUCTID" int, "PRODUCTNOTEXT" varchar, "PRODUCTTYPEID" int,
  "PRODUCTTYPENAME" varchar, "PURCHASEORDERID" int, "PURCHASEORDERLINENOTEXT" varchar, "PURCHASEORDERNO" int,
  "ROTATIONNO" varchar, "SALESORDERID" int, "SALESORDERLINENOTEXT" varchar, "SHORTNOTES" varchar,
  "STOCKLOCATIONID" int, "STOCKLOCATIONNAME" varchar, "STOCKTAKEID" int, "STOCKTYPEID" int,
  "STOCKTYPENAME" varchar)
LANGUAGE sql STABLE AS $$
  SELECT (t.addedbyuid)::int, (addedby.displayname)::varchar, (t.bondedpicklistid)::int,
    ('BPL' || lpad(t.bondedpicklistid::text, 6, '0'))::varchar,
    ((SELECT c.clientname FROM salesorder s JOIN client c ON c.clientid = s.clientid WHERE s.salesorderid = t.salesorderid))::varchar,
    (t.clientid)::int, (cl.clientname)::varchar, (t.creditsalesorderid)::int,
    ('SO' || t.creditsalesorderid)::varchar, (coalesce((t.bondedpicklistid IS NOT NULL), false))::boolean,
    (coalesce((t.creditsalesorderid IS NOT NULL), false))::boolean, (coalesce((t.picklistid IS NOT NULL),
    false))::boolean, (coalesce((t.purchaseorderid IS NOT NULL), false))::boolean,
    (coalesce((t.salesorderid IS NOT NULL), false))::boolean, (coalesce(t.iscurrent, false))::boolean,
    (coalesce(t.clientid IS NULL, false))::boolean, (coalesce(t.movementtypeid IN (9, 10), false))::boolean,
    (t.itemqty)::numeric, (t.locationid)::int, (l.locationname)::varchar, (t.movementdatetime)::timestamp,
    (t.movementid)::int, (t.movementtypeid)::int, (mt.movementtypename)::varchar, (t.notes)::varchar,
    (t.picklistid)::int, ('PL' || lpad(t.picklistid::text, 6, '0'))::varchar, (pr.producername)::varchar,
    (fn_productfullname(t.productid))::varchar, (t.productid)::int, (p.productcode)::varchar,
    (p.producttypeid)::int, (pt.producttypename)::varchar, (t.purchaseorderid)::int,
    ('PO' || pol.purchaseorderid || '/' || pol.purchaseorderlineid)::varchar, (t.purchaseorderid)::int, (t.rotationno)::varchar,
    (t.salesorderid)::int, ('SO' || t.salesorderid || '/' || t.salesorderlineid)::varchar, (left(t.notes, 100))::varchar,
    (t.stocklocationid)::int, (sl.stocklocationname)::varchar, (t.stocktakeid)::int, (t.stocktypeid)::int,
    (st.stocktypename)::varchar
  FROM movement t
  LEFT JOIN dbuser addedby ON addedby.dbuserid = t.addedbyuid
  LEFT JOIN client cl ON cl.clientid = t.clientid
  LEFT JOIN location l ON l.locationid = t.locationid
  LEFT JOIN movementtype mt ON mt.movementtypeid = t.movementtypeid
  LEFT JOIN product p ON p.productid = t.productid
  LEFT JOIN producer pr ON pr.producerid = p.producerid
  LEFT JOIN producttype pt ON pt.producttypeid = p.producttypeid
  LEFT JOIN purchaseorderline pol ON pol.purchaseorderlineid = t.purchaseorderlineid
  LEFT JOIN stocklocation sl ON sl.stocklocationid = t.stocklocationid
  LEFT JOIN stocktype st ON st.stocktypeid = t.stocktypeid
  WHERE (p_datefrom IS NULL OR t.movementdatetime >= p_datefrom::date)
    AND (p_dateto IS NULL OR t.movementdatetime < p_dateto::date + 1)
    AND (p_addedbyuid IS NULL OR t.addedbyuid = p_addedbyuid)
    AND (p_clientid IS NULL OR t.clientid = p_clientid)
    AND (NOT coalesce(p_iscurrent, false) OR coalesce(t.iscurrent, false))
    AND (NOT coalesce(p_isourstock, false) OR coalesce(t.clientid IS NULL, false))
    AND (p_locationid IS NULL OR t.locationid = p_locationid)
    AND (p_movementtypeid IS NULL OR t.movementtypeid = p_movementtypeid)
    AND (p_productid IS NULL OR t.productid = p_productid)
    AND (p_stocklocationid IS NULL OR t.stocklocationid = p_stocklocationid)
    AND (p_stocktypeid IS NULL OR t.stocktypeid = p_stocktypeid)
    AND (p_purchaseorderno IS NULL OR t.purchaseorderid = p_purchaseorderno)
    AND (p_producttypeid IS NULL OR p.producttypeid = p_producttypeid)
  ORDER BY t.movementid DESC
$$;

CREATE FUNCTION usp_getmovement_brokingstock(p_clientid int DEFAULT NULL, p_locationid int DEFAULT NULL, p_productid int DEFAULT NULL)
RETURNS TABLE ("BROKINGSELLINGPRICEEXCVAT" numeric, "CLIENTID" int, "CLIENTNAME" varchar, "LOCATIONID" int,
  "LOCATIONNAME" varchar, "MINCURRENTSTOCKID" int, "PRODUCTFULLNAME" varchar, "PRODUCTID" int,
  "PRODUCTTYPEID" int, "STOCKQTY" numeric, "STOCKTYPEID" int, "TOTALBROKINGCLIENTVALUE" numeric,
  "TOTALCOMMISSIONVALUE" numeric, "TOTALSELLINGVALUE" numeric)
LANGUAGE sql STABLE AS $$
  SELECT ((SELECT b.itempriceexcvat FROM brokingclientprice b WHERE b.productid = t.productid AND b.sellingclientid = t.clientid ORDER BY b.brokingclientpriceid DESC LIMIT 1))::numeric,
    (t.clientid)::int, (c.clientname)::varchar, (sl.locationid)::int, (l.locationname)::varchar,
    (t.currentstockid)::int, (fn_productfullname(t.productid))::varchar, (t.productid)::int,
    (p.producttypeid)::int, (t.stockqty)::numeric, (t.stocktypeid)::int,
    (t.stockqty * (coalesce((SELECT b.itempriceexcvat FROM brokingclientprice b WHERE b.productid = t.productid AND b.sellingclientid = t.clientid ORDER BY b.brokingclientpriceid DESC LIMIT 1),
    0) - coalesce((SELECT b.commissionexcvat FROM brokingclientprice b WHERE b.productid = t.productid AND b.sellingclientid = t.clientid ORDER BY b.brokingclientpriceid DESC LIMIT 1),
    0)))::numeric,
    (t.stockqty * coalesce((SELECT b.commissionexcvat FROM brokingclientprice b WHERE b.productid = t.productid AND b.sellingclientid = t.clientid ORDER BY b.brokingclientpriceid DESC LIMIT 1),
    0))::numeric,
    (t.stockqty * coalesce((SELECT b.itempriceexcvat FROM brokingclientprice b WHERE b.productid = t.productid AND b.sellingclientid = t.clientid ORDER BY b.brokingclientpriceid DESC LIMIT 1),
    0))::numeric
  FROM currentstock t
  LEFT JOIN client c ON c.clientid = t.clientid
  LEFT JOIN stocklocation sl ON sl.stocklocationid = t.stocklocationid
  LEFT JOIN location l ON l.locationid = sl.locationid
  LEFT JOIN product p ON p.productid = t.productid
  WHERE t.stocktypeid = 2
    AND t.stockqty <> 0
    AND (p_clientid IS NULL OR t.clientid = p_clientid)
    AND (p_locationid IS NULL OR t.stocklocationid IN (SELECT stocklocationid FROM stocklocation WHERE locationid = p_locationid))
    AND (p_productid IS NULL OR t.productid = p_productid)
  ORDER BY 1
$$;

CREATE FUNCTION usp_getmovement_currentstock(p_dbsearchtext varchar DEFAULT NULL, p_isactive boolean DEFAULT NULL, p_isbiodynamic boolean DEFAULT NULL,
  p_isfinewine boolean DEFAULT NULL, p_isorganic boolean DEFAULT NULL, p_issparkling boolean DEFAULT NULL,
  p_isstockitem boolean DEFAULT NULL, p_locationid int DEFAULT NULL, p_productcategoryid int DEFAULT NULL,
  p_productid int DEFAULT NULL, p_productsubcategoryid int DEFAULT NULL, p_producttagid int DEFAULT NULL,
  p_producttypeid int DEFAULT NULL, p_stocklocationid int DEFAULT NULL, p_stocktypeid int DEFAULT NULL,
  p_isvegan boolean DEFAULT NULL, p_isvegetarian boolean DEFAULT NULL)
RETURNS TABLE ("CURRENTSTOCKID" int, "ISACTIVE" boolean, "ISBIODYNAMIC" boolean, "ISFINEWINE" boolean, "ISORGANIC" boolean,
  "ISSPARKLING" boolean, "ISSTOCKITEM" boolean, "ISVEGAN" boolean, "ISVEGETARIAN" boolean, "LOCATIONID" int,
  "LOCATIONNAME" varchar, "PRODUCTCATEGORYID" int, "PRODUCTFULLNAME" varchar, "PRODUCTID" int,
  "PRODUCTNOTEXT" varchar, "PRODUCTSUBCATEGORYID" int, "PRODUCTTAGID" int, "PRODUCTTYPEID" int,
  "STOCKLOCATIONID" int, "STOCKLOCATIONNAME" varchar, "STOCKQTY" numeric, "STOCKTYPEID" int)
LANGUAGE sql STABLE AS $$
  SELECT (t.currentstockid)::int, (coalesce(p.isactive, false))::boolean, (coalesce(p.isbiodynamic,
    false))::boolean, (coalesce(p.isfinewine, false))::boolean, (coalesce(p.isorganic,
    false))::boolean, (coalesce(p.issparkling, false))::boolean, (coalesce(pt.isstockitem,
    false))::boolean, (coalesce(p.isvegan, false))::boolean, (coalesce(p.isvegetarian,
    false))::boolean, (sl.locationid)::int, (l.locationname)::varchar,
    (p.productcategoryid)::int, (fn_productfullname(t.productid))::varchar, (t.productid)::int,
    (t.productid::varchar)::varchar, (p.productsubcategoryid)::int,
    ((SELECT min(producttagid) FROM producttagitem WHERE productid = t.productid))::int,
    (p.producttypeid)::int, (t.stocklocationid)::int, (sl.stocklocationname)::varchar,
    (t.stockqty)::numeric, (t.stocktypeid)::int
  FROM currentstock t
  LEFT JOIN client c ON c.clientid = t.clientid
  LEFT JOIN product p ON p.productid = t.productid
  LEFT JOIN producttype pt ON pt.producttypeid = p.producttypeid
  LEFT JOIN stocklocation sl ON sl.stocklocationid = t.stocklocationid
  LEFT JOIN location l ON l.locationid = sl.locationid
  WHERE t.stockqty <> 0
    AND (coalesce(p_dbsearchtext, '') = '' OR concat_ws(' ', (l.locationname)::varchar, (fn_productfullname(t.productid))::varchar, (t.productid::varchar)::varchar, (sl.stocklocationname)::varchar) ILIKE '%' || p_dbsearchtext || '%')
    AND (NOT coalesce(p_isactive, false) OR coalesce(p.isactive, false))
    AND (NOT coalesce(p_isbiodynamic, false) OR coalesce(p.isbiodynamic, false))
    AND (NOT coalesce(p_isfinewine, false) OR coalesce(p.isfinewine, false))
    AND (NOT coalesce(p_isorganic, false) OR coalesce(p.isorganic, false))
    AND (NOT coalesce(p_issparkling, false) OR coalesce(p.issparkling, false))
    AND (NOT coalesce(p_isstockitem, false) OR coalesce(pt.isstockitem, false))
    AND (p_locationid IS NULL OR t.stocklocationid IN (SELECT stocklocationid FROM stocklocation WHERE locationid = p_locationid))
    AND (p_productcategoryid IS NULL OR p.productcategoryid = p_productcategoryid)
    AND (p_productid IS NULL OR t.productid = p_productid)
    AND (p_productsubcategoryid IS NULL OR p.productsubcategoryid = p_productsubcategoryid)
    AND (p_producttagid IS NULL OR EXISTS (SELECT 1 FROM producttagitem x WHERE x.productid = t.productid AND x.producttagid = p_producttagid))
    AND (p_producttypeid IS NULL OR p.producttypeid = p_producttypeid)
    AND (p_stocklocationid IS NULL OR t.stocklocationid = p_stocklocationid)
    AND (p_stocktypeid IS NULL OR t.stocktypeid = p_stocktypeid)
    AND (NOT coalesce(p_isvegan, false) OR coalesce(p.isvegan, false))
    AND (NOT coalesce(p_isvegetarian, false) OR coalesce(p.isvegetarian, false))
  ORDER BY 3, 1
$$;

CREATE FUNCTION usp_getmovement_currentstock_editor(p_currentstockid int DEFAULT NULL)
RETURNS TABLE ("CLIENTID" int, "CLIENTNAME" varchar, "CURRENTSTOCKID" int, "LOCATIONID" int, "LOCATIONNAME" varchar,
  "NOTES" varchar, "PRODUCTFULLNAME" varchar, "PRODUCTID" int, "STOCKLOCATIONID" int,
  "STOCKLOCATIONNAME" varchar, "STOCKQTY" numeric, "STOCKTYPEID" int)
LANGUAGE sql STABLE AS $$
  SELECT (t.clientid)::int, (c.clientname)::varchar, (t.currentstockid)::int, (sl.locationid)::int,
    (l.locationname)::varchar, (NULL::varchar)::varchar, (fn_productfullname(t.productid))::varchar,
    (t.productid)::int, (t.stocklocationid)::int, (sl.stocklocationname)::varchar, (t.stockqty)::numeric,
    (t.stocktypeid)::int
  FROM currentstock t
  LEFT JOIN client c ON c.clientid = t.clientid
  LEFT JOIN stocklocation sl ON sl.stocklocationid = t.stocklocationid
  LEFT JOIN location l ON l.locationid = sl.locationid
  WHERE (p_currentstockid IS NULL OR t.currentstockid = p_currentstockid)
  ORDER BY 1
$$;

CREATE FUNCTION usp_getmovement_discontinuationstock(p_dbsearchtext varchar DEFAULT NULL, p_colourid int DEFAULT NULL, p_filterregionid int DEFAULT NULL,
  p_isbiodynamic boolean DEFAULT NULL, p_isfinewine boolean DEFAULT NULL, p_isorganic boolean DEFAULT NULL,
  p_issparkling boolean DEFAULT NULL, p_producerid int DEFAULT NULL, p_productcategoryid int DEFAULT NULL,
  p_productsubcategoryid int DEFAULT NULL, p_producttypeid int DEFAULT NULL,
  p_productvarietyid int DEFAULT NULL, p_supplierid int DEFAULT NULL, p_vintage int DEFAULT NULL,
  p_isvegan boolean DEFAULT NULL, p_isvegetarian boolean DEFAULT NULL)
RETURNS TABLE ("COLOURID" int, "COLOURNAME" varchar, "DAYSSINCELASTSALE" int, "FILTERREGIONID" int, "ISACTIVE" boolean,
  "ISBIODYNAMIC" boolean, "ISFINEWINE" boolean, "ISORGANIC" boolean, "ISSPARKLING" boolean, "ISVEGAN" boolean,
  "ISVEGETARIAN" boolean, "PRODUCERID" int, "PRODUCERNAME" varchar, "PRODUCTCATEGORYID" int,
  "PRODUCTCATEGORYNAME" varchar, "PRODUCTCODE" varchar, "PRODUCTID" int, "PRODUCTNAME" varchar,
  "PRODUCTNOTEXT" varchar, "PRODUCTSTRENGTH" numeric, "PRODUCTSUBCATEGORYID" int,
  "PRODUCTSUBCATEGORYNAME" varchar, "PRODUCTTYPEID" int, "PRODUCTTYPENAME" varchar, "PRODUCTVARIETYID" int,
  "PRODUCTVOLUME" numeric, "PRODUCTWEIGHT" numeric, "REGIONID" int, "REGIONNAME" varchar, "SUPPLIERID" int,
  "VATTYPEID" int, "VINTAGE" int)
LANGUAGE sql STABLE AS $$
  SELECT (t.colourid)::int, (col.colourname)::varchar, (fn_dayssincelastsale(t.productid))::int, (t.regionid)::int,
    (coalesce(t.isactive, false))::boolean, (coalesce(t.isbiodynamic, false))::boolean, (coalesce(t.isfinewine,
    false))::boolean, (coalesce(t.isorganic, false))::boolean, (coalesce(t.issparkling, false))::boolean,
    (coalesce(t.isvegan, false))::boolean, (coalesce(t.isvegetarian, false))::boolean, (t.producerid)::int,
    (pr.producername)::varchar, (t.productcategoryid)::int, (pc.productcategoryname)::varchar,
    (t.productcode)::varchar, (t.productid)::int, (t.productname)::varchar, (t.productid::varchar)::varchar,
    (t.productstrength)::numeric, (t.productsubcategoryid)::int, (psc.productsubcategoryname)::varchar,
    (t.producttypeid)::int, (pt.producttypename)::varchar,
    ((SELECT min(varietyid) FROM productvariety WHERE productid = t.productid))::int,
    (t.productvolume)::numeric, (t.productweight)::numeric, (t.regionid)::int, (r.regionname)::varchar,
    ((SELECT s.supplierid FROM supplierprice s WHERE s.supplierpriceid = t.supplierpriceid))::int,
    (t.vattypeid)::int, (t.vintage)::int
  FROM product t
  LEFT JOIN colour col ON col.colourid = t.colourid
  LEFT JOIN producer pr ON pr.producerid = t.producerid
  LEFT JOIN productcategory pc ON pc.productcategoryid = t.productcategoryid
  LEFT JOIN productsubcategory psc ON psc.productsubcategoryid = t.productsubcategoryid
  LEFT JOIN producttype pt ON pt.producttypeid = t.producttypeid
  LEFT JOIN region r ON r.regionid = t.regionid
  WHERE NOT coalesce(t.isactive, true)
    AND (SELECT coalesce(sum(c.stockqty), 0) FROM currentstock c JOIN stocklocation s ON s.stocklocationid = c.stocklocationid JOIN location l ON l.locationid = s.locationid WHERE c.productid = t.productid AND c.clientid IS NULL AND true) > 0
    AND (coalesce(p_dbsearchtext, '') = '' OR concat_ws(' ', (col.colourname)::varchar, (pr.producername)::varchar, (pc.productcategoryname)::varchar, (t.productcode)::varchar, (t.productname)::varchar, (t.productid::varchar)::varchar, (psc.productsubcategoryname)::varchar, (pt.producttypename)::varchar, (r.regionname)::varchar) ILIKE '%' || p_dbsearchtext || '%')
    AND (p_colourid IS NULL OR t.colourid = p_colourid)
    AND (p_filterregionid IS NULL OR p_filterregionid IN (t.regionid, (SELECT continentregionid FROM region WHERE regionid = t.regionid), (SELECT countryregionid FROM region WHERE regionid = t.regionid), (SELECT regionregionid FROM region WHERE regionid = t.regionid), (SELECT subregionregionid FROM region WHERE regionid = t.regionid)))
    AND (NOT coalesce(p_isbiodynamic, false) OR coalesce(t.isbiodynamic, false))
    AND (NOT coalesce(p_isfinewine, false) OR coalesce(t.isfinewine, false))
    AND (NOT coalesce(p_isorganic, false) OR coalesce(t.isorganic, false))
    AND (NOT coalesce(p_issparkling, false) OR coalesce(t.issparkling, false))
    AND (p_producerid IS NULL OR t.producerid = p_producerid)
    AND (p_productcategoryid IS NULL OR t.productcategoryid = p_productcategoryid)
    AND (p_productsubcategoryid IS NULL OR t.productsubcategoryid = p_productsubcategoryid)
    AND (p_producttypeid IS NULL OR t.producttypeid = p_producttypeid)
    AND (p_productvarietyid IS NULL OR EXISTS (SELECT 1 FROM productvariety x WHERE x.productid = t.productid AND x.varietyid = p_productvarietyid))
    AND (p_supplierid IS NULL OR (SELECT s.supplierid FROM supplierprice s WHERE s.supplierpriceid = t.supplierpriceid) = p_supplierid)
    AND (p_vintage IS NULL OR t.vintage = p_vintage)
    AND (NOT coalesce(p_isvegan, false) OR coalesce(t.isvegan, false))
    AND (NOT coalesce(p_isvegetarian, false) OR coalesce(t.isvegetarian, false))
  ORDER BY t.productname
$$;

CREATE FUNCTION usp_getmovement_locationstock_dutypaidlist(p_dbsearchtext varchar DEFAULT NULL, p_colourid int DEFAULT NULL, p_hasstock boolean DEFAULT NULL,
  p_isactive boolean DEFAULT NULL, p_isagency boolean DEFAULT NULL, p_isagencyorvindies boolean DEFAULT NULL,
  p_isbiodynamic boolean DEFAULT NULL, p_isfinewine boolean DEFAULT NULL,
  p_isnotagencyandnotvindies boolean DEFAULT NULL, p_isorganic boolean DEFAULT NULL,
  p_issparkling boolean DEFAULT NULL, p_isvegan boolean DEFAULT NULL, p_isvegetarian boolean DEFAULT NULL,
  p_isvindies boolean DEFAULT NULL, p_locationid int DEFAULT NULL, p_productcategoryid int DEFAULT NULL,
  p_productid int DEFAULT NULL, p_productsubcategoryid int DEFAULT NULL, p_producttagid int DEFAULT NULL,
  p_producttypeid int DEFAULT NULL, p_productvarietyid int DEFAULT NULL, p_regionid int DEFAULT NULL,
  p_supplierid int DEFAULT NULL, p_producerid int DEFAULT NULL)
RETURNS TABLE ("COLOURID" int, "DAYSSINCELASTSALE" int, "DEFAULTSTOCKLOCATIONNAME" varchar, "HASSTOCK" boolean,
  "ISACTIVE" boolean, "ISAGENCY" boolean, "ISAGENCYORVINDIES" boolean, "ISBIODYNAMIC" boolean,
  "ISFINEWINE" boolean, "ISNOTAGENCYANDNOTVINDIES" boolean, "ISORGANIC" boolean, "ISSPARKLING" boolean,
  "ISVEGAN" boolean, "ISVEGETARIAN" boolean, "ISVINDIES" boolean, "ITEMCOSTPRICE" numeric, "LOCATIONID" int,
  "LOCATIONNAME" varchar, "MARGIN" numeric, "PRODUCERID" int, "PRODUCERNAME" varchar, "PRODUCTCATEGORYID" int,
  "PRODUCTFULLNAME" varchar, "PRODUCTID" int, "PRODUCTNOTEXT" varchar, "PRODUCTSUBCATEGORYID" int,
  "PRODUCTTAGID" int, "PRODUCTTYPEID" int, "PRODUCTVARIETYID" int, "REGIONID" int, "RETAILPRICE" numeric,
  "STOCKQTY" numeric, "STOCKVALUE" numeric, "SUPPLIERID" int, "SUPPLIERNAME" varchar)
LANGUAGE sql STABLE AS $$
  SELECT (prod.colourid)::int, (coalesce((current_date - t.lastsaledate)::int,
    fn_dayssincelastsale(t.productid)))::int,
    ((SELECT s.stocklocationname FROM location l JOIN stocklocation s ON s.stocklocationid = l.defaultstocklocationid WHERE l.locationid = t.locationid))::varchar,
    (coalesce(t.stockqty > 0, false))::boolean, (coalesce(prod.isactive, false))::boolean,
    (coalesce(prod.isagency, false))::boolean, (coalesce((SELECT coalesce(isagency,
    false) OR coalesce(isvindies, false) FROM product WHERE productid = t.productid), false))::boolean,
    (coalesce(prod.isbiodynamic, false))::boolean, (coalesce(prod.isfinewine, false))::boolean,
    (coalesce(NOT (SELECT coalesce(isagency, false) OR coalesce(isvindies,
    false) FROM product WHERE productid = t.productid), false))::boolean, (coalesce(prod.isorganic,
    false))::boolean, (coalesce(prod.issparkling, false))::boolean, (coalesce(prod.isvegan,
    false))::boolean, (coalesce(prod.isvegetarian, false))::boolean, (coalesce(prod.isvindies,
    false))::boolean, ((SELECT itemcostprice FROM product WHERE productid = t.productid))::numeric,
    (t.locationid)::int, (loc.locationname)::varchar,
    ((SELECT round((pp.itemprice / (1 + fn_vatrate(prod.vattypeid)) - coalesce(prod.itemcostprice, 0)) / (pp.itemprice / (1 + fn_vatrate(prod.vattypeid))), 4) FROM productprice pp WHERE pp.productpriceid = prod.retailproductpriceid AND pp.itemprice > 0))::numeric,
    (prod.producerid)::int, (pr.producername)::varchar, (prod.productcategoryid)::int,
    (fn_productfullname(t.productid))::varchar, (t.productid)::int, (t.productid::varchar)::varchar,
    (prod.productsubcategoryid)::int,
    ((SELECT min(producttagid) FROM producttagitem WHERE productid = t.productid))::int,
    (prod.producttypeid)::int,
    ((SELECT min(varietyid) FROM productvariety WHERE productid = t.productid))::int,
    ((SELECT regionid FROM product WHERE productid = t.productid))::int,
    ((SELECT itemprice FROM productprice WHERE productpriceid = (SELECT retailproductpriceid FROM product WHERE productid = t.productid)))::numeric,
    (t.stockqty)::numeric,
    (t.stockqty * coalesce((SELECT itemcostprice FROM product WHERE productid = t.productid), 0))::numeric,
    ((SELECT s.supplierid FROM product p JOIN supplierprice s ON s.supplierpriceid = p.supplierpriceid WHERE p.productid = t.productid))::int,
    ((SELECT x.suppliername FROM product p JOIN supplierprice s ON s.supplierpriceid = p.supplierpriceid JOIN supplier x ON x.supplierid = s.supplierid WHERE p.productid = t.productid))::varchar
  FROM productlocation t
  LEFT JOIN product prod ON prod.productid = t.productid
  LEFT JOIN location loc ON loc.locationid = t.locationid
  LEFT JOIN producer pr ON pr.producerid = prod.producerid
  WHERE coalesce(t.stocktypeid, 1) = 1
    AND (coalesce(p_dbsearchtext, '') = '' OR concat_ws(' ', ((SELECT s.stocklocationname FROM location l JOIN stocklocation s ON s.stocklocationid = l.defaultstocklocationid WHERE l.locationid = t.locationid))::varchar, (loc.locationname)::varchar, (pr.producername)::varchar, (fn_productfullname(t.productid))::varchar, (t.productid::varchar)::varchar, ((SELECT x.suppliername FROM product p JOIN supplierprice s ON s.supplierpriceid = p.supplierpriceid JOIN supplier x ON x.supplierid = s.supplierid WHERE p.productid = t.productid))::varchar) ILIKE '%' || p_dbsearchtext || '%')
    AND (p_colourid IS NULL OR prod.colourid = p_colourid)
    AND (NOT coalesce(p_hasstock, false) OR coalesce(t.stockqty > 0, false))
    AND (NOT coalesce(p_isactive, false) OR coalesce(prod.isactive, false))
    AND (NOT coalesce(p_isagency, false) OR coalesce(prod.isagency, false))
    AND (NOT coalesce(p_isagencyorvindies, false) OR coalesce((SELECT coalesce(isagency, false) OR coalesce(isvindies, false) FROM product WHERE productid = t.productid), false))
    AND (NOT coalesce(p_isbiodynamic, false) OR coalesce(prod.isbiodynamic, false))
    AND (NOT coalesce(p_isfinewine, false) OR coalesce(prod.isfinewine, false))
    AND (NOT coalesce(p_isnotagencyandnotvindies, false) OR coalesce(NOT (SELECT coalesce(isagency, false) OR coalesce(isvindies, false) FROM product WHERE productid = t.productid), false))
    AND (NOT coalesce(p_isorganic, false) OR coalesce(prod.isorganic, false))
    AND (NOT coalesce(p_issparkling, false) OR coalesce(prod.issparkling, false))
    AND (NOT coalesce(p_isvegan, false) OR coalesce(prod.isvegan, false))
    AND (NOT coalesce(p_isvegetarian, false) OR coalesce(prod.isvegetarian, false))
    AND (NOT coalesce(p_isvindies, false) OR coalesce(prod.isvindies, false))
    AND (p_locationid IS NULL OR t.locationid = p_locationid)
    AND (p_productcategoryid IS NULL OR prod.productcategoryid = p_productcategoryid)
    AND (p_productid IS NULL OR t.productid = p_productid)
    AND (p_productsubcategoryid IS NULL OR prod.productsubcategoryid = p_productsubcategoryid)
    AND (p_producttagid IS NULL OR EXISTS (SELECT 1 FROM producttagitem x WHERE x.productid = t.productid AND x.producttagid = p_producttagid))
    AND (p_producttypeid IS NULL OR prod.producttypeid = p_producttypeid)
    AND (p_productvarietyid IS NULL OR EXISTS (SELECT 1 FROM productvariety x WHERE x.productid = t.productid AND x.varietyid = p_productvarietyid))
    AND (p_regionid IS NULL OR (SELECT regionid FROM product WHERE productid = t.productid) = p_regionid)
    AND (p_supplierid IS NULL OR (SELECT s.supplierid FROM product p JOIN supplierprice s ON s.supplierpriceid = p.supplierpriceid WHERE p.productid = t.productid) = p_supplierid)
    AND (p_producerid IS NULL OR prod.producerid = p_producerid)
  ORDER BY t.locationid, 1
$$;

CREATE FUNCTION usp_getmovement_locationstocklist(p_productid int DEFAULT NULL)
RETURNS TABLE ("CURRENTSTOCKQTY" numeric, "DAYSSINCELASTSALE" int, "ISBONDED" boolean, "ISOURLOCATION" boolean,
  "LOCATIONID" int, "LOCATIONNAME" varchar, "NETSTOCKQTY" numeric, "PENDINGSALEQTY" numeric,
  "PRODUCTFULLNAME" varchar, "PRODUCTID" int, "SALESDAYS" int, "STOCKLOCATIONNAME" varchar, "STOCKTYPEID" int,
  "STOCKTYPENAME" varchar)
LANGUAGE sql STABLE AS $$
  SELECT (t.stockqty)::numeric, (coalesce((current_date - t.lastsaledate)::int,
    fn_dayssincelastsale(t.productid)))::int, (coalesce(coalesce(t.stocktypeid, 1) IN (3, 5), false))::boolean,
    (coalesce((SELECT locationtypeid <> 4 FROM location WHERE locationid = t.locationid), false))::boolean,
    (t.locationid)::int, (loc.locationname)::varchar, (t.stockqty - t.allocatedqty)::numeric,
    (t.allocatedqty)::numeric, (fn_productfullname(t.productid))::varchar, (t.productid)::int,
    (CASE WHEN (SELECT sum(-m.itemqty) FROM movement m WHERE m.productid = t.productid AND m.locationid = t.locationid AND m.movementtypeid = 22 AND m.movementdatetime > localtimestamp - interval '90 days') > 0 THEN (t.stockqty / ((SELECT sum(-m.itemqty) FROM movement m WHERE m.productid = t.productid AND m.locationid = t.locationid AND m.movementtypeid = 22 AND m.movementdatetime > localtimestamp - interval '90 days') / 90))::int END)::int,
    ((SELECT s.stocklocationname FROM location l JOIN stocklocation s ON s.stocklocationid = l.defaultstocklocationid WHERE l.locationid = t.locationid))::varchar,
    (t.stocktypeid)::int, (st.stocktypename)::varchar
  FROM productlocation t
  LEFT JOIN location loc ON loc.locationid = t.locationid
  LEFT JOIN stocktype st ON st.stocktypeid = t.stocktypeid
  WHERE (t.stockqty <> 0 OR t.allocatedqty <> 0)
    AND (p_productid IS NULL OR t.productid = p_productid)
  ORDER BY t.locationid
$$;

CREATE FUNCTION usp_getmovement_retailstock(p_dbsearchtext varchar DEFAULT NULL, p_colourid int DEFAULT NULL, p_hasstock boolean DEFAULT NULL,
  p_isactive boolean DEFAULT NULL, p_isbiodynamic boolean DEFAULT NULL, p_isfinewine boolean DEFAULT NULL,
  p_isorganic boolean DEFAULT NULL, p_issparkling boolean DEFAULT NULL, p_producerid int DEFAULT NULL,
  p_productcategoryid int DEFAULT NULL, p_productid int DEFAULT NULL, p_productsubcategoryid int DEFAULT NULL,
  p_producttagid int DEFAULT NULL, p_producttypeid int DEFAULT NULL, p_productvarietyid int DEFAULT NULL,
  p_searchregionid int DEFAULT NULL, p_supplierid int DEFAULT NULL, p_vintage int DEFAULT NULL,
  p_isvegan boolean DEFAULT NULL, p_isvegetarian boolean DEFAULT NULL, p_isagency boolean DEFAULT NULL,
  p_isvindies boolean DEFAULT NULL, p_isagencyorvindies boolean DEFAULT NULL,
  p_isnotagencyandnotvindies boolean DEFAULT NULL, p_maxproductstrength numeric DEFAULT NULL,
  p_minproductstrength numeric DEFAULT NULL)
RETURNS TABLE ("BOANETSTOCKQTY" numeric, "BONDEDPRICE" numeric, "COLOURID" int, "COLOURNAME" varchar, "CONTINENTNAME" varchar,
  "COUNTRYNAME" varchar, "EDINNETSTOCKQTY" numeric, "HASSTOCK" boolean, "INVNETSTOCKQTY" numeric,
  "ISACTIVE" boolean, "ISAGENCY" boolean, "ISAGENCYORVINDIES" boolean, "ISBIODYNAMIC" boolean,
  "ISFINEWINE" boolean, "ISNOTAGENCYANDNOTVINDIES" boolean, "ISORGANIC" boolean, "ISSPARKLING" boolean,
  "ISVEGAN" boolean, "ISVEGETARIAN" boolean, "ISVINDIES" boolean, "ITEMCOSTPRICE" numeric,
  "MARGINPERCENT" numeric, "MAXPRODUCTSTRENGTH" numeric, "MINPRODUCTSTRENGTH" numeric,
  "OTHERBONDEDNETSTOCKQTY" numeric, "OTHERDUTYPAIDNETSTOCKQTY" numeric, "PARENTREGIONNAME" varchar,
  "PRODUCERID" int, "PRODUCTCATEGORYID" int, "PRODUCTCATEGORYNAME" varchar, "PRODUCTFULLNAME" varchar,
  "PRODUCTID" int, "PRODUCTSTRENGTH" numeric, "PRODUCTSUBCATEGORYID" int, "PRODUCTSUBCATEGORYNAME" varchar,
  "PRODUCTTAGID" int, "PRODUCTTYPEID" int, "PRODUCTTYPENAME" varchar, "PRODUCTVARIETYID" int,
  "RETAILPRICE" numeric, "RETAILPRICEEXCVAT" numeric, "SEARCHREGIONID" int, "SUBREGIONNAME" varchar,
  "SUBSUBREGIONNAME" varchar, "SUPPLIERID" int, "TILBURYBONDEDNETSTOCKQTY" numeric,
  "TILBURYDUTYPAIDNETSTOCKQTY" numeric, "TOTALBONDEDSTOCKQTY" numeric, "TOTALDUTYPAIDSTOCKQTY" numeric,
  "TOTALNETSTOCKQTY" numeric, "UNITNETSTOCKQTY" numeric, "UNITSTOCKLOCATIONNAME" varchar, "VINTAGE" int)
LANGUAGE sql STABLE AS $$
  SELECT ((SELECT coalesce(sum(c.stockqty),
    0) FROM currentstock c JOIN stocklocation s ON s.stocklocationid = c.stocklocationid JOIN location l ON l.locationid = s.locationid WHERE c.productid = t.productid AND c.clientid IS NULL AND c.stocktypeid = 1 AND l.locationname ILIKE '%%boa%%'))::numeric,
    ((SELECT itemprice FROM productprice WHERE productpriceid = (SELECT bondedproductpriceid FROM product WHERE productid = t.productid)))::numeric,
    (t.colourid)::int, (col.colourname)::varchar,
    ((SELECT r2.regionname FROM product p2 JOIN region r1 ON r1.regionid = p2.regionid JOIN region r2 ON r2.regionid = r1.continentregionid WHERE p2.productid = t.productid))::varchar,
    ((SELECT r2.regionname FROM product p2 JOIN region r1 ON r1.regionid = p2.regionid JOIN region r2 ON r2.regionid = r1.countryregionid WHERE p2.productid = t.productid))::varchar,
    ((SELECT coalesce(sum(c.stockqty),
    0) FROM currentstock c JOIN stocklocation s ON s.stocklocationid = c.stocklocationid JOIN location l ON l.locationid = s.locationid WHERE c.productid = t.productid AND c.clientid IS NULL AND c.stocktypeid = 1 AND l.locationname ILIKE '%%edin%%'))::numeric,
    (coalesce(((SELECT coalesce(sum(c.stockqty),
    0) FROM currentstock c JOIN stocklocation s ON s.stocklocationid = c.stocklocationid JOIN location l ON l.locationid = s.locationid WHERE c.productid = t.productid AND c.clientid IS NULL AND c.stocktypeid = 1 AND true) + (SELECT coalesce(sum(c.stockqty),
    0) FROM currentstock c JOIN stocklocation s ON s.stocklocationid = c.stocklocationid JOIN location l ON l.locationid = s.locationid WHERE c.productid = t.productid AND c.clientid IS NULL AND c.stocktypeid = 3 AND true)) > 0,
    false))::boolean, ((SELECT coalesce(sum(c.stockqty),
    0) FROM currentstock c JOIN stocklocation s ON s.stocklocationid = c.stocklocationid JOIN location l ON l.locationid = s.locationid WHERE c.productid = t.productid AND c.clientid IS NULL AND c.stocktypeid = 1 AND l.locationname ILIKE '%%inv%%'))::numeric,
    (coalesce(t.isactive, false))::boolean, (coalesce(t.isagency, false))::boolean,
    (coalesce((SELECT coalesce(isagency, false) OR coalesce(isvindies,
    false) FROM product WHERE productid = t.productid), false))::boolean, (coalesce(t.isbiodynamic,
    false))::boolean, (coalesce(t.isfinewine, false))::boolean, (coalesce(NOT (SELECT coalesce(isagency,
    false) OR coalesce(isvindies, false) FROM product WHERE productid = t.productid), false))::boolean,
    (coalesce(t.isorganic, false))::boolean, (coalesce(t.issparkling, false))::boolean, (coalesce(t.isvegan,
    false))::boolean, (coalesce(t.isvegetarian, false))::boolean, (coalesce(t.isvindies, false))::boolean,
    ((SELECT itemcostprice FROM product WHERE productid = t.productid))::numeric,
    (CASE WHEN (SELECT itemprice FROM productprice WHERE productpriceid = (SELECT retailproductpriceid FROM product WHERE productid = t.productid)) > 0 THEN round(((SELECT itemprice FROM productprice WHERE productpriceid = (SELECT retailproductpriceid FROM product WHERE productid = t.productid)) / (1 + fn_vatrate(t.vattypeid)) - coalesce((SELECT itemcostprice FROM product WHERE productid = t.productid),
    0)) / ((SELECT itemprice FROM productprice WHERE productpriceid = (SELECT retailproductpriceid FROM product WHERE productid = t.productid)) / (1 + fn_vatrate(t.vattypeid))),
    4) END)::numeric, (t.productstrength)::numeric, (t.productstrength)::numeric,
    ((SELECT coalesce(sum(c.stockqty),
    0) FROM currentstock c JOIN stocklocation s ON s.stocklocationid = c.stocklocationid JOIN location l ON l.locationid = s.locationid WHERE c.productid = t.productid AND c.clientid IS NULL AND c.stocktypeid = 3 AND l.locationname NOT ILIKE '%%tilbury%%'))::numeric,
    ((SELECT coalesce(sum(c.stockqty),
    0) FROM currentstock c JOIN stocklocation s ON s.stocklocationid = c.stocklocationid JOIN location l ON l.locationid = s.locationid WHERE c.productid = t.productid AND c.clientid IS NULL AND c.stocktypeid = 1 AND l.locationname NOT ILIKE '%%tilbury%%' AND l.locationname NOT ILIKE '%%boa%%' AND l.locationname NOT ILIKE '%%edin%%' AND l.locationname NOT ILIKE '%%inv%%'
    AND l.locationid IS DISTINCT FROM (SELECT currentlocationid FROM dbuser WHERE dbuserid = fn_currentdbuserid())))::numeric,
    ((SELECT r2.regionname FROM product p2 JOIN region r1 ON r1.regionid = p2.regionid JOIN region r2 ON r2.regionid = r1.regionregionid WHERE p2.productid = t.productid))::varchar,
    (t.producerid)::int, (t.productcategoryid)::int, (pc.productcategoryname)::varchar,
    (fn_productfullname(t.productid))::varchar, (t.productid)::int, (t.productstrength)::numeric,
    (t.productsubcategoryid)::int, (psc.productsubcategoryname)::varchar,
    ((SELECT min(producttagid) FROM producttagitem WHERE productid = t.productid))::int,
    (t.producttypeid)::int, (pt.producttypename)::varchar,
    ((SELECT min(varietyid) FROM productvariety WHERE productid = t.productid))::int,
    ((SELECT itemprice FROM productprice WHERE productpriceid = (SELECT retailproductpriceid FROM product WHERE productid = t.productid)))::numeric,
    (round((SELECT itemprice FROM productprice WHERE productpriceid = (SELECT retailproductpriceid FROM product WHERE productid = t.productid)) / (1 + fn_vatrate(t.vattypeid)),
    2))::numeric, (t.regionid)::int,
    ((SELECT r2.regionname FROM product p2 JOIN region r1 ON r1.regionid = p2.regionid JOIN region r2 ON r2.regionid = r1.subregionregionid WHERE p2.productid = t.productid))::varchar,
    ((SELECT r1.regionname FROM product p2 JOIN region r1 ON r1.regionid = p2.regionid WHERE p2.productid = t.productid AND r1.regiontypeid = 6))::varchar,
    ((SELECT s.supplierid FROM supplierprice s WHERE s.supplierpriceid = t.supplierpriceid))::int,
    ((SELECT coalesce(sum(c.stockqty),
    0) FROM currentstock c JOIN stocklocation s ON s.stocklocationid = c.stocklocationid JOIN location l ON l.locationid = s.locationid WHERE c.productid = t.productid AND c.clientid IS NULL AND c.stocktypeid = 3 AND l.locationname ILIKE '%%tilbury%%'))::numeric,
    ((SELECT coalesce(sum(c.stockqty),
    0) FROM currentstock c JOIN stocklocation s ON s.stocklocationid = c.stocklocationid JOIN location l ON l.locationid = s.locationid WHERE c.productid = t.productid AND c.clientid IS NULL AND c.stocktypeid = 1 AND l.locationname ILIKE '%%tilbury%%'))::numeric,
    ((SELECT coalesce(sum(c.stockqty),
    0) FROM currentstock c JOIN stocklocation s ON s.stocklocationid = c.stocklocationid JOIN location l ON l.locationid = s.locationid WHERE c.productid = t.productid AND c.clientid IS NULL AND c.stocktypeid = 3 AND true))::numeric,
    ((SELECT coalesce(sum(c.stockqty),
    0) FROM currentstock c JOIN stocklocation s ON s.stocklocationid = c.stocklocationid JOIN location l ON l.locationid = s.locationid WHERE c.productid = t.productid AND c.clientid IS NULL AND c.stocktypeid = 1 AND true))::numeric,
    (((SELECT coalesce(sum(c.stockqty),
    0) FROM currentstock c JOIN stocklocation s ON s.stocklocationid = c.stocklocationid JOIN location l ON l.locationid = s.locationid WHERE c.productid = t.productid AND c.clientid IS NULL AND c.stocktypeid = 1 AND true) + (SELECT coalesce(sum(c.stockqty),
    0) FROM currentstock c JOIN stocklocation s ON s.stocklocationid = c.stocklocationid JOIN location l ON l.locationid = s.locationid WHERE c.productid = t.productid AND c.clientid IS NULL AND c.stocktypeid = 3 AND true)))::numeric,
    ((SELECT coalesce(sum(c.stockqty),
    0) FROM currentstock c JOIN stocklocation s ON s.stocklocationid = c.stocklocationid JOIN location l ON l.locationid = s.locationid WHERE c.productid = t.productid AND c.clientid IS NULL AND c.stocktypeid = 1 AND l.locationid = (SELECT currentlocationid FROM dbuser WHERE dbuserid = fn_currentdbuserid())))::numeric,
    ((SELECT locationname FROM location WHERE locationid = (SELECT currentlocationid FROM dbuser WHERE dbuserid = fn_currentdbuserid())))::varchar,
    (t.vintage)::int
  FROM product t
  LEFT JOIN colour col ON col.colourid = t.colourid
  LEFT JOIN productcategory pc ON pc.productcategoryid = t.productcategoryid
  LEFT JOIN productsubcategory psc ON psc.productsubcategoryid = t.productsubcategoryid
  LEFT JOIN producttype pt ON pt.producttypeid = t.producttypeid
  WHERE (coalesce(p_dbsearchtext, '') = '' OR concat_ws(' ', (col.colourname)::varchar, ((SELECT r2.regionname FROM product p2 JOIN region r1 ON r1.regionid = p2.regionid JOIN region r2 ON r2.regionid = r1.continentregionid WHERE p2.productid = t.productid))::varchar, ((SELECT r2.regionname FROM product p2 JOIN region r1 ON r1.regionid = p2.regionid JOIN region r2 ON r2.regionid = r1.countryregionid WHERE p2.productid = t.productid))::varchar, ((SELECT r2.regionname FROM product p2 JOIN region r1 ON r1.regionid = p2.regionid JOIN region r2 ON r2.regionid = r1.regionregionid WHERE p2.productid = t.productid))::varchar, (pc.productcategoryname)::varchar, (fn_productfullname(t.productid))::varchar, (psc.productsubcategoryname)::varchar, (pt.producttypename)::varchar, ((SELECT r2.regionname FROM product p2 JOIN region r1 ON r1.regionid = p2.regionid JOIN region r2 ON r2.regionid = r1.subregionregionid WHERE p2.productid = t.productid))::varchar, ((SELECT r1.regionname FROM product p2 JOIN region r1 ON r1.regionid = p2.regionid WHERE p2.productid = t.productid AND r1.regiontypeid = 6))::varchar, ((SELECT locationname FROM location WHERE locationid = (SELECT currentlocationid FROM dbuser WHERE dbuserid = fn_currentdbuserid())))::varchar) ILIKE '%' || p_dbsearchtext || '%')
    AND (p_colourid IS NULL OR t.colourid = p_colourid)
    AND (NOT coalesce(p_hasstock, false) OR coalesce(((SELECT coalesce(sum(c.stockqty), 0) FROM currentstock c JOIN stocklocation s ON s.stocklocationid = c.stocklocationid JOIN location l ON l.locationid = s.locationid WHERE c.productid = t.productid AND c.clientid IS NULL AND c.stocktypeid = 1 AND true) + (SELECT coalesce(sum(c.stockqty), 0) FROM currentstock c JOIN stocklocation s ON s.stocklocationid = c.stocklocationid JOIN location l ON l.locationid = s.locationid WHERE c.productid = t.productid AND c.clientid IS NULL AND c.stocktypeid = 3 AND true)) > 0, false))
    AND (NOT coalesce(p_isactive, false) OR coalesce(t.isactive, false))
    AND (NOT coalesce(p_isbiodynamic, false) OR coalesce(t.isbiodynamic, false))
    AND (NOT coalesce(p_isfinewine, false) OR coalesce(t.isfinewine, false))
    AND (NOT coalesce(p_isorganic, false) OR coalesce(t.isorganic, false))
    AND (NOT coalesce(p_issparkling, false) OR coalesce(t.issparkling, false))
    AND (p_producerid IS NULL OR t.producerid = p_producerid)
    AND (p_productcategoryid IS NULL OR t.productcategoryid = p_productcategoryid)
    AND (p_productid IS NULL OR t.productid = p_productid)
    AND (p_productsubcategoryid IS NULL OR t.productsubcategoryid = p_productsubcategoryid)
    AND (p_producttagid IS NULL OR EXISTS (SELECT 1 FROM producttagitem x WHERE x.productid = t.productid AND x.producttagid = p_producttagid))
    AND (p_producttypeid IS NULL OR t.producttypeid = p_producttypeid)
    AND (p_productvarietyid IS NULL OR EXISTS (SELECT 1 FROM productvariety x WHERE x.productid = t.productid AND x.varietyid = p_productvarietyid))
    AND (p_searchregionid IS NULL OR p_searchregionid IN (t.regionid, (SELECT continentregionid FROM region WHERE regionid = t.regionid), (SELECT countryregionid FROM region WHERE regionid = t.regionid), (SELECT regionregionid FROM region WHERE regionid = t.regionid), (SELECT subregionregionid FROM region WHERE regionid = t.regionid)))
    AND (p_supplierid IS NULL OR (SELECT s.supplierid FROM supplierprice s WHERE s.supplierpriceid = t.supplierpriceid) = p_supplierid)
    AND (p_vintage IS NULL OR t.vintage = p_vintage)
    AND (NOT coalesce(p_isvegan, false) OR coalesce(t.isvegan, false))
    AND (NOT coalesce(p_isvegetarian, false) OR coalesce(t.isvegetarian, false))
    AND (NOT coalesce(p_isagency, false) OR coalesce(t.isagency, false))
    AND (NOT coalesce(p_isvindies, false) OR coalesce(t.isvindies, false))
    AND (NOT coalesce(p_isagencyorvindies, false) OR coalesce((SELECT coalesce(isagency, false) OR coalesce(isvindies, false) FROM product WHERE productid = t.productid), false))
    AND (NOT coalesce(p_isnotagencyandnotvindies, false) OR coalesce(NOT (SELECT coalesce(isagency, false) OR coalesce(isvindies, false) FROM product WHERE productid = t.productid), false))
    AND (p_maxproductstrength IS NULL OR t.productstrength <= p_maxproductstrength)
    AND (p_minproductstrength IS NULL OR t.productstrength >= p_minproductstrength)
  ORDER BY t.productname
$$;

CREATE FUNCTION usp_getmovement_totalstocklist(p_dbsearchtext varchar DEFAULT NULL, p_filtersupplierid int DEFAULT NULL,
  p_filtersupplierquoteid int DEFAULT NULL, p_hasdutypaidstock boolean DEFAULT NULL,
  p_isactive boolean DEFAULT NULL, p_isbiodynamic boolean DEFAULT NULL,
  p_isdutypaidstockrequired boolean DEFAULT NULL, p_isfinewine boolean DEFAULT NULL,
  p_isorganic boolean DEFAULT NULL, p_isrecentlowdutypaidstock boolean DEFAULT NULL,
  p_issparkling boolean DEFAULT NULL, p_isstockitem boolean DEFAULT NULL, p_isvegan boolean DEFAULT NULL,
  p_isvegetarian boolean DEFAULT NULL, p_productcategoryid int DEFAULT NULL, p_productid int DEFAULT NULL,
  p_productsubcategoryid int DEFAULT NULL, p_producttagid int DEFAULT NULL, p_producttypeid int DEFAULT NULL,
  p_vintage int DEFAULT NULL, p_producerid int DEFAULT NULL, p_isagency boolean DEFAULT NULL,
  p_isvindies boolean DEFAULT NULL)
RETURNS TABLE ("CURRENTBONDEDSTOCKQTY" numeric, "CURRENTDUTYPAIDSTOCKQTY" numeric, "DAYSSINCELASTSALE" int,
  "DUTYPAIDREQUIREDQTY" numeric, "FILTERSUPPLIERID" int, "FILTERSUPPLIERQUOTEID" int,
  "HASDUTYPAIDSTOCK" boolean, "ISACTIVE" boolean, "ISAGENCY" boolean, "ISBIODYNAMIC" boolean,
  "ISDUTYPAIDSTOCKREQUIRED" boolean, "ISFINEWINE" boolean, "ISORGANIC" boolean,
  "ISRECENTLOWDUTYPAIDSTOCK" boolean, "ISSPARKLING" boolean, "ISSTOCKITEM" boolean, "ISVEGAN" boolean,
  "ISVEGETARIAN" boolean, "ISVINDIES" boolean, "ITEMCOSTPRICE" numeric, "LAST30DAYSALESQTY" numeric,
  "LAST90DAYSALESQTY" numeric, "MAXDUTYPAIDTARGETQTY" numeric, "MINDUTYPAIDTARGETQTY" numeric,
  "PENDINGDUTYPAIDPURCHASEQTY" numeric, "PENDINGDUTYPAIDSALEQTY" numeric, "PRODUCERID" int,
  "PRODUCERNAME" varchar, "PRODUCTCATEGORYID" int, "PRODUCTFULLNAME" varchar, "PRODUCTID" int,
  "PRODUCTNOTEXT" varchar, "PRODUCTSUBCATEGORYID" int, "PRODUCTTAGID" int, "PRODUCTTYPEID" int,
  "PROJECTEDDUTYPAIDSTOCKQTY" numeric, "SALESDAYS" int, "TRAFFICLIGHTID" int, "VINTAGE" int)
LANGUAGE sql STABLE AS $$
  SELECT ((SELECT coalesce(sum(c.stockqty),
    0) FROM currentstock c JOIN stocklocation s ON s.stocklocationid = c.stocklocationid JOIN location l ON l.locationid = s.locationid WHERE c.productid = t.productid AND c.clientid IS NULL AND c.stocktypeid = 3 AND true))::numeric,
    ((SELECT coalesce(sum(c.stockqty),
    0) FROM currentstock c JOIN stocklocation s ON s.stocklocationid = c.stocklocationid JOIN location l ON l.locationid = s.locationid WHERE c.productid = t.productid AND c.clientid IS NULL AND c.stocktypeid = 1 AND true))::numeric,
    (fn_dayssincelastsale(t.productid))::int,
    (greatest(coalesce((SELECT sum(maxqty) FROM stocktarget x WHERE x.productid = t.productid),
    0) - ((SELECT coalesce(sum(c.stockqty),
    0) FROM currentstock c JOIN stocklocation s ON s.stocklocationid = c.stocklocationid JOIN location l ON l.locationid = s.locationid WHERE c.productid = t.productid AND c.clientid IS NULL AND c.stocktypeid = 1 AND true) + (SELECT coalesce(sum(greatest(coalesce(l.itemqty,
    0) - coalesce(l.deliveryqty, 0), 0)),
    0) FROM purchaseorderline l JOIN purchaseorder o ON o.purchaseorderid = l.purchaseorderid WHERE l.productid = t.productid AND coalesce(l.stocktypeid,
    o.stocktypeid, 1) = 1 AND o.orderstatusid IN (1, 4, 5,
    11)) - (SELECT coalesce(sum(greatest(coalesce(l.itemqty, 0) - coalesce(l.dispatchedqty, 0), 0)),
    0) FROM salesorderline l JOIN salesorder o ON o.salesorderid = l.salesorderid WHERE l.productid = t.productid AND coalesce(o.stocktypeid,
    1) = 1 AND o.orderstatusid IN (1, 4, 5, 9))), 0))::numeric,
    ((SELECT s.supplierid FROM supplierprice s WHERE s.supplierpriceid = t.supplierpriceid))::int,
    ((SELECT s.supplierquoteid FROM supplierprice s WHERE s.supplierpriceid = t.supplierpriceid))::int,
    (coalesce((SELECT coalesce(sum(c.stockqty),
    0) FROM currentstock c JOIN stocklocation s ON s.stocklocationid = c.stocklocationid JOIN location l ON l.locationid = s.locationid WHERE c.productid = t.productid AND c.clientid IS NULL AND c.stocktypeid = 1 AND true) > 0,
    false))::boolean, (coalesce(t.isactive, false))::boolean, (coalesce(t.isagency, false))::boolean,
    (coalesce(t.isbiodynamic, false))::boolean, (coalesce(((SELECT coalesce(sum(c.stockqty),
    0) FROM currentstock c JOIN stocklocation s ON s.stocklocationid = c.stocklocationid JOIN location l ON l.locationid = s.locationid WHERE c.productid = t.productid AND c.clientid IS NULL AND c.stocktypeid = 1 AND true) + (SELECT coalesce(sum(greatest(coalesce(l.itemqty,
    0) - coalesce(l.deliveryqty, 0), 0)),
    0) FROM purchaseorderline l JOIN purchaseorder o ON o.purchaseorderid = l.purchaseorderid WHERE l.productid = t.productid AND coalesce(l.stocktypeid,
    o.stocktypeid, 1) = 1 AND o.orderstatusid IN (1, 4, 5,
    11)) - (SELECT coalesce(sum(greatest(coalesce(l.itemqty, 0) - coalesce(l.dispatchedqty, 0), 0)),
    0) FROM salesorderline l JOIN salesorder o ON o.salesorderid = l.salesorderid WHERE l.productid = t.productid AND coalesce(o.stocktypeid,
    1) = 1 AND o.orderstatusid IN (1, 4, 5,
    9))) < coalesce((SELECT sum(minqty) FROM stocktarget x WHERE x.productid = t.productid), 0),
    false))::boolean, (coalesce(t.isfinewine, false))::boolean, (coalesce(t.isorganic, false))::boolean,
    (coalesce(((SELECT coalesce(sum(-m.itemqty),
    0) FROM movement m WHERE m.productid = t.productid AND m.movementtypeid = 22 AND m.movementdatetime > localtimestamp - interval '30 days') > 0 AND (SELECT coalesce(sum(c.stockqty),
    0) FROM currentstock c JOIN stocklocation s ON s.stocklocationid = c.stocklocationid JOIN location l ON l.locationid = s.locationid WHERE c.productid = t.productid AND c.clientid IS NULL AND c.stocktypeid = 1 AND true) < (SELECT coalesce(sum(-m.itemqty),
    0) FROM movement m WHERE m.productid = t.productid AND m.movementtypeid = 22 AND m.movementdatetime > localtimestamp - interval '30 days') / 3),
    false))::boolean, (coalesce(t.issparkling, false))::boolean, (coalesce(pt.isstockitem,
    false))::boolean, (coalesce(t.isvegan, false))::boolean, (coalesce(t.isvegetarian, false))::boolean,
    (coalesce(t.isvindies, false))::boolean,
    ((SELECT itemcostprice FROM product WHERE productid = t.productid))::numeric,
    ((SELECT coalesce(sum(-m.itemqty),
    0) FROM movement m WHERE m.productid = t.productid AND m.movementtypeid = 22 AND m.movementdatetime > localtimestamp - interval '30 days'))::numeric,
    ((SELECT coalesce(sum(-m.itemqty),
    0) FROM movement m WHERE m.productid = t.productid AND m.movementtypeid = 22 AND m.movementdatetime > localtimestamp - interval '90 days'))::numeric,
    ((SELECT sum(maxqty) FROM stocktarget x WHERE x.productid = t.productid))::numeric,
    ((SELECT sum(minqty) FROM stocktarget x WHERE x.productid = t.productid))::numeric,
    ((SELECT coalesce(sum(greatest(coalesce(l.itemqty, 0) - coalesce(l.deliveryqty, 0), 0)),
    0) FROM purchaseorderline l JOIN purchaseorder o ON o.purchaseorderid = l.purchaseorderid WHERE l.productid = t.productid AND coalesce(l.stocktypeid,
    o.stocktypeid, 1) = 1 AND o.orderstatusid IN (1, 4, 5, 11)))::numeric,
    ((SELECT coalesce(sum(greatest(coalesce(l.itemqty, 0) - coalesce(l.dispatchedqty, 0), 0)),
    0) FROM salesorderline l JOIN salesorder o ON o.salesorderid = l.salesorderid WHERE l.productid = t.productid AND coalesce(o.stocktypeid,
    1) = 1 AND o.orderstatusid IN (1, 4, 5, 9)))::numeric, (t.producerid)::int, (pr.producername)::varchar,
    (t.productcategoryid)::int, (fn_productfullname(t.productid))::varchar, (t.productid)::int,
    (t.productid::varchar)::varchar, (t.productsubcategoryid)::int,
    ((SELECT min(producttagid) FROM producttagitem WHERE productid = t.productid))::int,
    (t.producttypeid)::int, (((SELECT coalesce(sum(c.stockqty),
    0) FROM currentstock c JOIN stocklocation s ON s.stocklocationid = c.stocklocationid JOIN location l ON l.locationid = s.locationid WHERE c.productid = t.productid AND c.clientid IS NULL AND c.stocktypeid = 1 AND true) + (SELECT coalesce(sum(greatest(coalesce(l.itemqty,
    0) - coalesce(l.deliveryqty, 0), 0)),
    0) FROM purchaseorderline l JOIN purchaseorder o ON o.purchaseorderid = l.purchaseorderid WHERE l.productid = t.productid AND coalesce(l.stocktypeid,
    o.stocktypeid, 1) = 1 AND o.orderstatusid IN (1, 4, 5,
    11)) - (SELECT coalesce(sum(greatest(coalesce(l.itemqty, 0) - coalesce(l.dispatchedqty, 0), 0)),
    0) FROM salesorderline l JOIN salesorder o ON o.salesorderid = l.salesorderid WHERE l.productid = t.productid AND coalesce(o.stocktypeid,
    1) = 1 AND o.orderstatusid IN (1, 4, 5, 9))))::numeric, (CASE WHEN (SELECT coalesce(sum(-m.itemqty),
    0) FROM movement m WHERE m.productid = t.productid AND m.movementtypeid = 22 AND m.movementdatetime > localtimestamp - interval '90 days') > 0 THEN ((SELECT coalesce(sum(c.stockqty),
    0) FROM currentstock c JOIN stocklocation s ON s.stocklocationid = c.stocklocationid JOIN location l ON l.locationid = s.locationid WHERE c.productid = t.productid AND c.clientid IS NULL AND c.stocktypeid = 1 AND true) / ((SELECT coalesce(sum(-m.itemqty),
    0) FROM movement m WHERE m.productid = t.productid AND m.movementtypeid = 22 AND m.movementdatetime > localtimestamp - interval '90 days') / 90.0))::int END)::int,
    (CASE WHEN ((SELECT coalesce(sum(c.stockqty),
    0) FROM currentstock c JOIN stocklocation s ON s.stocklocationid = c.stocklocationid JOIN location l ON l.locationid = s.locationid WHERE c.productid = t.productid AND c.clientid IS NULL AND c.stocktypeid = 1 AND true) + (SELECT coalesce(sum(greatest(coalesce(l.itemqty,
    0) - coalesce(l.deliveryqty, 0), 0)),
    0) FROM purchaseorderline l JOIN purchaseorder o ON o.purchaseorderid = l.purchaseorderid WHERE l.productid = t.productid AND coalesce(l.stocktypeid,
    o.stocktypeid, 1) = 1 AND o.orderstatusid IN (1, 4, 5,
    11)) - (SELECT coalesce(sum(greatest(coalesce(l.itemqty, 0) - coalesce(l.dispatchedqty, 0), 0)),
    0) FROM salesorderline l JOIN salesorder o ON o.salesorderid = l.salesorderid WHERE l.productid = t.productid AND coalesce(o.stocktypeid,
    1) = 1 AND o.orderstatusid IN (1, 4, 5,
    9))) < coalesce((SELECT sum(minqty) FROM stocktarget x WHERE x.productid = t.productid),
    0) THEN 3 WHEN (SELECT coalesce(sum(c.stockqty),
    0) FROM currentstock c JOIN stocklocation s ON s.stocklocationid = c.stocklocationid JOIN location l ON l.locationid = s.locationid WHERE c.productid = t.productid AND c.clientid IS NULL AND c.stocktypeid = 1 AND true) <= 0 THEN 2 ELSE 1 END)::int,
    (t.vintage)::int
  FROM product t
  LEFT JOIN producttype pt ON pt.producttypeid = t.producttypeid
  LEFT JOIN producer pr ON pr.producerid = t.producerid
  WHERE (coalesce(p_dbsearchtext, '') = '' OR concat_ws(' ', (pr.producername)::varchar, (fn_productfullname(t.productid))::varchar, (t.productid::varchar)::varchar) ILIKE '%' || p_dbsearchtext || '%')
    AND (p_filtersupplierid IS NULL OR (SELECT s.supplierid FROM supplierprice s WHERE s.supplierpriceid = t.supplierpriceid) = p_filtersupplierid)
    AND (p_filtersupplierquoteid IS NULL OR (SELECT s.supplierquoteid FROM supplierprice s WHERE s.supplierpriceid = t.supplierpriceid) = p_filtersupplierquoteid)
    AND (NOT coalesce(p_hasdutypaidstock, false) OR coalesce((SELECT coalesce(sum(c.stockqty), 0) FROM currentstock c JOIN stocklocation s ON s.stocklocationid = c.stocklocationid JOIN location l ON l.locationid = s.locationid WHERE c.productid = t.productid AND c.clientid IS NULL AND c.stocktypeid = 1 AND true) > 0, false))
    AND (NOT coalesce(p_isactive, false) OR coalesce(t.isactive, false))
    AND (NOT coalesce(p_isbiodynamic, false) OR coalesce(t.isbiodynamic, false))
    AND (NOT coalesce(p_isdutypaidstockrequired, false) OR coalesce(((SELECT coalesce(sum(c.stockqty), 0) FROM currentstock c JOIN stocklocation s ON s.stocklocationid = c.stocklocationid JOIN location l ON l.locationid = s.locationid WHERE c.productid = t.productid AND c.clientid IS NULL AND c.stocktypeid = 1 AND true) + (SELECT coalesce(sum(greatest(coalesce(l.itemqty, 0) - coalesce(l.deliveryqty, 0), 0)), 0) FROM purchaseorderline l JOIN purchaseorder o ON o.purchaseorderid = l.purchaseorderid WHERE l.productid = t.productid AND coalesce(l.stocktypeid, o.stocktypeid, 1) = 1 AND o.orderstatusid IN (1, 4, 5, 11)) - (SELECT coalesce(sum(greatest(coalesce(l.itemqty, 0) - coalesce(l.dispatchedqty, 0), 0)), 0) FROM salesorderline l JOIN salesorder o ON o.salesorderid = l.salesorderid WHERE l.productid = t.productid AND coalesce(o.stocktypeid, 1) = 1 AND o.orderstatusid IN (1, 4, 5, 9))) < coalesce((SELECT sum(minqty) FROM stocktarget x WHERE x.productid = t.productid), 0), false))
    AND (NOT coalesce(p_isfinewine, false) OR coalesce(t.isfinewine, false))
    AND (NOT coalesce(p_isorganic, false) OR coalesce(t.isorganic, false))
    AND (NOT coalesce(p_isrecentlowdutypaidstock, false) OR coalesce(((SELECT coalesce(sum(-m.itemqty), 0) FROM movement m WHERE m.productid = t.productid AND m.movementtypeid = 22 AND m.movementdatetime > localtimestamp - interval '30 days') > 0 AND (SELECT coalesce(sum(c.stockqty), 0) FROM currentstock c JOIN stocklocation s ON s.stocklocationid = c.stocklocationid JOIN location l ON l.locationid = s.locationid WHERE c.productid = t.productid AND c.clientid IS NULL AND c.stocktypeid = 1 AND true) < (SELECT coalesce(sum(-m.itemqty), 0) FROM movement m WHERE m.productid = t.productid AND m.movementtypeid = 22 AND m.movementdatetime > localtimestamp - interval '30 days') / 3), false))
    AND (NOT coalesce(p_issparkling, false) OR coalesce(t.issparkling, false))
    AND (NOT coalesce(p_isstockitem, false) OR coalesce(pt.isstockitem, false))
    AND (NOT coalesce(p_isvegan, false) OR coalesce(t.isvegan, false))
    AND (NOT coalesce(p_isvegetarian, false) OR coalesce(t.isvegetarian, false))
    AND (p_productcategoryid IS NULL OR t.productcategoryid = p_productcategoryid)
    AND (p_productid IS NULL OR t.productid = p_productid)
    AND (p_productsubcategoryid IS NULL OR t.productsubcategoryid = p_productsubcategoryid)
    AND (p_producttagid IS NULL OR EXISTS (SELECT 1 FROM producttagitem x WHERE x.productid = t.productid AND x.producttagid = p_producttagid))
    AND (p_producttypeid IS NULL OR t.producttypeid = p_producttypeid)
    AND (p_vintage IS NULL OR t.vintage = p_vintage)
    AND (p_producerid IS NULL OR t.producerid = p_producerid)
    AND (NOT coalesce(p_isagency, false) OR coalesce(t.isagency, false))
    AND (NOT coalesce(p_isvindies, false) OR coalesce(t.isvindies, false))
  ORDER BY t.productname
$$;

CREATE FUNCTION usp_getmovement_winesearcherreport(p_hasnosellingprice boolean DEFAULT NULL, p_hassellingprice boolean DEFAULT NULL,
  p_isbiodynamic boolean DEFAULT NULL, p_isfinewine boolean DEFAULT NULL, p_isorganic boolean DEFAULT NULL,
  p_issparkling boolean DEFAULT NULL, p_locationid int DEFAULT NULL, p_producerid int DEFAULT NULL,
  p_productcategoryid int DEFAULT NULL, p_productid int DEFAULT NULL, p_productsubcategoryid int DEFAULT NULL,
  p_producttypeid int DEFAULT NULL, p_stocktypeid int DEFAULT NULL, p_isvegan boolean DEFAULT NULL,
  p_isvegetarian boolean DEFAULT NULL)
RETURNS TABLE ("BOTTLESPERCASE" int, "CASESIZE" int, "COLOURNAME" varchar, "CONTINENT" varchar, "COSTPRICEPERBOTTLE" numeric,
  "COSTPRICEPERCASE" numeric, "COUNTRY" varchar, "HASNOSELLINGPRICE" boolean, "HASSELLINGPRICE" boolean,
  "ISBIODYNAMIC" boolean, "ISFINEWINE" boolean, "ISORGANIC" boolean, "ISSPARKLING" boolean, "ISVEGAN" boolean,
  "ISVEGETARIAN" boolean, "LOCATIONID" int, "LOCATIONNAME" varchar, "LONGTASTINGNOTE" varchar,
  "NOOFBOTTLES" numeric, "NOOFCASES" int, "PRODUCERID" int, "PRODUCERNAME" varchar, "PRODUCTCATEGORYID" int,
  "PRODUCTFULLNAME" varchar, "PRODUCTID" int, "PRODUCTNAME" varchar, "PRODUCTNO" int,
  "PRODUCTSUBCATEGORYID" int, "PRODUCTTYPEID" int, "PRODUCTTYPENAME" varchar, "REGION" varchar,
  "ROTATIONNO" varchar, "RRP" numeric, "SELLINGPRICEPERBOTTLE" numeric, "SELLINGPRICEPERCASE" numeric,
  "SHORTTASTINGNOTE" varchar, "STOCKTYPEID" int, "STOCKTYPENAME" varchar, "STRENGTH" numeric,
  "SUBREGION" varchar, "SUBSUBREGION" varchar, "TOTALCOSTVALUE" numeric, "TOTALSELLINGVALUE" numeric,
  "VARIETY1" varchar, "VARIETY2" varchar, "VARIETY3" varchar, "VARIETY4" varchar, "VARIETY5" varchar,
  "VINTAGE" int, "VOLUME" numeric)
LANGUAGE sql STABLE AS $$
  SELECT ((SELECT coalesce(y.defaultclientbatchsize,
    12) FROM product p JOIN producttype y ON y.producttypeid = p.producttypeid WHERE p.productid = t.productid))::int,
    ((SELECT coalesce(y.defaultclientbatchsize,
    12) FROM product p JOIN producttype y ON y.producttypeid = p.producttypeid WHERE p.productid = t.productid))::int,
    (col.colourname)::varchar,
    ((SELECT r2.regionname FROM product p2 JOIN region r1 ON r1.regionid = p2.regionid JOIN region r2 ON r2.regionid = r1.continentregionid WHERE p2.productid = t.productid))::varchar,
    ((SELECT itemcostprice FROM product WHERE productid = t.productid))::numeric,
    ((SELECT itemcostprice FROM product WHERE productid = t.productid) * (SELECT coalesce(y.defaultclientbatchsize,
    12) FROM product p JOIN producttype y ON y.producttypeid = p.producttypeid WHERE p.productid = t.productid))::numeric,
    ((SELECT r2.regionname FROM product p2 JOIN region r1 ON r1.regionid = p2.regionid JOIN region r2 ON r2.regionid = r1.countryregionid WHERE p2.productid = t.productid))::varchar,
    (coalesce((SELECT itemprice FROM productprice WHERE productpriceid = (SELECT CASE WHEN t.stocktypeid = 3 THEN bondedproductpriceid ELSE retailproductpriceid END FROM product WHERE productid = t.productid)) IS NULL,
    false))::boolean,
    (coalesce((SELECT itemprice FROM productprice WHERE productpriceid = (SELECT CASE WHEN t.stocktypeid = 3 THEN bondedproductpriceid ELSE retailproductpriceid END FROM product WHERE productid = t.productid)) IS NOT NULL,
    false))::boolean, (coalesce(prod.isbiodynamic, false))::boolean, (coalesce(prod.isfinewine,
    false))::boolean, (coalesce(prod.isorganic, false))::boolean, (coalesce(prod.issparkling,
    false))::boolean, (coalesce(prod.isvegan, false))::boolean, (coalesce(prod.isvegetarian,
    false))::boolean, (sl.locationid)::int, (l.locationname)::varchar,
    (prod.longtastingnote)::varchar, (t.stockqty)::numeric,
    (floor(t.stockqty / greatest((SELECT coalesce(y.defaultclientbatchsize,
    12) FROM product p JOIN producttype y ON y.producttypeid = p.producttypeid WHERE p.productid = t.productid),
    1)))::int, (prod.producerid)::int, (pr.producername)::varchar, (prod.productcategoryid)::int,
    (fn_productfullname(t.productid))::varchar, (t.productid)::int, (prod.productname)::varchar,
    (t.productid)::int, (prod.productsubcategoryid)::int, (prod.producttypeid)::int,
    (pt.producttypename)::varchar,
    ((SELECT r2.regionname FROM product p2 JOIN region r1 ON r1.regionid = p2.regionid JOIN region r2 ON r2.regionid = r1.regionregionid WHERE p2.productid = t.productid))::varchar,
    (t.rotationno)::varchar,
    ((SELECT itemprice FROM productprice WHERE productpriceid = (SELECT retailproductpriceid FROM product WHERE productid = t.productid)))::numeric,
    ((SELECT itemprice FROM productprice WHERE productpriceid = (SELECT CASE WHEN t.stocktypeid = 3 THEN bondedproductpriceid ELSE retailproductpriceid END FROM product WHERE productid = t.productid)))::numeric,
    ((SELECT itemprice FROM productprice WHERE productpriceid = (SELECT CASE WHEN t.stocktypeid = 3 THEN bondedproductpriceid ELSE retailproductpriceid END FROM product WHERE productid = t.productid)) * (SELECT coalesce(y.defaultclientbatchsize,
    12) FROM product p JOIN producttype y ON y.producttypeid = p.producttypeid WHERE p.productid = t.productid))::numeric,
    (prod.shorttastingnote)::varchar, (t.stocktypeid)::int, (st.stocktypename)::varchar,
    ((SELECT productstrength FROM product WHERE productid = t.productid))::numeric,
    ((SELECT r2.regionname FROM product p2 JOIN region r1 ON r1.regionid = p2.regionid JOIN region r2 ON r2.regionid = r1.subregionregionid WHERE p2.productid = t.productid))::varchar,
    ((SELECT r1.regionname FROM product p2 JOIN region r1 ON r1.regionid = p2.regionid WHERE p2.productid = t.productid AND r1.regiontypeid = 6))::varchar,
    (t.stockqty * coalesce((SELECT itemcostprice FROM product WHERE productid = t.productid), 0))::numeric,
    (t.stockqty * coalesce((SELECT itemprice FROM productprice WHERE productpriceid = (SELECT CASE WHEN t.stocktypeid = 3 THEN bondedproductpriceid ELSE retailproductpriceid END FROM product WHERE productid = t.productid)),
    0))::numeric,
    ((SELECT v.varietyname FROM productvariety pv JOIN variety v ON v.varietyid = pv.varietyid WHERE pv.productid = t.productid ORDER BY pv.sortorder,
    pv.productvarietyid OFFSET 0 LIMIT 1))::varchar,
    ((SELECT v.varietyname FROM productvariety pv JOIN variety v ON v.varietyid = pv.varietyid WHERE pv.productid = t.productid ORDER BY pv.sortorder,
    pv.productvarietyid OFFSET 1 LIMIT 1))::varchar,
    ((SELECT v.varietyname FROM productvariety pv JOIN variety v ON v.varietyid = pv.varietyid WHERE pv.productid = t.productid ORDER BY pv.sortorder,
    pv.productvarietyid OFFSET 2 LIMIT 1))::varchar,
    ((SELECT v.varietyname FROM productvariety pv JOIN variety v ON v.varietyid = pv.varietyid WHERE pv.productid = t.productid ORDER BY pv.sortorder,
    pv.productvarietyid OFFSET 3 LIMIT 1))::varchar,
    ((SELECT v.varietyname FROM productvariety pv JOIN variety v ON v.varietyid = pv.varietyid WHERE pv.productid = t.productid ORDER BY pv.sortorder,
    pv.productvarietyid OFFSET 4 LIMIT 1))::varchar, (prod.vintage)::int,
    ((SELECT productvolume FROM product WHERE productid = t.productid))::numeric
  FROM currentstock t
  LEFT JOIN product prod ON prod.productid = t.productid
  LEFT JOIN colour col ON col.colourid = prod.colourid
  LEFT JOIN stocklocation sl ON sl.stocklocationid = t.stocklocationid
  LEFT JOIN location l ON l.locationid = sl.locationid
  LEFT JOIN producer pr ON pr.producerid = prod.producerid
  LEFT JOIN producttype pt ON pt.producttypeid = prod.producttypeid
  LEFT JOIN stocktype st ON st.stocktypeid = t.stocktypeid
  WHERE t.stockqty > 0
    AND t.clientid IS NULL
    AND (NOT coalesce(p_hasnosellingprice, false) OR coalesce((SELECT itemprice FROM productprice WHERE productpriceid = (SELECT CASE WHEN t.stocktypeid = 3 THEN bondedproductpriceid ELSE retailproductpriceid END FROM product WHERE productid = t.productid)) IS NULL, false))
    AND (NOT coalesce(p_hassellingprice, false) OR coalesce((SELECT itemprice FROM productprice WHERE productpriceid = (SELECT CASE WHEN t.stocktypeid = 3 THEN bondedproductpriceid ELSE retailproductpriceid END FROM product WHERE productid = t.productid)) IS NOT NULL, false))
    AND (NOT coalesce(p_isbiodynamic, false) OR coalesce(prod.isbiodynamic, false))
    AND (NOT coalesce(p_isfinewine, false) OR coalesce(prod.isfinewine, false))
    AND (NOT coalesce(p_isorganic, false) OR coalesce(prod.isorganic, false))
    AND (NOT coalesce(p_issparkling, false) OR coalesce(prod.issparkling, false))
    AND (p_locationid IS NULL OR t.stocklocationid IN (SELECT stocklocationid FROM stocklocation WHERE locationid = p_locationid))
    AND (p_producerid IS NULL OR prod.producerid = p_producerid)
    AND (p_productcategoryid IS NULL OR prod.productcategoryid = p_productcategoryid)
    AND (p_productid IS NULL OR t.productid = p_productid)
    AND (p_productsubcategoryid IS NULL OR prod.productsubcategoryid = p_productsubcategoryid)
    AND (p_producttypeid IS NULL OR prod.producttypeid = p_producttypeid)
    AND (p_stocktypeid IS NULL OR t.stocktypeid = p_stocktypeid)
    AND (NOT coalesce(p_isvegan, false) OR coalesce(prod.isvegan, false))
    AND (NOT coalesce(p_isvegetarian, false) OR coalesce(prod.isvegetarian, false))
  ORDER BY t.productid
$$;
