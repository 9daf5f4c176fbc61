-- usp_Admin_* procedures: backup and database maintenance. They run as the database owner
-- (SECURITY DEFINER) because maintenance and writing files on the server need its rights.

-- Writes a full dump of this database (pg_dump, custom format) to the given path on the server.
CREATE FUNCTION usp_admin_processdatabasebackup(p_backupfilepath varchar DEFAULT NULL)
RETURNS void LANGUAGE plpgsql SECURITY DEFINER SET search_path = dbo AS $$
DECLARE v_size bigint;
BEGIN
  IF coalesce(trim(p_backupfilepath), '') = '' THEN
    RAISE EXCEPTION '*A backup file path is required';
  END IF;
  EXECUTE format('COPY (SELECT 1) TO PROGRAM %L',
    format('pg_dump --format=custom --no-owner --file=%s %s && chmod 644 %s', quote_literal(p_backupfilepath), quote_literal(current_database()), quote_literal(p_backupfilepath)));
  SELECT (pg_stat_file(p_backupfilepath)).size INTO v_size;
  UPDATE config SET backupdatetime = localtimestamp;
  RAISE NOTICE 'Database % backed up to % (% bytes)', current_database(), p_backupfilepath, v_size;
END $$;

-- Drops the database's own helper functions (everything in dbo that is neither a procedure nor part
-- of an extension), ahead of a deployment that recreates them.
CREATE FUNCTION usp_admin_processdropallfunctions()
RETURNS void LANGUAGE plpgsql SECURITY DEFINER SET search_path = dbo AS $$
DECLARE f record; n int := 0;
BEGIN
  FOR f IN SELECT p.oid::regprocedure AS sig FROM pg_proc p JOIN pg_namespace s ON s.oid = p.pronamespace
           WHERE s.nspname = 'dbo' AND p.proname NOT LIKE 'usp\_%' AND p.proname NOT LIKE 'fn\_%'
             AND NOT EXISTS (SELECT 1 FROM pg_depend d WHERE d.objid = p.oid AND d.deptype = 'e') LOOP
    EXECUTE 'DROP FUNCTION ' || f.sig;
    RAISE NOTICE 'Dropped %', f.sig;
    n := n + 1;
  END LOOP;
  RAISE NOTICE '% function(s) dropped', n;
END $$;

-- Rebuilds the indexes of every table and refreshes the planner statistics.
CREATE FUNCTION usp_admin_processrefreshindexes()
RETURNS void LANGUAGE plpgsql SECURITY DEFINER SET search_path = dbo AS $$
DECLARE t record; n int := 0;
BEGIN
  FOR t IN SELECT c.relname FROM pg_class c JOIN pg_namespace s ON s.oid = c.relnamespace
           WHERE s.nspname = 'dbo' AND c.relkind = 'r' ORDER BY c.relname LOOP
    EXECUTE format('REINDEX TABLE dbo.%I', t.relname);
    EXECUTE format('ANALYZE dbo.%I', t.relname);
    n := n + 1;
  END LOOP;
  RAISE NOTICE 'Indexes rebuilt and statistics refreshed on % table(s)', n;
END $$;

-- Refreshes every materialized view (plain views need no refresh in PostgreSQL).
CREATE FUNCTION usp_admin_processrefreshviews()
RETURNS void LANGUAGE plpgsql SECURITY DEFINER SET search_path = dbo AS $$
DECLARE v record; n int := 0;
BEGIN
  FOR v IN SELECT c.relname FROM pg_class c JOIN pg_namespace s ON s.oid = c.relnamespace
           WHERE s.nspname = 'dbo' AND c.relkind = 'm' ORDER BY c.relname LOOP
    EXECUTE format('REFRESH MATERIALIZED VIEW dbo.%I', v.relname);
    RAISE NOTICE 'Refreshed %', v.relname;
    n := n + 1;
  END LOOP;
  RAISE NOTICE '% view(s) refreshed', n;
END $$;
