-- usp_System_* procedures: configuration, error log, event log, scheduler, remote servers, overnight
-- housekeeping and the small look-ups.

-- Configuration ------------------------------------------------------------------------------

CREATE FUNCTION usp_system_saveconfig(p_bankdetailstext varchar DEFAULT NULL, p_companyfootertext varchar DEFAULT NULL,
  p_companyname varchar DEFAULT NULL, INOUT p_configid int DEFAULT NULL, p_criticalstocklevelpercent numeric DEFAULT NULL,
  p_currentdatetime timestamp DEFAULT NULL, p_purchaseorderemailcc varchar DEFAULT NULL, p_reporttitle varchar DEFAULT NULL,
  p_rrpmargin numeric DEFAULT NULL, p_sagefromdate date DEFAULT NULL, p_sagetodate date DEFAULT NULL,
  p_testemailaddress varchar DEFAULT NULL, p_wwagencybankdetailstext varchar DEFAULT NULL,
  p_wwagencycompanyfootertext varchar DEFAULT NULL, p_iswoocommercedebug boolean DEFAULT NULL,
  p_scheduledispatchwarningdays int DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF coalesce(trim(p_companyname), '') = '' THEN
    RAISE EXCEPTION '*Company Name is required';
  END IF;
  IF p_sagefromdate > p_sagetodate THEN
    RAISE EXCEPTION '*Sage From Date must not be after Sage To Date';
  END IF;
  IF p_configid IS NULL THEN
    SELECT configid INTO p_configid FROM config ORDER BY configid LIMIT 1;
  END IF;
  UPDATE config SET bankdetailstext = p_bankdetailstext, companyfootertext = p_companyfootertext,
    companyname = p_companyname, criticalstocklevelpercent = p_criticalstocklevelpercent,
    currentdatetime = p_currentdatetime, purchaseorderemailcc = p_purchaseorderemailcc, reporttitle = p_reporttitle,
    rrpmargin = p_rrpmargin, sagefromdate = p_sagefromdate, sagetodate = p_sagetodate,
    testemailaddress = p_testemailaddress, wwagencybankdetailstext = p_wwagencybankdetailstext,
    wwagencycompanyfootertext = p_wwagencycompanyfootertext,
    iswoocommercedebug = coalesce(p_iswoocommercedebug, iswoocommercedebug),
    scheduledispatchwarningdays = coalesce(p_scheduledispatchwarningdays, scheduledispatchwarningdays)
  WHERE configid = p_configid;
  IF NOT FOUND THEN
    RAISE EXCEPTION '*The Config record could not be found';
  END IF;
END $$;

CREATE FUNCTION usp_system_getconfig_deployment()
RETURNS TABLE ("CONFIGID" int, "ISDEPLOYMENTINPROGRESS" boolean, "DEPLOYMENTDATETIME" timestamp, "DATABASEID" int)
LANGUAGE sql STABLE AS $$
  SELECT configid, isdeploymentinprogress, deploymentdatetime, databaseid FROM config ORDER BY configid LIMIT 1
$$;

-- The addresses that SQL timeout alerts go to, one row each (Config.SMSALERTEMAILADDRESS, ';' separated).
CREATE FUNCTION usp_system_getconfig_smsalertrecipientlist()
RETURNS TABLE ("EMAILADDRESS" varchar)
LANGUAGE sql STABLE AS $$
  SELECT trim(x)::varchar FROM config c, regexp_split_to_table(coalesce(c.smsalertemailaddress, ''), '[;,]') x
  WHERE c.configid = (SELECT min(configid) FROM config) AND trim(x) <> ''
$$;

CREATE FUNCTION usp_system_getconfig_updatescript()
RETURNS TABLE ("UPDATESCRIPT" varchar)
LANGUAGE sql STABLE AS $$ SELECT updatescript FROM config ORDER BY configid LIMIT 1 $$;

CREATE FUNCTION usp_system_getconfig_webstatus()
RETURNS TABLE ("ISWEBSITEOFFLINE" boolean, "ISWEBSITEACTIONNOTIFICATION" boolean)
LANGUAGE sql STABLE AS $$ SELECT iswebsiteoffline, iswebsiteactionnotification FROM config ORDER BY configid LIMIT 1 $$;

CREATE FUNCTION usp_system_processconfig_azurelevelelevateddatetime(p_iselevated boolean DEFAULT false)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  UPDATE config SET azurelevelelevateddatetime = CASE WHEN p_iselevated THEN localtimestamp END;
  RAISE NOTICE 'Database level %', CASE WHEN p_iselevated THEN 'elevated' ELSE 'restored' END;
END $$;

CREATE FUNCTION usp_system_processconfig_setisdeploymentinprogress()
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  UPDATE config SET isdeploymentinprogress = true, deploymentdatetime = localtimestamp;
  RAISE NOTICE 'Deployment in progress set';
END $$;

CREATE FUNCTION usp_system_processconfig_resetisdeploymentinprogress()
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  UPDATE config SET isdeploymentinprogress = false;
  RAISE NOTICE 'Deployment in progress cleared';
END $$;

-- Web cache expiry ---------------------------------------------------------------------------

CREATE FUNCTION usp_system_getdbwebcacheexpiry()
RETURNS TABLE ("PROCID" int, "EXPIRYDATETIME" timestamp)
LANGUAGE sql STABLE AS $$ SELECT procid, expirydatetime FROM dbwebcacheexpiry ORDER BY procid $$;

CREATE FUNCTION usp_system_savedbwebcacheexpiry(INOUT p_procid int DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  INSERT INTO dbwebcacheexpiry (procid, expirydatetime) VALUES (p_procid, localtimestamp)
  ON CONFLICT (procid) DO UPDATE SET expirydatetime = excluded.expirydatetime;
END $$;

CREATE FUNCTION usp_system_deletedbwebcacheexpiry()
RETURNS void LANGUAGE sql AS $$ DELETE FROM dbwebcacheexpiry $$;

-- Look-ups -----------------------------------------------------------------------------------

CREATE FUNCTION usp_system_getdayofweek()
RETURNS TABLE ("DAYOFWEEKID" int, "DAYOFWEEKNAME" varchar)
LANGUAGE sql STABLE AS $$ SELECT dayofweekid, dayofweekname FROM dayofweek ORDER BY dayofweekid $$;

CREATE FUNCTION usp_system_gethourofday()
RETURNS TABLE ("HOUROFDAYID" int, "HOUROFDAYNAME" varchar)
LANGUAGE sql STABLE AS $$ SELECT hourofdayid, hourofdayname FROM hourofday ORDER BY hourofdayid $$;

CREATE FUNCTION usp_system_geterrortype()
RETURNS TABLE ("ERRORTYPEID" int, "ERRORTYPENAME" varchar, "ISERROR" boolean)
LANGUAGE sql STABLE AS $$ SELECT errortypeid, errortypename, iserror FROM errortype ORDER BY errortypename $$;

CREATE FUNCTION usp_system_geteventstatus()
RETURNS TABLE ("EVENTSTATUSID" int, "EVENTSTATUSNAME" varchar, "TRAFFICLIGHTID" int)
LANGUAGE sql STABLE AS $$ SELECT eventstatusid, eventstatusname, trafficlightid FROM eventstatus ORDER BY eventstatusid $$;

CREATE FUNCTION usp_system_gettrafficlight(p_trafficlightid int DEFAULT NULL)
RETURNS TABLE ("TRAFFICLIGHTID" int, "TRAFFICLIGHTNAME" varchar, "ADMINNAME" varchar, "BACKCOLORHEX" varchar,
  "FORECOLORHEX" varchar, "ISGREEN" boolean, "ISAMBER" boolean, "ISRED" boolean, "ISBLUE" boolean, "ISYELLOW" boolean,
  "ISWHITE" boolean, "ISGREY" boolean, "ISDARKGREY" boolean, "ISPURPLE" boolean, "ISBROWN" boolean, "ISBLACK" boolean,
  "ISGREYEDOUT" boolean, "ISCYAN" boolean, "ISLIGHTPURPLE" boolean, "ISDARKBLUE" boolean, "ISTEAL" boolean,
  "ISDARKGREEN" boolean, "ISMAGENTA" boolean, "ISSALMON" boolean, "ISPINK" boolean, "ISORANGE" boolean,
  "ISROYALBLUE" boolean, "ISDARKBROWN" boolean, "ISLIGHTGREEN" boolean, "ISDARKPURPLE" boolean, "ISPALEBLUE" boolean,
  "ISTURQUOISE" boolean, "ISLIGHTCYAN" boolean, "ISLIGHTTURQOUISE" boolean, "ISLIGHTBROWN" boolean, "ISLIGHTBLUE" boolean)
LANGUAGE sql STABLE AS $$
  SELECT trafficlightid, trafficlightname, adminname, backcolorhex, forecolorhex,
    trafficlightid = 1, trafficlightid = 2, trafficlightid = 3, trafficlightid = 4, trafficlightid = 5, trafficlightid = 6,
    trafficlightid = 7, trafficlightid = 8, trafficlightid = 9, trafficlightid = 10, trafficlightid = 11, trafficlightid = 12,
    trafficlightid = 13, trafficlightid = 14, trafficlightid = 15, trafficlightid = 16, trafficlightid = 17, trafficlightid = 18,
    trafficlightid = 19, trafficlightid = 20, trafficlightid = 21, trafficlightid = 22, trafficlightid = 23, trafficlightid = 24,
    trafficlightid = 25, trafficlightid = 26, trafficlightid = 27, trafficlightid = 28, trafficlightid = 29, trafficlightid = 30,
    trafficlightid = 31
  FROM trafficlight WHERE p_trafficlightid IS NULL OR trafficlightid = p_trafficlightid ORDER BY trafficlightid
$$;

CREATE FUNCTION usp_system_getwebsiteaction()
RETURNS TABLE ("WEBSITEACTIONID" int, "ISWEBSITEOFFLINE" boolean, "ADDEDDATETIME" timestamp, "ADDEDBYUSERDISPLAYNAME" varchar)
LANGUAGE sql STABLE AS $$
  SELECT w.websiteactionid, w.iswebsiteoffline, w.addeddatetime, u.displayname
  FROM websiteaction w LEFT JOIN dbuser u ON u.dbuserid = w.addeduid ORDER BY w.addeddatetime DESC
$$;

-- Remote servers -----------------------------------------------------------------------------

CREATE FUNCTION usp_system_getremoteservertype()
RETURNS TABLE ("SERVERTYPEID" int, "SERVERTYPENAME" varchar, "ADMINNAME" varchar, "REMOTESERVERTYPE" varchar,
  "SEPARATORCHAR" varchar, "ISFTP" boolean, "ISBLOB" boolean, "ISEMAIL" boolean, "ISMAILSERVER" boolean, "ISFILESERVER" boolean)
LANGUAGE sql STABLE AS $$
  SELECT servertypeid, servertypename, adminname, adminname, coalesce(separatorchar, CASE WHEN servertypeid = 1 THEN '/' END),
    servertypeid = 1, servertypeid = 2, servertypeid = 3, servertypeid = 3, servertypeid IN (1, 2)
  FROM remoteservertype ORDER BY servertypeid
$$;

CREATE FUNCTION usp_system_getremoteserver(p_remoteserverid int DEFAULT NULL, p_remoteservertypeid int DEFAULT NULL)
RETURNS TABLE ("REMOTESERVERID" int, "SERVERTYPEID" int, "SERVERTYPENAME" varchar, "REMOTESERVERNAME" varchar,
  "SERVERNAME" varchar, "DISPLAYNAME" varchar, "USERNAME" varchar, "LOGINPASSWORD" varchar, "PORT" int,
  "ISSECURE" boolean, "EMAILSIGNATURE" varchar, "ISACTIVE" boolean)
LANGUAGE sql STABLE AS $$
  SELECT r.remoteserverid, r.servertypeid, t.servertypename, r.remoteservername, r.servername, r.displayname, r.username,
    r.loginpassword, r.port, r.issecure, r.emailsignature, r.isactive
  FROM remoteserver r JOIN remoteservertype t ON t.servertypeid = r.servertypeid
  WHERE (p_remoteserverid IS NULL OR r.remoteserverid = p_remoteserverid)
    AND (p_remoteservertypeid IS NULL OR r.servertypeid = p_remoteservertypeid)
  ORDER BY r.remoteserverid
$$;

CREATE FUNCTION usp_system_getremoteserver_updatescript()
RETURNS TABLE ("REMOTESERVERID" int, "UPDATESCRIPT" varchar)
LANGUAGE sql STABLE AS $$ SELECT remoteserverid, updatescript FROM remoteserver WHERE updatescript IS NOT NULL ORDER BY remoteserverid $$;

CREATE FUNCTION usp_system_saveremoteserver(INOUT p_remoteserverid int DEFAULT NULL, p_servertypeid int DEFAULT NULL,
  p_remoteservername varchar DEFAULT NULL, p_servername varchar DEFAULT NULL, p_displayname varchar DEFAULT NULL,
  p_username varchar DEFAULT NULL, p_loginpassword varchar DEFAULT NULL, p_port int DEFAULT NULL,
  p_issecure boolean DEFAULT false, p_emailsignature varchar DEFAULT NULL, p_isactive boolean DEFAULT true)
LANGUAGE plpgsql AS $$
BEGIN
  IF p_servertypeid IS NULL OR coalesce(trim(p_servername), '') = '' THEN
    RAISE EXCEPTION '*Server Type and Server Name are required';
  END IF;
  IF p_remoteserverid IS NULL THEN
    INSERT INTO remoteserver (servertypeid, remoteservername, servername, displayname, username, loginpassword, port, issecure, emailsignature, isactive)
    VALUES (p_servertypeid, p_remoteservername, p_servername, p_displayname, p_username, p_loginpassword, p_port, p_issecure, p_emailsignature, coalesce(p_isactive, true))
    RETURNING remoteserverid INTO p_remoteserverid;
  ELSE
    UPDATE remoteserver SET servertypeid = p_servertypeid, remoteservername = p_remoteservername, servername = p_servername,
      displayname = p_displayname, username = p_username, loginpassword = p_loginpassword, port = p_port,
      issecure = p_issecure, emailsignature = p_emailsignature, isactive = coalesce(p_isactive, isactive)
    WHERE remoteserverid = p_remoteserverid;
  END IF;
END $$;

CREATE FUNCTION usp_system_deleteremoteserver(p_remoteserverid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  IF p_remoteserverid = 1 THEN
    RAISE EXCEPTION '*The main e-mail server cannot be deleted';
  END IF;
  DELETE FROM remoteserver WHERE remoteserverid = p_remoteserverid;
END $$;

-- Error log ----------------------------------------------------------------------------------

CREATE FUNCTION usp_system_saveerrorlog(INOUT p_errorlogid int DEFAULT NULL, p_errorno int DEFAULT NULL,
  p_errortext varchar DEFAULT NULL, p_errortypeid int DEFAULT NULL, p_eventname varchar DEFAULT NULL,
  p_executiontime int DEFAULT NULL, p_parametertext varchar DEFAULT NULL, p_webusername varchar DEFAULT NULL)
LANGUAGE plpgsql AS $$
DECLARE v currentversion;
BEGIN
  SELECT * INTO v FROM currentversion ORDER BY currentversionid DESC LIMIT 1;
  INSERT INTO errorlog (errorno, errortext, errortypeid, eventname, executiontime, parametertext, webusername,
    username, majorversion, minorversion)
  VALUES (p_errorno, p_errortext, CASE WHEN EXISTS (SELECT 1 FROM errortype WHERE errortypeid = p_errortypeid) THEN p_errortypeid END,
    p_eventname, p_executiontime, p_parametertext, p_webusername, regexp_replace(session_user, '^QUAVIRA_', ''),
    v.majorversion, v.minorversion)
  RETURNING errorlogid INTO p_errorlogid;
END $$;

CREATE FUNCTION usp_system_geterrorlog(p_datefrom date DEFAULT NULL, p_dateto date DEFAULT NULL,
  p_dbsearchtext varchar DEFAULT NULL, p_errorlogid int DEFAULT NULL, p_errorno int DEFAULT NULL,
  p_errortypeid int DEFAULT NULL, p_iserror boolean DEFAULT false, p_majorversion int DEFAULT NULL,
  p_minorversion int DEFAULT NULL, p_username varchar DEFAULT NULL, p_webusername varchar DEFAULT NULL)
RETURNS TABLE ("ERRORLOGID" int, "ERRORNO" int, "ERRORTEXT" varchar, "ERRORTYPEID" int, "ERRORTYPENAME" varchar,
  "ISERROR" boolean, "EVENTNAME" varchar, "EXECUTIONTIME" int, "PARAMETERTEXT" varchar, "WEBUSERNAME" varchar,
  "USERNAME" varchar, "MAJORVERSION" int, "MINORVERSION" int, "ADDEDDATETIME" timestamp, "ERRORDATE" date)
LANGUAGE sql STABLE AS $$
  SELECT e.errorlogid, e.errorno, e.errortext, e.errortypeid, t.errortypename, coalesce(t.iserror, true), e.eventname,
    e.executiontime, e.parametertext, e.webusername, e.username, e.majorversion, e.minorversion, e.addeddatetime,
    e.addeddatetime::date
  FROM errorlog e LEFT JOIN errortype t ON t.errortypeid = e.errortypeid
  WHERE (p_errorlogid IS NULL OR e.errorlogid = p_errorlogid)
    AND (p_datefrom IS NULL OR e.addeddatetime >= p_datefrom)
    AND (p_dateto IS NULL OR e.addeddatetime < p_dateto + 1)
    AND (p_errorno IS NULL OR e.errorno = p_errorno)
    AND (p_errortypeid IS NULL OR e.errortypeid = p_errortypeid)
    AND (NOT coalesce(p_iserror, false) OR coalesce(t.iserror, true))
    AND (p_majorversion IS NULL OR e.majorversion = p_majorversion)
    AND (p_minorversion IS NULL OR e.minorversion = p_minorversion)
    AND (p_username IS NULL OR e.username ILIKE p_username)
    AND (p_webusername IS NULL OR e.webusername ILIKE p_webusername)
    AND (p_dbsearchtext IS NULL OR e.errortext ILIKE '%' || p_dbsearchtext || '%' OR e.eventname ILIKE '%' || p_dbsearchtext || '%'
         OR e.parametertext ILIKE '%' || p_dbsearchtext || '%')
  ORDER BY e.errorlogid DESC
$$;

-- SQL timeouts (error type 15) of the last hour, grouped by procedure.
CREATE FUNCTION usp_system_geterrorlog_sqltimeoutlist()
RETURNS TABLE ("EVENTNAME" varchar, "FROMDATETIME" timestamp, "QUERYTIMEOUT" int, "TIMEOUTCOUNT" int)
LANGUAGE sql STABLE AS $$
  SELECT e.eventname, min(e.addeddatetime), max(d.querytimeout), count(*)::int
  FROM errorlog e LEFT JOIN dbprocdata d ON d.procname = e.eventname
  WHERE e.errortypeid = 15 AND e.addeddatetime >= localtimestamp - interval '1 hour'
  GROUP BY e.eventname ORDER BY count(*) DESC, e.eventname
$$;

-- The alert text for the SQL timeout job: alert when the last hour's timeouts reach
-- Config.SQLTIMEOUTALERTCOUNT, elevate when they reach SQLTIMEOUTELEVATECOUNT.
CREATE FUNCTION usp_system_geterrorlog_sqltimeoutalerttext()
RETURNS TABLE ("FROMDATETIME" timestamp, "TODATETIME" timestamp, "ISALERT" boolean, "ISELEVATE" boolean, "TIMEOUTALERTTEXT" varchar)
LANGUAGE sql STABLE AS $$
  WITH c AS (SELECT coalesce(sqltimeoutalertcount, 5) AS alertcount, coalesce(sqltimeoutelevatecount, 10) AS elevatecount
             FROM config ORDER BY configid LIMIT 1),
       t AS (SELECT count(*)::int AS n, string_agg("EVENTNAME" || ': ' || "TIMEOUTCOUNT", E'\n' ORDER BY "TIMEOUTCOUNT" DESC) AS txt
             FROM usp_system_geterrorlog_sqltimeoutlist())
  SELECT (localtimestamp - interval '1 hour')::timestamp, localtimestamp::timestamp,
    (SELECT coalesce(sum("TIMEOUTCOUNT"), 0) FROM usp_system_geterrorlog_sqltimeoutlist()) >= c.alertcount,
    (SELECT coalesce(sum("TIMEOUTCOUNT"), 0) FROM usp_system_geterrorlog_sqltimeoutlist()) >= c.elevatecount,
    coalesce(t.txt, 'No SQL timeouts')::varchar
  FROM c, t
$$;

-- Keeps 90 days of error log; older rows are summarised per day, type and event, then deleted.
CREATE FUNCTION usp_system_processerrorlog_overnight()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE n int;
BEGIN
  INSERT INTO errorlogarchive (archivedate, errortypeid, eventname, errorcount)
  SELECT addeddatetime::date, errortypeid, eventname, count(*) FROM errorlog
  WHERE addeddatetime < current_date - 90 GROUP BY 1, 2, 3
  ON CONFLICT (archivedate, errortypeid, eventname) DO UPDATE SET errorcount = errorlogarchive.errorcount + excluded.errorcount;
  DELETE FROM errorlog WHERE addeddatetime < current_date - 90;
  GET DIAGNOSTICS n = ROW_COUNT;
  RAISE NOTICE '% error log rows archived', n;
END $$;

-- Marks the SQL timeouts of the last day as retried and reports the procedures to look at.
CREATE FUNCTION usp_system_processerrorlog_retry()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE r record; n int := 0;
BEGIN
  FOR r IN SELECT eventname, count(*) AS c FROM errorlog
           WHERE errortypeid IN (1, 15) AND NOT isretried AND addeddatetime >= localtimestamp - interval '1 day'
           GROUP BY eventname ORDER BY eventname LOOP
    RAISE NOTICE '%: % failed call(s)', r.eventname, r.c;
    n := n + r.c;
  END LOOP;
  UPDATE errorlog SET isretried = true
  WHERE errortypeid IN (1, 15) AND NOT isretried AND addeddatetime >= localtimestamp - interval '1 day';
  RAISE NOTICE '% error(s) retried', n;
END $$;

-- Event log ----------------------------------------------------------------------------------

CREATE FUNCTION usp_system_saveeventlog(INOUT p_eventlogid int DEFAULT NULL, p_eventtypeid int DEFAULT NULL,
  p_eventstatusid int DEFAULT NULL, p_jobid int DEFAULT NULL, p_scheduleid int DEFAULT NULL,
  p_schedulerid int DEFAULT NULL, p_schedulername varchar DEFAULT NULL, p_schedulename varchar DEFAULT NULL,
  p_scheduledatetime timestamp DEFAULT NULL, p_requestedbyuid int DEFAULT NULL, p_parametertext varchar DEFAULT NULL,
  p_notes varchar DEFAULT NULL, p_errormessage varchar DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  IF p_eventlogid IS NULL THEN
    INSERT INTO eventlog (eventtypeid, eventstatusid, jobid, scheduleid, schedulerid, schedulername, schedulename,
      scheduledatetime, requestedbyuid, parametertext, notes, errormessage)
    VALUES (p_eventtypeid, coalesce(p_eventstatusid, 1), p_jobid, p_scheduleid, p_schedulerid, p_schedulername,
      p_schedulename, p_scheduledatetime, p_requestedbyuid, p_parametertext, p_notes, p_errormessage)
    RETURNING eventlogid INTO p_eventlogid;
    UPDATE dbschedulejob SET lastrundatetime = localtimestamp WHERE jobid = p_jobid;
    -- an immediate run takes the place of the job's queued request
    DELETE FROM eventlog WHERE jobid = p_jobid AND eventstatusid = 6 AND p_eventtypeid = 2;
  ELSE
    UPDATE eventlog SET eventstatusid = coalesce(p_eventstatusid, eventstatusid),
      notes = coalesce(p_notes, notes), errormessage = coalesce(p_errormessage, errormessage),
      enddatetime = CASE WHEN coalesce(p_eventstatusid, eventstatusid) NOT IN (1, 6) THEN localtimestamp END
    WHERE eventlogid = p_eventlogid;
    -- a finished immediate run clears the job's request and its requester, unless it was asked for again after it started
    IF coalesce(p_eventstatusid, 1) NOT IN (1, 6) THEN
      UPDATE dbschedulejob j SET isimmediate = false, immediatedatetime = NULL, requestedbyuid = NULL
      FROM eventlog e WHERE e.eventlogid = p_eventlogid AND j.jobid = e.jobid AND e.eventtypeid = 2
        AND NOT coalesce(j.immediatedatetime > e.startdatetime, false);
    END IF;
  END IF;
END $$;

CREATE FUNCTION usp_system_saveeventlog_notes(INOUT p_eventlogid int DEFAULT NULL, p_notes varchar DEFAULT NULL)
LANGUAGE plpgsql AS $$
BEGIN
  UPDATE eventlog SET notes = p_notes WHERE eventlogid = p_eventlogid;
  IF NOT FOUND THEN
    RAISE EXCEPTION '*The Event Log record could not be found';
  END IF;
END $$;

-- Ends a run: Completed unless another final status is given.
CREATE FUNCTION usp_system_processeventlog_complete(p_eventlogid int DEFAULT NULL, p_eventstatusid int DEFAULT NULL,
  p_notes varchar DEFAULT NULL, p_errormessage varchar DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  PERFORM usp_system_saveeventlog(p_eventlogid => p_eventlogid, p_eventstatusid => coalesce(p_eventstatusid, 2),
    p_notes => p_notes, p_errormessage => p_errormessage);
  IF NOT EXISTS (SELECT 1 FROM eventlog WHERE eventlogid = p_eventlogid) THEN
    RAISE EXCEPTION '*The Event Log record could not be found';
  END IF;
END $$;

-- Closes a run left in progress or queued (from the event log list).
CREATE FUNCTION usp_system_processeventlog_autocomplete(p_eventstatusid int DEFAULT NULL, p_eventlogid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  IF NOT EXISTS (SELECT 1 FROM eventlog WHERE eventlogid = p_eventlogid AND eventstatusid IN (1, 6, 9, 10)) THEN
    RAISE EXCEPTION '*Only an event that is in progress, queued or blocked can be completed';
  END IF;
  PERFORM usp_system_saveeventlog(p_eventlogid => p_eventlogid, p_eventstatusid => coalesce(p_eventstatusid, 2),
    p_notes => 'Completed by ' || regexp_replace(session_user, '^QUAVIRA_', ''));
END $$;

-- Runs still in progress after a day are marked Missing; event log older than 90 days is deleted.
CREATE FUNCTION usp_system_processeventlog_overnight()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE n int;
BEGIN
  UPDATE eventlog SET eventstatusid = 5, enddatetime = localtimestamp
  WHERE eventstatusid IN (1, 6) AND startdatetime < localtimestamp - interval '1 day';
  GET DIAGNOSTICS n = ROW_COUNT;
  RAISE NOTICE '% unfinished event(s) marked missing', n;
  DELETE FROM eventlog WHERE startdatetime < current_date - 90;
  GET DIAGNOSTICS n = ROW_COUNT;
  RAISE NOTICE '% old event(s) deleted', n;
END $$;

CREATE FUNCTION usp_system_geteventlog(p_eventlogid int DEFAULT NULL)
RETURNS TABLE ("EVENTLOGID" int, "EVENTTYPEID" int, "EVENTTYPENAME" varchar, "EVENTSTATUSID" int, "EVENTSTATUSNAME" varchar,
  "COMPOSITEEVENTSTATUSNAME" varchar, "TRAFFICLIGHTID" int, "JOBID" int, "JOBNAME" varchar, "JOBDISPLAYNAME" varchar,
  "SCHEDULEID" int, "SCHEDULENAME" varchar, "SCHEDULERID" int, "SCHEDULERNAME" varchar, "SCHEDULEDATETIME" timestamp,
  "STARTLOCALDATETIME" timestamp, "ENDLOCALDATETIME" timestamp, "EVENTSECONDS" int, "PARAMETERTEXT" varchar,
  "NOTES" varchar, "ERRORMESSAGE" varchar, "USERNAME" varchar, "BLOCKEDUNTILDATETIME" timestamp)
LANGUAGE sql STABLE AS $$
  SELECT e.eventlogid, e.eventtypeid, t.eventtypename, e.eventstatusid, s.eventstatusname,
    (s.eventstatusname || CASE WHEN e.errormessage IS NOT NULL THEN ': ' || left(e.errormessage, 200) ELSE '' END)::varchar,
    s.trafficlightid, e.jobid, j.jobname, j.jobdisplayname, e.scheduleid, e.schedulename, e.schedulerid,
    e.schedulername, e.scheduledatetime, e.startdatetime, e.enddatetime,
    extract(epoch FROM coalesce(e.enddatetime, localtimestamp) - e.startdatetime)::int, e.parametertext, e.notes,
    e.errormessage, u.username, coalesce(e.blockeduntildatetime, j.blockeduntildatetime)
  FROM eventlog e
  JOIN eventstatus s ON s.eventstatusid = e.eventstatusid
  LEFT JOIN eventtype t ON t.eventtypeid = e.eventtypeid
  LEFT JOIN dbschedulejob j ON j.jobid = e.jobid
  LEFT JOIN dbuser u ON u.dbuserid = e.requestedbyuid
  WHERE e.eventlogid = p_eventlogid
$$;

CREATE FUNCTION usp_system_geteventlog_list(p_datefrom date DEFAULT NULL, p_dateto date DEFAULT NULL,
  p_eventstatusid int DEFAULT NULL, p_jobid int DEFAULT NULL, p_schedulerid int DEFAULT NULL)
RETURNS TABLE ("EVENTLOGID" int, "EVENTDATE" date, "EVENTTYPENAME" varchar, "COMPOSITEEVENTSTATUSNAME" varchar,
  "FILTEREVENTSTATUSID" int, "TRAFFICLIGHTID" int, "JOBID" int, "JOBDISPLAYNAME" varchar, "SCHEDULEID" int,
  "SCHEDULENAME" varchar, "SCHEDULERID" int, "SCHEDULERNAME" varchar, "SCHEDULEDATETIME" timestamp,
  "STARTLOCALDATETIME" timestamp, "ENDLOCALDATETIME" timestamp, "EVENTSECONDS" int, "USERNAME" varchar,
  "BLOCKEDUNTILDATETIME" timestamp, "HASDROPDOWN" boolean, "ISBLOCKED" boolean, "ISINPROGRESS" boolean,
  "ISRESETABLE" boolean, "ISSCHEDULED" boolean)
LANGUAGE sql STABLE AS $$
  SELECT e.eventlogid, e.startdatetime::date, t.eventtypename,
    (s.eventstatusname || CASE WHEN e.errormessage IS NOT NULL THEN ': ' || left(e.errormessage, 200) ELSE '' END)::varchar,
    e.eventstatusid, s.trafficlightid, e.jobid, j.jobdisplayname, e.scheduleid, e.schedulename, e.schedulerid,
    e.schedulername, e.scheduledatetime, e.startdatetime, e.enddatetime,
    extract(epoch FROM coalesce(e.enddatetime, localtimestamp) - e.startdatetime)::int, u.username,
    coalesce(e.blockeduntildatetime, j.blockeduntildatetime),
    coalesce(e.eventstatusid IN (1, 6, 9, 10) OR j.blockeduntildatetime > localtimestamp, false),
    coalesce(j.blockeduntildatetime > localtimestamp, false) OR e.eventstatusid = 9,
    e.eventstatusid IN (1, 6), e.eventstatusid IN (1, 6, 9, 10), e.scheduleid IS NOT NULL
  FROM eventlog e
  JOIN eventstatus s ON s.eventstatusid = e.eventstatusid
  LEFT JOIN eventtype t ON t.eventtypeid = e.eventtypeid
  LEFT JOIN dbschedulejob j ON j.jobid = e.jobid
  LEFT JOIN dbuser u ON u.dbuserid = e.requestedbyuid
  WHERE (p_datefrom IS NULL OR e.startdatetime >= p_datefrom)
    AND (p_dateto IS NULL OR e.startdatetime < p_dateto + 1)
    AND (p_eventstatusid IS NULL OR e.eventstatusid = p_eventstatusid
         OR (p_eventstatusid = -1 AND e.eventstatusid NOT IN (2, 7)) OR (p_eventstatusid = -2 AND e.eventstatusid IN (1, 6)))
    AND (p_jobid IS NULL OR e.jobid = p_jobid)
    AND (p_schedulerid IS NULL OR e.schedulerid = p_schedulerid)
  ORDER BY e.eventlogid DESC
$$;

CREATE FUNCTION usp_system_geteventlog_deploymentlist()
RETURNS TABLE ("EVENTLOGID" int, "STARTLOCALDATETIME" timestamp, "ENDLOCALDATETIME" timestamp, "EVENTSTATUSNAME" varchar, "NOTES" varchar)
LANGUAGE sql STABLE AS $$
  SELECT e.eventlogid, e.startdatetime, e.enddatetime, s.eventstatusname, e.notes
  FROM eventlog e JOIN eventstatus s ON s.eventstatusid = e.eventstatusid
  LEFT JOIN dbschedulejob j ON j.jobid = e.jobid
  WHERE e.isdeployment OR j.operationsubtypeid IN (31, 50, 51)
  ORDER BY e.eventlogid DESC
$$;

-- Scheduler ----------------------------------------------------------------------------------

CREATE FUNCTION usp_system_getdbscheduler(p_schedulername varchar DEFAULT NULL)
RETURNS TABLE ("SCHEDULERID" int, "SCHEDULERNAME" varchar, "SCHEDULERSERVERNAME" varchar, "DATABASEID" int,
  "DATABASENAME" varchar, "DATABASESERVERNAME" varchar)
LANGUAGE sql STABLE AS $$
  SELECT s.schedulerid, s.schedulername, s.schedulerservername, s.databaseid, d.databasename, d.databaseservername
  FROM dbscheduler s LEFT JOIN dbdatabase d ON d.databaseid = s.databaseid
  WHERE p_schedulername IS NULL OR lower(s.schedulername) = lower(p_schedulername)
  ORDER BY s.schedulername
$$;

CREATE FUNCTION usp_system_getdbscheduler_list()
RETURNS TABLE ("SCHEDULERID" int, "SCHEDULERNAME" varchar, "SCHEDULERSERVERNAME" varchar, "DATABASEID" int,
  "DATABASENAME" varchar, "DATABASESERVERNAME" varchar)
LANGUAGE sql STABLE AS $$ SELECT * FROM usp_system_getdbscheduler(NULL) $$;

CREATE FUNCTION usp_system_getdbschedule(p_scheduleid int DEFAULT NULL, p_schedulerid int DEFAULT NULL)
RETURNS TABLE ("SCHEDULEID" int, "SCHEDULENAME" varchar, "SCHEDULERID" int, "SCHEDULERNAME" varchar, "JOBID" int,
  "JOBDISPLAYNAME" varchar, "INTERVALMINS" int, "HOUROFDAYID" int, "DAYOFWEEKID" int, "ISACTIVE" boolean,
  "NEXTRUNDATETIME" timestamp, "LASTRUNDATETIME" timestamp)
LANGUAGE sql STABLE AS $$
  SELECT s.scheduleid, s.schedulename, s.schedulerid, r.schedulername, s.jobid, j.jobdisplayname, s.intervalmins,
    s.hourofdayid, s.dayofweekid, s.isactive, s.nextrundatetime, s.lastrundatetime
  FROM dbschedule s JOIN dbscheduler r ON r.schedulerid = s.schedulerid JOIN dbschedulejob j ON j.jobid = s.jobid
  WHERE (p_scheduleid IS NULL OR s.scheduleid = p_scheduleid) AND (p_schedulerid IS NULL OR s.schedulerid = p_schedulerid)
  ORDER BY s.schedulename
$$;

-- The jobs of this database: one job (JobID, or the job of a JobDefID), or the active jobs of a scheduler.
CREATE FUNCTION usp_system_getdbschedulejob(p_isactive boolean DEFAULT false, p_jobdefid int DEFAULT NULL,
  p_jobid int DEFAULT NULL, p_schedulerid int DEFAULT NULL)
RETURNS TABLE ("JOBID" int, "JOBDEFID" int, "JOBNAME" varchar, "JOBDISPLAYNAME" varchar, "OPERATIONSUBTYPEID" int,
  "OPERATIONTYPEID" int, "PROCNAME" varchar, "PARAMETERTEXT" varchar, "ISIMMEDIATE" boolean, "REQUESTEDBYUID" int,
  "BACKUPFILEFOLDER" varchar, "FROMDATABASENAME" varchar, "TODATABASENAME" varchar, "FROMSERVERSHORTNAME" varchar,
  "DATABASEID" int, "ISACTIVE" boolean, "BLOCKEDUNTILDATETIME" timestamp, "LASTRUNDATETIME" timestamp)
LANGUAGE sql STABLE AS $$
  SELECT j.jobid, j.jobdefid, j.jobname, j.jobdisplayname, j.operationsubtypeid, o.operationtypeid, d.procname,
    j.parametertext, j.isimmediate, j.requestedbyuid, j.backupfilefolder, j.fromdatabasename, j.todatabasename,
    j.fromservershortname, j.databaseid, j.isactive, j.blockeduntildatetime, j.lastrundatetime
  FROM dbschedulejob j
  JOIN dbschedulejobdef d ON d.jobdefid = j.jobdefid
  LEFT JOIN dboperationsubtype o ON o.operationsubtypeid = j.operationsubtypeid
  WHERE (p_jobid IS NOT NULL AND j.jobid = p_jobid)
     OR (p_jobid IS NULL AND j.databaseid = (SELECT databaseid FROM config ORDER BY configid LIMIT 1)
         AND (p_jobdefid IS NULL OR j.jobdefid = p_jobdefid)
         AND (NOT coalesce(p_isactive, false) OR j.isactive)
         AND (p_schedulerid IS NULL OR EXISTS (SELECT 1 FROM dbschedule s WHERE s.jobid = j.jobid AND s.schedulerid = p_schedulerid)
              OR (p_jobdefid IS NULL AND NOT EXISTS (SELECT 1 FROM dbschedule s WHERE s.jobid = j.jobid))))
  ORDER BY j.jobdisplayname
$$;

CREATE FUNCTION usp_system_getdbschedulejobtable(p_jobid int DEFAULT NULL)
RETURNS TABLE ("JOBTABLEID" int, "JOBID" int, "TABLENAME" varchar)
LANGUAGE sql STABLE AS $$
  SELECT jobtableid, jobid, tablename FROM dbschedulejobtable WHERE p_jobid IS NULL OR jobid = p_jobid ORDER BY tablename
$$;

CREATE FUNCTION usp_system_getdbschedulejob_isblackouttime(p_jobid int DEFAULT NULL)
RETURNS TABLE ("JOBID" int, "ISBLACKOUTTIME" boolean, "BLOCKEDUNTILDATETIME" timestamp)
LANGUAGE sql STABLE AS $$
  SELECT j.jobid,
    coalesce(CASE WHEN j.blackoutfromtime <= j.blackouttotime
                  THEN localtime BETWEEN j.blackoutfromtime AND j.blackouttotime
                  ELSE localtime >= j.blackoutfromtime OR localtime <= j.blackouttotime END, false)
      OR coalesce(j.blockeduntildatetime > localtimestamp, false),
    j.blockeduntildatetime
  FROM dbschedulejob j WHERE j.jobid = p_jobid
$$;

-- What a scheduler must run now: jobs asked for immediately, then schedules that are due. A due
-- schedule moves to its next run time when it is handed out.
CREATE FUNCTION usp_system_getdbschedulejob_tasklist(p_schedulerid int DEFAULT NULL)
RETURNS TABLE ("JOBID" int, "JOBNAME" varchar, "JOBDISPLAYNAME" varchar, "SCHEDULEID" int, "SCHEDULENAME" varchar,
  "SCHEDULERID" int, "SCHEDULERNAME" varchar, "SCHEDULEDATETIME" timestamp, "ISIMMEDIATE" boolean,
  "PARAMETERTEXT" varchar, "REQUESTEDBYUID" int)
LANGUAGE plpgsql AS $$
DECLARE v_db int; v_name varchar;
BEGIN
  SELECT databaseid INTO v_db FROM config ORDER BY configid LIMIT 1;
  SELECT schedulername INTO v_name FROM dbscheduler WHERE schedulerid = p_schedulerid;
  UPDATE dbscheduler SET lastpolldatetime = localtimestamp WHERE schedulerid = p_schedulerid;
  RETURN QUERY
  SELECT j.jobid, j.jobname, j.jobdisplayname, NULL::int, NULL::varchar, p_schedulerid, v_name,
    coalesce(j.immediatedatetime, localtimestamp)::timestamp, true, j.parametertext, j.requestedbyuid
  FROM dbschedulejob j
  WHERE j.isimmediate AND j.isactive AND j.databaseid = v_db
    AND NOT coalesce(j.blockeduntildatetime > localtimestamp, false)
    AND NOT EXISTS (SELECT 1 FROM eventlog e WHERE e.jobid = j.jobid AND e.eventstatusid = 1 AND e.eventtypeid = 2)
  UNION ALL
  SELECT j.jobid, j.jobname, j.jobdisplayname, s.scheduleid, s.schedulename, s.schedulerid, v_name,
    s.nextrundatetime, false, j.parametertext, NULL::int
  FROM dbschedule s JOIN dbschedulejob j ON j.jobid = s.jobid
  WHERE s.schedulerid = p_schedulerid AND s.isactive AND j.isactive AND s.nextrundatetime <= localtimestamp
    AND NOT coalesce(j.blockeduntildatetime > localtimestamp, false);

  UPDATE dbschedule s SET lastrundatetime = localtimestamp,
    nextrundatetime = CASE
      WHEN s.intervalmins IS NOT NULL THEN
        s.nextrundatetime + make_interval(mins => s.intervalmins * (floor(extract(epoch FROM localtimestamp - s.nextrundatetime) / 60 / s.intervalmins)::int + 1))
      WHEN s.dayofweekid IS NOT NULL THEN s.nextrundatetime + interval '7 days' * (floor(extract(epoch FROM localtimestamp - s.nextrundatetime) / 604800)::int + 1)
      ELSE s.nextrundatetime + interval '1 day' * (floor(extract(epoch FROM localtimestamp - s.nextrundatetime) / 86400)::int + 1) END
  WHERE s.schedulerid = p_schedulerid AND s.isactive AND s.nextrundatetime <= localtimestamp;
END $$;

-- Asks the Job Manager Service to run this database's job of a job definition now.
CREATE FUNCTION usp_system_processdbschedule_immediate(p_jobdefid int DEFAULT NULL, p_parametertext varchar DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE v_job dbschedulejob;
BEGIN
  SELECT j.* INTO v_job FROM dbschedulejob j
  WHERE j.jobdefid = p_jobdefid AND j.databaseid = (SELECT databaseid FROM config ORDER BY configid LIMIT 1);
  IF NOT FOUND THEN
    RAISE EXCEPTION '*The job (JobDefID %) is not set up for this database', p_jobdefid;
  END IF;
  IF NOT v_job.isactive THEN
    RAISE EXCEPTION '*The job ''%'' is not active', v_job.jobdisplayname;
  END IF;
  UPDATE dbschedulejob SET isimmediate = true, immediatedatetime = localtimestamp, parametertext = coalesce(p_parametertext, parametertext),
    requestedbyuid = (SELECT dbuserid FROM dbuser WHERE lower('QUAVIRA_' || username) = lower(session_user))
  WHERE jobid = v_job.jobid;
  INSERT INTO eventlog (eventtypeid, eventstatusid, jobid, scheduledatetime, requestedbyuid, parametertext)
  SELECT 2, 6, jobid, immediatedatetime, requestedbyuid, parametertext FROM dbschedulejob
  WHERE jobid = v_job.jobid AND NOT EXISTS (SELECT 1 FROM eventlog WHERE jobid = v_job.jobid AND eventstatusid = 6);
  RAISE NOTICE 'The job ''%'' has been queued', v_job.jobdisplayname;
END $$;

-- Withdraws a queued immediate run.
CREATE FUNCTION usp_system_processdbschedule_cancel(p_jobid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  UPDATE dbschedulejob SET isimmediate = false, immediatedatetime = NULL WHERE jobid = p_jobid AND isimmediate;
  IF NOT FOUND THEN
    RAISE EXCEPTION '*The job is not queued';
  END IF;
  UPDATE eventlog SET eventstatusid = 4, enddatetime = localtimestamp WHERE jobid = p_jobid AND eventstatusid = 6;
END $$;

CREATE FUNCTION usp_system_processdbschedulejob_clearblockeduntildatetime(p_jobid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
BEGIN
  UPDATE dbschedulejob SET blockeduntildatetime = NULL WHERE jobid = p_jobid;
  UPDATE eventlog SET blockeduntildatetime = NULL WHERE jobid = p_jobid AND blockeduntildatetime IS NOT NULL;
  RAISE NOTICE 'Job % unblocked', p_jobid;
END $$;

-- Resets a job left running: its open runs are marked Missing and its immediate request cleared.
CREATE FUNCTION usp_system_processdbschedulejob_reset(p_jobid int DEFAULT NULL)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE n int;
BEGIN
  UPDATE eventlog SET eventstatusid = 5, enddatetime = localtimestamp WHERE jobid = p_jobid AND eventstatusid IN (1, 6);
  GET DIAGNOSTICS n = ROW_COUNT;
  UPDATE dbschedulejob SET isimmediate = false, immediatedatetime = NULL, requestedbyuid = NULL, blockeduntildatetime = NULL WHERE jobid = p_jobid;
  RAISE NOTICE 'Job % reset (% open run(s) closed)', p_jobid, n;
END $$;

-- Overnight housekeeping ---------------------------------------------------------------------

CREATE FUNCTION usp_system_processloginsession_overnight()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE n int;
BEGIN
  DELETE FROM loginsession WHERE addeddatetime < current_date - 30
     OR (logoutdatetime IS NOT NULL AND logoutdatetime < current_date);
  GET DIAGNOSTICS n = ROW_COUNT;
  RAISE NOTICE '% login session(s) deleted', n;
END $$;

CREATE FUNCTION usp_system_processtwofactordevice_overnight()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE n int;
BEGIN
  DELETE FROM twofactordevice WHERE expirydatetime < localtimestamp;
  GET DIAGNOSTICS n = ROW_COUNT;
  RAISE NOTICE '% expired two-factor device(s) deleted', n;
  UPDATE dbuser SET twofactoraccesscode = NULL, twofactoraccesscodedatetime = NULL
  WHERE twofactoraccesscodedatetime < localtimestamp - make_interval(mins => coalesce((SELECT twofactoraccesscodeexpirymins FROM config ORDER BY configid LIMIT 1), 10));
END $$;

-- Password reset requests not taken up within Config.PASSWORDRESETREQUESTEXPIRYMINS are withdrawn.
CREATE FUNCTION usp_system_processdbuser_clearpasswordreset()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE n int;
BEGIN
  UPDATE dbuser SET passwordresetrequestdatetime = NULL
  WHERE passwordresetrequestdatetime < localtimestamp - make_interval(mins => coalesce((SELECT passwordresetrequestexpirymins FROM config ORDER BY configid LIMIT 1), 60))
    AND NOT ispasswordresetemailpending;
  GET DIAGNOSTICS n = ROW_COUNT;
  RAISE NOTICE '% expired password reset request(s) cleared', n;
END $$;

-- The overnight job: the system housekeeping, then each business procedure of the overnight set
-- that this database has.
CREATE FUNCTION usp_system_processovernight()
RETURNS void LANGUAGE plpgsql AS $$
DECLARE p text;
BEGIN
  PERFORM usp_system_processerrorlog_overnight();
  PERFORM usp_system_processeventlog_overnight();
  PERFORM usp_system_processloginsession_overnight();
  PERFORM usp_system_processtwofactordevice_overnight();
  PERFORM usp_system_processdbuser_clearpasswordreset();
  FOREACH p IN ARRAY ARRAY['usp_processmovement_calciscurrent', 'usp_processmovement_populatecurrentstock',
      'usp_processproductlocation_populate', 'usp_processproduct_calcavgcostprice', 'usp_processsalesorderlinetotal_populate',
      'usp_processbrokingbondedstock_calcstockqty', 'usp_processclient_calcbalance', 'usp_processclientprice_dayssincelastsale',
      'usp_processbondedstocksalesummary_populate', 'usp_processaddress_deleteorphans'] LOOP
    IF to_regproc('dbo.' || p) IS NOT NULL THEN
      EXECUTE 'SELECT dbo.' || p || '()';
      RAISE NOTICE '% done', p;
    END IF;
  END LOOP;
  RAISE NOTICE 'Overnight processing completed';
END $$;
