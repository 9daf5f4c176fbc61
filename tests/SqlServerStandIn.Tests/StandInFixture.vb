Imports System.Diagnostics

''' <summary>
''' Sets up what the tests call: a PostgreSQL login role standin_admin (through psql as the postgres
''' user), its database standin_test with schema dbo first on the search path, and through the
''' stand-in itself the tables and functions below. The stand-in must already listen
''' (stubs/SqlServer/start); SQLSERVER_STANDIN_TEST_SERVER names it (default sqlserver.example).
''' </summary>
Public Class StandInFixture

    ''' <summary>
    ''' Database and Admin are spliced unquoted into the psql and SQL text below, so they must stay
    ''' plain lowercase identifiers with no quotes, spaces or capitals.
    ''' </summary>
    Public Const Database As String = "standin_test"
    Public Const Admin As String = "standin_admin"
    Public Const AdminPassword As String = "Admin#Pass1"

    ''' <summary>
    ''' The variable is read on every access, so a value set before a connection string is built
    ''' overrides the default host for that string.
    ''' </summary>
    Public Shared ReadOnly Property Server As String
        Get
            Return If(Environment.GetEnvironmentVariable("SQLSERVER_STANDIN_TEST_SERVER"), "sqlserver.example")
        End Get
    End Property

    ''' <summary>
    ''' Each step can be repeated. The role is created only when pg_roles lacks it and the database
    ''' only when pg_database lacks it. The schema and tables use IF NOT EXISTS and the functions
    ''' use CREATE OR REPLACE, so a second run on a prepared server rewrites only function bodies.
    ''' </summary>
    Public Sub New()
        ' This runs as the postgres superuser because the admin role may not exist yet. CREATEROLE
        ' lets that role later run the CREATE LOGIN and DROP LOGIN of the login test.
        Psql($"DO $$BEGIN IF NOT EXISTS (SELECT 1 FROM pg_roles WHERE rolname = '{Admin}') THEN CREATE ROLE {Admin} LOGIN CREATEROLE PASSWORD '{AdminPassword}'; END IF; END$$")
        ' With -A and -t, psql prints only "1" for a found row and nothing otherwise, so an empty
        ' trimmed output means the database is missing.
        If Psql($"SELECT 1 FROM pg_database WHERE datname = '{Database}'").Trim() = "" Then
            Psql($"CREATE DATABASE {Database} OWNER {Admin}")
            ' Setting search_path on the database lets unqualified names resolve to dbo before
            ' public. An example is standin_item in the INSERT of usp_savestandinitem.
            Psql($"ALTER DATABASE {Database} SET search_path = dbo, public")
        End If
        ' This batch goes through the SQL client as the admin role, not through psql. The quoted
        ' upper-case RETURNS TABLE names are what the tests read as ITEMID, NAME and so on. The
        ' leading "*" of RAISE EXCEPTION and the RAISE NOTICE text are what the validation and
        ' notice checks match.
        Execute(ConnectionString(), "
CREATE SCHEMA IF NOT EXISTS dbo;
CREATE TABLE IF NOT EXISTS dbo.standin_item (itemid serial PRIMARY KEY, name varchar NOT NULL, isactive boolean NOT NULL,
  price numeric(12,2), addeddatetime timestamp, duedate date, image bytea);
CREATE TABLE IF NOT EXISTS dbo.standin_bulk (standin_bulkid serial, account_ref varchar(8), amount numeric(10,2), qty smallint,
  credit float8, posted date);
CREATE OR REPLACE FUNCTION dbo.usp_savestandinitem(INOUT p_itemid int, p_name varchar, p_isactive boolean, p_price numeric,
  p_addeddatetime timestamp, p_duedate date) AS $$
BEGIN
  IF coalesce(p_name, '') = '' THEN RAISE EXCEPTION '*Name is required'; END IF;
  INSERT INTO standin_item (name, isactive, price, addeddatetime, duedate, image)
    VALUES (p_name, p_isactive, p_price, p_addeddatetime, p_duedate, '\x0102ff'::bytea) RETURNING itemid INTO p_itemid;
END $$ LANGUAGE plpgsql;
CREATE OR REPLACE FUNCTION dbo.usp_getstandinitem(p_itemid int)
  RETURNS TABLE (""ITEMID"" int, ""NAME"" varchar, ""ISACTIVE"" boolean, ""PRICE"" numeric, ""ADDEDDATETIME"" timestamp, ""DUEDATE"" date, ""IMAGE"" bytea) AS $$
  SELECT itemid, name, isactive, price, addeddatetime, duedate, image FROM standin_item WHERE itemid = p_itemid
$$ LANGUAGE sql;
CREATE OR REPLACE FUNCTION dbo.usp_processstandinitem_count(p_isactive boolean) RETURNS void AS $$
BEGIN
  RAISE NOTICE 'Active items: %', (SELECT count(*) FROM standin_item WHERE isactive = p_isactive);
END $$ LANGUAGE plpgsql;
CREATE OR REPLACE FUNCTION dbo.usp_processstandinsleep(p_seconds float8) RETURNS void AS $$ SELECT pg_sleep(p_seconds) $$ LANGUAGE sql;")
    End Sub

    ''' <summary>
    ''' Login tests pass pooling False so that a wrong or changed password is tried on a new login,
    ''' not on a pooled connection that already succeeded. ConnectTimeout 5 bounds the wait when
    ''' nothing listens.
    ''' </summary>
    Public Shared Function ConnectionString(Optional user As String = Admin, Optional password As String = AdminPassword, Optional pooling As Boolean = True) As String
        Return New SqlConnectionStringBuilder With {
            .DataSource = Server, .InitialCatalog = Database, .UserID = user, .Password = password,
            .IntegratedSecurity = False, .ConnectTimeout = 5, .Pooling = pooling}.ConnectionString
    End Function

    ''' <summary>A SQL batch through the stand-in.</summary>
    Public Shared Sub Execute(connectionString As String, sql As String)
        ' Each call opens and disposes its own connection, so every batch logs in again with the
        ' credentials in connectionString.
        Using conn As New SqlConnection(connectionString)
            conn.Open()
            Using cmd As New SqlCommand(sql, conn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>psql as the postgres user; returns its unaligned output.</summary>
    Private Shared Function Psql(sql As String) As String
        ' As root, psql is started through runuser so it runs as the postgres OS user. Otherwise
        ' it is started directly with -U postgres.
        Dim isRoot = Environment.UserName = "root"
        ' -X skips psqlrc, -q -A -t give bare unaligned rows, and ON_ERROR_STOP=1 turns an SQL
        ' error into a nonzero exit code. Double quotes in sql are backslash-escaped so the whole
        ' statement stays one -c argument.
        Dim psi As New ProcessStartInfo(If(isRoot, "runuser", "psql")) With {
            .Arguments = If(isRoot, "-u postgres -- psql", "-U postgres") & " -X -q -A -t -v ON_ERROR_STOP=1 -c """ & sql.Replace("""", "\""") & """",
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Using p = Process.Start(psi)
            Dim output = p.StandardOutput.ReadToEnd()
            Dim errors = p.StandardError.ReadToEnd()
            p.WaitForExit()
            ' A failing psql throws with its stderr text, which makes the fixture constructor fail
            ' for the whole test class.
            If p.ExitCode <> 0 Then Throw New InvalidOperationException("psql failed: " & errors)
            Return output
        End Using
    End Function

End Class
