-- Seed rows the program assumes: the Config row, the current version, security groups and the
-- permissions of roles 1 (Admin) and 8 (System), Client 1 Anonymous, Supplier 4 and Producer 1, the
-- e-mail and security web service RemoteServer rows, the first administrator, the user that shop orders
-- are sold by, and the scheduler.
-- Existing rows are left alone, so this runs again safely.

-- The program's version check (Helpers/VersionHelper.vb) compares Major, Minor and Revision of the
-- QUAVIRA.Common assembly with MAJORVERSION, MINORVERSION and BUILDVERSION: the build gives 1.0.0.0.
INSERT INTO currentversion (currentversionid, majorversion, minorversion, buildversion)
VALUES (1, 1, 0, 0) ON CONFLICT DO NOTHING;

-- The program takes exactly one of SESSIONLOGOUTINACTIVITYMINS and TIMERSLEEPINACTIVITYMINS
-- (MainForm.PostLoginProcess): this database logs a session out after 60 idle minutes.
INSERT INTO config (configid, appid, appnamespace, databaseid, companyname, reporttitle, downloadurl,
  alertemailaddress, smsalertemailaddress, testemailaddress, purchaseorderemailcc,
  bankdetailstext, companyfootertext, wwagencybankdetailstext, wwagencycompanyfootertext,
  applicationcolor, criticalstocklevelpercent, rrpmargin, maxtimerintervalmins, sessionlogouthours,
  sessionlogoutinactivitymins, timersleepinactivitymins, scheduledispatchwarningdays,
  passwordminlength, passwordmaxlength, passwordmaxchangesperday, passwordresetrequestexpirymins,
  verifyrequestexpirymins, twofactoraccesscodeexpirymins, twofactorexpirydays,
  sqltimeoutalertcount, sqltimeoutelevatecount, defaultazurelevelname, elevatedazurelevelname,
  woocommerceimporthours, woocommerceimporttimeout)
VALUES (1, 1, 'QUAVIRA', 6, 'QUAVIRA Wine Merchants', 'QUAVIRA', 'http://localhost/quavira/download',
  'alerts@quavira.example', 'sms@quavira.example', 'test@quavira.example', 'purchasing@quavira.example',
  'Bank: Example Bank, Sort code 00-00-00, Account 00000000', 'QUAVIRA Wine Merchants',
  'Bank: Example Bank, Sort code 00-00-00, Account 00000001', 'QUAVIRA Wine Agency',
  -14774017, 0.2, 0.3, 5, 12,
  60, NULL, 3,
  8, 50, 5, 60,
  1440, 10, 30,
  5, 10, 'S0', 'S3',
  24, 300000)
ON CONFLICT DO NOTHING;

INSERT INTO remoteserver (remoteserverid, servertypeid, remoteservername, servername, displayname, username, loginpassword, port, issecure, emailsignature)
VALUES (1, 3, 'Main Email', '127.0.0.1', 'QUAVIRA', 'quavira@quavira.example', NULL, 25, false, 'QUAVIRA Wine Merchants'),
       (6, 5, 'Security Web Service', 'securityservice.example', 'QUAVIRA Security', NULL, NULL, 443, true, NULL),
       (7, 4, 'WooCommerce Shop', 'http://localhost:8089/wp-json/wc/v3/', 'QUAVIRA Shop', 'ck_quavira', 'cs_quavira', 8089, false, NULL)
ON CONFLICT DO NOTHING;

-- The shop that WooCommerceHelper talks to (the WooCommerce shop stand-in).
UPDATE config SET woocommerceremoteserverid = 7 WHERE configid = 1 AND woocommerceremoteserverid IS NULL;

-- The Sage 50 company that the Sage jobs open (the Sage Data Objects stand-in; ./start copies it there).
-- SAGESERVERNAME, the PC that may run the Sage jobs, is set to this machine by ./start.
UPDATE config SET sageapplicationpath = '/var/lib/quavira/sage', sagecompanyname = 'QUAVIRA', sageloginusername = 'MANAGER'
WHERE configid = 1 AND sageapplicationpath IS NULL;

INSERT INTO dbscheduler (schedulerid, schedulername, schedulerservername, databaseid)
VALUES (1, 'Job Manager Service', 'localhost', 6) ON CONFLICT DO NOTHING;

-- The depots that the code names by id (Enums.Location: BoA 1, Edin 2, Unit 3, Inv 127), each with a
-- default stock location and the e-mail server as its sender; Inv, the investment stock, is the bond
-- warehouse that bonded purchases are delivered to. Unit, the warehouse that Add Receipt and
-- Add Adjustment fall back to, is the head office: the letterhead and sender of purchase orders and of
-- any document without a depot of its own. Orders imported from WooCommerce are sold from it.
INSERT INTO location (locationid, locationname, locationtypeid, isactive, isheadoffice, remoteserverid, sortorder, addresstext, contacttext)
VALUES (1, 'BoA', 1, true, false, 1, 2, 'QUAVIRA Wine Merchants' || chr(10) || 'BoA Shop', 'quavira@quavira.example'),
       (2, 'Edin', 1, true, false, 1, 3, 'QUAVIRA Wine Merchants' || chr(10) || 'Edinburgh Shop', 'quavira@quavira.example'),
       (3, 'Unit', 2, true, true, 1, 1, 'QUAVIRA Wine Merchants' || chr(10) || 'The Unit', 'quavira@quavira.example'),
       (127, 'Inv', 3, true, false, 1, 4, 'QUAVIRA Wine Merchants' || chr(10) || 'Investment Stock', 'quavira@quavira.example')
ON CONFLICT DO NOTHING;
-- The depot that QUAVIRA Agencies clients are sold from (location.iswwagency): the only sale depot that an
-- agency client's order lists, and left out of every other client's and the users' depot lists. It holds no stock.
INSERT INTO location (locationid, locationname, locationtypeid, isactive, isheadoffice, iswwagency, remoteserverid, sortorder, addresstext, contacttext)
VALUES (4, 'Agencies', 2, true, false, true, 1, 5, 'QUAVIRA Wine Merchants' || chr(10) || 'QUAVIRA Agencies', 'quavira@quavira.example')
ON CONFLICT DO NOTHING;
INSERT INTO stocklocation (locationid, stocklocationname)
SELECT l.locationid, l.locationname || ' Main' FROM location l
WHERE l.locationid IN (1, 2, 3, 127) AND NOT EXISTS (SELECT 1 FROM stocklocation s WHERE s.locationid = l.locationid);
UPDATE location l SET defaultstocklocationid = (SELECT min(s.stocklocationid) FROM stocklocation s WHERE s.locationid = l.locationid)
WHERE l.locationid IN (1, 2, 3, 127) AND l.defaultstocklocationid IS NULL;
UPDATE config SET woocommercesalelocationid = 3 WHERE configid = 1 AND woocommercesalelocationid IS NULL;
-- An imported shop order is dispatched from these depots (WooCommerceHelper): duty paid from the Unit, bonded from the bond warehouse.
UPDATE config SET woocommercedutypaidlocationid = 3 WHERE configid = 1 AND woocommercedutypaidlocationid IS NULL;
UPDATE config SET woocommercebondedlocationid = 127 WHERE configid = 1 AND woocommercebondedlocationid IS NULL;
-- The shop import waits this many ms for the shop (WooCommerceHelper); 100 ms was too short for a first request.
UPDATE config SET woocommerceimporttimeout = 300000 WHERE configid = 1 AND woocommerceimporttimeout = 100;

INSERT INTO dbsecuritygroup (securitygroupid, securitygroupname, adminname, dbmenusectionid, issystem, isuniversalfullaccess, isuserconfigurable) VALUES
  (1, 'Addresses', 'ADDRESSES', 24, false, false, true),
  (76, 'Admin', 'ADMIN', 20, false, false, false),
  (2, 'Client Types', 'CLIENT_TYPES', 21, false, false, true),
  (3, 'Clients', 'CLIENTS', 24, false, false, true),
  (4, 'Colours', 'COLOURS', 21, false, false, true),
  (5, 'Contact Log', 'CONTACT_LOG', 24, false, false, true),
  (6, 'Contacts', 'CONTACTS', 24, false, false, true),
  (7, 'Currencies', 'CURRENCIES', 21, false, false, true),
  (8, 'Deliveries', 'DELIVERIES', 23, false, false, true),
  (9, 'Delivery Methods', 'DELIVERY_METHODS', 21, false, false, true),
  (10, 'Depots', 'DEPOTS', 23, false, false, true),
  (11, 'Discontinue Stock', 'DISCONTINUE_STOCK', 23, false, false, true),
  (12, 'Excise Codes', 'EXCISE_CODES', 21, false, false, true),
  (13, 'Geo Tree', 'GEO_TREE', 21, false, false, true),
  (14, 'Investment Stock', 'INVESTMENT_STOCK', 22, false, false, true),
  (15, 'Pick Lists', 'PICK_LISTS', 23, false, false, true),
  (16, 'Producers', 'PRODUCERS', 21, false, false, true),
  (17, 'Product Prices', 'PRODUCT_PRICES', 24, false, false, true),
  (18, 'Product Selection', 'PRODUCT_SELECTION', 21, false, false, true),
  (19, 'Product Tags', 'PRODUCT_TAGS', 21, false, false, true),
  (20, 'Product Types', 'PRODUCT_TYPES', 21, false, false, true),
  (21, 'Products', 'PRODUCTS', 21, false, false, true),
  (22, 'Purchases', 'PURCHASES', 23, false, false, true),
  (23, 'Sage Export', 'SAGE_EXPORT', 22, false, false, true),
  (24, 'Sales', 'SALES', 24, false, false, true),
  (25, 'Sales Receipt Date', 'SALES_RECEIPT_DATE', 22, false, false, true),
  (26, 'Stock Control', 'STOCK_CONTROL', 23, false, false, true),
  (27, 'Stock Locations', 'STOCK_LOCATIONS', 23, false, false, true),
  (28, 'Supplier Invoices', 'SUPPLIER_INVOICES', 22, false, false, true),
  (29, 'Supplier Prices', 'SUPPLIER_PRICES', 23, false, false, true),
  (30, 'Supplier Types', 'SUPPLIER_TYPES', 21, false, false, true),
  (31, 'Suppliers', 'SUPPLIERS', 23, false, false, true),
  (74, 'System', 'SYSTEM', 20, true, false, false),
  (32, 'Till Reconciliation', 'TILL_RECONCILIATION', 22, false, false, true),
  (33, 'Titles', 'TITLES', 21, false, false, true),
  (75, 'Universal Full Access', 'UNIVERSAL_FULL_ACCESS', 20, false, true, false),
  (34, 'VAT Rates', 'VAT_RATES', 21, false, false, true),
  (35, 'VAT Types', 'VAT_TYPES', 21, false, false, true),
  (36, 'Varieties', 'VARIETIES', 21, false, false, true),
  (37, 'WooCommerce Sync', 'WOOCOMMERCE_SYNC', 25, false, false, true)
ON CONFLICT DO NOTHING;

-- Roles 1 (Admin) and 8 (System) have full access to every group.
INSERT INTO dbuserrolesecurity (userroleid, securitygroupid, permissiontypeid)
SELECT r.userroleid, g.securitygroupid, 1
FROM dbuserrole r CROSS JOIN dbsecuritygroup g
WHERE r.userroleid IN (1, 8)
ON CONFLICT DO NOTHING;

-- The first administrator. Its first password is temporary (ISTEMPORARYPASSWORD): the program asks
-- for a new one after the first login. Its login role QUAVIRA_admin is made in 90_grants.sql.
INSERT INTO dbuser (dbuserid, username, displayname, emailaddress, userinitials, userroleid,
  istemporarypassword, temporarypassword, passworddatetime)
VALUES (1, 'admin', 'Administrator', 'admin@quavira.example', 'ADM', 1, true, 'Quavira-Admin-1', localtimestamp)
ON CONFLICT DO NOTHING;
-- An imported shop order is sold by this user of the System role (its Sale By). It signs in nowhere, so it is
-- inactive and has no login role; the next free id keeps it clear of users already added.
INSERT INTO dbuser (dbuserid, username, displayname, userinitials, userroleid, isactive)
SELECT (SELECT coalesce(max(dbuserid), 0) + 1 FROM dbuser), 'woocommerce', 'WooCommerce Shop', 'WEB', 8, false
WHERE NOT EXISTS (SELECT 1 FROM dbuser WHERE username = 'woocommerce');
UPDATE config SET woocommerceimportuid = (SELECT dbuserid FROM dbuser WHERE username = 'woocommerce')
WHERE configid = 1 AND woocommerceimportuid IS NULL;

INSERT INTO client (clientid, clientname, clientshortname, clienttypeid, isactive, isallowedsales)
VALUES (1, 'Anonymous', 'Anonymous', 1, true, true) ON CONFLICT DO NOTHING;
-- Add Sales Order starts on Anonymous and locks its order contact to the client's default contact.
INSERT INTO contact (clientid, lastname, isactive, iskeycontact, isinvoicecontact, ispocontact, isstatementcontact)
SELECT 1, 'Anonymous', true, true, false, false, false WHERE NOT EXISTS (SELECT 1 FROM contact WHERE clientid = 1);
INSERT INTO producer (producerid, producername) VALUES (1, 'OUR') ON CONFLICT DO NOTHING;
INSERT INTO supplier (supplierid, suppliername, suppliershortname, isactive, currencyid)
VALUES (4, 'QUAVIRA Internal', 'Internal', true, 1) ON CONFLICT DO NOTHING;
UPDATE supplier SET currencyid = 1 WHERE supplierid = 4 AND currencyid IS NULL;

INSERT INTO dayofweek (dayofweekid, dayofweekname) VALUES
  (1, 'Monday'), (2, 'Tuesday'), (3, 'Wednesday'), (4, 'Thursday'), (5, 'Friday'), (6, 'Saturday'), (7, 'Sunday')
ON CONFLICT DO NOTHING;
INSERT INTO hourofday (hourofdayid, hourofdayname)
SELECT h, lpad(h::text, 2, '0') || ':00' FROM generate_series(0, 23) h ON CONFLICT DO NOTHING;

-- The overnight jobs of this database (6) run from the Job Manager Service's scheduler each night.
INSERT INTO dbschedule (schedulename, schedulerid, jobid, hourofdayid, nextrundatetime)
SELECT j.jobdisplayname, 1, j.jobid, 2, current_date + 1 + interval '2 hours'
FROM dbschedulejob j
WHERE j.jobid IN (1949, 1612, 1614, 1616) AND NOT EXISTS (SELECT 1 FROM dbschedule s WHERE s.jobid = j.jobid);

-- A database backup job (BakBackup, operation sub type 30) for this database, run on request.
INSERT INTO dbschedulejobdef (jobdefid, jobname, jobdisplayname, operationsubtypeid)
VALUES (900, 'BackupDatabase', 'Backup Database', 30) ON CONFLICT DO NOTHING;
INSERT INTO dbschedulejob (jobid, jobdefid, databaseid, jobname, jobdisplayname, operationsubtypeid, isimmediate,
  backupfilefolder, todatabasename)
VALUES (9000, 900, 6, 'BackupDatabasejhzx0qn7udWW', 'Backup Database', 30, false, '/var/tmp/quavira-backups', 'QUAVIRA')
ON CONFLICT DO NOTHING;
-- Its Manage Backups job (ManageBackups, operation sub type 33) deletes the backups of that folder past
-- their retention days.
INSERT INTO dbschedulejobdef (jobdefid, jobname, jobdisplayname, operationsubtypeid)
VALUES (901, 'ManageBackups', 'Manage Backups', 33) ON CONFLICT DO NOTHING;
INSERT INTO dbschedulejob (jobid, jobdefid, databaseid, jobname, jobdisplayname, operationsubtypeid, isimmediate,
  backupfilefolder, parametertext)
VALUES (9001, 901, 6, 'ManageBackupsjhzx0qn7udWW', 'Manage Backups', 33, false, '/var/tmp/quavira-backups',
  '{"BackupRetentionDays":14}')
ON CONFLICT DO NOTHING;

-- Flags of the fixed look-ups, and the first rows of the editable ones.
UPDATE paymentmethod SET isnonvoucher = paymentmethodid <> 5,
  isinsertable = paymentmethodid NOT IN (6, 8),
  isprocess = paymentmethodid IN (1, 2, 3, 4, 7)
WHERE isnonvoucher IS NULL;
UPDATE deliverycosttype SET isitemcost = deliverycosttypeid = 1, isbatchcost = deliverycosttypeid = 2,
  isbandcost = deliverycosttypeid = 3, isflatcost = deliverycosttypeid = 4 WHERE isitemcost IS NULL;
UPDATE directdebitscheduletype SET isdirectdebit = directdebitscheduletypeid <> 5, isnotcomposite = true WHERE isdirectdebit IS NULL;
UPDATE bondedpicklisttype SET hasclient = bondedpicklisttypeid IN (5, 6, 7, 8),
  hastolocation = bondedpicklisttypeid IN (1, 4, 5, 9) WHERE hasclient IS NULL;
UPDATE purchaseorderstatus SET isuseroption = orderstatusid IN (1, 4, 8, 11);
UPDATE vattype SET sortorder = vattypeid WHERE sortorder IS NULL;
UPDATE producttype SET sortorder = producttypeid, isstockitem = producttypeid <> 4 WHERE sortorder IS NULL;
-- The one gift voucher product (type 4, zero-rated) that a sales order's gift voucher lines sell.
INSERT INTO product (productname, producerid, producttypeid, isactive, vattypeid)
SELECT 'Gift Voucher', 1, 4, true, 2 WHERE NOT EXISTS (SELECT 1 FROM product WHERE producttypeid = 4);

INSERT INTO title (titleid, titlename) VALUES (1, 'Mr'), (2, 'Mrs'), (3, 'Miss'), (4, 'Ms'), (5, 'Dr')
ON CONFLICT DO NOTHING;
INSERT INTO currency (currencyid, currencycode, currencyname, exchangerate, sagecurrency)
VALUES (1, 'GBP', 'Pound Sterling', 1, 1), (2, 'EUR', 'Euro', 1.15, 2), (3, 'USD', 'US Dollar', 1.25, 3)
ON CONFLICT DO NOTHING;
INSERT INTO creditfromtype (creditfromtypeid, creditfromtypename) VALUES (1, 'Invoice Date'), (2, 'Month End')
ON CONFLICT DO NOTHING;
INSERT INTO deliveryservicelevel (deliveryservicelevelid, deliveryservicelevelname) VALUES (1, 'Standard'), (2, 'Next Day')
ON CONFLICT DO NOTHING;

-- The root of the region tree, under which continents, countries and regions are added.
INSERT INTO region (regionid, regioncode, regionname, regiontypeid, childregiontypeid)
VALUES (1, 'WORLD', 'The World', 1, 2) ON CONFLICT DO NOTHING;
