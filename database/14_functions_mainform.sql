-- Procedures the main form and the Sage/WooCommerce screens read at start and on their timers
-- (other prefixes, written here because they read the system tables above).

-- The open actions (contact log entries) due today or earlier for the signed-in user.
CREATE FUNCTION usp_getcontactlog_actioncount()
RETURNS TABLE ("CONTACTLOGCOUNT" int)
LANGUAGE sql STABLE AS $$
  SELECT count(*)::int FROM contactlog
  WHERE actionbyuid = fn_currentdbuserid() AND completeddatetime IS NULL AND actiondate <= current_date
$$;

-- Shop orders whose last import log entry is not yet dealt with.
CREATE FUNCTION usp_getwoocommerceimport_logcount()
RETURNS TABLE ("RETRYCOUNT" int)
LANGUAGE sql STABLE AS $$ SELECT count(*)::int FROM vw_woocommerceimport_lastlog WHERE NOT isread $$;

-- The event log of the jobs of some job definitions, newest first.
CREATE OR REPLACE FUNCTION fn_eventlog_jobs(p_jobdefids int[])
RETURNS TABLE ("EVENTLOGID" int, "JOBDISPLAYNAME" varchar, "COMPOSITEEVENTSTATUSNAME" varchar, "TRAFFICLIGHTID" int,
  "SCHEDULENAME" varchar, "SCHEDULERNAME" varchar, "SCHEDULEDATETIME" timestamp, "STARTLOCALDATETIME" timestamp,
  "ENDLOCALDATETIME" timestamp, "EVENTSECONDS" int, "USERNAME" varchar, "ISCRITICALERROR" boolean,
  "ISALLPENDING" boolean, "ISNOTQUEUED" boolean)
LANGUAGE sql STABLE AS $$
  SELECT e.eventlogid, j.jobdisplayname,
    (s.eventstatusname || CASE WHEN e.errormessage IS NOT NULL THEN ': ' || left(e.errormessage, 200) ELSE '' END)::varchar,
    s.trafficlightid, e.schedulename, e.schedulername, e.scheduledatetime, e.startdatetime, e.enddatetime,
    extract(epoch FROM coalesce(e.enddatetime, localtimestamp) - e.startdatetime)::int, u.username,
    e.eventstatusid = 3, e.eventstatusid IN (1, 6), e.eventstatusid <> 6
  FROM eventlog e
  JOIN dbschedulejob j ON j.jobid = e.jobid
  JOIN eventstatus s ON s.eventstatusid = e.eventstatusid
  LEFT JOIN dbuser u ON u.dbuserid = e.requestedbyuid
  WHERE j.jobdefid = ANY (p_jobdefids)
  ORDER BY e.eventlogid DESC
  LIMIT 200
$$;

CREATE FUNCTION usp_geteventlog_sage()
RETURNS TABLE ("EVENTLOGID" int, "JOBDISPLAYNAME" varchar, "COMPOSITEEVENTSTATUSNAME" varchar, "TRAFFICLIGHTID" int,
  "SCHEDULENAME" varchar, "SCHEDULERNAME" varchar, "SCHEDULEDATETIME" timestamp, "STARTLOCALDATETIME" timestamp,
  "ENDLOCALDATETIME" timestamp, "EVENTSECONDS" int, "USERNAME" varchar, "ISCRITICALERROR" boolean,
  "ISALLPENDING" boolean, "ISNOTQUEUED" boolean)
LANGUAGE sql STABLE AS $$ SELECT * FROM fn_eventlog_jobs(ARRAY[31, 32, 33]) $$;

CREATE FUNCTION usp_geteventlog_woocommerce()
RETURNS TABLE ("EVENTLOGID" int, "JOBDISPLAYNAME" varchar, "COMPOSITEEVENTSTATUSNAME" varchar, "TRAFFICLIGHTID" int,
  "SCHEDULENAME" varchar, "SCHEDULERNAME" varchar, "SCHEDULEDATETIME" timestamp, "STARTLOCALDATETIME" timestamp,
  "ENDLOCALDATETIME" timestamp, "EVENTSECONDS" int, "USERNAME" varchar, "ISCRITICALERROR" boolean,
  "ISALLPENDING" boolean, "ISNOTQUEUED" boolean)
LANGUAGE sql STABLE AS $$ SELECT * FROM fn_eventlog_jobs(ARRAY[139, 172, 173, 175]) $$;

-- The last WooCommerce full sync that has run, the one running now included (the export checks it after a
-- full sync's own imports); none, or a failed one, means a full sync is required.
CREATE FUNCTION usp_geteventlog_woocommercefullsync()
RETURNS TABLE ("EVENTLOGID" int, "ENDLOCALDATETIME" timestamp, "ISCRITICALERROR" boolean)
LANGUAGE sql STABLE AS $$
  SELECT "EVENTLOGID", "ENDLOCALDATETIME", "ISCRITICALERROR" FROM fn_eventlog_jobs(ARRAY[173])
  WHERE "ISNOTQUEUED" LIMIT 1
$$;
