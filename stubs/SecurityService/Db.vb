' Stand-in for the security web service: its two back ends, the QUAVIRA database
' (PostgreSQL through Npgsql, calling the database's own functions) and the e-mail server (the SMTP server of
' RemoteServer 1, as the program's EmailHelper uses it).
Imports System.Net.Mail
Imports Npgsql

Friend Module Db

    Public ConnectionString As String

    ''' <summary>Runs sql with the named values; returns every row as column name -> value (DBNull as Nothing).</summary>
    Public Function Rows(sql As String, ParamArray values As (Name As String, Value As Object)()) As List(Of Dictionary(Of String, Object))
        Using conn As New NpgsqlConnection(ConnectionString)
            conn.Open()
            Return Query(conn, sql, values)
        End Using
    End Function

    Public Function Row(sql As String, ParamArray values As (Name As String, Value As Object)()) As Dictionary(Of String, Object)
        Return Rows(sql, values).FirstOrDefault()
    End Function

    ''' <summary>The query on an open connection. A validation error of the database ("*message") becomes a ServiceError.</summary>
    Public Function Query(conn As NpgsqlConnection, sql As String, ParamArray values As (Name As String, Value As Object)()) As List(Of Dictionary(Of String, Object))
        Dim result As New List(Of Dictionary(Of String, Object))
        Using cmd As New NpgsqlCommand(sql, conn)
            For Each v In values
                cmd.Parameters.AddWithValue(v.Name, If(v.Value, DBNull.Value))
            Next
            Try
                Using reader = cmd.ExecuteReader()
                    While reader.Read()
                        Dim r As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                        For i = 0 To reader.FieldCount - 1
                            r(reader.GetName(i)) = If(reader.IsDBNull(i), Nothing, reader.GetValue(i))
                        Next
                        result.Add(r)
                    End While
                End Using
            Catch ex As PostgresException When ex.MessageText.StartsWith("*")
                Throw New ServiceError(ex.MessageText.Substring(1))
            End Try
        End Using
        Return result
    End Function

    ''' <summary>Changes a login role's password (or makes the role): DDL takes no parameters, so the
    ''' server quotes the names and the password itself with format().</summary>
    Public Sub Ddl(conn As NpgsqlConnection, template As String, ParamArray values As (Name As String, Value As Object)())
        Dim sql = CStr(Query(conn, $"SELECT format({template})", values)(0).Values.First())
        Using cmd As New NpgsqlCommand(sql, conn)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

End Module

Friend Module Mail

    ''' <summary>Sends an HTML message through RemoteServer 1 (the program's main e-mail server).</summary>
    Public Sub Send(toAddress As String, toName As String, subject As String, htmlBody As String, Optional attachmentName As String = Nothing, Optional attachment As Byte() = Nothing)
        If String.IsNullOrEmpty(toAddress) Then Throw New ServiceError("The user has no e-mail address")
        Dim server = Db.Row("SELECT * FROM usp_system_getremoteserver(p_remoteserverid => 1)")
        If server Is Nothing Then Throw New ServiceError("The e-mail server (RemoteServer 1) is not set up")
        Using client As New SmtpClient(CStr(server("SERVERNAME")), CInt(If(server("PORT"), 25)))
            client.EnableSsl = CBool(If(server("ISSECURE"), False))
            If server("LOGINPASSWORD") IsNot Nothing Then client.Credentials = New Net.NetworkCredential(CStr(server("USERNAME")), CStr(server("LOGINPASSWORD")))
            Using message As New MailMessage()
                message.From = New MailAddress(CStr(server("USERNAME")), CStr(If(server("DISPLAYNAME"), "")))
                message.To.Add(New MailAddress(toAddress, If(toName, "")))
                message.Subject = subject
                message.Body = htmlBody
                message.IsBodyHtml = True
                If attachment IsNot Nothing Then message.Attachments.Add(New Attachment(New MemoryStream(attachment), attachmentName))
                client.Send(message)
            End Using
        End Using
    End Sub

End Module
