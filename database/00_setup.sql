-- Schema, extension and the group role that every login role of the program belongs to.
SET client_min_messages = warning;
CREATE SCHEMA IF NOT EXISTS dbo;
ALTER DATABASE "QUAVIRA" SET search_path = dbo;
SET search_path = dbo;
-- crypt() and gen_salt() hash the users' passwords.
CREATE EXTENSION IF NOT EXISTS pgcrypto SCHEMA dbo;

DO $$
BEGIN
  IF NOT EXISTS (SELECT 1 FROM pg_roles WHERE rolname = 'quavira_users') THEN
    CREATE ROLE quavira_users NOLOGIN;
  END IF;
END $$;
