' Stand-in for Microsoft SQL Server: one client connection. PRELOGIN and LOGIN7 open a PostgreSQL
' connection as the login's role; SQL batches, RPC calls of stored procedures and bulk loads run on it;
' ATTENTION cancels the running query.
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports Npgsql
Imports NpgsqlTypes

Friend Class Session

    Private Shared _nextSpid As Integer = 50
    Private Shared ReadOnly Trace As Boolean = Environment.GetEnvironmentVariable("SQLSERVER_STANDIN_TRACE") = "1"

    Private ReadOnly _client As TcpClient
    Private ReadOnly _stream As NetworkStream
    Private ReadOnly _spid As Integer = Interlocked.Increment(_nextSpid)
    Private ReadOnly _gate As New Object()
    Private _pg As NpgsqlConnection
    Private _packetSize As Integer = 4096
    Private _database As String = ""
    Private _pgDatabase As String = ""
    Private _running As Task
    Private _busy As Boolean
    Private _attention As Boolean
    Private _command As NpgsqlCommand
    Private _reply As TdsWriter
    Private _bulkTable As String
    Private _transaction As Long
    Private _inTransaction As Boolean

    Public Sub New(client As TcpClient)
        _client = client
        _client.NoDelay = True
        _stream = client.GetStream()
    End Sub

    Public Sub Run()
        Try
            Do
                Dim msg = TdsMessage.Read(_stream)
                If msg Is Nothing Then Exit Do
                Select Case msg.Type
                    Case PT_PRELOGIN
                        PreLogin()
                    Case PT_LOGIN7
                        If Not Login(msg.Data) Then Exit Do
                    Case PT_ATTENTION
                        Attention()
                    Case Else
                        If _pg Is Nothing Then Exit Do
                        _running?.Wait()
                        SyncLock _gate
                            _busy = True
                        End SyncLock
                        _running = Task.Run(Sub() Execute(msg))
                End Select
            Loop
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is SocketException OrElse TypeOf ex Is ObjectDisposedException
        Catch ex As Exception
            Log($"session {_spid}: {ex}")
        Finally
            ' A client that has gone (Mono's SqlClient drops the connection on a command timeout)
            ' leaves nothing running.
            SyncLock _gate
                If _busy Then
                    _attention = True
                    Try
                        _command?.Cancel()
                    Catch
                    End Try
                End If
            End SyncLock
            Try
                _running?.Wait()
            Catch
            End Try
            _pg?.Dispose()
            _client.Dispose()
        End Try
    End Sub

#Region "Login"

    Private Sub PreLogin()
        ' Options: VERSION, ENCRYPTION (NOT_SUP), INSTOPT, THREADID, MARS, then the terminator.
        Dim body As New MemoryStream()
        ' Encryption is answered as not supported, so the client never starts TLS. SQL Server, by
        ' contrast, can encrypt the login or the whole connection, and a client that demands
        ' encryption cannot connect here.
        Dim opts As (Byte, Byte())() = {(CByte(0), New Byte() {15, 0, 7, &HD0, 0, 0}), (CByte(1), New Byte() {2}), (CByte(2), New Byte() {0}), (CByte(3), New Byte() {}), (CByte(4), New Byte() {0})}
        Dim offset = opts.Length * 5 + 1
        For Each o In opts
            body.WriteByte(o.Item1)
            body.Write({CByte(offset >> 8), CByte(offset And &HFF), CByte(o.Item2.Length >> 8), CByte(o.Item2.Length And &HFF)}, 0, 4)
            offset += o.Item2.Length
        Next
        body.WriteByte(&HFF)
        For Each o In opts
            body.Write(o.Item2, 0, o.Item2.Length)
        Next
        Dim w As New TdsWriter()
        w.Raw(body.ToArray())
        w.Send(_stream, _packetSize, _spid)
    End Sub

    Private Function Login(data As Byte()) As Boolean
        Dim field = Function(at As Integer) As String
                        Dim off = BitConverter.ToUInt16(data, at)
                        Dim len = BitConverter.ToUInt16(data, at + 2)
                        Return Encoding.Unicode.GetString(data, off, len * 2)
                    End Function
        Dim requested = BitConverter.ToInt32(data, 8)
        Dim user = field(40)
        Dim pwdOff = BitConverter.ToUInt16(data, 44)
        Dim pwdBytes = New Byte(BitConverter.ToUInt16(data, 46) * 2 - 1) {}
        For i = 0 To pwdBytes.Length - 1
            Dim b = data(pwdOff + i) Xor &HA5
            pwdBytes(i) = CByte(((b And &HF) << 4) Or (b >> 4))
        Next
        Dim password = Encoding.Unicode.GetString(pwdBytes)
        Dim app = field(48)
        _database = field(68)
        ' A login that names no database gets master here, while SQL Server uses the default
        ' database set for that login.
        If _database = "" Then _database = Config.DefaultDatabase
        _pgDatabase = If(_database.Equals("master", StringComparison.OrdinalIgnoreCase), Config.MasterDatabase, _database)

        Dim w As New TdsWriter()
        Try
            _pg = Open(user, password, _pgDatabase, app)
        Catch ex As PostgresException When ex.SqlState = "3D000"
            w.Message(4060, 11, $"Cannot open database ""{_database}"" requested by the login. The login failed.")
            w.Message(18456, 14, $"Login failed for user '{user}'.")
        Catch ex As Exception
            Log($"login of {user} to {_database} refused: {ex.Message}")
            w.Message(18456, 14, $"Login failed for user '{user}'.")
        End Try
        If _pg Is Nothing Then
            w.Done(TK_DONE, DONE_ERROR, 0)
            w.Send(_stream, _packetSize, _spid)
            Return False
        End If
        AddHandler _pg.Notice, Sub(sender, e) _reply?.Message(0, 0, e.Notice.MessageText)

        Dim size = Math.Max(512, Math.Min(32767, If(requested = 0, 4096, requested)))
        w.EnvChange(1, _database, "master")
        w.EnvCollation()
        w.Message(5701, 0, $"Changed database context to '{_database}'.")
        w.LoginAck()
        w.EnvChange(4, size.ToString(), _packetSize.ToString())
        w.Done(TK_DONE, 0, 0)
        w.Send(_stream, _packetSize, _spid)
        _packetSize = size
        Return True
    End Function

    Private Shared Function Open(user As String, password As String, database As String, app As String) As NpgsqlConnection
        Dim b As New NpgsqlConnectionStringBuilder With {
            .Host = Config.PgHost, .Port = Config.PgPort, .Username = user, .Password = password,
            .Database = database, .Pooling = False, .Timeout = 5, .CommandTimeout = 0,
            .ApplicationName = If(app.Length > 60, app.Substring(0, 60), app)}
        Dim c As New NpgsqlConnection(b.ConnectionString)
        Try
            c.Open()
        Catch
            c.Dispose()
            Throw
        End Try
        Return c
    End Function

#End Region

#Region "Requests"

    Private Sub Attention()
        SyncLock _gate
            If _busy Then
                _attention = True
                Try
                    _command?.Cancel()
                Catch
                End Try
            Else
                Dim w As New TdsWriter()
                w.Done(TK_DONE, DONE_ATTN, 0)
                w.Send(_stream, _packetSize, _spid)
            End If
        End SyncLock
    End Sub

    Private Sub Execute(msg As TdsMessage)
        Dim w As New TdsWriter()
        _reply = w
        If Trace Then Log($"session {_spid}: request {msg.Type} status {msg.Status} {msg.Data.Length} bytes")
        Try
            ' A pooled connection handed out again: start the session afresh.
            ' RESETCONNECTIONSKIPTRAN (&H10) keeps an open transaction; RESETCONNECTION (&H08) ends it.
            If (msg.Status And &H8) <> 0 AndAlso _inTransaction Then Run("ROLLBACK").Dispose() : _inTransaction = False
            If (msg.Status And &H18) <> 0 AndAlso Not _inTransaction Then Run("DISCARD ALL").Dispose()
            Select Case msg.Type
                Case PT_BATCH
                    Dim r As New TdsReader(msg.Data)
                    r.SkipAllHeaders()
                    Batch(w, r.Ucs2((msg.Data.Length - r.Pos) \ 2))
                Case PT_RPC
                    Rpc(w, msg.Data)
                Case PT_BULK
                    Bulk(w, msg.Data)
                Case PT_TRANSACTION
                    Transaction(w, msg.Data)
                Case Else
                    ' Other message types, such as SSPI or federated authentication messages, get
                    ' an error here, while SQL Server handles them.
                    Throw New TSqlError(40000, 16, $"Requests of type {msg.Type} are not supported by the stand-in.")
            End Select
        Catch ex As Exception
            WriteError(w, ex, "")
            w.Done(TK_DONE, DONE_ERROR, 0)
        End Try
        SyncLock _gate
            _reply = Nothing
            If _attention Then
                w = New TdsWriter()
                w.Done(TK_DONE, DONE_ATTN, 0)
            End If
            Try
                If Trace Then Log($"session {_spid}: reply {w.Length} bytes{If(_attention, " (attention)", "")}")
                w.Send(_stream, _packetSize, _spid)
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is ObjectDisposedException
            Finally
                _attention = False
                _busy = False
                _command = Nothing
            End Try
        End SyncLock
        ' A PostgreSQL connection that has broken (server restarted) ends the session, so that the
        ' client's pool lets it go.
        If _pg.FullState.HasFlag(Data.ConnectionState.Broken) OrElse _pg.State = Data.ConnectionState.Closed Then _client.Close()
    End Sub

    ''' <summary>A transaction manager request (SqlConnection.BeginTransaction, Commit, Rollback) on the PostgreSQL connection.</summary>
    Private Sub Transaction(w As TdsWriter, data As Byte())
        Dim r As New TdsReader(data)
        r.SkipAllHeaders()
        Dim request = r.U16()
        Select Case request
            Case 5 ' TM_BEGIN_XACT
                ' The isolation level and transaction name that follow the request type are not
                ' read. BEGIN therefore runs at PostgreSQL's default level, while SQL Server
                ' applies the level the request names.
                Run("BEGIN").Dispose()
                _inTransaction = True
                _transaction += 1
                w.EnvTransaction(8, _transaction)
            Case 7, 8 ' TM_COMMIT_XACT, TM_ROLLBACK_XACT
                Run(If(request = 7, "COMMIT", "ROLLBACK")).Dispose()
                _inTransaction = False
                w.EnvTransaction(If(request = 7, CByte(9), CByte(10)), _transaction)
            ' Other requests, such as saving a transaction point, promoting a transaction or
            ' enlisting in a distributed one, get an error here, whereas SQL Server carries them
            ' out.
            Case Else
                Throw New TSqlError(40000, 16, $"Transaction requests of type {request} are not supported by the stand-in.")
        End Select
        w.Done(TK_DONE, 0, 0)
    End Sub

    ''' <summary>Runs one PostgreSQL statement unless an attention has come; the reader is the caller's.</summary>
    Private Function Run(sql As String, Optional params As IEnumerable(Of NpgsqlParameter) = Nothing) As NpgsqlDataReader
        Dim cmd As New NpgsqlCommand(sql, _pg) With {.CommandTimeout = 0}
        If params IsNot Nothing Then cmd.Parameters.AddRange(params.ToArray())
        SyncLock _gate
            If _attention Then Throw New OperationCanceledException()
            _command = cmd
        End SyncLock
        Return cmd.ExecuteReader()
    End Function

    ''' <summary>Writes every result of the reader: COLMETADATA, rows and a DONE each; returns the rows affected.</summary>
    Private Function WriteResults(w As TdsWriter, reader As NpgsqlDataReader, doneToken As Byte) As Long
        Do
            If reader.FieldCount > 0 Then
                Dim rs = ReadAll(reader)
                If rs.Columns IsNot Nothing Then WriteResultSet(w, rs, doneToken)
            End If
        Loop While reader.NextResult()
        Return reader.RecordsAffected
    End Function

    ''' <summary>COLMETADATA, the rows and their DONE; nothing of it when a value cannot be written.</summary>
    Private Shared Sub WriteResultSet(w As TdsWriter, rs As ResultSet, doneToken As Byte)
        Dim mark = w.Length
        Try
            w.ColMetadata(rs.Columns)
            For Each row In rs.Rows
                w.Row(rs.Columns, row)
            Next
            w.Done(doneToken, DONE_MORE Or DONE_COUNT, rs.Rows.Count, &HC1)
        Catch
            w.Truncate(mark)
            Throw
        End Try
    End Sub

    Private Class ResultSet
        Public Columns As List(Of ColumnInfo)
        Public Rows As New List(Of Object())
        Public Names As New List(Of String)
    End Class

    ''' <summary>Reads the current result into memory; Columns is Nothing for a void function's result.</summary>
    Private Shared Function ReadAll(reader As NpgsqlDataReader) As ResultSet
        Dim rs As New ResultSet()
        Dim cols As New List(Of ColumnInfo)
        For i = 0 To reader.FieldCount - 1
            rs.Names.Add(reader.GetName(i))
            Dim c = ColumnInfo.FromPostgres(reader.GetName(i), reader.GetDataTypeName(i))
            If c Is Nothing Then
                While reader.Read()
                End While
                Return rs
            End If
            cols.Add(c)
        Next
        rs.Columns = cols
        While reader.Read()
            Dim row(cols.Count - 1) As Object
            For i = 0 To cols.Count - 1
                If reader.IsDBNull(i) Then Continue For
                Select Case cols(i).Kind
                    Case ColKind.NStr
                        Try
                            row(i) = Convert.ToString(reader.GetValue(i), Globalization.CultureInfo.InvariantCulture)
                        Catch
                            row(i) = reader.GetFieldValue(Of String)(i)
                        End Try
                    Case ColKind.DateOnly
                        row(i) = reader.GetDateTime(i)
                    Case ColKind.DateTime2
                        Dim dt = reader.GetDateTime(i)
                        row(i) = If(dt.Kind = DateTimeKind.Utc, dt.ToLocalTime(), dt)
                    Case ColKind.Flt8
                        row(i) = Convert.ToDouble(reader.GetValue(i))
                    Case Else
                        row(i) = reader.GetValue(i)
                End Select
                If cols(i).Kind = ColKind.Dec Then
                    Dim scale = CByte((Decimal.GetBits(CDec(row(i)))(3) >> 16) And &HFF)
                    ' The scale sent is the largest found in the rows, at most 18, rather than the
                    ' column's declared scale as SQL Server sends it. A column that is all null or
                    ' holds only whole values keeps the scale it started with.
                    cols(i).Scale = Math.Min(CByte(18), Math.Max(cols(i).Scale, scale))
                End If
            Next
            rs.Rows.Add(row)
        End While
        Return rs
    End Function

    Private Function CheckPassword(login As String, password As String) As Boolean
        Try
            Open(login, password, _pgDatabase, "password check").Dispose()
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>The existing role named so in any case (the exact spelling first), or the name itself.</summary>
    Private Function RoleName(name As String) As String
        Using reader = Run("SELECT rolname::text FROM pg_roles WHERE lower(rolname) = lower($1) ORDER BY rolname = $1 DESC LIMIT 1", {New NpgsqlParameter With {.Value = name}})
            Return If(reader.Read(), reader.GetString(0), name)
        End Using
    End Function

#End Region

#Region "SQL batch"

    Private Shared ReadOnly BulkQuery As New Regex("^\s*select @@trancount; SET FMTONLY ON select \* from (.+?) SET FMTONLY OFF", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
    Private Shared ReadOnly InsertBulk As New Regex("^\s*insert bulk (.+?) \(", RegexOptions.IgnoreCase Or RegexOptions.Singleline)

    Private Sub Batch(w As TdsWriter, sql As String)
        Dim m = BulkQuery.Match(sql)
        If m.Success Then
            BulkTarget(w, m.Groups(1).Value)
            Return
        End If
        m = InsertBulk.Match(sql)
        If m.Success Then
            _bulkTable = TableName(m.Groups(1).Value)
            w.Done(TK_DONE, 0, 0)
            Return
        End If
        Dim affected As Long = 0
        For Each statement In TSql.Translate(sql, _pgDatabase, AddressOf CheckPassword, AddressOf RoleName)
            Using reader = Run(statement)
                affected += Math.Max(0, WriteResults(w, reader, TK_DONE))
            End Using
        Next
        w.Done(TK_DONE, DONE_COUNT, affected)
    End Sub

    ''' <summary>dbo.Name, [dbo].[Name] → dbo.name (PostgreSQL folds unquoted names to lower case).</summary>
    Private Shared Function TableName(spec As String) As String
        Dim name = spec.Replace("[", "").Replace("]", "").Replace("""", "").Trim().ToLowerInvariant()
        If Not Regex.IsMatch(name, "^[\w.]+$") Then Throw New TSqlError(208, 16, $"Invalid object name '{spec}'.")
        Return name
    End Function

#End Region

#Region "RPC"

    Private Class Param
        Public Name As String
        Public IsOutput As Boolean
        Public Type As TdsType
        Public Value As Object
    End Class

    Private Sub Rpc(w As TdsWriter, data As Byte())
        Dim r As New TdsReader(data)
        r.SkipAllHeaders()
        While Not r.AtEnd
            Dim nameLen = r.U16()
            ' A procedure given by number instead of by name is always refused here. SQL Server
            ' runs its built-in procedures called that way, which is the form SqlClient uses for
            ' sp_executesql and sp_prepexec.
            If nameLen = &HFFFF Then Throw New TSqlError(2812, 16, $"Could not find stored procedure '#{r.U16()}'.")
            Dim proc = r.Ucs2(nameLen)
            ' The option flags, such as asking for results without column metadata, are ignored
            ' here, while SQL Server honours them.
            r.U16() ' option flags
            Dim params As New List(Of Param)
            While Not r.AtEnd AndAlso r.Peek() <> &HFF AndAlso r.Peek() <> &H80
                Dim p As New Param With {.Name = r.BVarChar(), .IsOutput = (r.U8() And 1) = 1}
                p.Type = r.TypeInfo()
                p.Value = r.Value(p.Type)
                params.Add(p)
            End While
            Dim more = Not r.AtEnd
            If more Then r.U8()
            CallProc(w, proc, params, more)
        End While
    End Sub

    ''' <summary>usp_X(@A, @B) → SELECT * FROM usp_x(p_a => $1, p_b => $2); output parameters from the row.</summary>
    Private Sub CallProc(w As TdsWriter, proc As String, params As List(Of Param), more As Boolean)
        Dim moreStatus = If(more, DONE_MORE, 0US)
        Dim fn = proc.Replace("[", "").Replace("]", "").ToLowerInvariant()
        If Not Regex.IsMatch(fn, "^[a-z_][\w.]*$") Then
            w.Message(2812, 16, $"Could not find stored procedure '{proc}'.", proc)
            w.Done(TK_DONEPROC, DONE_ERROR Or moreStatus, 0)
            Return
        End If
        Dim args As New List(Of String)
        Dim pgParams As New List(Of NpgsqlParameter)
        For i = 0 To params.Count - 1
            args.Add($"p_{params(i).Name.TrimStart("@"c).ToLowerInvariant()} => ${i + 1}")
            pgParams.Add(ToPostgres(params(i)))
        Next
        If fn.EndsWith("usp_admin_processdatabasebackup") Then OpenBackupFolder(params)
        Dim rs As ResultSet = Nothing
        Try
            Using reader = Run($"SELECT * FROM {fn}({String.Join(", ", args)})", pgParams)
                rs = ReadAll(reader)
            End Using
        Catch ex As PostgresException When ex.SqlState = "42883" AndAlso Not FunctionExists(fn)
            w.Message(2812, 16, $"Could not find stored procedure '{proc}'.", proc)
            w.Done(TK_DONEPROC, DONE_ERROR Or moreStatus, 0)
            Return
        Catch ex As Exception When Not TypeOf ex Is OperationCanceledException
            WriteError(w, ex, proc)
            w.Done(TK_DONEPROC, DONE_ERROR Or moreStatus, 0)
            Return
        End Try

        ' INOUT values come back as columns named after their parameters.
        Dim outputs = params.Where(Function(p) p.IsOutput).ToList()
        Dim outputColumns = outputs.Select(Function(p) "p_" & p.Name.TrimStart("@"c).ToLowerInvariant()).ToList()
        Dim onlyOutputs = outputs.Count > 0 AndAlso rs.Columns IsNot Nothing AndAlso rs.Names.All(Function(n) outputColumns.Contains(n.ToLowerInvariant()))
        If rs.Columns IsNot Nothing AndAlso Not onlyOutputs Then WriteResultSet(w, rs, TK_DONEINPROC)
        ' The return status is always 0 here, while SQL Server sends the value of the procedure's
        ' RETURN statement.
        w.ReturnStatus(0)
        For i = 0 To params.Count - 1
            If Not params(i).IsOutput Then Continue For
            Dim value = params(i).Value
            Dim col = If(rs.Names Is Nothing, -1, rs.Names.FindIndex(Function(n) n.ToLowerInvariant() = "p_" & params(i).Name.TrimStart("@"c).ToLowerInvariant()))
            If col >= 0 AndAlso rs.Rows.Count > 0 Then value = rs.Rows(0)(col)
            w.ReturnValue(i, params(i).Name, params(i).Type.AsColumn(params(i).Name), value)
        Next
        w.Done(TK_DONEPROC, moreStatus, 0)
    End Sub

    ''' <summary>
    ''' SQL Server writes a backup under its own service account, so the folder must let that account
    ''' write. The database server here (pg_dump run by PostgreSQL's account) is another user than the
    ''' one that made the folder (the Job Manager Service), so the folder of @BackupFilePath is opened
    ''' for writing to every account with the sticky bit, as /tmp is: each may delete only its own files.
    ''' </summary>
    Private Shared Sub OpenBackupFolder(params As List(Of Param))
        Dim path = TryCast(params.FirstOrDefault(Function(p) p.Name.TrimStart("@"c).Equals("BackupFilePath", StringComparison.OrdinalIgnoreCase))?.Value, String)
        If String.IsNullOrWhiteSpace(path) OrElse OperatingSystem.IsWindows() Then Return
        Dim folder = IO.Path.GetDirectoryName(path)
        If String.IsNullOrEmpty(folder) OrElse Not Directory.Exists(folder) Then Return
        Dim open = UnixFileMode.UserRead Or UnixFileMode.UserWrite Or UnixFileMode.UserExecute Or UnixFileMode.GroupRead Or UnixFileMode.GroupWrite Or
                   UnixFileMode.GroupExecute Or UnixFileMode.OtherRead Or UnixFileMode.OtherWrite Or UnixFileMode.OtherExecute Or UnixFileMode.StickyBit
        Try
            If (File.GetUnixFileMode(folder) And open) <> open Then File.SetUnixFileMode(folder, open)
        Catch ex As Exception When TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is IOException
            Log($"backup folder {folder} left as it is: {ex.Message}")
        End Try
    End Sub

    Private Function FunctionExists(fn As String) As Boolean
        Dim name = fn.Substring(fn.LastIndexOf("."c) + 1)
        Using reader = Run("SELECT 1 FROM pg_proc WHERE proname = $1", {New NpgsqlParameter With {.Value = name}})
            Return reader.Read()
        End Using
    End Function

    ''' <summary>The PostgreSQL parameter for a TDS value (SqlDbType to PostgreSQL type).</summary>
    Private Shared Function ToPostgres(p As Param) As NpgsqlParameter
        Dim t As NpgsqlDbType
        Select Case p.Type.Code
            Case &H26, &H30, &H34, &H38, &H7F
                t = If(p.Type.Length = 8, NpgsqlDbType.Bigint, If(p.Type.Length = 4, NpgsqlDbType.Integer, NpgsqlDbType.Smallint))
            Case &H68, &H32 : t = NpgsqlDbType.Boolean
            Case &H6A, &H6C, &H6E, &H3C : t = NpgsqlDbType.Numeric
            Case &H6D, &H3E, &H3B : t = NpgsqlDbType.Double
            Case &H28 : t = NpgsqlDbType.Date
            Case &H6F, &H2A, &H3D : t = NpgsqlDbType.Timestamp
            Case &H29 : t = NpgsqlDbType.Time
            Case &HA5, &HAD : t = NpgsqlDbType.Bytea
            Case &H24 : t = NpgsqlDbType.Uuid
            Case Else : t = NpgsqlDbType.Varchar
        End Select
        Dim v = p.Value
        If TypeOf v Is DateTime Then v = DateTime.SpecifyKind(CDate(v), DateTimeKind.Unspecified)
        If t = NpgsqlDbType.Smallint AndAlso v IsNot Nothing Then v = Convert.ToInt16(v)
        Return New NpgsqlParameter With {.NpgsqlDbType = t, .Value = If(v, DBNull.Value)}
    End Function

#End Region

#Region "Bulk load (SqlBulkCopy)"

    ''' <summary>
    ''' SqlBulkCopy's first query: @@trancount, the table's columns (no rows) and one collation row
    ''' per column. Column names go out in upper case, as the program's DataTables name them.
    ''' </summary>
    Private Sub BulkTarget(w As TdsWriter, spec As String)
        Dim table = TableName(spec)
        Dim trancount As New List(Of ColumnInfo) From {New ColumnInfo With {.Name = "", .Kind = ColKind.Int4}}
        w.ColMetadata(trancount)
        ' @@trancount is always given as 0, even inside an open transaction, where SQL Server
        ' would give the nesting depth.
        w.Row(trancount, {0})
        w.Done(TK_DONE, DONE_MORE Or DONE_COUNT, 1, &HC1)

        Dim identity As New List(Of String)
        Using reader = Run("SELECT attname::text FROM pg_attribute a LEFT JOIN pg_attrdef d ON d.adrelid = a.attrelid AND d.adnum = a.attnum " &
                           "WHERE a.attrelid = $1::regclass AND a.attnum > 0 AND (a.attidentity <> '' OR pg_get_expr(d.adbin, d.adrelid) LIKE 'nextval(%')",
                           {New NpgsqlParameter With {.Value = table}})
            While reader.Read()
                identity.Add(reader.GetString(0))
            End While
        End Using
        Dim cols As List(Of ColumnInfo)
        Using reader = Run($"SELECT * FROM {table} LIMIT 0")
            cols = ReadAll(reader).Columns
        End Using
        For Each c In cols
            c.Identity = identity.Contains(c.Name)
            c.Name = c.Name.ToUpperInvariant()
            ' Every decimal column is given scale 4 here, whatever the column declares, whereas
            ' SQL Server reports each column's own scale.
            If c.Kind = ColKind.Dec Then c.Scale = 4
        Next
        w.ColMetadata(cols)
        w.Done(TK_DONE, DONE_MORE Or DONE_COUNT, 0, &HC1)

        Dim collations As New List(Of ColumnInfo) From {
            New ColumnInfo With {.Name = "colid", .Kind = ColKind.Int4}, New ColumnInfo With {.Name = "name", .Kind = ColKind.NStr},
            New ColumnInfo With {.Name = "tds_collation_100", .Kind = ColKind.Bin}, New ColumnInfo With {.Name = "collation_name", .Kind = ColKind.NStr}}
        w.ColMetadata(collations)
        For i = 0 To cols.Count - 1
            ' The collation values are always null here, while SQL Server gives the collation of
            ' each character column.
            w.Row(collations, {i + 1, cols(i).Name, Nothing, Nothing})
        Next
        w.Done(TK_DONE, DONE_COUNT, cols.Count, &HC1)
    End Sub

    ''' <summary>The BULKLOAD message: COLMETADATA, ROW tokens, DONE; the rows go into the table named by "insert bulk".</summary>
    Private Sub Bulk(w As TdsWriter, data As Byte())
        If _bulkTable Is Nothing Then Throw New TSqlError(4804, 16, "insert bulk must come before a bulk load.")
        Dim r As New TdsReader(data)
        If r.U8() <> &H81 Then Throw New TSqlError(4804, 16, "The bulk load carries no column metadata.")
        Dim count = r.U16()
        Dim names As New List(Of String)
        Dim types As New List(Of TdsType)
        For i = 1 To count
            r.I32()
            r.U16()
            types.Add(r.TypeInfo())
            names.Add(r.BVarChar())
        Next
        Dim rows As New List(Of Object())
        Do
            Dim token = r.U8()
            If token = &HD1 Then
                rows.Add(types.Select(Function(t) r.Value(t)).ToArray())
            ElseIf token = &HD2 Then
                Dim bitmap = r.Bytes((count + 7) \ 8)
                Dim row(count - 1) As Object
                For i = 0 To count - 1
                    If (bitmap(i \ 8) And (1 << (i Mod 8))) = 0 Then row(i) = r.Value(types(i))
                Next
                rows.Add(row)
            Else
                Exit Do ' DONE
            End If
        Loop
        Dim sql = $"INSERT INTO {_bulkTable} ({String.Join(", ", names.Select(Function(n) TSql.Q(n.ToLowerInvariant())))}) VALUES ({String.Join(", ", names.Select(Function(n, i) "$" & (i + 1)))})"
        ' Inside the client's own transaction the rows go into it; otherwise into one of their own.
        Using tx = If(_inTransaction, Nothing, _pg.BeginTransaction())
            For Each row In rows
                Dim ps = row.Select(Function(v, i) ToPostgres(New Param With {.Type = types(i), .Value = v})).ToList()
                Run(sql, ps).Dispose()
            Next
            tx?.Commit()
        End Using
        _bulkTable = Nothing
        w.Done(TK_DONE, DONE_COUNT, rows.Count)
    End Sub

#End Region

    ''' <summary>The ERROR token for a failure (RAISE EXCEPTION → 50000 class 16 with its text).</summary>
    Private Sub WriteError(w As TdsWriter, ex As Exception, proc As String)
        Dim pe = TryCast(ex, PostgresException)
        If pe Is Nothing Then pe = TryCast(ex.InnerException, PostgresException)
        If pe IsNot Nothing Then
            Dim number As Integer
            Select Case pe.SqlState
                Case "23505" : number = 2627
                Case "23503" : number = 547
                Case "42P01" : number = 208
                Case "42601" : number = 102
                Case "22012" : number = 8134
                Case "42501" : number = 229
                Case Else : number = 50000
            End Select
            ' Every PostgreSQL error goes out with class 16, and states not listed above get
            ' number 50000. SQL Server sends each error under its own number and severity.
            w.Message(number, 16, pe.MessageText, proc)
        ElseIf TypeOf ex Is TSqlError Then
            w.Message(DirectCast(ex, TSqlError).Number, DirectCast(ex, TSqlError).Cls, ex.Message, proc)
        Else
            Log($"session {_spid}: {ex}")
            w.Message(50000, 16, ex.Message, proc)
        End If
    End Sub

    Public Shared Sub Log(text As String)
        Console.WriteLine($"{DateTime.Now:yyyy-MM-dd HH:mm:ss} {text}")
    End Sub

End Class
