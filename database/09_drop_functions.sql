-- Drops every usp_ function so that the function files below can create them afresh (a changed
-- signature or result type could not be replaced in place).
SET client_min_messages = warning;
DO $$
DECLARE f record;
BEGIN
  FOR f IN SELECT p.oid::regprocedure AS sig FROM pg_proc p JOIN pg_namespace n ON n.oid = p.pronamespace
           WHERE n.nspname = 'dbo' AND p.proname LIKE 'usp\_%' LOOP
    EXECUTE 'DROP FUNCTION ' || f.sig;
  END LOOP;
END $$;
