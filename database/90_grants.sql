-- Sets the identity counters past the seeded keys, grants the program's group role its rights, and
-- makes a login role QUAVIRA_<user name> for every active user that has none yet, with the user's
-- temporary password. Safe to run again: existing login roles keep their password.
SET client_min_messages = warning;
DO $$
DECLARE t record;
BEGIN
  FOR t IN SELECT c.table_name, c.column_name FROM information_schema.columns c
           WHERE c.table_schema = 'dbo' AND c.is_identity = 'YES' LOOP
    EXECUTE format('SELECT setval(pg_get_serial_sequence(%L, %L), greatest(coalesce((SELECT max(%I) FROM %I), 0), 1), (SELECT max(%I) FROM %I) IS NOT NULL)',
                   'dbo.' || t.table_name, t.column_name, t.column_name, t.table_name, t.column_name, t.table_name);
  END LOOP;
END $$;

GRANT CONNECT ON DATABASE "QUAVIRA" TO quavira_users;
GRANT USAGE ON SCHEMA dbo TO quavira_users;
GRANT SELECT, INSERT, UPDATE, DELETE, TRUNCATE ON ALL TABLES IN SCHEMA dbo TO quavira_users;
GRANT USAGE, SELECT, UPDATE ON ALL SEQUENCES IN SCHEMA dbo TO quavira_users;
GRANT EXECUTE ON ALL FUNCTIONS IN SCHEMA dbo TO quavira_users;

-- Each user role's SQL role (DBUserRole.SQLROLENAME) holds the program's rights through quavira_users.
DO $$
DECLARE r record;
BEGIN
  FOR r IN SELECT sqlrolename FROM dbuserrole WHERE sqlrolename IS NOT NULL
             AND NOT EXISTS (SELECT 1 FROM pg_roles WHERE rolname = dbuserrole.sqlrolename) LOOP
    EXECUTE format('CREATE ROLE %I NOLOGIN IN ROLE quavira_users', r.sqlrolename);
  END LOOP;
END $$;

DO $$
DECLARE u record;
BEGIN
  FOR u IN SELECT d.username, d.temporarypassword, r.sqlrolename FROM dbuser d JOIN dbuserrole r ON r.userroleid = d.userroleid
           WHERE d.isactive AND d.temporarypassword IS NOT NULL
             AND NOT EXISTS (SELECT 1 FROM pg_roles WHERE rolname = 'QUAVIRA_' || d.username) LOOP
    EXECUTE format('CREATE ROLE %I LOGIN PASSWORD %L IN ROLE quavira_users, %I', 'QUAVIRA_' || u.username, u.temporarypassword, u.sqlrolename);
  END LOOP;
END $$;

-- The administrators' logins (active users of the Admin role) manage the logins, roles and role members
-- as the server's security administrator does: the Security Refresh job, signed in as one of them,
-- creates, alters and drops them through the SQL Server stand-in.
DO $$
DECLARE u record;
BEGIN
  FOR u IN SELECT p.rolname FROM dbuser d JOIN pg_roles p ON lower(p.rolname) = lower('QUAVIRA_' || d.username)
           WHERE d.userroleid = 1 AND d.isactive AND p.rolcanlogin AND NOT p.rolcreaterole AND NOT p.rolsuper LOOP
    EXECUTE format('ALTER ROLE %I CREATEROLE', u.rolname);
  END LOOP;
END $$;
