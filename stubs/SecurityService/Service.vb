' Stand-in for the security web service: the five calls of SecurityHelper, with the
' request and answer shapes it sends and reads. A plain sign-in service: the user's password is checked by the
' database (usp_permissions_processdbuser_checkpassword), a second factor is asked for where DBUser.HASTWOFACTOR
' says so (unless the device is trusted), and access codes, authenticator setups and temporary passwords go out
' by e-mail.
Imports Npgsql
Imports OtpNet
Imports QRCoder

Friend Class VerifyLoginModel
    Public Property UserName As String
    Public Property Password As String
    Public Property TwoFactorTypeID As Integer?
    Public Property TwoFactorAccessCode As String
    Public Property ProcessID As Integer
    Public Property DeviceName As String
    Public Property IsTrustDevice As Boolean
End Class

Friend Class VerifyLoginResult
    Public Property DBUserID As Integer?
    Public Property Success As Boolean
    Public Property DefaultTwoFactorTypeID As Integer?
    Public Property IsTwoFactorAccessCodeRequired As Boolean
    Public Property TwoFactorExpiryDays As Integer?
    Public Property IsTwoFactorAuthenticatorEmailSent As Boolean
    Public Property MaskedEmailAddress As String
    Public Property ErrorMessage As String
End Class

Friend Class DBUserIDModel
    Public Property DBUserID As Integer?
End Class

Friend Class PasswordResetModel
    Public Property UserName As String
End Class

Friend Class PasswordChangeModel
    Public Property LoginName As String
    Public Property OldPassword As String
    Public Property NewPassword As String
End Class

Friend Class ErrorResult
    Public Property ErrorMessage As String
End Class

Friend Class EmptyResult
End Class

Friend Module Service

    Private Const EMAIL_TYPE As Integer = 1
    Private Const AUTHENTICATOR_TYPE As Integer = 2

    Public Function VerifyLogin(m As VerifyLoginModel) As VerifyLoginResult
        If String.IsNullOrWhiteSpace(m.UserName) OrElse String.IsNullOrEmpty(m.Password) Then Throw New ServiceError("Please enter your user name and password")
        Dim user = Db.Row("SELECT * FROM usp_permissions_getdbuser_byusername(p_compositeusername => @u)", ("u", m.UserName.Trim()))
        If user Is Nothing OrElse Not CBool(user("ISACTIVE")) Then Throw New ServiceError("The user does not exist or is inactive")
        Dim id = CInt(user("DBUSERID"))
        Db.Rows("SELECT * FROM usp_permissions_processdbuser_checkpassword(p_dbuserid => @id, p_userpassword => @p)", ("id", id), ("p", m.Password))

        Dim result As New VerifyLoginResult With {.DBUserID = id, .Success = True}
        If Not CBool(user("HASTWOFACTOR")) Then Return result

        Dim detail = UserDetail(id)
        Dim config = Db.Row("SELECT * FROM usp_system_getconfig()")
        result.DefaultTwoFactorTypeID = CType(detail("DEFAULTTWOFACTORTYPEID"), Integer?)
        result.IsTwoFactorAuthenticatorEmailSent = CBool(detail("ISTWOFACTORAUTHENTICATOREMAILSENT"))
        result.TwoFactorExpiryDays = CType(config("TWOFACTOREXPIRYDAYS"), Integer?)
        result.MaskedEmailAddress = Mask(CStr(detail("EMAILADDRESS")))

        ' A device the user chose to trust skips the second factor until its trust expires.
        If Not String.IsNullOrEmpty(m.DeviceName) AndAlso
           Db.Rows("SELECT * FROM usp_permissions_gettwofactordevice(p_dbuserid => @id, p_devicename => @d)", ("id", id), ("d", m.DeviceName)).Count > 0 Then Return result

        If Not m.TwoFactorTypeID.HasValue Then
            result.IsTwoFactorAccessCodeRequired = True
            Return result
        End If
        Select Case m.TwoFactorTypeID.Value
            Case EMAIL_TYPE
                Db.Rows("SELECT usp_permissions_processdbuser_twofactoraccesscode(p_dbuserid => @id, p_twofactoraccesscode => @c)", ("id", id), ("c", m.TwoFactorAccessCode))
            Case AUTHENTICATOR_TYPE
                Dim secret = CStr(detail("TWOFACTORSECRETKEY"))
                Dim code = If(m.TwoFactorAccessCode, "").Replace(" ", "")
                Dim matchedStep As Long
                If String.IsNullOrEmpty(secret) OrElse code = "" OrElse
                   Not New Totp(Encoding.UTF8.GetBytes(secret)).VerifyTotp(code, matchedStep, New VerificationWindow(1, 1)) Then
                    Throw New ServiceError("The Authenticator Access Code is incorrect")
                End If
            Case Else
                Throw New ServiceError("Two Factor Authentication could not be validated, please select a Two Factor Authentication Type")
        End Select
        If m.IsTrustDevice AndAlso Not String.IsNullOrEmpty(m.DeviceName) Then
            ' No function of the database records a trusted device on its own (usp_permissions_processlogin
            ' also records a login session of the calling connection), so the row is written here.
            Db.Rows("INSERT INTO twofactordevice (dbuserid, devicename, expirydatetime) VALUES (@id, @d, localtimestamp + make_interval(days => @days))",
                    ("id", id), ("d", m.DeviceName), ("days", If(result.TwoFactorExpiryDays, 30)))
        End If
        Return result
    End Function

    ''' <summary>A new access code (made by the database) e-mailed to the user.</summary>
    Public Function TwoFactorAccessCodeRequest(m As DBUserIDModel) As EmptyResult
        If Not m.DBUserID.HasValue Then Throw New ServiceError("The user could not be found")
        Db.Rows("SELECT usp_permissions_processdbuser_twofactoraccesscoderequest(p_dbuserid => @id)", ("id", m.DBUserID.Value))
        Dim detail = UserDetail(m.DBUserID.Value)
        Dim config = Db.Row("SELECT * FROM usp_system_getconfig()")
        Dim app = AppName(config)
        Mail.Send(CStr(detail("EMAILADDRESS")), CStr(detail("DISPLAYNAME")), $"{app} Access Code",
                  $"<p><font face='Arial' size='2'><p>{detail("DISPLAYNAME")},</p><p>Please log in using the following access code:</p>" &
                  $"<p><font face='Arial' size='4'><b>{detail("TWOFACTORACCESSCODE")}</b></font></p>" &
                  $"<p>This code will expire in {config("TWOFACTORACCESSCODEEXPIRYMINS")} minutes.</p></font>")
        Return New EmptyResult()
    End Function

    ''' <summary>A new authenticator key (made by the database) e-mailed as a QR code and as text; the key's
    ''' own text is the shared secret (SecurityHelper validates with secretIsBase32 False).</summary>
    Public Function TwoFactorAuthenticatorRequest(m As DBUserIDModel) As EmptyResult
        If Not m.DBUserID.HasValue Then Throw New ServiceError("The user could not be found")
        Db.Rows("SELECT usp_permissions_processdbuser_twofactorauthenticatorrequest(p_dbuserid => @id)", ("id", m.DBUserID.Value))
        Dim detail = UserDetail(m.DBUserID.Value)
        Dim app = AppName(Db.Row("SELECT * FROM usp_system_getconfig()"))
        Dim manualKey = Base32Encoding.ToString(Encoding.UTF8.GetBytes(CStr(detail("TWOFACTORSECRETKEY")))).TrimEnd("="c)
        Dim account = CStr(detail("COMPOSITEUSERNAME")).Replace(" ", "")
        Dim link = $"otpauth://totp/{Uri.EscapeDataString($"{app}:{account}")}?secret={manualKey}&issuer={Uri.EscapeDataString(app)}"
        Dim png As Byte()
        Using generator As New QRCodeGenerator()
            Using data = generator.CreateQrCode(link, QRCodeGenerator.ECCLevel.M)
                png = New PngByteQRCode(data).GetGraphic(3)
            End Using
        End Using
        Mail.Send(CStr(detail("EMAILADDRESS")), CStr(detail("DISPLAYNAME")), $"{app} Two Factor Authentication Setup",
                  $"<p><font face='Arial' size='2'><p>{detail("DISPLAYNAME")},</p><p>Two factor authentication has been enabled on your {app} account.</p>" &
                  "<p>You can set this up by opening your chosen authenticator app and adding a new account using the attached QR code.</p>" &
                  $"<p>If you are unable to scan the QR code, you can copy and paste the code below:</p><p>{manualKey}</p></font>",
                  "QR.png", png)
        Db.Rows("SELECT usp_permissions_processdbuser_twofactorauthenticatoremailsent(p_dbuserid => @id)", ("id", m.DBUserID.Value))
        Return New EmptyResult()
    End Function

    ''' <summary>A reset as the SecurityRefresh job does it for a pending reset: a temporary password (made by the
    ''' database) for the user and the user's login role, e-mailed, the user logged out, the e-mail marked sent.</summary>
    Public Function PasswordReset(m As PasswordResetModel) As EmptyResult
        If String.IsNullOrWhiteSpace(m.UserName) Then Throw New ServiceError("Please enter your user name")
        Dim user = Db.Row("SELECT * FROM usp_permissions_getdbuser_byusername(p_compositeusername => @u)", ("u", m.UserName.Trim()))
        If user Is Nothing OrElse Not CBool(user("ISACTIVE")) Then Throw New ServiceError("The user does not exist or is inactive")
        Dim id = CInt(user("DBUSERID"))
        Db.Rows("SELECT usp_permissions_processdbuser_passwordresetrequest(p_dbuserid => @id)", ("id", id))
        Dim detail = UserDetail(id)
        Dim config = Db.Row("SELECT * FROM usp_system_getconfig()")
        Dim temporaryPassword = CStr(detail("TEMPORARYPASSWORD"))
        Dim login = $"{config("APPNAMESPACE")}_{detail("USERNAME")}"

        Using conn As New NpgsqlConnection(Db.ConnectionString)
            conn.Open()
            If Db.Query(conn, "SELECT 1 FROM pg_roles WHERE rolname = @r", ("r", login)).Count > 0 Then
                Db.Ddl(conn, "'ALTER ROLE %I PASSWORD %L', @r::text, @p::text", ("r", login), ("p", temporaryPassword))
            Else
                Dim role = Db.Query(conn, "SELECT * FROM usp_permissions_getdbuserrole()").FirstOrDefault(Function(r) CInt(r("USERROLEID")) = CInt(detail("USERROLEID")))
                Dim sqlRole = If(role Is Nothing, Nothing, CStr(role("SQLROLENAME")))
                Db.Ddl(conn, If(sqlRole Is Nothing, "'CREATE ROLE %I LOGIN PASSWORD %L IN ROLE quavira_users', @r::text, @p::text",
                                "'CREATE ROLE %I LOGIN PASSWORD %L IN ROLE quavira_users, %I', @r::text, @p::text, @s::text"),
                       ("r", login), ("p", temporaryPassword), ("s", sqlRole))
            End If
        End Using

        Dim app = AppName(config)
        Mail.Send(CStr(detail("EMAILADDRESS")), CStr(detail("DISPLAYNAME")), $"Your {app} login details",
                  $"<p><font face='Arial' size='2'>Please log in to <b>{app}</b> with your username and this temporary password. You will be required to change your password on first login.</p>" &
                  $"<p>Your login details are:</p><ul><li>Username: {detail("COMPOSITEUSERNAME")}</li><li>Password: {temporaryPassword}</li></ul></font>")
        Db.Rows("SELECT usp_permissions_processdbuser_forcedlogoutdatetime(p_dbuserid => @id, p_logoutnotes => @n)", ("id", id), ("n", "Your password has been reset"))
        Db.Rows("SELECT usp_permissions_processdbuser_passwordresetemailsent(p_dbuserid => @id)", ("id", id))
        Return New EmptyResult()
    End Function

    ''' <summary>Changes a login role's password once the old one opens a connection as that role (what
    ''' ALTER LOGIN ... OLD_PASSWORD does on SQL Server).</summary>
    Public Function PasswordChange(m As PasswordChangeModel) As EmptyResult
        If String.IsNullOrEmpty(m.LoginName) OrElse String.IsNullOrEmpty(m.NewPassword) Then Throw New ServiceError("The login name and the new password are required")
        Dim asLogin As New NpgsqlConnectionStringBuilder(Db.ConnectionString) With {.Username = m.LoginName, .Password = If(m.OldPassword, ""), .Pooling = False}
        Using conn As New NpgsqlConnection(asLogin.ConnectionString)
            Try
                conn.Open()
            Catch ex As PostgresException When ex.SqlState = "28P01" OrElse ex.SqlState = "28000"
                Throw New ServiceError($"The current password for '{m.LoginName}' is incorrect")
            End Try
            Db.Ddl(conn, "'ALTER ROLE CURRENT_USER PASSWORD %L', @p::text", ("p", m.NewPassword))
        End Using
        Return New EmptyResult()
    End Function

    Private Function UserDetail(id As Integer) As Dictionary(Of String, Object)
        Dim detail = Db.Row("SELECT * FROM usp_permissions_getdbuser(p_dbuserid => @id)", ("id", id))
        If detail Is Nothing Then Throw New ServiceError("The user could not be found")
        Return detail
    End Function

    Private Function AppName(config As Dictionary(Of String, Object)) As String
        Return CStr(If(config("REPORTTITLE"), config("APPNAMESPACE")))
    End Function

    ''' <summary>"jsmith@example.com" -> "j*****@example.com".</summary>
    Private Function Mask(email As String) As String
        If String.IsNullOrEmpty(email) Then Return Nothing
        Dim at = email.IndexOf("@"c)
        If at <= 1 Then Return email
        Return email.Substring(0, 1) & New String("*"c, at - 1) & email.Substring(at)
    End Function

End Module
