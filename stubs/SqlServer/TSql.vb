' Stand-in for Microsoft SQL Server: turns the T-SQL batches the program sends into PostgreSQL.
' Server-level statements (logins, users, roles, SERVERPROPERTY, the sys.* look-ups of the security
' jobs) become their PostgreSQL equivalents:
'   login                 = a PostgreSQL role WITH LOGIN (server-wide in both)
'   database user u       = a NOLOGIN role u granted to its login, so that whatever is granted to u
'                           (role membership: GRANT role TO u) reaches the login
'   database role r       = a NOLOGIN role r
'   CHECK_POLICY          = nothing (PostgreSQL has no password policy)
' Names of existing logins, users and roles match whatever their case, as under SQL Server's
' case-insensitive default collation.
' Everything else has only its T-SQL spelling changed ([names], N'literals', COUNT(*) as int).
Imports System.Text.RegularExpressions

''' <summary>An error with a SQL Server number, raised by the stand-in itself.</summary>
Friend Class TSqlError
    Inherits Exception
    Public ReadOnly Number As Integer
    Public ReadOnly Cls As Byte

    Public Sub New(number As Integer, cls As Byte, message As String)
        MyBase.New(message)
        Me.Number = number
        Me.Cls = cls
    End Sub
End Class

Friend Module TSql

    Private Const Id As String = "(\[(?:[^\]]|\]\])*\]|""(?:[^""]|"""")*""|[\w@#$]+)"
    Private Const Lit As String = "N?'((?:[^']|'')*)'"
    Private Const Opts As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Singleline

    Private Const SqlLogins As String = "(SELECT rolname::varchar AS name, 'SQL_LOGIN'::varchar AS type_desc, 0 AS is_policy_checked, 0 AS is_disabled FROM pg_roles WHERE rolcanlogin) AS sql_logins"
    Private Const DatabasePrincipals As String = "(SELECT r.rolname::varchar AS name, (CASE WHEN EXISTS (SELECT 1 FROM pg_auth_members m JOIN pg_roles l ON l.oid = m.member WHERE m.roleid = r.oid AND l.rolcanlogin) THEN 'SQL_USER' ELSE 'DATABASE_ROLE' END)::varchar AS type_desc FROM pg_roles r WHERE NOT r.rolcanlogin AND r.rolname !~ '^pg_') AS database_principals"

    ''' <summary>
    ''' The PostgreSQL statements for one T-SQL batch, run in order. checkPassword(login, password)
    ''' tells whether that login's password is right (ALTER LOGIN ... OLD_PASSWORD); role(name) gives
    ''' the existing role whose name matches regardless of case, or the name itself.
    ''' </summary>
    Public Function Translate(sql As String, database As String, checkPassword As Func(Of String, String, Boolean), role As Func(Of String, String)) As List(Of String)
        Dim s = sql.Trim().TrimEnd(";"c).Trim()
        Dim m As Match
        Dim R = Function(id As String) Q(role(Unquote(id)))

        m = Regex.Match(s, $"^CREATE\s+LOGIN\s+{Id}\s+WITH\s+PASSWORD\s*=\s*{Lit}(\s*,\s*CHECK_POLICY\s*=\s*(ON|OFF))?$", Opts)
        If m.Success Then Return {$"CREATE ROLE {Q(m.Groups(1).Value)} LOGIN PASSWORD '{m.Groups(2).Value}'"}.ToList()

        m = Regex.Match(s, $"^ALTER\s+LOGIN\s+{Id}\s+WITH\s+PASSWORD\s*=\s*{Lit}\s*,?\s*OLD_PASSWORD\s*=\s*{Lit}$", Opts)
        If m.Success Then
            Dim login = role(Unquote(m.Groups(1).Value))
            If Not checkPassword(login, m.Groups(3).Value.Replace("''", "'")) Then
                Throw New TSqlError(15151, 16, $"Cannot alter the login '{Unquote(m.Groups(1).Value)}', because it does not exist or you do not have permission.")
            End If
            Return {$"ALTER ROLE {Q(login)} PASSWORD '{m.Groups(2).Value}'"}.ToList()
        End If

        m = Regex.Match(s, $"^ALTER\s+LOGIN\s+{Id}\s+WITH\s+PASSWORD\s*=\s*{Lit}$", Opts)
        If m.Success Then Return {$"ALTER ROLE {R(m.Groups(1).Value)} PASSWORD '{m.Groups(2).Value}'"}.ToList()

        m = Regex.Match(s, $"^ALTER\s+LOGIN\s+{Id}\s+WITH\s+CHECK_POLICY\s*=\s*(ON|OFF)$", Opts)
        If m.Success Then Return New List(Of String)

        m = Regex.Match(s, $"^ALTER\s+LOGIN\s+{Id}\s+(DISABLE|ENABLE)$", Opts)
        If m.Success Then Return {$"ALTER ROLE {R(m.Groups(1).Value)} {If(m.Groups(2).Value.ToUpperInvariant() = "DISABLE", "NOLOGIN", "LOGIN")}"}.ToList()

        m = Regex.Match(s, $"^DROP\s+(LOGIN|USER|ROLE)\s+{Id}$", Opts)
        If m.Success Then Return {$"DROP ROLE {R(m.Groups(2).Value)}"}.ToList()

        m = Regex.Match(s, $"^CREATE\s+USER\s+{Id}\s+(?:FOR|FROM)\s+LOGIN\s+{Id}(?:\s+WITH\s+DEFAULT_SCHEMA\s*=\s*{Id})?$", Opts)
        If m.Success Then
            Dim user = Q(m.Groups(1).Value)
            Dim result As New List(Of String) From {
                $"DO $$BEGIN IF NOT EXISTS (SELECT 1 FROM pg_roles WHERE rolname = '{Unquote(m.Groups(1).Value).Replace("'", "''")}') THEN CREATE ROLE {user}; END IF; END$$",
                $"GRANT {user} TO {R(m.Groups(2).Value)}"}
            If m.Groups(3).Success Then result.Add($"ALTER ROLE {R(m.Groups(2).Value)} IN DATABASE {Q(database)} SET search_path = {Q(m.Groups(3).Value)}")
            Return result
        End If

        m = Regex.Match(s, $"^ALTER\s+ROLE\s+{Id}\s+(ADD|DROP)\s+MEMBER\s+{Id}$", Opts)
        If m.Success Then
            If m.Groups(2).Value.ToUpperInvariant() = "ADD" Then Return {$"GRANT {R(m.Groups(1).Value)} TO {R(m.Groups(3).Value)}"}.ToList()
            Return {$"REVOKE {R(m.Groups(1).Value)} FROM {R(m.Groups(3).Value)}"}.ToList()
        End If

        ' The catalog look-ups, case-insensitive name matches as under the server's default collation.
        s = Regex.Replace(s, "\bsys\.sql_logins\b", SqlLogins, Opts)
        s = Regex.Replace(s, "\bsys\.database_principals\b", DatabasePrincipals, Opts)
        s = Regex.Replace(s, $"(\w+)\s+COLLATE\s+DATABASE_DEFAULT\s*=\s*{Lit}", Function(x) $"lower({x.Groups(1).Value}) = lower('{x.Groups(2).Value}')", Opts)
        s = Regex.Replace(s, $"(\w+)\s+COLLATE\s+DATABASE_DEFAULT\s+LIKE\s*\(?\s*{Lit}\s*\)?", Function(x) $"{x.Groups(1).Value} ILIKE '{x.Groups(2).Value.Replace("[_]", "\_").Replace("[%]", "\%")}'", Opts)
        s = Regex.Replace(s, "CONVERT\s*\(\s*VARCHAR\s*\(\s*MAX\s*\)\s*,\s*SERVERPROPERTY\s*\(\s*'edition'\s*\)\s*\)", "CAST('PostgreSQL ' || current_setting('server_version') AS varchar)", Opts)
        s = Regex.Replace(s, "\bCOUNT\s*\(\s*\*\s*\)", "CAST(COUNT(*) AS int)", Opts)
        Return New List(Of String) From {Respell(s)}
    End Function

    ''' <summary>[name] becomes "name" and N'text' becomes 'text'; literals and comments stay as they are.</summary>
    Private Function Respell(s As String) As String
        Dim sb As New StringBuilder()
        Dim i = 0
        While i < s.Length
            Dim c = s(i)
            If c = "'"c Then
                Dim j = i + 1
                While j < s.Length
                    If s(j) = "'"c Then
                        If j + 1 < s.Length AndAlso s(j + 1) = "'"c Then j += 2 : Continue While
                        Exit While
                    End If
                    j += 1
                End While
                Dim e = Math.Min(j, s.Length - 1)
                ' N'...' : drop the N when it stands alone before the quote
                If sb.Length > 0 AndAlso (sb(sb.Length - 1) = "N"c OrElse sb(sb.Length - 1) = "n"c) AndAlso (sb.Length = 1 OrElse Not (Char.IsLetterOrDigit(sb(sb.Length - 2)) OrElse sb(sb.Length - 2) = "_"c)) Then sb.Length -= 1
                sb.Append(s, i, e - i + 1)
                i = e + 1
            ElseIf c = "["c Then
                Dim j = i + 1
                Dim name As New StringBuilder()
                While j < s.Length
                    If s(j) = "]"c Then
                        If j + 1 < s.Length AndAlso s(j + 1) = "]"c Then name.Append("]"c) : j += 2 : Continue While
                        Exit While
                    End If
                    name.Append(s(j))
                    j += 1
                End While
                sb.Append(""""c).Append(name.Replace("""", """""")).Append(""""c)
                i = j + 1
            ElseIf c = "-"c AndAlso i + 1 < s.Length AndAlso s(i + 1) = "-"c Then
                Dim j = s.IndexOf(ControlChars.Lf, i)
                If j < 0 Then j = s.Length - 1
                sb.Append(s, i, j - i + 1)
                i = j + 1
            Else
                sb.Append(c)
                i += 1
            End If
        End While
        Return sb.ToString()
    End Function

    ''' <summary>The bare name of [name], "name" or name.</summary>
    Public Function Unquote(id As String) As String
        If id.StartsWith("[") Then Return id.Substring(1, id.Length - 2).Replace("]]", "]")
        If id.StartsWith("""") Then Return id.Substring(1, id.Length - 2).Replace("""""", """")
        Return id
    End Function

    ''' <summary>A PostgreSQL quoted identifier keeping the exact spelling.</summary>
    Public Function Q(id As String) As String
        Return """" & Unquote(id).Replace("""", """""") & """"
    End Function

End Module
