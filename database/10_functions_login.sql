-- The procedures of the login path (AppDBService.OpenConn and MainForm.PerformLogin).

-- Procedure settings per ProcID: every row when no ProcID is given.
CREATE FUNCTION usp_system_getdbprocdata(p_procid int DEFAULT NULL)
RETURNS TABLE ("PROCID" int, "PROCNAME" varchar, "QUERYTIMEOUT" int, "CACHEEXPIRYMINS" int, "MAXROWS" int)
LANGUAGE sql STABLE AS $$
  SELECT procid, procname, querytimeout, cacheexpirymins, maxrows
  FROM dbprocdata WHERE p_procid IS NULL OR procid = p_procid ORDER BY procid
$$;

-- The single Config row (the DAL sends no parameter; a ConfigID, if sent, picks that row).
CREATE FUNCTION usp_system_getconfig(p_configid int DEFAULT NULL)
RETURNS TABLE ("CONFIGID" int, "ADDITIONALREPORTIMAGE" bytea, "ALERTEMAILADDRESS" varchar, "APPID" int,
  "APPLICATIONCOLOR" int, "APPLICATIONIMAGE" bytea, "APPNAMESPACE" varchar, "AZURELEVELELEVATEDDATETIME" timestamp,
  "BACKUPDATETIME" timestamp, "BANKDETAILSTEXT" varchar, "COMPANYFOOTERTEXT" varchar, "COMPANYNAME" varchar,
  "CRITICALSTOCKLEVELPERCENT" numeric, "CURRENTDATETIME" timestamp, "DATABASEID" int, "DEFAULTAZURELEVELNAME" varchar,
  "DEPLOYMENTDATETIME" timestamp, "DOWNLOADURL" varchar, "ELEVATEDAZURELEVELNAME" varchar,
  "ISDEPLOYMENTINPROGRESS" boolean, "ISLIVEDATABASE" boolean, "ISLIVESERVER" boolean, "ISSECURITYREFRESH" boolean,
  "ISWEBSITEACTIONNOTIFICATION" boolean, "ISWEBSITEOFFLINE" boolean, "ISWOOCOMMERCEDEBUG" boolean,
  "ISWOOCOMMERCEEXPORTRESYNC" boolean, "LASTWOOCOMMERCEREFRESHDATETIME" timestamp, "MAXTIMERINTERVALMINS" int,
  "PASSWORDMAXCHANGESPERDAY" int, "PASSWORDMAXLENGTH" int, "PASSWORDMINLENGTH" int,
  "PASSWORDRESETREQUESTEXPIRYMINS" int, "PURCHASEORDEREMAILCC" varchar, "REPORTIMAGE" bytea, "REPORTTITLE" varchar,
  "RRPMARGIN" numeric, "SAGEAPPLICATIONPATH" varchar, "SAGECOMPANYNAME" varchar, "SAGEFROMDATE" date,
  "SAGELOGINPASSWORD" varchar, "SAGELOGINUSERNAME" varchar, "SAGESERVERNAME" varchar, "SAGETODATE" date,
  "SCHEDULEDISPATCHWARNINGDAYS" int, "SESSIONLOGOUTHOURS" int, "SESSIONLOGOUTINACTIVITYMINS" int,
  "SMSALERTEMAILADDRESS" varchar, "SQLTIMEOUTALERTCOUNT" int, "SQLTIMEOUTELEVATECOUNT" int, "TESTEMAILADDRESS" varchar,
  "TIMERSLEEPINACTIVITYMINS" int, "TWOFACTORACCESSCODEEXPIRYMINS" int, "TWOFACTOREXPIRYDAYS" int,
  "VERIFYREQUESTEXPIRYMINS" int, "WEBAPPLICATIONBACKCOLOR" int, "WEBAPPLICATIONBREADCRUMBCOLOR" int,
  "WEBAPPLICATIONBUTTONBACKCOLOR" int, "WEBAPPLICATIONBUTTONFORECOLOR" int, "WEBAPPLICATIONFILTERBACKCOLOR" int,
  "WEBAPPLICATIONFILTERFORECOLOR" int, "WEBAPPLICATIONFORECOLOR" int, "WEBAPPLICATIONHEADERBACKCOLOR" int,
  "WEBAPPLICATIONHEADERFORECOLOR" int, "WEBAPPLICATIONMENUBACKCOLOR" int, "WEBAPPLICATIONMENUFORECOLOR" int,
  "WEBAPPLICATIONREADONLYCOLOR" int, "WEBFOOTERIMAGE" bytea, "WEBICON" bytea, "WEBIMAGE" bytea, "WEBIMAGESMALL" bytea,
  "WOOCOMMERCEBONDEDLOCATIONID" int, "WOOCOMMERCEDUTYPAIDLOCATIONID" int, "WOOCOMMERCEIMPORTHOURS" int,
  "WOOCOMMERCEIMPORTSTARTDATETIME" timestamp, "WOOCOMMERCEIMPORTTIMEOUT" int, "WOOCOMMERCEIMPORTUID" int,
  "WOOCOMMERCEREMOTESERVERID" int, "WOOCOMMERCESALELOCATIONID" int, "WWAGENCYBANKDETAILSTEXT" varchar,
  "WWAGENCYCOMPANYFOOTERTEXT" varchar)
LANGUAGE sql STABLE AS $$
  SELECT configid, additionalreportimage, alertemailaddress, appid, applicationcolor, applicationimage, appnamespace,
    azurelevelelevateddatetime, backupdatetime, bankdetailstext, companyfootertext, companyname,
    criticalstocklevelpercent, currentdatetime, databaseid, defaultazurelevelname, deploymentdatetime, downloadurl,
    elevatedazurelevelname, isdeploymentinprogress, islivedatabase, isliveserver, issecurityrefresh,
    iswebsiteactionnotification, iswebsiteoffline, iswoocommercedebug, iswoocommerceexportresync,
    lastwoocommercerefreshdatetime, maxtimerintervalmins, passwordmaxchangesperday, passwordmaxlength,
    passwordminlength, passwordresetrequestexpirymins, purchaseorderemailcc, reportimage, reporttitle, rrpmargin,
    sageapplicationpath, sagecompanyname, sagefromdate, sageloginpassword, sageloginusername, sageservername,
    sagetodate, scheduledispatchwarningdays, sessionlogouthours, sessionlogoutinactivitymins, smsalertemailaddress,
    sqltimeoutalertcount, sqltimeoutelevatecount, testemailaddress, timersleepinactivitymins,
    twofactoraccesscodeexpirymins, twofactorexpirydays, verifyrequestexpirymins, webapplicationbackcolor,
    webapplicationbreadcrumbcolor, webapplicationbuttonbackcolor, webapplicationbuttonforecolor,
    webapplicationfilterbackcolor, webapplicationfilterforecolor, webapplicationforecolor,
    webapplicationheaderbackcolor, webapplicationheaderforecolor, webapplicationmenubackcolor,
    webapplicationmenuforecolor, webapplicationreadonlycolor, webfooterimage, webicon, webimage, webimagesmall,
    woocommercebondedlocationid, woocommercedutypaidlocationid, woocommerceimporthours,
    woocommerceimportstartdatetime, woocommerceimporttimeout, woocommerceimportuid, woocommerceremoteserverid,
    woocommercesalelocationid, wwagencybankdetailstext, wwagencycompanyfootertext
  FROM config WHERE p_configid IS NULL OR configid = p_configid ORDER BY configid LIMIT 1
$$;

-- The user behind a login name (the plain user name, as typed), with its role.
CREATE FUNCTION usp_permissions_getdbuser_byusername(p_compositeusername varchar DEFAULT NULL)
RETURNS TABLE ("DBUSERID" int, "USERNAME" varchar, "COMPOSITEUSERNAME" varchar, "DISPLAYNAME" varchar,
  "EMAILADDRESS" varchar, "USERROLEID" int, "USERROLENAME" varchar, "ISWINDOWSUSER" boolean, "ISWEBUSER" boolean,
  "ISACTIVE" boolean, "ISTEMPORARYPASSWORD" boolean, "ISAUTOCOLLAPSELEFTMENU" boolean,
  "ISAUTOCOLLAPSEFILTERPANEL" boolean, "HASTWOFACTOR" boolean, "CURRENTLOCATIONID" int)
LANGUAGE sql STABLE AS $$
  SELECT u.dbuserid, u.username, u.username, u.displayname, u.emailaddress, u.userroleid, r.userrolename,
    r.iswindowsuser AND u.isactive AND NOT u.islocked AND NOT u.isunauthorised, u.iswebuser OR r.iswebuser,
    u.isactive, u.istemporarypassword, u.isautocollapseleftmenu, u.isautocollapsefilterpanel, u.hastwofactor,
    u.currentlocationid
  FROM dbuser u JOIN dbuserrole r ON r.userroleid = u.userroleid
  WHERE lower(u.username) = lower(p_compositeusername)
$$;

-- Checks the user's own password: the temporary one while it is flagged, otherwise the stored hash.
-- Returns the DBUserID on success; a wrong password is a validation error.
CREATE FUNCTION usp_permissions_processdbuser_checkpassword(INOUT p_dbuserid int DEFAULT NULL,
  p_userpassword varchar DEFAULT NULL, p_webuid int DEFAULT NULL)
LANGUAGE plpgsql AS $$
DECLARE u dbuser;
BEGIN
  SELECT * INTO u FROM dbuser WHERE dbuserid = p_dbuserid;
  IF NOT FOUND OR NOT u.isactive THEN
    RAISE EXCEPTION '*The user does not exist or is inactive';
  END IF;
  IF u.islocked THEN
    RAISE EXCEPTION '*The user''s account is locked';
  END IF;
  IF p_userpassword IS NULL
     OR NOT ((u.istemporarypassword AND u.temporarypassword = p_userpassword)
             OR (u.passwordhash IS NOT NULL AND u.passwordhash = crypt(p_userpassword, u.passwordhash))) THEN
    RAISE EXCEPTION '*The password is incorrect';
  END IF;
  UPDATE dbuser SET lastlogindatetime = localtimestamp, failedlogincount = 0 WHERE dbuserid = p_dbuserid;
END $$;

-- The permissions of a role: one row per security group.
CREATE FUNCTION usp_permissions_getpermissions(p_userroleid int DEFAULT NULL)
RETURNS TABLE ("USERROLEID" int, "USERROLENAME" varchar, "USERROLEADMINNAME" varchar, "DBUSERID" int,
  "USERNAME" varchar, "SECURITYGROUPID" int, "SECURITYGROUPNAME" varchar, "PERMISSIONTYPEID" int,
  "PERMISSIONTYPENAME" varchar, "ISNOTACCESSDENIED" boolean, "SQLROLENAME" varchar)
LANGUAGE sql STABLE AS $$
  SELECT r.userroleid, r.userrolename, replace(r.userrolename, ' ', ''), u.dbuserid, u.username,
    g.securitygroupid, g.securitygroupname, p.permissiontypeid, p.permissiontypename, p.permissiontypeid <> 3,
    r.sqlrolename
  FROM dbuserrolesecurity s
  JOIN dbuserrole r ON r.userroleid = s.userroleid
  JOIN dbsecuritygroup g ON g.securitygroupid = s.securitygroupid
  JOIN permissiontype p ON p.permissiontypeid = s.permissiontypeid
  LEFT JOIN dbuser u ON lower(u.username) = lower(regexp_replace(session_user, '^QUAVIRA_', ''))
  WHERE s.userroleid = p_userroleid
  ORDER BY g.securitygroupname
$$;

-- Whether the user must log out (forced log-out time, deployment in progress).
CREATE FUNCTION usp_permissions_getdbuser_forcedlogout(p_dbuserid int DEFAULT NULL)
RETURNS TABLE ("DBUSERID" int, "FORCEDLOGOUTDATETIME" timestamp, "LOGOUTNOTES" varchar, "ISDEPLOYMENTINPROGRESS" boolean,
  "ISFORCEDLOGOUT" boolean)
LANGUAGE sql STABLE AS $$
  SELECT u.dbuserid, u.forcedlogoutdatetime, u.logoutnotes,
    coalesce((SELECT c.isdeploymentinprogress FROM config c ORDER BY c.configid LIMIT 1), false),
    u.forcedlogoutdatetime IS NOT NULL AND u.forcedlogoutdatetime <= localtimestamp
  FROM dbuser u WHERE u.dbuserid = p_dbuserid
$$;

-- The released version of the program.
CREATE FUNCTION usp_system_getcurrentversion()
RETURNS TABLE ("CURRENTVERSIONID" int, "MAJORVERSION" int, "MINORVERSION" int, "BUILDVERSION" int, "ADDEDDATETIME" timestamp)
LANGUAGE sql STABLE AS $$
  SELECT currentversionid, majorversion, minorversion, buildversion, addeddatetime
  FROM currentversion ORDER BY currentversionid DESC LIMIT 1
$$;

CREATE FUNCTION usp_system_savecurrentversion(INOUT p_currentversionid int DEFAULT NULL,
  p_majorversion int DEFAULT NULL, p_minorversion int DEFAULT NULL, p_buildversion int DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF p_majorversion IS NULL OR p_minorversion IS NULL OR p_buildversion IS NULL THEN
    RAISE EXCEPTION '*Major, minor and build version are required';
  END IF;
  IF p_currentversionid IS NULL OR NOT EXISTS (SELECT 1 FROM currentversion WHERE currentversionid = p_currentversionid) THEN
    INSERT INTO currentversion (majorversion, minorversion, buildversion)
    VALUES (p_majorversion, p_minorversion, p_buildversion) RETURNING currentversionid INTO p_currentversionid;
  ELSE
    UPDATE currentversion SET majorversion = p_majorversion, minorversion = p_minorversion, buildversion = p_buildversion
    WHERE currentversionid = p_currentversionid;
  END IF;
END $$;

-- The server's local date and time.
CREATE FUNCTION usp_system_getlocaldatetime()
RETURNS TABLE ("LOCALDATETIME" timestamp)
LANGUAGE sql STABLE AS $$ SELECT localtimestamp::timestamp(3) $$;

CREATE FUNCTION usp_system_getsysdatetime()
RETURNS TABLE ("SYSDATETIME" timestamp)
LANGUAGE sql STABLE AS $$ SELECT localtimestamp::timestamp(3) $$;

CREATE FUNCTION usp_system_getsysdate()
RETURNS TABLE ("SYSDATE" date)
LANGUAGE sql STABLE AS $$ SELECT current_date $$;

CREATE FUNCTION usp_system_getserveredition()
RETURNS TABLE ("SERVEREDITION" varchar)
LANGUAGE sql STABLE AS $$ SELECT ('PostgreSQL ' || current_setting('server_version'))::varchar $$;
