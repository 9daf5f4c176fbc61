-- usp_Permissions_* procedures: users, roles, security groups, passwords, two-factor, sessions and the
-- SQL login roles. A user signs in to the database as the login role QUAVIRA_<user name>.

-- The DBUserID of the user signed in to this connection.
CREATE OR REPLACE FUNCTION fn_currentdbuserid() RETURNS int
LANGUAGE sql STABLE AS $$
  SELECT dbuserid FROM dbuser WHERE lower('QUAVIRA_' || username) = lower(session_user)
$$;

-- Users --------------------------------------------------------------------------------------

CREATE FUNCTION usp_permissions_getdbuser(p_dbuserid int DEFAULT NULL)
RETURNS TABLE ("DBUSERID" int, "USERNAME" varchar, "COMPOSITEUSERNAME" varchar, "DISPLAYNAME" varchar,
  "EMAILADDRESS" varchar, "USERINITIALS" varchar, "OFFICEPHONE" varchar, "USERROLEID" int, "USERROLENAME" varchar,
  "CURRENTLOCATIONID" int, "CURRENTLOCATIONNAME" varchar, "ISACTIVE" boolean, "ISACCOUNTMANAGER" boolean,
  "ISWEBUSER" boolean, "ISSINGLESIGNON" boolean, "HASTWOFACTOR" boolean, "HASCHANGELOG" boolean,
  "ISAUTOCOLLAPSELEFTMENU" boolean, "ISAUTOCOLLAPSEFILTERPANEL" boolean, "ISTEMPORARYPASSWORD" boolean,
  "TEMPORARYPASSWORD" varchar, "TWOFACTORACCESSCODE" varchar, "TWOFACTORSECRETKEY" varchar,
  "DEFAULTTWOFACTORTYPEID" int, "ISTWOFACTORAUTHENTICATOREMAILSENT" boolean, "LASTLOGINDATETIME" timestamp)
LANGUAGE sql STABLE AS $$
  SELECT u.dbuserid, u.username, u.username, u.displayname, u.emailaddress, u.userinitials, u.officephone,
    u.userroleid, r.userrolename, u.currentlocationid, l.locationname, u.isactive, u.isaccountmanager,
    u.iswebuser OR r.iswebuser, u.issinglesignon, u.hastwofactor, u.haschangelog, u.isautocollapseleftmenu,
    u.isautocollapsefilterpanel, u.istemporarypassword, u.temporarypassword, u.twofactoraccesscode,
    u.twofactorsecretkey, u.defaulttwofactortypeid, u.istwofactorauthenticatoremailsent, u.lastlogindatetime
  FROM dbuser u JOIN dbuserrole r ON r.userroleid = u.userroleid
  LEFT JOIN location l ON l.locationid = u.currentlocationid
  WHERE p_dbuserid IS NULL OR u.dbuserid = p_dbuserid
  ORDER BY u.displayname
$$;

CREATE FUNCTION usp_getdbuser_simplelist(p_isaccountmanager boolean DEFAULT false, p_isactive boolean DEFAULT false)
RETURNS TABLE ("DBUSERID" int, "DISPLAYNAME" varchar, "USERINITIALS" varchar, "ISACTIVE" boolean, "ISACCOUNTMANAGER" boolean)
LANGUAGE sql STABLE AS $$
  SELECT u.dbuserid, u.displayname, u.userinitials, u.isactive, u.isaccountmanager
  FROM dbuser u JOIN dbuserrole r ON r.userroleid = u.userroleid
  WHERE r.isnotsystem AND (NOT coalesce(p_isaccountmanager, false) OR u.isaccountmanager)
    AND (NOT coalesce(p_isactive, false) OR u.isactive)
  ORDER BY u.displayname
$$;

CREATE FUNCTION usp_permissions_getdbuser_list(p_dbsearchtext varchar DEFAULT NULL, p_isnotsystem boolean DEFAULT false,
  p_userroleid int DEFAULT NULL, p_iscompositeactive boolean DEFAULT NULL)
RETURNS TABLE ("DBUSERID" int, "USERNAME" varchar, "DISPLAYNAME" varchar, "EMAILADDRESS" varchar, "USERINITIALS" varchar,
  "OFFICEPHONE" varchar, "USERROLEID" int, "USERROLENAME" varchar, "USERSTATUSNAME" varchar, "TRAFFICLIGHTID" int,
  "LASTLOGINDATETIME" timestamp, "ISCOMPOSITEACTIVE" boolean, "ISNOTSYSTEM" boolean, "ISWEBUSER" boolean,
  "ISTESTSYSTEMUSER" boolean, "ISALLLOCKED" boolean, "CANHAVEADMINPASSWORDRESET" boolean, "HASDROPDOWN" boolean)
LANGUAGE sql STABLE AS $$
  SELECT u.dbuserid, u.username, u.displayname, u.emailaddress, u.userinitials, u.officephone, u.userroleid,
    r.userrolename, st.userstatusname,
    CASE WHEN NOT u.isactive THEN 12 WHEN u.islocked OR u.isunauthorised THEN 3
         WHEN u.ispasswordresetemailpending OR u.isverifyemailpending THEN 2 ELSE 1 END,
    u.lastlogindatetime, u.isactive AND NOT u.islocked AND NOT u.isunauthorised, r.isnotsystem,
    u.iswebuser OR r.iswebuser, u.istestsystemuser, u.islocked OR u.isunauthorised,
    u.isactive AND u.emailaddress IS NOT NULL, true
  FROM dbuser u JOIN dbuserrole r ON r.userroleid = u.userroleid
  LEFT JOIN dbuserstatus st ON st.userstatusid = CASE WHEN NOT u.isactive THEN 12 WHEN u.isunauthorised THEN 11
       WHEN u.islocked THEN 8 WHEN u.isverifyemailpending THEN 1 WHEN u.ispasswordresetemailpending THEN 3
       WHEN u.istwofactorauthenticatoremailpending THEN 4 ELSE 7 END
  WHERE (p_dbsearchtext IS NULL OR u.username ILIKE '%' || p_dbsearchtext || '%' OR u.displayname ILIKE '%' || p_dbsearchtext || '%'
         OR u.emailaddress ILIKE '%' || p_dbsearchtext || '%')
    AND (NOT coalesce(p_isnotsystem, false) OR r.isnotsystem)
    AND (p_userroleid IS NULL OR u.userroleid = p_userroleid)
    AND (NOT coalesce(p_iscompositeactive, false) OR (u.isactive AND NOT u.islocked AND NOT u.isunauthorised))
  ORDER BY u.displayname
$$;

-- Adds or updates a user. A new user gets a temporary password and a pending password e-mail; the
-- security refresh job then makes the login role and sends the e-mail.
CREATE FUNCTION usp_permissions_savedbuser(INOUT p_dbuserid int DEFAULT NULL, p_displayname varchar DEFAULT NULL,
  p_emailaddress varchar DEFAULT NULL, p_isactive boolean DEFAULT false, p_officephone varchar DEFAULT NULL,
  p_userinitials varchar DEFAULT NULL, p_username varchar DEFAULT NULL, p_userroleid int DEFAULT NULL,
  p_hastwofactor boolean DEFAULT false, p_currentlocationid int DEFAULT NULL, p_isaccountmanager boolean DEFAULT false)
LANGUAGE plpgsql AS $$
DECLARE msg text := '';
BEGIN
  IF coalesce(trim(p_username), '') = '' THEN msg := msg || E'* User Name is required\n'; END IF;
  IF p_username !~ '^[A-Za-z0-9._-]*$' THEN msg := msg || E'* User Name may only hold letters, digits, ''.'', ''_'' and ''-''\n'; END IF;
  IF coalesce(trim(p_displayname), '') = '' THEN msg := msg || E'* Display Name is required\n'; END IF;
  IF coalesce(trim(p_emailaddress), '') = '' THEN msg := msg || E'* Email Address is required\n'; END IF;
  IF p_userroleid IS NULL THEN msg := msg || E'* User Role is required\n'; END IF;
  IF EXISTS (SELECT 1 FROM dbuser WHERE lower(username) = lower(p_username) AND dbuserid IS DISTINCT FROM p_dbuserid) THEN
    msg := msg || E'* The User Name is already in use\n';
  END IF;
  IF msg <> '' THEN RAISE EXCEPTION '%', rtrim(msg, E'\n'); END IF;
  IF p_dbuserid IS NULL THEN
    INSERT INTO dbuser (username, displayname, emailaddress, isactive, officephone, userinitials, userroleid,
      hastwofactor, currentlocationid, isaccountmanager, istemporarypassword, temporarypassword,
      ispasswordresetemailpending, passwordresetrequestdatetime)
    VALUES (p_username, p_displayname, p_emailaddress, coalesce(p_isactive, false), p_officephone, p_userinitials,
      p_userroleid, coalesce(p_hastwofactor, false), p_currentlocationid, coalesce(p_isaccountmanager, false), true,
      encode(gen_random_bytes(9), 'base64'), true, localtimestamp)
    RETURNING dbuserid INTO p_dbuserid;
  ELSE
    UPDATE dbuser SET username = p_username, displayname = p_displayname, emailaddress = p_emailaddress,
      isactive = coalesce(p_isactive, false), officephone = p_officephone, userinitials = p_userinitials,
      userroleid = p_userroleid, hastwofactor = coalesce(p_hastwofactor, false), currentlocationid = p_currentlocationid,
      isaccountmanager = coalesce(p_isaccountmanager, false)
    WHERE dbuserid = p_dbuserid;
    IF NOT FOUND THEN RAISE EXCEPTION '*The user could not be found'; END IF;
  END IF;
END $$;

CREATE FUNCTION usp_permissions_deletedbuser(p_dbuserid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  IF p_dbuserid = fn_currentdbuserid() THEN
    RAISE EXCEPTION '*You cannot delete yourself';
  END IF;
  BEGIN
    DELETE FROM dbuser WHERE dbuserid = p_dbuserid;
  EXCEPTION WHEN foreign_key_violation THEN
    RAISE EXCEPTION '*This user has records and cannot be deleted, make the user inactive instead';
  END;
END $$;

CREATE FUNCTION usp_permissions_savedbuser_options(INOUT p_dbuserid int DEFAULT NULL,
  p_isautocollapseleftmenu boolean DEFAULT false, p_isautocollapsefilterpanel boolean DEFAULT false,
  p_haschangelog boolean DEFAULT false)
LANGUAGE plpgsql AS $$
BEGIN
  p_dbuserid := coalesce(p_dbuserid, fn_currentdbuserid());
  UPDATE dbuser SET isautocollapseleftmenu = coalesce(p_isautocollapseleftmenu, false),
    isautocollapsefilterpanel = coalesce(p_isautocollapsefilterpanel, false), haschangelog = coalesce(p_haschangelog, false)
  WHERE dbuserid = p_dbuserid;
END $$;

CREATE FUNCTION usp_processdbuser_updatecurrentlocation(p_currentlocationid int DEFAULT NULL, p_dbuserid int DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$
  UPDATE dbuser SET currentlocationid = p_currentlocationid WHERE dbuserid = p_dbuserid
$$;

-- Users whose login role must be (re)made with their temporary password, and who get it by e-mail.
CREATE FUNCTION usp_permissions_getdbuser_isallpasswordresetemailpending()
RETURNS TABLE ("DBUSERID" int, "COMPOSITEUSERNAME" varchar, "DISPLAYNAME" varchar, "EMAILADDRESS" varchar, "TEMPORARYPASSWORD" varchar)
LANGUAGE sql STABLE AS $$
  SELECT dbuserid, username, displayname, emailaddress, temporarypassword FROM dbuser
  WHERE isactive AND ispasswordresetemailpending AND temporarypassword IS NOT NULL ORDER BY dbuserid
$$;

CREATE FUNCTION usp_permissions_getdbuser_istwofactorauthenticatoremailpending()
RETURNS TABLE ("DBUSERID" int, "COMPOSITEUSERNAME" varchar, "EMAILADDRESS" varchar)
LANGUAGE sql STABLE AS $$
  SELECT dbuserid, username, emailaddress FROM dbuser
  WHERE isactive AND istwofactorauthenticatoremailpending ORDER BY dbuserid
$$;

CREATE FUNCTION usp_permissions_getdbuser_isverifyemailpending()
RETURNS TABLE ("DBUSERID" int, "COMPOSITEUSERNAME" varchar, "DISPLAYNAME" varchar, "EMAILADDRESS" varchar, "VERIFYCODE" varchar)
LANGUAGE sql STABLE AS $$
  SELECT dbuserid, username, displayname, emailaddress, verifycode FROM dbuser
  WHERE isactive AND isverifyemailpending ORDER BY dbuserid
$$;

-- Users who sign in to the database server (not web-only users); only the active ones when asked.
CREATE FUNCTION usp_permissions_getdbuser_sqlserverlist(p_isactive boolean DEFAULT false)
RETURNS TABLE ("DBUSERID" int, "USERNAME" varchar, "LOGINNAME" varchar, "ISALLPASSWORDRESETEMAILPENDING" boolean)
LANGUAGE sql STABLE AS $$
  SELECT u.dbuserid, u.username, ('QUAVIRA_' || u.username)::varchar, u.ispasswordresetemailpending
  FROM dbuser u JOIN dbuserrole r ON r.userroleid = u.userroleid
  WHERE (NOT coalesce(p_isactive, false) OR u.isactive) AND r.iswindowsuser AND NOT u.iswebuser ORDER BY u.username
$$;

CREATE FUNCTION usp_permissions_processdbuser_forcedlogoutdatetime(p_dbuserid int DEFAULT NULL, p_logoutnotes varchar DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  UPDATE dbuser SET forcedlogoutdatetime = localtimestamp, logoutnotes = p_logoutnotes WHERE dbuserid = p_dbuserid;
  RAISE NOTICE 'User % will be logged out', p_dbuserid;
END $$;

-- Passwords ----------------------------------------------------------------------------------

-- Sets a user's own new password (checked against Config's length and daily-change limits).
CREATE FUNCTION usp_permissions_savedbuserpassword(INOUT p_dbuserid int DEFAULT NULL, p_userpassword varchar DEFAULT NULL,
  p_webuid int DEFAULT NULL)
LANGUAGE plpgsql AS $$
DECLARE c config; u dbuser;
BEGIN
  SELECT * INTO c FROM config ORDER BY configid LIMIT 1;
  SELECT * INTO u FROM dbuser WHERE dbuserid = p_dbuserid;
  IF NOT FOUND THEN RAISE EXCEPTION '*The user could not be found'; END IF;
  IF length(coalesce(p_userpassword, '')) < coalesce(c.passwordminlength, 8) THEN
    RAISE EXCEPTION '*The password must be at least % characters long', coalesce(c.passwordminlength, 8);
  END IF;
  IF length(p_userpassword) > coalesce(c.passwordmaxlength, 128) THEN
    RAISE EXCEPTION '*The password must be at most % characters long', coalesce(c.passwordmaxlength, 128);
  END IF;
  IF (SELECT count(*) FROM dbuserpassword WHERE dbuserid = p_dbuserid AND addeddatetime >= current_date) >= coalesce(c.passwordmaxchangesperday, 5) THEN
    RAISE EXCEPTION '*The password has been changed too many times today';
  END IF;
  IF EXISTS (SELECT 1 FROM (SELECT passwordhash FROM dbuserpassword WHERE dbuserid = p_dbuserid ORDER BY addeddatetime DESC LIMIT 5) h
             WHERE h.passwordhash = crypt(p_userpassword, h.passwordhash)) THEN
    RAISE EXCEPTION '*The password has been used recently, please choose another';
  END IF;
  UPDATE dbuser SET passwordhash = crypt(p_userpassword, gen_salt('bf')), passworddatetime = localtimestamp,
    istemporarypassword = false, temporarypassword = NULL, ispasswordresetemailpending = false,
    passwordresetrequestdatetime = NULL, islocked = false, failedlogincount = 0
  WHERE dbuserid = p_dbuserid RETURNING passwordhash INTO u.passwordhash;
  INSERT INTO dbuserpassword (dbuserid, passwordhash, addeduid) VALUES (p_dbuserid, u.passwordhash, coalesce(p_webuid, p_dbuserid));
END $$;

-- Whether the signed-in user's password may stay: a temporary password must be changed.
CREATE FUNCTION usp_permissions_processdbuserpassword_iscurrent()
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  IF EXISTS (SELECT 1 FROM dbuser WHERE dbuserid = fn_currentdbuserid() AND istemporarypassword) THEN
    RAISE EXCEPTION '*Your password is temporary and must be changed';
  END IF;
END $$;

-- Issues a temporary password; the security refresh job sets the login role to it and e-mails it.
CREATE FUNCTION usp_permissions_processdbuser_passwordresetrequest(p_dbuserid int DEFAULT NULL, p_temporarypassword varchar DEFAULT NULL,
  p_issqlloginmissing boolean DEFAULT false)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  UPDATE dbuser SET istemporarypassword = true, temporarypassword = coalesce(p_temporarypassword, encode(gen_random_bytes(9), 'base64')),
    ispasswordresetemailpending = true, passwordresetrequestdatetime = localtimestamp, islocked = false, failedlogincount = 0
  WHERE dbuserid = p_dbuserid AND isactive;
  IF NOT FOUND THEN RAISE EXCEPTION '*The user could not be found or is inactive'; END IF;
  RAISE NOTICE 'A temporary password will be e-mailed to user %', p_dbuserid;
END $$;

CREATE FUNCTION usp_permissions_processdbuser_passwordresetrequestall()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE u record; n int := 0;
BEGIN
  FOR u IN SELECT dbuserid FROM dbuser WHERE isactive AND NOT iswebuser AND dbuserid <> coalesce(fn_currentdbuserid(), 0) LOOP
    PERFORM usp_permissions_processdbuser_passwordresetrequest(u.dbuserid, NULL, true);
    n := n + 1;
  END LOOP;
  RAISE NOTICE '% password reset(s) requested', n;
END $$;

CREATE FUNCTION usp_permissions_processdbuser_passwordresetemailsent(p_dbuserid int DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$
  UPDATE dbuser SET ispasswordresetemailpending = false WHERE dbuserid = p_dbuserid
$$;

-- Sets the password of the login role the Job Manager Service signs in with (QUAVIRA_SQLAgent).
CREATE FUNCTION usp_permissions_processdbuser_sqlloginagentpassword(p_userpassword varchar DEFAULT NULL)
RETURNS void LANGUAGE plpgsql SECURITY DEFINER SET search_path = dbo AS $$
BEGIN
  IF coalesce(p_userpassword, '') = '' THEN RAISE EXCEPTION '*A password is required'; END IF;
  IF EXISTS (SELECT 1 FROM pg_roles WHERE rolname = 'QUAVIRA_SQLAgent') THEN
    EXECUTE format('ALTER ROLE %I PASSWORD %L', 'QUAVIRA_SQLAgent', p_userpassword);
  ELSE
    EXECUTE format('CREATE ROLE %I LOGIN PASSWORD %L IN ROLE quavira_users', 'QUAVIRA_SQLAgent', p_userpassword);
  END IF;
  RAISE NOTICE 'SQL Agent login password set';
END $$;

-- Verification and two-factor ----------------------------------------------------------------

CREATE FUNCTION usp_permissions_processdbuser_verifyrequest(p_dbuserid int DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$
  UPDATE dbuser SET isverified = false, isverifyemailpending = true,
    verifycode = lpad((floor(random() * 1000000))::int::text, 6, '0'), verifyrequestdatetime = localtimestamp
  WHERE dbuserid = p_dbuserid
$$;

CREATE FUNCTION usp_permissions_processdbuser_verifyemailsent(p_dbuserid int DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$ UPDATE dbuser SET isverifyemailpending = false WHERE dbuserid = p_dbuserid $$;

CREATE FUNCTION usp_permissions_processdbuser_validatecode(p_dbuserid int DEFAULT NULL, p_verifycode varchar DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  IF NOT EXISTS (SELECT 1 FROM dbuser WHERE dbuserid = p_dbuserid AND verifycode = p_verifycode
                 AND verifyrequestdatetime >= localtimestamp - make_interval(mins => coalesce((SELECT verifyrequestexpirymins FROM config ORDER BY configid LIMIT 1), 1440))) THEN
    RAISE EXCEPTION '*The code is invalid or has expired';
  END IF;
  PERFORM usp_permissions_processdbuser_verified(p_dbuserid);
END $$;

CREATE FUNCTION usp_permissions_processdbuser_verified(p_dbuserid int DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$
  UPDATE dbuser SET isverified = true, isverifyemailpending = false, verifycode = NULL WHERE dbuserid = p_dbuserid
$$;

-- Users still not verified a day after the request are deleted (or made inactive if they have records).
CREATE FUNCTION usp_permissions_processdbuser_deleteisnotverified()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE u record; n int := 0;
BEGIN
  FOR u IN SELECT dbuserid FROM dbuser WHERE NOT isverified AND verifyrequestdatetime < localtimestamp - interval '1 day' LOOP
    BEGIN
      DELETE FROM dbuser WHERE dbuserid = u.dbuserid;
    EXCEPTION WHEN foreign_key_violation THEN
      UPDATE dbuser SET isactive = false WHERE dbuserid = u.dbuserid;
    END;
    n := n + 1;
  END LOOP;
  RAISE NOTICE '% unverified user(s) removed', n;
END $$;

CREATE FUNCTION usp_permissions_gettwofactortype()
RETURNS TABLE ("TWOFACTORTYPEID" int, "TWOFACTORTYPENAME" varchar)
LANGUAGE sql STABLE AS $$ SELECT twofactortypeid, twofactortypename FROM twofactortype ORDER BY twofactortypeid $$;

CREATE FUNCTION usp_permissions_gettwofactordevice(p_dbuserid int DEFAULT NULL, p_devicename varchar DEFAULT NULL)
RETURNS TABLE ("TWOFACTORDEVICEID" int, "DBUSERID" int, "DEVICENAME" varchar, "SESSIONID" int, "EXPIRYDATETIME" timestamp)
LANGUAGE sql STABLE AS $$
  SELECT twofactordeviceid, dbuserid, devicename, sessionid, expirydatetime FROM twofactordevice
  WHERE (p_dbuserid IS NULL OR dbuserid = p_dbuserid) AND (p_devicename IS NULL OR lower(devicename) = lower(p_devicename))
    AND (expirydatetime IS NULL OR expirydatetime > localtimestamp)
$$;

-- A new e-mailed access code, valid for Config.TWOFACTORACCESSCODEEXPIRYMINS.
CREATE FUNCTION usp_permissions_processdbuser_twofactoraccesscoderequest(p_dbuserid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  UPDATE dbuser SET twofactoraccesscode = lpad((floor(random() * 1000000))::int::text, 6, '0'),
    twofactoraccesscodedatetime = localtimestamp
  WHERE dbuserid = p_dbuserid AND isactive;
  IF NOT FOUND THEN RAISE EXCEPTION '*The user could not be found or is inactive'; END IF;
END $$;

-- Checks an e-mailed access code; a valid code is used up.
CREATE FUNCTION usp_permissions_processdbuser_twofactoraccesscode(p_dbuserid int DEFAULT NULL,
  p_twofactoraccesscode varchar DEFAULT NULL, p_webuid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  UPDATE dbuser SET twofactoraccesscode = NULL, twofactoraccesscodedatetime = NULL, defaulttwofactortypeid = 1
  WHERE dbuserid = p_dbuserid AND twofactoraccesscode = trim(p_twofactoraccesscode)
    AND twofactoraccesscodedatetime >= localtimestamp - make_interval(mins => coalesce((SELECT twofactoraccesscodeexpirymins FROM config ORDER BY configid LIMIT 1), 10));
  IF NOT FOUND THEN RAISE EXCEPTION '*The access code is invalid or has expired'; END IF;
END $$;

-- A new authenticator secret (base32), to be e-mailed as a set-up code.
CREATE FUNCTION usp_permissions_processdbuser_twofactorauthenticatorrequest(p_dbuserid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE k text := '';
BEGIN
  FOR i IN 1..16 LOOP
    k := k || substr('ABCDEFGHIJKLMNOPQRSTUVWXYZ234567', 1 + floor(random() * 32)::int, 1);
  END LOOP;
  UPDATE dbuser SET twofactorsecretkey = k, istwofactorauthenticatoremailpending = true,
    istwofactorauthenticatoremailsent = false
  WHERE dbuserid = p_dbuserid AND isactive;
  IF NOT FOUND THEN RAISE EXCEPTION '*The user could not be found or is inactive'; END IF;
END $$;

CREATE FUNCTION usp_permissions_processdbuser_twofactorauthenticatoremailsent(p_dbuserid int DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$
  UPDATE dbuser SET istwofactorauthenticatoremailpending = false, istwofactorauthenticatoremailsent = true, defaulttwofactortypeid = 2
  WHERE dbuserid = p_dbuserid
$$;

-- Sessions -----------------------------------------------------------------------------------

-- Records a sign-in of the connection's user (or the given user) as a login session.
CREATE FUNCTION usp_permissions_processlogin(p_dbuserid int DEFAULT NULL, p_appname varchar DEFAULT NULL,
  p_machinename varchar DEFAULT NULL, p_devicename varchar DEFAULT NULL, p_istrustdevice boolean DEFAULT false)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE v_id int := coalesce(p_dbuserid, fn_currentdbuserid());
BEGIN
  IF v_id IS NULL THEN RAISE EXCEPTION '*The user could not be found'; END IF;
  INSERT INTO loginsession (dbuserid, sessionid, processid, appname, machinename)
  VALUES (v_id, pg_backend_pid(), pg_backend_pid(), coalesce(p_appname, current_setting('application_name')), p_machinename);
  UPDATE dbuser SET lastlogindatetime = localtimestamp, forcedlogoutdatetime = NULL, logoutnotes = NULL WHERE dbuserid = v_id;
  IF coalesce(p_istrustdevice, false) AND p_devicename IS NOT NULL THEN
    INSERT INTO twofactordevice (dbuserid, devicename, sessionid, expirydatetime)
    VALUES (v_id, p_devicename, pg_backend_pid(),
      localtimestamp + make_interval(days => coalesce((SELECT twofactorexpirydays FROM config ORDER BY configid LIMIT 1), 30)));
  END IF;
END $$;

CREATE FUNCTION usp_permissions_getloginsession(p_dbuserid int DEFAULT NULL)
RETURNS TABLE ("LOGINSESSIONID" int, "DBUSERID" int, "SESSIONID" int, "PROCESSID" int, "APPNAME" varchar,
  "MACHINENAME" varchar, "ADDEDDATETIME" timestamp)
LANGUAGE sql STABLE AS $$
  SELECT loginsessionid, dbuserid, sessionid, processid, appname, machinename, addeddatetime FROM loginsession
  WHERE p_dbuserid IS NULL OR dbuserid = p_dbuserid ORDER BY addeddatetime DESC
$$;

-- Connections to this database by a QUAVIRA_ login whose user is unknown, inactive or not allowed.
CREATE FUNCTION usp_permissions_getunauthorisedsession()
RETURNS TABLE ("DBUSERID" int, "USERNAME" varchar, "DISPLAYNAME" varchar, "EMAILADDRESS" varchar, "LOGINNAME" varchar,
  "APPNAME" varchar, "MACHINENAME" varchar, "LOGINDATETIME" timestamp, "SQLSESSIONID" smallint, "PROCESSID" int)
LANGUAGE sql STABLE AS $$
  SELECT u.dbuserid, coalesce(u.username, regexp_replace(a.usename, '^QUAVIRA_', ''))::varchar, u.displayname,
    u.emailaddress, a.usename::varchar, a.application_name::varchar, coalesce(a.client_hostname, host(a.client_addr))::varchar,
    a.backend_start::timestamp, (a.pid % 32768)::smallint, a.pid
  FROM pg_stat_activity a
  LEFT JOIN dbuser u ON lower('QUAVIRA_' || u.username) = lower(a.usename)
  LEFT JOIN dbuserrole r ON r.userroleid = u.userroleid
  WHERE a.datname = current_database() AND a.usename LIKE 'QUAVIRA\_%' AND a.usename <> 'QUAVIRA_SQLAgent'
    AND (u.dbuserid IS NULL OR NOT u.isactive OR u.isunauthorised OR NOT r.iswindowsuser)
$$;

CREATE FUNCTION usp_permissions_processdbuser_unauthorised(p_dbuserid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  UPDATE dbuser SET isunauthorised = true, forcedlogoutdatetime = localtimestamp,
    logoutnotes = 'Unauthorised access' WHERE dbuserid = p_dbuserid;
  RAISE NOTICE 'User % marked unauthorised', p_dbuserid;
END $$;

-- Roles, security groups and permissions -----------------------------------------------------

CREATE FUNCTION usp_permissions_getdbmenusection()
RETURNS TABLE ("DBMENUSECTIONID" int, "DBMENUSECTIONNAME" varchar)
LANGUAGE sql STABLE AS $$ SELECT dbmenusectionid, dbmenusectionname FROM dbmenusection ORDER BY dbmenusectionid $$;

CREATE FUNCTION usp_permissions_getpermissiontype()
RETURNS TABLE ("PERMISSIONTYPEID" int, "PERMISSIONTYPENAME" varchar, "ADMINNAME" varchar, "ISFULLACCESS" boolean,
  "ISREADONLY" boolean, "ISACCESSDENIED" boolean, "ISNOTREADONLY" boolean, "ISNOTACCESSDENIED" boolean)
LANGUAGE sql STABLE AS $$
  SELECT permissiontypeid, permissiontypename, adminname, permissiontypeid = 1, permissiontypeid = 2, permissiontypeid = 3,
    permissiontypeid <> 2, permissiontypeid <> 3
  FROM permissiontype ORDER BY permissiontypeid
$$;

CREATE FUNCTION usp_permissions_getdbsecuritygroup(p_isuserconfigurable boolean DEFAULT false)
RETURNS TABLE ("SECURITYGROUPID" int, "SECURITYGROUPNAME" varchar, "ADMINNAME" varchar, "DBMENUSECTIONID" int,
  "ISSYSTEM" boolean, "ISUNIVERSALFULLACCESS" boolean, "ISUSERCONFIGURABLE" boolean)
LANGUAGE sql STABLE AS $$
  SELECT securitygroupid, securitygroupname, adminname, dbmenusectionid, issystem, isuniversalfullaccess, isuserconfigurable
  FROM dbsecuritygroup WHERE NOT coalesce(p_isuserconfigurable, false) OR isuserconfigurable
  ORDER BY securitygroupname
$$;

CREATE FUNCTION usp_permissions_getdbuserrole(p_isnotsystem boolean DEFAULT false, p_userroleid int DEFAULT NULL,
  p_iswebserviceuser boolean DEFAULT false)
RETURNS TABLE ("USERROLEID" int, "USERROLENAME" varchar, "USERROLETYPEID" int, "SQLROLENAME" varchar,
  "ISNOTSYSTEM" boolean, "ISWEBUSER" boolean, "ISWINDOWSUSER" boolean, "ISWEBSERVICEUSER" boolean)
LANGUAGE sql STABLE AS $$
  SELECT userroleid, userrolename, userroletypeid, sqlrolename, isnotsystem, iswebuser, iswindowsuser, iswebserviceuser
  FROM dbuserrole
  WHERE (CASE WHEN coalesce(p_isnotsystem, false) THEN isnotsystem OR userroleid = p_userroleid
              ELSE p_userroleid IS NULL OR userroleid = p_userroleid END)
    AND (NOT coalesce(p_iswebserviceuser, false) OR iswebserviceuser)
  ORDER BY userrolename
$$;

CREATE FUNCTION usp_permissions_savedbuserrole(INOUT p_userroleid int DEFAULT NULL, p_userrolename varchar DEFAULT NULL,
  p_userroletypeid int DEFAULT 1, p_iswebuser boolean DEFAULT false, p_iswindowsuser boolean DEFAULT true)
LANGUAGE plpgsql AS $$
BEGIN
  IF coalesce(trim(p_userrolename), '') = '' THEN RAISE EXCEPTION '*User Role Name is required'; END IF;
  IF EXISTS (SELECT 1 FROM dbuserrole WHERE lower(userrolename) = lower(p_userrolename) AND userroleid IS DISTINCT FROM p_userroleid) THEN
    RAISE EXCEPTION '*The User Role Name is already in use';
  END IF;
  IF p_userroleid IS NULL THEN
    INSERT INTO dbuserrole (userrolename, userroletypeid, sqlrolename, iswebuser, iswindowsuser)
    VALUES (p_userrolename, coalesce(p_userroletypeid, 1), 'QUAVIRA_Role_' || regexp_replace(p_userrolename, '[^A-Za-z0-9]', '', 'g'),
      coalesce(p_iswebuser, false), coalesce(p_iswindowsuser, true))
    RETURNING userroleid INTO p_userroleid;
    PERFORM usp_permissions_processdbuserrolesecurity_refresh();
  ELSE
    UPDATE dbuserrole SET userrolename = p_userrolename, userroletypeid = coalesce(p_userroletypeid, userroletypeid),
      iswebuser = coalesce(p_iswebuser, iswebuser), iswindowsuser = coalesce(p_iswindowsuser, iswindowsuser)
    WHERE userroleid = p_userroleid;
  END IF;
END $$;

CREATE FUNCTION usp_permissions_deletedbuserrole(p_userroleid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  IF p_userroleid IN (1, 8) THEN RAISE EXCEPTION '*The Admin and System roles cannot be deleted'; END IF;
  IF EXISTS (SELECT 1 FROM dbuser WHERE userroleid = p_userroleid) THEN
    RAISE EXCEPTION '*The role still has users and cannot be deleted';
  END IF;
  DELETE FROM dbuserrole WHERE userroleid = p_userroleid;
END $$;

-- Every role gets a row for every security group: full access for Admin and System, access denied
-- for the others until set.
CREATE FUNCTION usp_permissions_processdbuserrolesecurity_refresh()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE n int;
BEGIN
  INSERT INTO dbuserrolesecurity (userroleid, securitygroupid, permissiontypeid)
  SELECT r.userroleid, g.securitygroupid, CASE WHEN r.userroleid IN (1, 8) THEN 1 ELSE 3 END
  FROM dbuserrole r CROSS JOIN dbsecuritygroup g
  WHERE NOT EXISTS (SELECT 1 FROM dbuserrolesecurity s WHERE s.userroleid = r.userroleid AND s.securitygroupid = g.securitygroupid);
  GET DIAGNOSTICS n = ROW_COUNT;
  RAISE NOTICE '% role permission(s) added', n;
END $$;

CREATE FUNCTION usp_permissions_getdbuserrolesecurity(p_userrolesecurityid int DEFAULT NULL)
RETURNS TABLE ("USERROLESECURITYID" int, "USERROLEID" int, "USERROLENAME" varchar, "SECURITYGROUPID" int,
  "SECURITYGROUPNAME" varchar, "PERMISSIONTYPEID" int, "PERMISSIONTYPENAME" varchar, "LASTUPDATEDDATETIME" timestamp)
LANGUAGE sql STABLE AS $$
  SELECT s.userrolesecurityid, s.userroleid, r.userrolename, s.securitygroupid, g.securitygroupname,
    s.permissiontypeid, p.permissiontypename, s.lastupdateddatetime
  FROM dbuserrolesecurity s JOIN dbuserrole r ON r.userroleid = s.userroleid
  JOIN dbsecuritygroup g ON g.securitygroupid = s.securitygroupid JOIN permissiontype p ON p.permissiontypeid = s.permissiontypeid
  WHERE p_userrolesecurityid IS NULL OR s.userrolesecurityid = p_userrolesecurityid
$$;

CREATE FUNCTION usp_permissions_getdbuserrolesecurity_list(p_securitygroupid int DEFAULT NULL, p_userroleid int DEFAULT NULL)
RETURNS TABLE ("USERROLESECURITYID" int, "USERROLEID" int, "USERROLENAME" varchar, "SECURITYGROUPID" int,
  "SECURITYGROUPNAME" varchar, "PERMISSIONTYPEID" int, "PERMISSIONTYPENAME" varchar, "LASTUPDATEDTEXT" varchar,
  "ISCOMPOSITEUSERCONFIGURABLE" boolean)
LANGUAGE sql STABLE AS $$
  SELECT s.userrolesecurityid, s.userroleid, r.userrolename, s.securitygroupid, g.securitygroupname,
    s.permissiontypeid, p.permissiontypename,
    (to_char(s.lastupdateddatetime, 'DD/MM/YYYY HH24:MI') || coalesce(' by ' || u.displayname, ''))::varchar,
    g.isuserconfigurable AND r.isnotsystem
  FROM dbuserrolesecurity s JOIN dbuserrole r ON r.userroleid = s.userroleid
  JOIN dbsecuritygroup g ON g.securitygroupid = s.securitygroupid JOIN permissiontype p ON p.permissiontypeid = s.permissiontypeid
  LEFT JOIN dbuser u ON u.dbuserid = s.lastupdateduid
  WHERE (p_securitygroupid IS NULL OR s.securitygroupid = p_securitygroupid) AND (p_userroleid IS NULL OR s.userroleid = p_userroleid)
    AND g.isuserconfigurable
  ORDER BY r.userrolename, g.securitygroupname
$$;

CREATE FUNCTION usp_permissions_getdbuserrolesecurity_isfullaccess(p_userroleid int DEFAULT NULL, p_securitygroupid int DEFAULT NULL)
RETURNS TABLE ("ISFULLACCESS" boolean)
LANGUAGE sql STABLE AS $$
  SELECT coalesce(bool_and(permissiontypeid = 1), false) FROM dbuserrolesecurity
  WHERE userroleid = p_userroleid AND (p_securitygroupid IS NULL OR securitygroupid = p_securitygroupid)
$$;

CREATE FUNCTION usp_permissions_savedbuserrolesecurity(p_permissiontypeid int DEFAULT NULL, INOUT p_userrolesecurityid int DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF p_permissiontypeid IS NULL THEN RAISE EXCEPTION '*Permission Type is required'; END IF;
  IF EXISTS (SELECT 1 FROM dbuserrolesecurity WHERE userrolesecurityid = p_userrolesecurityid AND userroleid IN (1, 8)) THEN
    RAISE EXCEPTION '*The permissions of the Admin and System roles cannot be changed';
  END IF;
  UPDATE dbuserrolesecurity SET permissiontypeid = p_permissiontypeid, lastupdateddatetime = localtimestamp,
    lastupdateduid = fn_currentdbuserid()
  WHERE userrolesecurityid = p_userrolesecurityid;
  IF NOT FOUND THEN RAISE EXCEPTION '*The permission record could not be found'; END IF;
  UPDATE config SET issecurityrefresh = true;
END $$;

CREATE FUNCTION usp_permissions_getdbuserpermission(p_username varchar DEFAULT NULL)
RETURNS TABLE ("DBUSERID" int, "USERNAME" varchar, "USERROLEID" int, "USERROLENAME" varchar, "SECURITYGROUPID" int,
  "SECURITYGROUPNAME" varchar, "SECURITYGROUPADMINNAME" varchar, "PERMISSIONTYPEID" int, "PERMISSIONTYPENAME" varchar,
  "PERMISSIONTYPEADMINNAME" varchar, "ISFULLACCESS" boolean, "ISNOTACCESSDENIED" boolean, "SQLROLENAME" varchar, "PROCNAME" varchar)
LANGUAGE sql STABLE AS $$
  SELECT u.dbuserid, u.username, u.userroleid, r.userrolename, g.securitygroupid, g.securitygroupname, g.adminname,
    p.permissiontypeid, p.permissiontypename, p.adminname, p.permissiontypeid = 1, p.permissiontypeid <> 3, r.sqlrolename,
    NULL::varchar
  FROM dbuser u JOIN dbuserrole r ON r.userroleid = u.userroleid
  JOIN dbuserrolesecurity s ON s.userroleid = u.userroleid
  JOIN dbsecuritygroup g ON g.securitygroupid = s.securitygroupid JOIN permissiontype p ON p.permissiontypeid = s.permissiontypeid
  WHERE p_username IS NULL OR lower(u.username) = lower(p_username)
  ORDER BY u.username, g.securitygroupname
$$;

CREATE FUNCTION usp_permissions_getpermissions_web(p_userroleid int DEFAULT NULL)
RETURNS TABLE ("USERROLEID" int, "USERROLENAME" varchar, "USERROLEADMINNAME" varchar, "DBUSERID" int,
  "USERNAME" varchar, "SECURITYGROUPID" int, "SECURITYGROUPNAME" varchar, "PERMISSIONTYPEID" int,
  "PERMISSIONTYPENAME" varchar, "ISNOTACCESSDENIED" boolean, "SQLROLENAME" varchar)
LANGUAGE sql STABLE AS $$
  SELECT * FROM usp_permissions_getpermissions(p_userroleid) p
  WHERE EXISTS (SELECT 1 FROM dbuserrole r WHERE r.userroleid = p."USERROLEID" AND (r.iswebuser OR r.iswebserviceuser OR r.userroleid IN (1, 8)))
$$;

-- SQL roles and login roles ------------------------------------------------------------------

-- Role SQL roles named in DBUserRole that the server lacks / that the server has but no role names.
CREATE FUNCTION usp_permissions_getdbuserrole_missingsqlrole()
RETURNS TABLE ("SQLROLENAME" varchar)
LANGUAGE sql STABLE AS $$
  SELECT r.sqlrolename FROM dbuserrole r
  WHERE r.sqlrolename IS NOT NULL AND NOT EXISTS (SELECT 1 FROM pg_roles p WHERE p.rolname = r.sqlrolename)
  ORDER BY 1
$$;

CREATE FUNCTION usp_permissions_getdbuserrole_invalidsqlrole()
RETURNS TABLE ("SQLROLENAME" varchar)
LANGUAGE sql STABLE AS $$
  SELECT p.rolname::varchar FROM pg_roles p
  WHERE p.rolname LIKE 'QUAVIRA\_Role\_%' AND NOT EXISTS (SELECT 1 FROM dbuserrole r WHERE r.sqlrolename = p.rolname)
  ORDER BY 1
$$;

-- Active users with no login role / database users (the role granted to its login QUAVIRA_<user>) with
-- no active user; a login without a database user is not one.
CREATE FUNCTION usp_permissions_getsqluser_missing()
RETURNS TABLE ("USERNAME" varchar)
LANGUAGE sql STABLE AS $$
  SELECT u.username FROM dbuser u JOIN dbuserrole r ON r.userroleid = u.userroleid
  WHERE u.isactive AND r.iswindowsuser AND NOT u.iswebuser
    AND NOT EXISTS (SELECT 1 FROM pg_roles p WHERE lower(p.rolname) = lower('QUAVIRA_' || u.username))
  ORDER BY 1
$$;

CREATE FUNCTION usp_permissions_getsqluser_invalid()
RETURNS TABLE ("USERNAME" varchar)
LANGUAGE sql STABLE AS $$
  SELECT d.rolname::varchar FROM pg_roles p JOIN pg_auth_members m ON m.member = p.oid JOIN pg_roles d ON d.oid = m.roleid
  WHERE p.rolcanlogin AND p.rolname LIKE 'QUAVIRA\_%' AND p.rolname <> 'QUAVIRA_SQLAgent'
    AND NOT d.rolcanlogin AND lower(d.rolname) = lower(regexp_replace(p.rolname, '^QUAVIRA_', ''))
    AND NOT EXISTS (SELECT 1 FROM dbuser u WHERE u.isactive AND lower('QUAVIRA_' || u.username) = lower(p.rolname))
  ORDER BY 1
$$;

-- Puts every active user's login role into its role's SQL role (and the program's group role).
CREATE FUNCTION usp_permissions_processsqlrolemember_addall()
RETURNS void LANGUAGE plpgsql SECURITY DEFINER SET search_path = dbo AS $$
DECLARE m record;
BEGIN
  FOR m IN SELECT p.rolname AS login, r.sqlrolename FROM dbuser u JOIN dbuserrole r ON r.userroleid = u.userroleid
           JOIN pg_roles p ON lower(p.rolname) = lower('QUAVIRA_' || u.username)
           WHERE u.isactive AND EXISTS (SELECT 1 FROM pg_roles q WHERE q.rolname = r.sqlrolename)
             AND NOT EXISTS (SELECT 1 FROM pg_auth_members a JOIN pg_roles g ON g.oid = a.roleid
                             WHERE a.member = p.oid AND g.rolname = r.sqlrolename) LOOP
    EXECUTE format('GRANT %I TO %I', m.sqlrolename, m.login);
    RAISE NOTICE 'GRANT % TO %', m.sqlrolename, m.login;
  END LOOP;
END $$;

CREATE FUNCTION usp_permissions_processsqlrolemember_dropall()
RETURNS void LANGUAGE plpgsql SECURITY DEFINER SET search_path = dbo AS $$
DECLARE m record;
BEGIN
  FOR m IN SELECT g.rolname AS grp, l.rolname AS login FROM pg_auth_members a
           JOIN pg_roles g ON g.oid = a.roleid JOIN pg_roles l ON l.oid = a.member
           WHERE g.rolname LIKE 'QUAVIRA\_Role\_%' LOOP
    EXECUTE format('REVOKE %I FROM %I', m.grp, m.login);
    RAISE NOTICE 'REVOKE % FROM %', m.grp, m.login;
  END LOOP;
END $$;

-- Grants the program's rights to every role SQL role and active login, and revokes them from the
-- logins of inactive or unknown users; reports each statement.
CREATE FUNCTION usp_permissions_processrevokeandgrant()
RETURNS void LANGUAGE plpgsql SECURITY DEFINER SET search_path = dbo AS $$
DECLARE m record;
BEGIN
  FOR m IN SELECT p.rolname FROM pg_roles p JOIN pg_auth_members a ON a.member = p.oid
           JOIN pg_roles g ON g.oid = a.roleid AND g.rolname = 'quavira_users'
           WHERE p.rolname LIKE 'QUAVIRA\_%' AND p.rolname NOT LIKE 'QUAVIRA\_Role\_%' AND p.rolname <> 'QUAVIRA_SQLAgent'
             AND NOT EXISTS (SELECT 1 FROM dbuser u WHERE u.isactive AND NOT u.isunauthorised AND lower('QUAVIRA_' || u.username) = lower(p.rolname)) LOOP
    EXECUTE format('REVOKE quavira_users FROM %I', m.rolname);
    RAISE NOTICE 'REVOKE quavira_users FROM %', m.rolname;
  END LOOP;
  FOR m IN SELECT r.sqlrolename AS rolname FROM dbuserrole r JOIN pg_roles p ON p.rolname = r.sqlrolename
           WHERE NOT pg_has_role(p.rolname, 'quavira_users', 'MEMBER') LOOP
    EXECUTE format('GRANT quavira_users TO %I', m.rolname);
    RAISE NOTICE 'GRANT quavira_users TO %', m.rolname;
  END LOOP;
  FOR m IN SELECT p.rolname FROM dbuser u JOIN pg_roles p ON lower(p.rolname) = lower('QUAVIRA_' || u.username)
           WHERE u.isactive AND NOT u.isunauthorised
             AND NOT EXISTS (SELECT 1 FROM pg_auth_members a JOIN pg_roles g ON g.oid = a.roleid
                             WHERE a.member = p.oid AND g.rolname = 'quavira_users') LOOP
    EXECUTE format('GRANT quavira_users TO %I', m.rolname);
    RAISE NOTICE 'GRANT quavira_users TO %', m.rolname;
  END LOOP;
END $$;

CREATE FUNCTION usp_permissions_processconfig_clearsecurityrefresh()
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  UPDATE config SET issecurityrefresh = false;
  RAISE NOTICE 'Security refresh flag cleared';
END $$;

CREATE FUNCTION usp_processconfig_issecurityrefresh()
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  UPDATE config SET issecurityrefresh = true;
  RAISE NOTICE 'Security refresh requested';
END $$;
