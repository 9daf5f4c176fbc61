''' <summary>
''' The SQL Server stand-in as the program's DAL uses it: stored procedures by RPC with typed
''' parameters (Fill for Gets, ExecuteNonQuery for Save/Process), InfoMessage, errors by number,
''' logins, SqlBulkCopy and command timeouts. Run stubs/SqlServer/start first.
''' </summary>
Public Class StandInTests
    Implements IClassFixture(Of StandInFixture)

    Private Shared Function Param(name As String, type As SqlDbType, direction As ParameterDirection, value As Object) As SqlParameter
        Return New SqlParameter("@" & name, type) With {.Direction = direction, .Value = If(value, DBNull.Value)}
    End Function

    ''' <summary>
    ''' CommandType.StoredProcedure makes the client send an RPC by name. The mixed-case names used
    ''' here reach the lowercase functions the fixture created.
    ''' </summary>
    Private Shared Function Proc(conn As SqlConnection, name As String, ParamArray params As SqlParameter()) As SqlCommand
        Dim cmd As New SqlCommand(name, conn) With {.CommandType = CommandType.StoredProcedure}
        cmd.Parameters.AddRange(params)
        Return cmd
    End Function

    ''' <summary>
    ''' SqlDataAdapter builds the DataTable columns from the result metadata, so names and types
    ''' come from the server even when no row is returned.
    ''' </summary>
    Private Shared Function Fill(cmd As SqlCommand) As DataTable
        Dim dt As New DataTable()
        Using da As New SqlDataAdapter(cmd)
            da.Fill(dt)
        End Using
        Return dt
    End Function

    ''' <summary>
    ''' Every parameter but Name is fixed. ItemID is InputOutput and starts null, matching the INOUT
    ''' p_itemid that RETURNING ... INTO fills with the new serial key.
    ''' </summary>
    Private Shared Function Save(conn As SqlConnection, name As String) As SqlCommand
        Return Proc(conn, "usp_SaveStandInItem",
                    Param("ItemID", SqlDbType.Int, ParameterDirection.InputOutput, Nothing),
                    Param("Name", SqlDbType.VarChar, ParameterDirection.Input, name),
                    Param("IsActive", SqlDbType.Bit, ParameterDirection.Input, True),
                    Param("Price", SqlDbType.Money, ParameterDirection.Input, 12.5D),
                    Param("AddedDateTime", SqlDbType.DateTime, ParameterDirection.Input, New DateTime(2024, 3, 1, 14, 30, 15)),
                    Param("DueDate", SqlDbType.Date, ParameterDirection.Input, New DateTime(2024, 4, 30)))
    End Function

    <Fact>
    Public Sub SaveReturnsKey_GetFillsTypedColumns_EmptyGetKeepsColumns()
        Using conn As New SqlConnection(StandInFixture.ConnectionString())
            conn.Open()
            ' "Claret " is 7 characters plus 9000 x's, which gives the 9007 checked below. The
            ' value is longer than 8000 characters.
            Dim cmd = Save(conn, "Claret " & New String("x"c, 9000))
            cmd.ExecuteNonQuery()
            ' The generated key is read from the parameter after ExecuteNonQuery, since an output
            ' value is only there once the call has finished.
            Dim id = CInt(cmd.Parameters("@ItemID").Value)
            Assert.True(id > 0)

            Dim dt = Fill(Proc(conn, "usp_GetStandInItem", Param("ItemID", SqlDbType.Int, ParameterDirection.Input, id)))
            Dim row = dt.Rows(0)
            Assert.Equal(id, row.Field(Of Integer)("ITEMID"))
            Assert.Equal(9007, row.Field(Of String)("NAME").Length)
            Assert.True(row.Field(Of Boolean)("ISACTIVE"))
            Assert.Equal(12.5D, row.Field(Of Decimal)("PRICE"))
            Assert.Equal(New DateTime(2024, 3, 1, 14, 30, 15), row.Field(Of DateTime)("ADDEDDATETIME"))
            Assert.Equal(New DateTime(2024, 4, 30), row.Field(Of DateTime)("DUEDATE"))
            ' The function stores the same bytea literal on every insert, so IMAGE is compared
            ' with that constant rather than with any parameter.
            Assert.Equal(New Byte() {1, 2, 255}, row.Field(Of Byte())("IMAGE"))

            ' -1 can never be a serial key, which starts at 1, so this returns no rows. It shows
            ' that the column set and the column types still arrive.
            Dim empty = Fill(Proc(conn, "usp_GetStandInItem", Param("ItemID", SqlDbType.Int, ParameterDirection.Input, -1)))
            Assert.Equal(0, empty.Rows.Count)
            Assert.Equal({"ITEMID", "NAME", "ISACTIVE", "PRICE", "ADDEDDATETIME", "DUEDATE", "IMAGE"}, empty.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
            Assert.Equal(GetType(Integer), empty.Columns("ITEMID").DataType)
        End Using
    End Sub

    <Fact>
    Public Sub ValidationUnknownProcedureAndNotice()
        Using conn As New SqlConnection(StandInFixture.ConnectionString())
            conn.Open()
            ' An empty Name hits the procedure's RAISE EXCEPTION. The client must see it as error
            ' 50000 at severity 16, with the raised text at the start of the message.
            Dim validation = Assert.Throws(Of SqlException)(Sub() Save(conn, "").ExecuteNonQuery())
            Assert.Equal(50000, validation.Number)
            Assert.Equal(16, CInt(validation.Class))
            Assert.StartsWith("*Name is required", validation.Message)

            Dim unknown = Assert.Throws(Of SqlException)(Sub() Proc(conn, "usp_GetNoSuchThing").ExecuteNonQuery())
            Assert.Equal(2812, unknown.Number)
            Assert.StartsWith("Could not find stored procedure", unknown.Message)

            Dim info As New Text.StringBuilder()
            ' The handler is attached after both failures, so only the notice from the count
            ' procedure reaches it. The notice arrives as an InfoMessage rather than as an
            ' exception.
            AddHandler conn.InfoMessage, Sub(s, e) info.AppendLine(e.Message)
            Proc(conn, "usp_ProcessStandInItem_Count", Param("IsActive", SqlDbType.Bit, ParameterDirection.Input, True)).ExecuteNonQuery()
            Assert.StartsWith("Active items: ", info.ToString())
        End Using
    End Sub

    <Fact>
    Public Sub LoginIsCheckedAndPasswordChanges()
        ' Mod binds tighter than &, so the suffix is Ticks Mod 100000. Ticks ending in 123456789,
        ' for example, give standin_user56789, so names rarely repeat between runs.
        Dim login = "standin_user" & DateTime.Now.Ticks Mod 100000
        Dim wrong = Assert.Throws(Of SqlException)(Sub() StandInFixture.Execute(StandInFixture.ConnectionString(StandInFixture.Admin, "wrong", False), "SELECT 1"))
        Assert.Equal(18456, wrong.Number)

        StandInFixture.Execute(StandInFixture.ConnectionString(), $"CREATE LOGIN [{login}] WITH PASSWORD = N'Old''Pass1', CHECK_POLICY = OFF")
        Try
            Dim found As New DataTable()
            Using conn As New SqlConnection(StandInFixture.ConnectionString())
                conn.Open()
                ' The login name is upper-cased and compared under DATABASE_DEFAULT collation. One
                ' row is expected, so the comparison must ignore case.
                found = Fill(New SqlCommand($"SELECT * FROM sys.sql_logins WHERE name COLLATE DATABASE_DEFAULT = N'{login.ToUpper()}'", conn))
            End Using
            Assert.Equal(1, found.Rows.Count)

            Dim userConn = StandInFixture.ConnectionString(login, "Old'Pass1", False)
            ' The login changes its own password on its own connection. A wrong OLD_PASSWORD must
            ' be refused with 15151 and leave the old password working for the next step.
            Dim refused = Assert.Throws(Of SqlException)(Sub() StandInFixture.Execute(userConn, $"ALTER LOGIN [{login}] WITH PASSWORD = N'New1' OLD_PASSWORD=N'bad'"))
            Assert.Equal(15151, refused.Number)
            StandInFixture.Execute(userConn, $"ALTER LOGIN [{login}] WITH PASSWORD = N'New1' OLD_PASSWORD=N'Old''Pass1'")
            StandInFixture.Execute(StandInFixture.ConnectionString(login, "New1", False), "SELECT 1")
            ' userConn still holds the old password and has pooling off, so this is a fresh login
            ' that must now fail with 18456.
            Assert.Equal(18456, Assert.Throws(Of SqlException)(Sub() StandInFixture.Execute(userConn, "SELECT 1")).Number)
        Finally
            ' The drop runs in Finally so that a failed assertion does not leave the login behind
            ' for later runs.
            StandInFixture.Execute(StandInFixture.ConnectionString(), $"DROP LOGIN [{login}]")
        End Try
    End Sub

    <Fact>
    Public Sub BulkCopyLoadsRowsThatCountReadsAsInt32()
        ' The DataTable names are upper case while the table's are lower case. standin_bulkid is
        ' not in the DataTable, so it takes its serial default.
        Dim dt As New DataTable()
        dt.Columns.Add("ACCOUNT_REF", GetType(String))
        dt.Columns.Add("AMOUNT", GetType(Decimal))
        dt.Columns.Add("QTY", GetType(Short))
        dt.Columns.Add("CREDIT", GetType(Double))
        dt.Columns.Add("POSTED", GetType(DateTime))
        dt.Rows.Add("A", 10.25D, 3S, 1.5R, New DateTime(2024, 1, 31))
        ' Nothing leaves QTY, CREDIT and POSTED as DBNull in row B, so nulls are bulk-copied for
        ' those columns.
        dt.Rows.Add("B", -2D, Nothing, Nothing, Nothing)
        Using conn As New SqlConnection(StandInFixture.ConnectionString())
            conn.Open()
            ' Truncating first makes the count below exactly the two rows written here, whatever
            ' earlier runs left.
            Call New SqlCommand("TRUNCATE standin_bulk", conn).ExecuteNonQuery()
            Using bulk As New SqlBulkCopy(conn) With {.DestinationTableName = "dbo.standin_bulk"}
                For Each c As DataColumn In dt.Columns
                    bulk.ColumnMappings.Add(c.ColumnName, c.ColumnName)
                Next
                bulk.WriteToServer(dt)
            End Using
            Dim count = Fill(New SqlCommand("SELECT COUNT(*) AS [RowCount] FROM standin_bulk", conn))
            ' Field(Of Int32) throws on an Int64 value. The assert therefore shows that COUNT(*)
            ' reaches the client as int, not bigint.
            Assert.Equal(2, count.Rows(0).Field(Of Int32)("RowCount"))
            Dim a = Fill(New SqlCommand("SELECT amount, qty, posted FROM standin_bulk WHERE account_ref = N'A'", conn)).Rows(0)
            Assert.Equal(10.25D, a.Field(Of Decimal)("amount"))
            Assert.Equal(3S, a.Field(Of Short)("qty"))
            Assert.Equal(New DateTime(2024, 1, 31), a.Field(Of DateTime)("posted"))
        End Using
    End Sub

    ''' <summary>
    ''' Under Mono a timed-out synchronous call fails at once and drops its connection (no ATTENTION);
    ''' the stand-in then cancels the query. The asynchronous path sends ATTENTION: error -2, and the
    ''' connection goes on.
    ''' </summary>
    <Fact>
    Public Sub TimeoutCancelsTheQuery()
        Using conn As New SqlConnection(StandInFixture.ConnectionString())
            conn.Open()
            Dim sleep = Proc(conn, "usp_ProcessStandInSleep", Param("Seconds", SqlDbType.Float, ParameterDirection.Input, 10.0R))
            ' A 1-second timeout runs against a 10-second sleep. The check under 5 seconds shows
            ' the call did not wait out the sleep.
            sleep.CommandTimeout = 1
            Dim started = DateTime.Now
            Assert.Throws(Of SqlException)(Sub() sleep.ExecuteNonQuery())
            Assert.True((DateTime.Now - started).TotalSeconds < 5)
        End Using
        Using conn As New SqlConnection(StandInFixture.ConnectionString())
            conn.Open()
            Dim sleep = Proc(conn, "usp_ProcessStandInSleep", Param("Seconds", SqlDbType.Float, ParameterDirection.Input, 10.0R))
            sleep.CommandTimeout = 1
            ' Wait wraps the failure in AggregateException. -2 is the client's timeout number.
            Dim timedOut = Assert.Throws(Of AggregateException)(Sub() sleep.ExecuteNonQueryAsync().Wait())
            Assert.Equal(-2, DirectCast(timedOut.InnerException, SqlException).Number)
            ' The query text itself contains the LIKE pattern, so its own backend is excluded. A
            ' zero count shows that no other session still runs the sleep after the timeout.
            Dim running = New SqlCommand("SELECT COUNT(*) FROM pg_stat_activity WHERE state = 'active' AND query LIKE '%usp_processstandinsleep%' AND pid <> pg_backend_pid()", conn)
            Assert.Equal(0, CInt(running.ExecuteScalar()))
        End Using
    End Sub

    <Fact>
    Public Sub ClientsAreServedAtTheSameTime()
        ' Four 1-second sleeps served one after another would take at least 4 seconds. Finishing
        ' under 3.5 seconds means they overlapped.
        Dim started = DateTime.Now
        Dim clients = Enumerable.Range(0, 4).Select(Function(i) New Threading.Thread(
            Sub()
                Using conn As New SqlConnection(StandInFixture.ConnectionString())
                    conn.Open()
                    Proc(conn, "usp_ProcessStandInSleep", Param("Seconds", SqlDbType.Float, ParameterDirection.Input, 1.0R)).ExecuteNonQuery()
                End Using
            End Sub)).ToList()
        clients.ForEach(Sub(t) t.Start())
        clients.ForEach(Sub(t) t.Join())
        Assert.True((DateTime.Now - started).TotalSeconds < 3.5)
    End Sub

    <Fact>
    Public Sub ATransactionCommitsOrRollsBack()
        Using conn As New SqlConnection(StandInFixture.ConnectionString())
            conn.Open()
            Dim ids As New List(Of Integer)
            ' The first pass rolls back and the second commits, so ids(0) is the discarded key and
            ' ids(1) the kept one.
            For Each commit In {False, True}
                Using tx = conn.BeginTransaction()
                    Dim cmd = Save(conn, If(commit, "Kept", "Rolled back"))
                    ' SqlCommand needs the pending transaction assigned before it runs on a
                    ' connection that has one.
                    cmd.Transaction = tx
                    cmd.ExecuteNonQuery()
                    ' The key is read before Rollback, so the rolled-back insert still yields an
                    ' id. The Get below must find no row for it.
                    ids.Add(CInt(cmd.Parameters("@ItemID").Value))
                    If commit Then tx.Commit() Else tx.Rollback()
                End Using
            Next
            Assert.Equal(0, Fill(Proc(conn, "usp_GetStandInItem", Param("ItemID", SqlDbType.Int, ParameterDirection.Input, ids(0)))).Rows.Count)
            Assert.Equal(1, Fill(Proc(conn, "usp_GetStandInItem", Param("ItemID", SqlDbType.Int, ParameterDirection.Input, ids(1)))).Rows.Count)
        End Using
    End Sub

End Class
