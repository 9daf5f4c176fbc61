-- The database login of the security service stand-in, run by ./start as PostgreSQL's
-- superuser with the password in the psql variable pw. Safe to run again: it makes the role when missing and
-- sets its password each time. It works through the program's rights (quavira_users) and may change the
-- password of the users' login roles QUAVIRA_<user> (CREATEROLE), as a password reset needs.
SELECT 'CREATE ROLE quavira_securityservice' WHERE NOT EXISTS (SELECT 1 FROM pg_roles WHERE rolname = 'quavira_securityservice')
\gexec
ALTER ROLE quavira_securityservice LOGIN CREATEROLE PASSWORD :'pw';
ALTER ROLE quavira_securityservice SET search_path = dbo;
SELECT 'GRANT quavira_users TO quavira_securityservice'
WHERE NOT pg_has_role('quavira_securityservice', 'quavira_users', 'MEMBER')
\gexec
