-- Sage 50 link (Jobs SageExport, SageImport, SageQuickSync through Sage/SageHelper.vb): the import tables
-- hold what Sage has (customers, suppliers, posted transactions); the export staging tables hold the
-- accounts and transactions still to send, rebuilt by the PopulateExport procedures from the business data
-- less what Sage already has, with the error of a row Sage refused.

-- Sage account references of clients and suppliers.
CREATE OR REPLACE FUNCTION fn_sage_clientref(p_clientid int) RETURNS varchar
LANGUAGE sql STABLE AS $$
  SELECT coalesce(nullif(sageref, ''), 'C' || lpad(clientid::text, 7, '0'))::varchar FROM client WHERE clientid = p_clientid
$$;

CREATE OR REPLACE FUNCTION fn_sage_supplierref(p_supplierid int) RETURNS varchar
LANGUAGE sql IMMUTABLE AS $$ SELECT ('S' || lpad(p_supplierid::text, 7, '0'))::varchar $$;

-- Import tables (filled from Sage) ---------------------------------------------------------------

CREATE FUNCTION usp_processsage_importcleartables()
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  DELETE FROM sage_importcustomer;
  DELETE FROM sage_importsupplier;
  DELETE FROM sage_importtransaction;
  RAISE NOTICE 'Sage import tables cleared';
END $$;

CREATE FUNCTION usp_savesage_importcustomer(p_account_ref varchar DEFAULT NULL, p_address_1 varchar DEFAULT NULL,
  p_address_2 varchar DEFAULT NULL, p_address_3 varchar DEFAULT NULL, p_address_4 varchar DEFAULT NULL,
  p_address_5 varchar DEFAULT NULL, p_bank_account_name varchar DEFAULT NULL, p_bank_account_number varchar DEFAULT NULL,
  p_bank_address_1 varchar DEFAULT NULL, p_bank_name varchar DEFAULT NULL, p_bank_sort_code varchar DEFAULT NULL,
  p_contact_name varchar DEFAULT NULL, p_country_code varchar DEFAULT NULL, p_credit_limit float8 DEFAULT NULL,
  p_currency smallint DEFAULT NULL, p_def_nom_code varchar DEFAULT NULL, p_def_tax_code varchar DEFAULT NULL,
  p_dept_number smallint DEFAULT NULL, p_fax varchar DEFAULT NULL, p_name varchar DEFAULT NULL,
  p_telephone varchar DEFAULT NULL, p_telephone_2 varchar DEFAULT NULL, p_terms_agreed_flag smallint DEFAULT NULL,
  p_vat_reg_number varchar DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  DELETE FROM sage_importcustomer WHERE account_ref = p_account_ref;
  INSERT INTO sage_importcustomer (account_ref, address_1, address_2, address_3, address_4, address_5, bank_account_name,
    bank_account_number, bank_address_1, bank_name, bank_sort_code, contact_name, country_code, credit_limit, currency,
    def_nom_code, def_tax_code, dept_number, fax, name, telephone, telephone_2, terms_agreed_flag, vat_reg_number)
  VALUES (p_account_ref, p_address_1, p_address_2, p_address_3, p_address_4, p_address_5, p_bank_account_name,
    p_bank_account_number, p_bank_address_1, p_bank_name, p_bank_sort_code, p_contact_name, p_country_code, p_credit_limit,
    p_currency, p_def_nom_code, p_def_tax_code, p_dept_number, p_fax, p_name, p_telephone, p_telephone_2,
    p_terms_agreed_flag, p_vat_reg_number);
END $$;

CREATE FUNCTION usp_savesage_importsupplier(p_account_ref varchar DEFAULT NULL, p_address_1 varchar DEFAULT NULL,
  p_address_2 varchar DEFAULT NULL, p_address_3 varchar DEFAULT NULL, p_address_4 varchar DEFAULT NULL,
  p_address_5 varchar DEFAULT NULL, p_bank_account_name varchar DEFAULT NULL, p_bank_account_number varchar DEFAULT NULL,
  p_bank_address_1 varchar DEFAULT NULL, p_bank_name varchar DEFAULT NULL, p_bank_sort_code varchar DEFAULT NULL,
  p_contact_name varchar DEFAULT NULL, p_country_code varchar DEFAULT NULL, p_credit_limit float8 DEFAULT NULL,
  p_currency smallint DEFAULT NULL, p_def_nom_code varchar DEFAULT NULL, p_def_tax_code varchar DEFAULT NULL,
  p_dept_number smallint DEFAULT NULL, p_fax varchar DEFAULT NULL, p_name varchar DEFAULT NULL,
  p_telephone varchar DEFAULT NULL, p_telephone_2 varchar DEFAULT NULL, p_terms varchar DEFAULT NULL,
  p_terms_agreed_flag smallint DEFAULT NULL, p_vat_reg_number varchar DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  DELETE FROM sage_importsupplier WHERE account_ref = p_account_ref;
  INSERT INTO sage_importsupplier (account_ref, address_1, address_2, address_3, address_4, address_5, bank_account_name,
    bank_account_number, bank_address_1, bank_name, bank_sort_code, contact_name, country_code, credit_limit, currency,
    def_nom_code, def_tax_code, dept_number, fax, name, telephone, telephone_2, terms, terms_agreed_flag, vat_reg_number)
  VALUES (p_account_ref, p_address_1, p_address_2, p_address_3, p_address_4, p_address_5, p_bank_account_name,
    p_bank_account_number, p_bank_address_1, p_bank_name, p_bank_sort_code, p_contact_name, p_country_code, p_credit_limit,
    p_currency, p_def_nom_code, p_def_tax_code, p_dept_number, p_fax, p_name, p_telephone, p_telephone_2, p_terms,
    p_terms_agreed_flag, p_vat_reg_number);
END $$;

-- A transaction Sage accepted (the read-back of a post).
CREATE FUNCTION usp_savesage_importtransaction(p_account_ref varchar DEFAULT NULL, p_details varchar DEFAULT NULL,
  p_first_split int DEFAULT NULL, p_internal_ref varchar DEFAULT NULL, p_inv_ref varchar DEFAULT NULL,
  p_recordnumber int DEFAULT NULL, p_type int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  DELETE FROM sage_importtransaction WHERE recordnumber = p_recordnumber AND p_recordnumber IS NOT NULL;
  INSERT INTO sage_importtransaction (account_ref, details, first_split, internal_ref, inv_ref, recordnumber, type)
  VALUES (p_account_ref, p_details, p_first_split, p_internal_ref, p_inv_ref, p_recordnumber, p_type);
END $$;

-- After customers were sent: the accounts Sage accepted now stand in the import table as Sage has them,
-- and leave the export table; refused ones stay with their error.
CREATE OR REPLACE FUNCTION fn_sage_populateimportaccount(p_issupplier boolean)
RETURNS int LANGUAGE plpgsql AS $$
DECLARE n int;
BEGIN
  IF p_issupplier THEN
    DELETE FROM sage_importsupplier i USING sage_exportaccount e
    WHERE e.issupplier AND e.errortext IS NULL AND e.account_ref = i.account_ref;
    INSERT INTO sage_importsupplier (account_ref, name, address_1, address_2, address_3, address_4, address_5, contact_name,
      telephone, telephone_2, fax, terms, dept_number, def_tax_code, def_nom_code, vat_reg_number, currency, country_code,
      credit_limit, terms_agreed_flag, bank_name, bank_account_number, bank_sort_code, bank_address_1)
    SELECT account_ref, name, address_1, address_2, address_3, address_4, address_5, contact_name, telephone, telephone_2, fax,
      terms, dept_number, def_tax_code, def_nom_code, vat_reg_number, currency, country_code, credit_limit, terms_agreed_flag,
      bank_name, bank_account_number, bank_sort_code, bank_address_1
    FROM sage_exportaccount WHERE issupplier AND errortext IS NULL;
  ELSE
    DELETE FROM sage_importcustomer i USING sage_exportaccount e
    WHERE NOT e.issupplier AND e.errortext IS NULL AND e.account_ref = i.account_ref;
    INSERT INTO sage_importcustomer (account_ref, name, address_1, address_2, address_3, address_4, address_5, contact_name,
      telephone, telephone_2, fax, dept_number, def_tax_code, def_nom_code, vat_reg_number, currency, country_code,
      credit_limit, terms_agreed_flag)
    SELECT account_ref, name, address_1, address_2, address_3, address_4, address_5, contact_name, telephone, telephone_2, fax,
      dept_number, def_tax_code, def_nom_code, vat_reg_number, currency, country_code, credit_limit, terms_agreed_flag
    FROM sage_exportaccount WHERE NOT issupplier AND errortext IS NULL;
  END IF;
  GET DIAGNOSTICS n = ROW_COUNT;
  DELETE FROM sage_exportaccount WHERE issupplier = p_issupplier AND errortext IS NULL;
  RETURN n;
END $$;

CREATE FUNCTION usp_processsage_populateimportcustomer()
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  RAISE NOTICE '% customer(s) in the Sage import table', fn_sage_populateimportaccount(false);
END $$;

CREATE FUNCTION usp_processsage_populateimportsupplier()
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  RAISE NOTICE '% supplier(s) in the Sage import table', fn_sage_populateimportaccount(true);
END $$;

-- After posting: staged transactions of a category that Sage now has (same reference and type in the
-- import table) leave the export table.
CREATE OR REPLACE FUNCTION fn_sage_clearposted(p_category varchar)
RETURNS int LANGUAGE plpgsql AS $$
DECLARE n int;
BEGIN
  DELETE FROM sage_exporttransaction e USING sage_importtransaction i
  WHERE e.category = p_category AND i.inv_ref = e.inv_ref AND i.type = e.type
    AND coalesce(i.account_ref, '') = coalesce(e.account_ref, coalesce(i.account_ref, ''));
  GET DIAGNOSTICS n = ROW_COUNT;
  RETURN n;
END $$;

CREATE FUNCTION usp_processsage_populateimportsupplierinvoice()
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  RAISE NOTICE '% supplier invoice(s) posted to Sage', fn_sage_clearposted('SupplierInvoice');
END $$;

CREATE FUNCTION usp_processsage_populateimportjournal()
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  RAISE NOTICE '% journal(s) posted to Sage', fn_sage_clearposted('Journal');
END $$;

-- Export staging -------------------------------------------------------------------------------

-- Clients whose account Sage lacks or holds with other details ('Insert' or 'Update').
CREATE FUNCTION usp_processsage_populateexportcustomer()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE n int;
BEGIN
  DELETE FROM sage_exportaccount WHERE NOT issupplier;
  INSERT INTO sage_exportaccount (issupplier, sageaction, clientid, account_ref, name, address_1, address_2, address_3,
    address_4, address_5, contact_name, telephone, dept_number, def_tax_code, def_nom_code, vat_reg_number, currency,
    country_code, credit_limit, terms_agreed_flag)
  SELECT false, CASE WHEN i.account_ref IS NULL THEN 'Insert' ELSE 'Update' END, x.*
  FROM (SELECT c.clientid, fn_sage_clientref(c.clientid) AS account_ref, left(c.clientname, 60) AS name,
          a.address1, a.address2, a.town, a.county, a.postcode,
          (SELECT left(concat_ws(' ', k.firstname, k.lastname), 30) FROM contact k WHERE k.clientid = c.clientid
           ORDER BY k.isinvoicecontact DESC NULLS LAST, k.contactid LIMIT 1) AS contact_name,
          c.mainphone, 0::smallint, 'T1'::varchar, '4000'::varchar, c.vatno, 0::smallint, 'GB'::varchar,
          coalesce(c.creditlimit, 0)::float8, 1
        FROM client c
        LEFT JOIN LATERAL (SELECT * FROM address ad WHERE ad.clientid = c.clientid
                           ORDER BY ad.ismaininvoiceaddress DESC NULLS LAST, ad.addressid LIMIT 1) a ON true
        WHERE coalesce(c.isactive, true)) x (clientid, account_ref, name, address_1, address_2, address_3, address_4, address_5,
          contact_name, telephone, dept_number, def_tax_code, def_nom_code, vat_reg_number, currency, country_code, credit_limit,
          terms_agreed_flag)
  LEFT JOIN sage_importcustomer i ON i.account_ref = x.account_ref
  WHERE i.account_ref IS NULL
     -- Sage gives an empty field as '', the business data as NULL: the same to Sage.
     OR (nullif(i.name, ''), nullif(i.address_1, ''), nullif(i.address_2, ''), nullif(i.address_3, ''), nullif(i.address_4, ''),
         nullif(i.address_5, ''), nullif(i.contact_name, ''), nullif(i.telephone, ''), nullif(i.vat_reg_number, ''), i.credit_limit)
        IS DISTINCT FROM (nullif(x.name, ''), nullif(x.address_1, ''), nullif(x.address_2, ''), nullif(x.address_3, ''),
                          nullif(x.address_4, ''), nullif(x.address_5, ''), nullif(x.contact_name, ''), nullif(x.telephone, ''),
                          nullif(x.vat_reg_number, ''), x.credit_limit);
  GET DIAGNOSTICS n = ROW_COUNT;
  RAISE NOTICE '% customer(s) to send to Sage', n;
END $$;

CREATE FUNCTION usp_processsage_populateexportsupplier()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE n int;
BEGIN
  DELETE FROM sage_exportaccount WHERE issupplier;
  INSERT INTO sage_exportaccount (issupplier, sageaction, supplierid, account_ref, name, address_1, address_2, address_3,
    address_4, address_5, contact_name, telephone, terms, dept_number, def_tax_code, def_nom_code, vat_reg_number, currency,
    country_code, credit_limit, terms_agreed_flag, bank_name, bank_account_number, bank_sort_code, bank_address_1)
  SELECT true, CASE WHEN i.account_ref IS NULL THEN 'Insert' ELSE 'Update' END, x.*
  FROM (SELECT s.supplierid, fn_sage_supplierref(s.supplierid) AS account_ref, left(s.suppliername, 60) AS name,
          a.address1, a.address2, a.town, a.county, a.postcode,
          (SELECT left(concat_ws(' ', k.firstname, k.lastname), 30) FROM contact k WHERE k.supplierid = s.supplierid
           ORDER BY k.ispocontact DESC NULLS LAST, k.contactid LIMIT 1) AS contact_name,
          (SELECT k.officephone FROM contact k WHERE k.supplierid = s.supplierid ORDER BY k.ispocontact DESC NULLS LAST, k.contactid LIMIT 1),
          '30 days'::varchar, 0::smallint, 'T1'::varchar, '5000'::varchar, s.vatno,
          coalesce((SELECT cu.sagecurrency FROM currency cu WHERE cu.currencyid = s.currencyid), 0)::smallint, 'GB'::varchar,
          0::float8, 1, s.bankname, s.bankaccountno, s.banksortcode, s.bankaddress
        FROM supplier s LEFT JOIN address a ON a.addressid = s.mainaddressid
        WHERE coalesce(s.isactive, true)) x (supplierid, account_ref, name, address_1, address_2, address_3, address_4, address_5,
          contact_name, telephone, terms, dept_number, def_tax_code, def_nom_code, vat_reg_number, currency, country_code,
          credit_limit, terms_agreed_flag, bank_name, bank_account_number, bank_sort_code, bank_address_1)
  LEFT JOIN sage_importsupplier i ON i.account_ref = x.account_ref
  WHERE i.account_ref IS NULL
     -- Sage gives an empty field as '', the business data as NULL: the same to Sage.
     OR (nullif(i.name, ''), nullif(i.address_1, ''), nullif(i.address_2, ''), nullif(i.address_3, ''), nullif(i.address_4, ''),
         nullif(i.address_5, ''), nullif(i.vat_reg_number, ''))
        IS DISTINCT FROM (nullif(x.name, ''), nullif(x.address_1, ''), nullif(x.address_2, ''), nullif(x.address_3, ''),
                          nullif(x.address_4, ''), nullif(x.address_5, ''), nullif(x.vat_reg_number, ''));
  GET DIAGNOSTICS n = ROW_COUNT;
  RAISE NOTICE '% supplier(s) to send to Sage', n;
END $$;

-- Confirmed sales orders with an invoice date that Sage does not have: an invoice (type 1) or, for a net
-- credit, a credit note (type 2).
CREATE FUNCTION usp_processsage_populateexportsalesinvoice()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE n int;
BEGIN
  DELETE FROM sage_exporttransaction e WHERE category = 'SalesInvoice' AND (errortext IS NULL
    OR EXISTS (SELECT 1 FROM sage_importtransaction i WHERE i.inv_ref = e.inv_ref AND i.type = e.type));
  INSERT INTO sage_exporttransaction (category, salesorderid, type, account_ref, transactiondate, inv_ref, details, net_amount,
    tax_amount, nominal_code, dept_number, tax_code)
  SELECT 'SalesInvoice', s.salesorderid, CASE WHEN s.nettotalexcvat < 0 THEN 2 ELSE 1 END, fn_sage_clientref(s.clientid),
    s.invoicedate, 'SO' || s.salesorderid, left('Sales order SO' || s.salesorderid, 60), abs(s.nettotalexcvat),
    abs(coalesce(s.nettotalvat, 0)), '4000',
    CASE WHEN l.departmentcode ~ '^[0-9]{1,4}$' THEN l.departmentcode::smallint ELSE 0 END,
    CASE WHEN coalesce(s.nettotalvat, 0) <> 0 THEN 'T1' ELSE 'T0' END
  FROM salesorder s LEFT JOIN location l ON l.locationid = s.salelocationid
  WHERE s.orderstatusid IN (4, 5, 6, 7) AND s.invoicedate IS NOT NULL AND coalesce(s.nettotalexcvat, 0) <> 0
    AND NOT EXISTS (SELECT 1 FROM sage_exporttransaction e WHERE e.category = 'SalesInvoice' AND e.salesorderid = s.salesorderid)
    AND NOT EXISTS (SELECT 1 FROM sage_importtransaction i WHERE i.inv_ref = 'SO' || s.salesorderid AND i.type IN (1, 2));
  GET DIAGNOSTICS n = ROW_COUNT;
  RAISE NOTICE '% sales invoice(s) to post to Sage', n;
END $$;

-- Client receipts (not payments out) that Sage does not have, as sales receipts (type 3).
CREATE FUNCTION usp_processsage_populateexportclientreceipt()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE n int;
BEGIN
  DELETE FROM sage_exporttransaction e WHERE category = 'ClientReceipt' AND (errortext IS NULL
    OR EXISTS (SELECT 1 FROM sage_importtransaction i WHERE i.internal_ref = e.internal_ref AND i.type = 3));
  INSERT INTO sage_exporttransaction (category, clientreceiptid, type, account_ref, transactiondate, bank_code, inv_ref,
    internal_ref, details, net_amount, nominal_code, dept_number, tax_code)
  SELECT 'ClientReceipt', r.clientreceiptid, 3, fn_sage_clientref(r.clientid), r.receiptdatetime::date, '1200',
    coalesce('SO' || r.salesorderid, 'CR' || r.clientreceiptid), 'CR' || r.clientreceiptid,
    left('Receipt CR' || r.clientreceiptid || coalesce(' ' || p.paymentmethodname, ''), 60), r.receiptamt, '1200', 0, 'T9'
  FROM clientreceipt r LEFT JOIN paymentmethod p ON p.paymentmethodid = r.paymentmethodid
  WHERE NOT coalesce(r.ispayment, false) AND coalesce(r.receiptamt, 0) > 0
    AND NOT EXISTS (SELECT 1 FROM sage_exporttransaction e WHERE e.category = 'ClientReceipt' AND e.clientreceiptid = r.clientreceiptid)
    AND NOT EXISTS (SELECT 1 FROM sage_importtransaction i WHERE i.internal_ref = 'CR' || r.clientreceiptid AND i.type = 3);
  GET DIAGNOSTICS n = ROW_COUNT;
  RAISE NOTICE '% client receipt(s) to post to Sage', n;
END $$;

-- Supplier invoices that Sage does not have, as purchase invoices (type 6) or, for a credit, purchase credits
-- (type 7); a foreign currency invoice carries its foreign amount and rate.
CREATE FUNCTION usp_processsage_populateexportsupplierinvoice()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE n int;
BEGIN
  DELETE FROM sage_exporttransaction WHERE category = 'SupplierInvoice' AND errortext IS NULL;
  INSERT INTO sage_exporttransaction (category, supplierinvoiceid, type, account_ref, transactiondate, inv_ref, details,
    net_amount, tax_amount, currency, foreign_net_amount, foreign_rate, nominal_code, tax_code)
  SELECT 'SupplierInvoice', si.supplierinvoiceid, CASE WHEN si.totalexcvat < 0 THEN 7 ELSE 6 END, fn_sage_supplierref(si.supplierid), si.invoicedate,
    coalesce(si.invoiceno, 'SI' || si.supplierinvoiceid), left(coalesce(si.notes, 'Supplier invoice ' || si.invoiceno), 60),
    abs(round(coalesce(si.totalexcvat, 0) / coalesce(nullif(cu.exchangerate, 0), 1), 2)),
    abs(round(coalesce(si.totalvat, 0) / coalesce(nullif(cu.exchangerate, 0), 1), 2)),
    coalesce(cu.sagecurrency, 0), CASE WHEN coalesce(cu.exchangerate, 1) <> 1 THEN abs(si.totalexcvat) END,
    CASE WHEN coalesce(cu.exchangerate, 1) <> 1 THEN cu.exchangerate END, '5000',
    CASE WHEN coalesce(si.totalvat, 0) <> 0 THEN 'T1' ELSE 'T0' END
  FROM supplierinvoice si LEFT JOIN currency cu ON cu.currencyid = si.currencyid
  WHERE coalesce(si.totalexcvat, 0) <> 0
    AND NOT EXISTS (SELECT 1 FROM sage_exporttransaction e WHERE e.category = 'SupplierInvoice' AND e.supplierinvoiceid = si.supplierinvoiceid)
    AND NOT EXISTS (SELECT 1 FROM sage_importtransaction i WHERE i.inv_ref = coalesce(si.invoiceno, 'SI' || si.supplierinvoiceid)
                    AND i.type IN (6, 7) AND i.account_ref = fn_sage_supplierref(si.supplierid));
  GET DIAGNOSTICS n = ROW_COUNT;
  RAISE NOTICE '% supplier invoice(s) to post to Sage', n;
END $$;

-- The cash and cheques banked by confirmed till reconciliations, as bank receipts (type 12) from the till.
CREATE FUNCTION usp_processsage_populateexportjournal()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE n int;
BEGIN
  DELETE FROM sage_exporttransaction WHERE category = 'Journal' AND errortext IS NULL;
  INSERT INTO sage_exporttransaction (category, tillreconciliationid, type, transactiondate, posted_date, bank_code, inv_ref,
    details, net_amount, tax_amount, nominal_code, tax_code)
  SELECT 'Journal', t.tillreconciliationid, 12, t.confirmeddatetime::date, t.confirmeddatetime::date, '1200',
    'TR' || t.tillreconciliationid, left('Till banking ' || coalesce(l.locationname, ''), 60),
    coalesce(t.cashbanked, 0) + coalesce(t.chequesbanked, 0), 0, '1230', 'T9'
  FROM tillreconciliation t LEFT JOIN location l ON l.locationid = t.locationid
  WHERE t.confirmeddatetime IS NOT NULL AND coalesce(t.cashbanked, 0) + coalesce(t.chequesbanked, 0) > 0
    AND NOT EXISTS (SELECT 1 FROM sage_exporttransaction e WHERE e.category = 'Journal' AND e.tillreconciliationid = t.tillreconciliationid)
    AND NOT EXISTS (SELECT 1 FROM sage_importtransaction i WHERE i.inv_ref = 'TR' || t.tillreconciliationid AND i.type = 12);
  GET DIAGNOSTICS n = ROW_COUNT;
  RAISE NOTICE '% journal(s) to post to Sage', n;
END $$;

-- The rows to send (each Get's columns are what the Sage bridge reads by name) ------------------------

CREATE FUNCTION usp_getsage_exportcustomer()
RETURNS TABLE ("ID" int, "SAGEACTION" varchar, "ACCOUNT_REF" varchar, "NAME" varchar, "ADDRESS_1" varchar,
  "ADDRESS_2" varchar, "ADDRESS_3" varchar, "ADDRESS_4" varchar, "ADDRESS_5" varchar, "CONTACT_NAME" varchar,
  "TELEPHONE" varchar, "TELEPHONE_2" varchar, "FAX" varchar, "DEPT_NUMBER" smallint, "DEF_TAX_CODE" varchar,
  "DEF_NOM_CODE" varchar, "VAT_REG_NUMBER" varchar, "CURRENCY" smallint, "COUNTRY_CODE" varchar, "CREDIT_LIMIT" float8,
  "TERMS_AGREED_FLAG" int)
LANGUAGE sql STABLE AS $$
  SELECT id, sageaction, account_ref, name, address_1, address_2, address_3, address_4, address_5, contact_name, telephone,
    telephone_2, fax, dept_number, def_tax_code, def_nom_code, vat_reg_number, coalesce(currency, 0::smallint), country_code,
    credit_limit, terms_agreed_flag
  FROM sage_exportaccount WHERE NOT issupplier ORDER BY id
$$;

CREATE FUNCTION usp_getsage_exportsupplier()
RETURNS TABLE ("ID" int, "SAGEACTION" varchar, "ACCOUNT_REF" varchar, "NAME" varchar, "ADDRESS_1" varchar,
  "ADDRESS_2" varchar, "ADDRESS_3" varchar, "ADDRESS_4" varchar, "ADDRESS_5" varchar, "CONTACT_NAME" varchar,
  "TELEPHONE" varchar, "TELEPHONE_2" varchar, "FAX" varchar, "TERMS" varchar, "DEPT_NUMBER" smallint,
  "DEF_TAX_CODE" varchar, "DEF_NOM_CODE" varchar, "VAT_REG_NUMBER" varchar, "CURRENCY" int, "COUNTRY_CODE" varchar,
  "CREDIT_LIMIT" float8, "TERMS_AGREED_FLAG" int, "BANK_NAME" varchar, "BANK_ACCOUNT_NUMBER" varchar,
  "BANK_SORT_CODE" varchar, "BANK_ADDRESS_1" varchar)
LANGUAGE sql STABLE AS $$
  SELECT id, sageaction, account_ref, name, address_1, address_2, address_3, address_4, address_5, contact_name, telephone,
    telephone_2, fax, terms, dept_number, def_tax_code, def_nom_code, vat_reg_number, coalesce(currency, 0)::int, country_code,
    credit_limit, terms_agreed_flag, bank_name, bank_account_number, bank_sort_code, bank_address_1
  FROM sage_exportaccount WHERE issupplier ORDER BY id
$$;

CREATE FUNCTION usp_getsage_exportsalesinvoice()
RETURNS TABLE ("ID" int, "TYPE" int, "ACCOUNT_REF" varchar, "SALEDATE" date, "DATE" date, "INV_REF" varchar,
  "DETAILS" varchar, "NET_AMOUNT" numeric, "TAX_AMOUNT" numeric, "NOMINAL_CODE" varchar, "DEPT_NUMBER" smallint,
  "TAX_CODE" varchar)
LANGUAGE sql STABLE AS $$
  SELECT id, type, account_ref, transactiondate, transactiondate, inv_ref, details, net_amount, tax_amount, nominal_code,
    dept_number, tax_code
  FROM sage_exporttransaction WHERE category = 'SalesInvoice' ORDER BY id
$$;

CREATE FUNCTION usp_getsage_exportclientreceipt()
RETURNS TABLE ("ID" int, "TYPE" int, "ACCOUNT_REF" varchar, "RECEIPTDATE" date, "DATE" date, "BANK_CODE" varchar,
  "INV_REF" varchar, "INTERNAL_REF" varchar, "DETAILS" varchar, "NET_AMOUNT" numeric, "NOMINAL_CODE" varchar,
  "DEPT_NUMBER" smallint, "TAX_CODE" varchar, "ERRORTEXT" varchar, "ISFAILED" boolean)
LANGUAGE sql STABLE AS $$
  SELECT id, type, account_ref, transactiondate, transactiondate, bank_code, inv_ref, internal_ref, details, net_amount,
    nominal_code, dept_number, tax_code, errortext, errortext IS NOT NULL
  FROM sage_exporttransaction WHERE category = 'ClientReceipt' ORDER BY id
$$;

CREATE FUNCTION usp_getsage_exportsupplierinvoice()
RETURNS TABLE ("ID" int, "TYPE" int, "ACCOUNT_REF" varchar, "INVOICEDATE" date, "DATE" date, "INV_REF" varchar,
  "DETAILS" varchar, "NET_AMOUNT" numeric, "TAX_AMOUNT" numeric, "CURRENCY" smallint, "FOREIGN_NET_AMOUNT" numeric,
  "FOREIGN_TAX_AMOUNT" numeric, "FOREIGN_RATE" numeric, "NOMINAL_CODE" varchar, "TAX_CODE" varchar)
LANGUAGE sql STABLE AS $$
  SELECT id, type, account_ref, transactiondate, transactiondate, inv_ref, details, net_amount, tax_amount, currency,
    foreign_net_amount, CASE WHEN foreign_rate IS NOT NULL THEN (SELECT abs(si.totalvat) FROM supplierinvoice si
      WHERE si.supplierinvoiceid = e.supplierinvoiceid) END, foreign_rate, nominal_code, tax_code
  FROM sage_exporttransaction e WHERE category = 'SupplierInvoice' ORDER BY id
$$;

CREATE FUNCTION usp_getsage_exportjournal()
RETURNS TABLE ("ID" int, "TYPE" int, "JOURNALDATE" date, "DATE" date, "POSTED_DATE" date, "BANK_CODE" varchar,
  "INV_REF" varchar, "DETAILS" varchar, "NET_AMOUNT" numeric, "TAX_AMOUNT" numeric, "NOMINAL_CODE" varchar,
  "TAX_CODE" varchar, "ERRORTEXT" varchar, "ISFAILED" boolean)
LANGUAGE sql STABLE AS $$
  SELECT id, type, transactiondate, transactiondate, posted_date, bank_code, inv_ref, details, net_amount, tax_amount,
    nominal_code, tax_code, errortext, errortext IS NOT NULL
  FROM sage_exporttransaction WHERE category = 'Journal' ORDER BY id
$$;

-- What is waiting to go to Sage.
CREATE FUNCTION usp_getsage_recordcount()
RETURNS TABLE ("CUSTOMERCOUNT" int, "SUPPLIERCOUNT" int, "SALESINVOICECOUNT" int, "CLIENTRECEIPTCOUNT" int,
  "SUPPLIERINVOICECOUNT" int, "JOURNALCOUNT" int)
LANGUAGE sql STABLE AS $$
  SELECT (SELECT count(*) FROM sage_exportaccount WHERE NOT issupplier)::int,
    (SELECT count(*) FROM sage_exportaccount WHERE issupplier)::int,
    (SELECT count(*) FROM sage_exporttransaction WHERE category = 'SalesInvoice')::int,
    (SELECT count(*) FROM sage_exporttransaction WHERE category = 'ClientReceipt')::int,
    (SELECT count(*) FROM sage_exporttransaction WHERE category = 'SupplierInvoice')::int,
    (SELECT count(*) FROM sage_exporttransaction WHERE category = 'Journal')::int
$$;

-- The error Sage gave for a row ------------------------------------------------------------------

CREATE OR REPLACE FUNCTION fn_sage_exporterror(p_category varchar, p_errortext varchar, p_id int)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  IF p_category IN ('Customer', 'Supplier') THEN
    UPDATE sage_exportaccount SET errortext = coalesce(p_errortext, 'Sage refused the account')
    WHERE id = p_id AND issupplier = (p_category = 'Supplier');
  ELSE
    UPDATE sage_exporttransaction SET errortext = coalesce(p_errortext, 'Sage refused the transaction')
    WHERE id = p_id AND category = p_category;
  END IF;
  IF NOT FOUND THEN
    RAISE NOTICE 'No staged Sage % row %', lower(p_category), p_id;
  END IF;
END $$;

CREATE FUNCTION usp_processsage_exporterrorcustomer(p_errortext varchar DEFAULT NULL, p_id int DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$ SELECT fn_sage_exporterror('Customer', p_errortext, p_id) $$;

CREATE FUNCTION usp_processsage_exporterrorsupplier(p_errortext varchar DEFAULT NULL, p_id int DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$ SELECT fn_sage_exporterror('Supplier', p_errortext, p_id) $$;

CREATE FUNCTION usp_processsage_exporterrorsalesinvoice(p_errortext varchar DEFAULT NULL, p_id int DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$ SELECT fn_sage_exporterror('SalesInvoice', p_errortext, p_id) $$;

CREATE FUNCTION usp_processsage_exporterrorclientreceipt(p_errortext varchar DEFAULT NULL, p_id int DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$ SELECT fn_sage_exporterror('ClientReceipt', p_errortext, p_id) $$;

CREATE FUNCTION usp_processsage_exporterrorsupplierinvoice(p_errortext varchar DEFAULT NULL, p_id int DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$ SELECT fn_sage_exporterror('SupplierInvoice', p_errortext, p_id) $$;

CREATE FUNCTION usp_processsage_exporterrorjournal(p_errortext varchar DEFAULT NULL, p_id int DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$ SELECT fn_sage_exporterror('Journal', p_errortext, p_id) $$;
