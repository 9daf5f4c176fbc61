' Keeps a database's SQL Server logins, users, roles and permissions in step with the
' application's own user tables. It also wraps the remote login, password and two-factor calls and
' sends the emails that go with them. ProcessAllSecurity is the entry point for the maintenance
' job: it runs a fixed sequence of private steps, each returning a JobHelperResult, and stops at
' the first critical error. Logins are read and changed through a second AppDBService opened on
' the master database with the same credentials, while users and roles are changed in the
' application database. Names built into SQL text pass through SqlIdentifier or SqlLiteral, and
' the HTTP helpers post JSON to a caller-supplied base URL and turn failure responses into error
' messages.
Imports System.Text
Imports System.Net
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports Newtonsoft.Json
Imports System.Drawing
Imports System.Drawing.Imaging
Imports Google.Authenticator
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.DAL

Namespace Helpers
    ''' <summary>
    ''' All members are Shared and the class keeps no fields, so every call must be given the
    ''' AppDBService, callbacks or URL it works with.
    ''' </summary>
    Public Class SecurityHelper

#Region "Types"
        ''' <summary>
        ''' Request body for the VerifyLogin endpoint. It is serialized with JsonConvert, so the
        ''' property names here are the JSON field names the server receives.
        ''' </summary>
        Public Structure VerifyLoginModel
            Public Property UserName As String
            Public Property Password As String
            ''' <summary>
            ''' Left Nothing when the caller gives no two-factor type, and then sent as JSON null.
            ''' </summary>
            Public Property TwoFactorTypeID As Integer?
            Public Property TwoFactorAccessCode As String
            ''' <summary>
            ''' VerifyLogin fills this from the current process id, not from a caller argument.
            ''' </summary>
            Public Property ProcessID As Integer
            Public Property DeviceName As String
            Public Property IsTrustDevice As Boolean
        End Structure

        ''' <summary>
        ''' Used both to deserialize the server's reply and as the value VerifyLogin returns.
        ''' Because it is a Structure, a new instance has Success False and all nullable fields
        ''' Nothing, which is what every failure path returns apart from ErrorMessage.
        ''' </summary>
        Public Structure VerifyLoginResult
            Public Property DBUserID As Integer?
            Public Property Success As Boolean
            Public Property DefaultTwoFactorTypeID As Integer?
            Public Property IsTwoFactorAccessCodeRequired As Boolean
            Public Property TwoFactorExpiryDays As Integer?
            Public Property IsTwoFactorAuthenticatorEmailSent As Boolean
            Public Property MaskedEmailAddress As String
            Public Property ErrorMessage As String
        End Structure

        ''' <summary>
        ''' Body for the passwordreset endpoint; only the user name is sent.
        ''' </summary>
        Public Structure PasswordResetModel
            Public Property UserName As String
        End Structure

        ''' <summary>
        ''' Body for the passwordchange endpoint, carrying both the old and the new password in
        ''' clear JSON fields.
        ''' </summary>
        Public Structure PasswordChangeModel
            Public Property LoginName As String
            Public Property OldPassword As String
            Public Property NewPassword As String
        End Structure

        Public Structure TwoFactorAuthenticatorRequestModel
            Public Property DBUserID As Integer?
        End Structure

        Public Structure TwoFactorAccessCodeRequestModel
            Public Property DBUserID As Integer?
        End Structure

        ''' <summary>
        ''' Result of GetTwoFactorSetup. Callers treat a non-Nothing ErrorMessage as failure; on
        ''' success QRCode holds the decoded PNG bytes and QRCodeBase64 keeps the full data URI
        ''' text.
        ''' </summary>
        Public Structure TwoFactorSetupInfo
            Public Property QRCode As Byte()
            Public Property QRCodeBase64 As String
            Public Property ManualEntryKey As String
            Public Property ErrorMessage As String
        End Structure

        ''' <summary>
        ''' Shape expected in the body of a non-success HTTP response; only ErrorMessage is read
        ''' from it.
        ''' </summary>
        Public Structure ErrorResult
            Public Property ErrorMessage As String
        End Structure
#End Region

        ''' <summary>
        ''' AddInfo, AddWarning and AddError are reporting callbacks supplied by the job runner.
        ''' isDeployment selects the deployment branch, which rebuilds every user and checks stored
        ''' passwords. The routine branch instead handles pending password resets and two-factor
        ''' setup emails. sqlServerUserList is only used when inactive logins are cleared.
        ''' </summary>
        Public Shared Function ProcessAllSecurity(ByRef appDbService As AppDBService, AddInfo As Action(Of String, Boolean), AddWarning As Action(Of String), AddError As Action(Of String), Optional isDeployment As Boolean = False, Optional sqlServerUserList As List(Of String) = Nothing) As JobHelperResult

            Dim securityResult As New JobHelperResult()

            ' Unauthorised sessions are handled first, so any login dropped there is gone before
            ' the later steps compare logins against users.
            AddInfo("Checking for Unauthorized SQL Sessions ...", True)
            securityResult = ValidateSQLSessions(appDbService, AddInfo, AddWarning, AddError)
            If securityResult.IsCriticalError Then Return securityResult

            AddInfo("Clearing inactive Users ...", True)
            securityResult = ClearInvalidUsers(appDbService, AddInfo)
            If securityResult.IsCriticalError Then Return securityResult

            ' Memberships are removed before ProcessAllRoles because SQL Server refuses DROP ROLE
            ' for a role that still has members. They are added back near the end, once users
            ' exist again.
            AddInfo("Dropping all Role Memberships ...", True)
            securityResult = SQLRoleMemberDropAll(appDbService)
            If securityResult.IsCriticalError Then Return securityResult

            AddInfo("Processing all Roles ...", True)
            securityResult = ProcessAllRoles(appDbService)
            If securityResult.IsCriticalError Then Return securityResult

            ' Clear inactive logins before user creation
            If isDeployment OrElse DataLayer.IsLiveServer Then
                ' With no list from the caller, the names are read from
                ' RENNONOR.DataLayer.DBUser_SQLServerList, a different source from appDbService.
                If sqlServerUserList Is Nothing Then
                    Dim itemSQLServerList = RENNONOR.DataLayer.DBUser_SQLServerList.Get()
                    If Not itemSQLServerList.Success Then Return New JobHelperResult(itemSQLServerList.ExtendedErrorMessage)
                    ' Lowercased because ClearInactiveLogins compares against lowercased login
                    ' suffixes with a case-sensitive List.Contains.
                    sqlServerUserList = (From x In itemSQLServerList.Data Select x.Field(Of String)(Silos.DBUser_SQLServerList.Fields.USERNAME).ToLower()).ToList()
                End If

                AddInfo("Clearing inactive Logins ...", True)
                securityResult = ClearInactiveLogins(appDbService, sqlServerUserList, AddInfo, AddWarning)
                If securityResult.IsCriticalError Then Return securityResult
            End If

            ' Runs after inactive logins are dropped, so only users who should have a login and
            ' lack one trigger a reset request.
            AddInfo("Checking for missing Logins ...", True)
            securityResult = CheckForMissingLogins(appDbService, AddInfo, AddWarning, AddError)
            If securityResult.IsCriticalError Then Return securityResult

            ' On deployment every listed user is rebuilt without resetting existing login
            ' passwords, and then stored passwords are checked by DBUserPassword_IsCurrent.
            If isDeployment Then
                AddInfo("Processing all Windows Users ...", True)
                securityResult = ProcessAllSQLServerUsers(appDbService)
                If securityResult.IsCriticalError Then Return securityResult

                AddInfo("Processing all User Passwords ...", True)
                securityResult = ProcessDBUserPassword(appDbService)
                If securityResult.IsCriticalError Then Return securityResult
            Else
                ' Outside deployment, logins are created or reset only for users with a pending
                ' reset email, and two-factor setup emails are sent.
                AddInfo("Processing Password Resets ...", True)
                securityResult = ProcessPasswordResets(appDbService, AddInfo, AddError)
                If securityResult.IsCriticalError Then Return securityResult

                AddInfo("Processing Two Factor Authentication Setup Emails ...", True)
                securityResult = ProcessTwoFactorSetupEmails(appDbService, AddInfo, AddError)
                If securityResult.IsCriticalError Then Return securityResult
            End If

            ' Placed after all login work, because CREATE USER ... FOR LOGIN fails when the
            ' namespace login does not exist.
            AddInfo("Checking for missing Users ...", True)
            securityResult = CreateMissingUsers(appDbService, AddWarning)
            If securityResult.IsCriticalError Then Return securityResult

            AddInfo("Adding all Role Memberships ...", True)
            securityResult = SQLRoleMemberAddAll(appDbService)
            If securityResult.IsCriticalError Then Return securityResult

            ' Runs after memberships are restored, so the permissions it reports reflect the final
            ' role layout.
            AddInfo("Updating permissions ...", True)
            securityResult = RevokeAndGrant(appDbService, AddInfo, AddWarning, isDeployment)
            If securityResult.IsCriticalError Then Return securityResult

            AddInfo("Checking Login Password Policy ...", True)

            ' Last step. It turns CHECK_POLICY off on any namespace login that still has it on,
            ' covering logins made outside ProcessUser or on Azure, where ProcessUser leaves the
            ' option out.
            securityResult = CheckLoginPasswordPolicy(appDbService, AddInfo)
            If securityResult.IsCriticalError Then Return securityResult

            ' At this point securityResult is the result of the policy step, which has no critical
            ' error.
            Return securityResult
        End Function

        ''' <summary>
        ''' Ensures one DBUser has a namespace login on the server and a matching user in the
        ''' current database. A missing login is created. An existing login gets its password
        ''' changed only when isResetLogin is True. The database user is then dropped if present and
        ''' recreated for that login. Each failure returns at once, and the master connection is
        ''' closed first.
        ''' </summary>
        Public Shared Function ProcessUser(dbUserId As Integer, ByRef appDBService As AppDBService, isResetLogin As Boolean, Optional password As String = Nothing) As JobHelperResult
            Dim itemDbUser = appDBService.DBUser.Get(dbUserId)
            If Not itemDbUser.Success Then Return New JobHelperResult(itemDbUser.ExtendedErrorMessage)
            ' With no explicit password, the stored temporary password is used. It is only sent to
            ' the server when a login is created or reset.
            If password Is Nothing Then password = itemDbUser.Data.Rows(0).Field(Of String)(Silos.DBUser.Fields.TEMPORARYPASSWORD)
            Dim userName = itemDbUser.Data.Rows(0).Field(Of String)(Silos.DBUser.Fields.USERNAME)
            Dim isWebUser = itemDbUser.Data.Rows(0).Field(Of Boolean)(Silos.DBUser.Fields.ISWEBUSER)
            ' For example, APPNAMESPACE "Abc" and user "jsmith" give the login "Abc_jsmith".
            Dim loginName = $"{appDBService.APPNAMESPACE}_{userName}" ' This must be unique accross all databases on the same server

            ' Logins live at server level, so a separate connection to master is opened with the
            ' application's own server, user name and password.
            Dim appDBServiceMaster As New AppDBService()
            appDBServiceMaster.OpenConn(appDBService.DBConnection.AppDbCredentials.Server, "master", appDBService.DBConnection.AppDbCredentials.UserName, appDBService.DBConnection.AppDbCredentials.Password)

            'LOGINS
            Dim itemLogin = appDBServiceMaster.ExecuteSqlSelect($"SELECT * FROM sys.sql_logins WHERE name COLLATE DATABASE_DEFAULT = N'{SqlLiteral(loginName)}'")
            If Not itemLogin.Success Then
                appDBServiceMaster.CloseConn()
                Return New JobHelperResult(itemLogin.ExtendedErrorMessage)
            End If
            Dim procResult As Framework.ProcResult
            ' An empty result means no login by that name exists yet.
            If GeneralHelpers.IsEmpty(itemLogin.Data) Then
                ' The CHECK_POLICY clause is appended only when the server is not Azure; on Azure
                ' the statement ends after the password.
                procResult = appDBServiceMaster.ExecuteSqlCommand($"CREATE LOGIN {SqlIdentifier(loginName)} WITH PASSWORD = N'{SqlLiteral(password)}'{If(appDBServiceMaster.IsAzure, "", ", CHECK_POLICY = OFF")}", , True)
                If Not procResult.Success Then
                    appDBServiceMaster.CloseConn()
                    Return New JobHelperResult(String.Format("Failed to create login for '{0}': {1}", userName, procResult.ErrorMessage))
                End If
            ElseIf isResetLogin Then
                ' Only the password changes here; the login name and its other settings are left
                ' as they are.
                procResult = appDBServiceMaster.ExecuteSqlCommand($"ALTER LOGIN {SqlIdentifier(loginName)} WITH PASSWORD = N'{SqlLiteral(password)}'", , True)

                If Not procResult.Success Then
                    appDBServiceMaster.CloseConn()
                    Return New JobHelperResult(String.Format("Failed to alter login for '{0}': {1}", userName, procResult.ErrorMessage))
                End If
            End If
            ' The master connection is closed before the database-user work, and every earlier
            ' return path closes it too.
            appDBServiceMaster.CloseConn()

            'USERS
            Dim itemUser = appDBService.ExecuteSqlSelect($"SELECT * FROM sys.database_principals WHERE name = N'{SqlLiteral(userName)}'")
            If Not itemUser.Success Then Return New JobHelperResult(itemUser.ExtendedErrorMessage)

            ' Drop user to ensure user is the same name (case and accents) as login
            If GeneralHelpers.IsSingleRow(itemUser.Data) Then
                ' The existing database user is removed by name only; any role memberships it held
                ' are not restored here.
                procResult = appDBService.ExecuteSqlCommand($"DROP USER {SqlIdentifier(userName)}")
                If Not procResult.Success Then Return New JobHelperResult(procResult.ExtendedErrorMessage)
            End If
            ' Runs on both paths, so after success the database user has exactly the DBUser name
            ' and is mapped to the login built above.
            procResult = appDBService.ExecuteSqlCommand($"CREATE USER {SqlIdentifier(userName)} FOR LOGIN {SqlIdentifier(loginName)} WITH DEFAULT_SCHEMA = dbo")
            If Not procResult.Success Then Return New JobHelperResult(procResult.ExtendedErrorMessage)

            Return New JobHelperResult()
        End Function

        ''' <summary>
        ''' Calls ProcessUser with isResetLogin False for every listed user. Existing logins keep
        ''' their passwords, and missing ones are created with the stored temporary password. The
        ''' first failure stops the loop, and users already processed stay changed.
        ''' </summary>
        Private Shared Function ProcessAllSQLServerUsers(ByRef appDbService As AppDBService) As JobHelperResult
            Dim itemDBUserSQLServerList = appDbService.DBUser_SQLServerList.Get(True)
            If Not itemDBUserSQLServerList.Success Then Return New JobHelperResult(itemDBUserSQLServerList.ExtendedErrorMessage)
            For Each rowDBUserSQLServerList As DataRow In itemDBUserSQLServerList.Data.Rows
                Dim result = ProcessUser(rowDBUserSQLServerList.Field(Of Integer)(Silos.DBUser_SQLServerList.Fields.DBUSERID), appDbService, False)
                If result.IsCriticalError Then Return result
            Next
            Return New JobHelperResult()
        End Function

        ''' <summary>
        ''' Drops roles reported as invalid, then creates roles reported as missing. Both lists are
        ''' read from the application database, and the first failed statement ends the method.
        ''' </summary>
        Private Shared Function ProcessAllRoles(ByRef appDbService As AppDBService) As JobHelperResult
            Dim itemDBUserRole_InvalidSQLRole = appDbService.DBUserRole_InvalidSQLRole.Get()
            If Not itemDBUserRole_InvalidSQLRole.Success Then Return New JobHelperResult(itemDBUserRole_InvalidSQLRole.ExtendedErrorMessage)
            Dim sqlRoleName As String
            Dim procResult As Framework.ProcResult
            For Each rowDBUserRole_InvalidSQLRole As DataRow In itemDBUserRole_InvalidSQLRole.Data.Rows
                sqlRoleName = rowDBUserRole_InvalidSQLRole.Field(Of String)(Silos.DBUserRole_InvalidSQLRole.Fields.SQLROLENAME)
                ' Drops run before creates, so a role name in both lists is removed and then
                ' created afresh.
                procResult = appDbService.ExecuteSqlCommand($"DROP ROLE {SqlIdentifier(sqlRoleName)}")
                If Not procResult.Success Then Return New JobHelperResult(procResult.ExtendedErrorMessage)
            Next

            Dim itemDBUserRole_MissingSQLRole = appDbService.DBUserRole_MissingSQLRole.Get()
            If Not itemDBUserRole_MissingSQLRole.Success Then Return New JobHelperResult(itemDBUserRole_MissingSQLRole.ExtendedErrorMessage)
            For Each rowDBUserRole_MissingSQLRole As DataRow In itemDBUserRole_MissingSQLRole.Data.Rows
                sqlRoleName = rowDBUserRole_MissingSQLRole.Field(Of String)(Silos.DBUserRole_MissingSQLRole.Fields.SQLROLENAME)
                procResult = appDbService.ExecuteSqlCommand($"CREATE ROLE {SqlIdentifier(sqlRoleName)}")
                If Not procResult.Success Then Return New JobHelperResult(procResult.ExtendedErrorMessage)
            Next

            Return New JobHelperResult()
        End Function

        ''' <summary>
        ''' Wraps the SQLRoleMember_DropAll call so its failure becomes a critical JobHelperResult.
        ''' </summary>
        Private Shared Function SQLRoleMemberDropAll(ByRef appDbService As AppDBService) As JobHelperResult
            Dim result = appDbService.SQLRoleMember_DropAll.Execute()
            If Not result.Success Then Return New JobHelperResult(result.ExtendedErrorMessage)
            Return New JobHelperResult()
        End Function

        ''' <summary>
        ''' Wraps the SQLRoleMember_AddAll call so its failure becomes a critical JobHelperResult.
        ''' </summary>
        Private Shared Function SQLRoleMemberAddAll(ByRef appDbService As AppDBService) As JobHelperResult
            Dim result = appDbService.SQLRoleMember_AddAll.Execute()
            If Not result.Success Then Return New JobHelperResult(result.ExtendedErrorMessage)
            Return New JobHelperResult()
        End Function

        ''' <summary>
        ''' Runs RevokeAndGrant.Execute and reports the statements it returns as information text.
        ''' Only lines starting with REVOKE or GRANT are shown; any other lines are ignored.
        ''' </summary>
        Private Shared Function RevokeAndGrant(ByRef appDbService As AppDBService, AddInfo As Action(Of String, Boolean), AddWarning As Action(Of String), Optional isDeployment As Boolean = False) As JobHelperResult

            Dim result = appDbService.RevokeAndGrant.Execute()
            If Not result.Success Then Return New JobHelperResult(result.ExtendedErrorMessage)
            If result.HasInformation Then
                Dim information = result.InformationString
                ' Splitting on CRLF, CR and LF with empty entries removed means "REVOKE a" &
                ' vbCrLf & "GRANT b" yields exactly two lines, whatever line ending is used.
                Dim lines = information.Split({vbCrLf, vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries).ToList()

                'Display warning with revokes
                Dim revokeStatements = lines.Where(Function(x) x.ToUpper.StartsWith("REVOKE")).ToList()
                ' During deployment revokes are raised as a single warning so they stand out; in
                ' routine runs they are only logged as information.
                If revokeStatements.Count > 0 Then
                    If isDeployment Then
                        AddWarning(String.Join(vbNewLine, revokeStatements.ToArray()))
                    Else
                        AddInfo(String.Join(vbNewLine, revokeStatements.ToArray()), True)
                    End If

                End If
                ' ToUpper makes the prefix test case-insensitive, so "grant ..." is also picked
                ' up.
                Dim grantStatements = lines.Where(Function(x) x.ToUpper.StartsWith("GRANT")).ToList()
                If grantStatements.Count > 0 Then
                    AddInfo(String.Join(vbNewLine, grantStatements.ToArray()), True)
                End If
            End If
            Return New JobHelperResult() 'successful
        End Function

        ''' <summary>
        ''' Failure of DBUserPassword_IsCurrent becomes a critical result; nothing else is read from
        ''' its result.
        ''' </summary>
        Private Shared Function ProcessDBUserPassword(ByRef appDbService As AppDBService) As JobHelperResult
            Dim result = appDbService.DBUserPassword_IsCurrent.Execute()
            If Not result.Success Then Return New JobHelperResult(result.ExtendedErrorMessage)
            Return New JobHelperResult()
        End Function

        ''' <summary>
        ''' Lists namespace logins that still have the password policy enabled and turns it off one
        ''' at a time, logging each executed command. The first failure closes the master connection
        ''' and returns.
        ''' </summary>
        Private Shared Function CheckLoginPasswordPolicy(ByRef appDbService As AppDBService, AddInfo As Action(Of String, Boolean)) As JobHelperResult
            Dim appDBServiceMaster As New AppDBService()
            appDBServiceMaster.OpenConn(appDbService.DBConnection.AppDbCredentials.Server, "master", appDbService.DBConnection.AppDbCredentials.UserName, appDbService.DBConnection.AppDbCredentials.Password)

            ' In LIKE, "[_]" matches a literal underscore. With a namespace of "abc", "abc_jsmith"
            ' matches and "abcd_x" does not.
            Dim loginCheckPasswordListResult As Framework.CacheItem = appDBServiceMaster.ExecuteSqlSelect(
                "SELECT Name As LoginName FROM sys.sql_logins WHERE is_policy_checked = 1" &
                $" AND name COLLATE DATABASE_DEFAULT LIKE ('{SqlLiteral(appDbService.APPNAMESPACE.ToLower())}[_]%')")

            If Not loginCheckPasswordListResult.Success Then
                appDBServiceMaster.CloseConn()
                Return New JobHelperResult(loginCheckPasswordListResult.ExtendedErrorMessage)
            End If

            Dim procResult As Framework.ProcResult
            For Each loginRow As DataRow In loginCheckPasswordListResult.Data.Rows
                Dim loginName As String = loginRow.Field(Of String)("LoginName")
                procResult = appDBServiceMaster.ExecuteSqlCommand($"ALTER LOGIN {SqlIdentifier(loginName)} WITH CHECK_POLICY = OFF")
                If procResult.Success Then
                    ' CommandText is the ALTER LOGIN statement that was run, so the log shows each
                    ' login affected.
                    AddInfo(procResult.CommandText, False)
                Else
                    appDBServiceMaster.CloseConn()
                    Return New JobHelperResult($"Failed to disable login policy for '{loginName}': {procResult.ErrorMessage}")
                End If
            Next

            appDBServiceMaster.CloseConn()
            Return New JobHelperResult()
        End Function

        ''' <summary>
        ''' Handles every user with rows in UnauthorisedSession. Each login is disabled, its
        ''' sessions are handled, the login is dropped, and the user and the alert address are
        ''' emailed. The event is logged and the user is marked as processed. Failures inside the
        ''' loop are only passed to AddError and the loop continues; only a failed read returns
        ''' early.
        ''' </summary>
        Private Shared Function ValidateSQLSessions(ByRef appDbService As AppDBService, AddInfo As Action(Of String, Boolean), AddWarning As Action(Of String), AddError As Action(Of String)) As JobHelperResult
            Dim itemUnauthorisedSession = DataLayer.UnauthorisedSession.Get
            If Not itemUnauthorisedSession.Success Then Return New JobHelperResult(itemUnauthorisedSession.ExtendedErrorMessage)
            ' One pass per distinct DBUSERID, so a user with several unauthorised sessions gets
            ' one set of actions and emails.
            For Each dbUserId As Integer? In GeneralHelpers.DistinctValues(Of Integer?)(itemUnauthorisedSession.Data, Silos.UnauthorisedSession.Fields.DBUSERID)

                'SET UP DATATABLE FOR THIS DBUSER
                Dim dtUnauthorised = GeneralHelpers.Filter(itemUnauthorisedSession.Data, Silos.UnauthorisedSession.Fields.DBUSERID, dbUserId)

                'GET ACTIVE SESSIONS FOR THIS DBUSER
                Dim itemLoginSession = DataLayer.LoginSession.Get(dbUserId)
                If Not itemLoginSession.Success Then Return New JobHelperResult(itemLoginSession.ExtendedErrorMessage)

                'SET UP COMMONLY USED VARIABLES IN THIS LOOP
                Dim loginName As String = dtUnauthorised.Rows(0).Field(Of String)(Silos.UnauthorisedSession.Fields.LOGINNAME)
                ' Every filtered row shares the DBUSERID, and the name and email fields are read
                ' from the first. That row exists because the id itself came from this table.
                Dim userName As String = dtUnauthorised.Rows(0).Field(Of String)(Silos.UnauthorisedSession.Fields.USERNAME)
                Dim displayName As String = dtUnauthorised.Rows(0).Field(Of String)(Silos.UnauthorisedSession.Fields.DISPLAYNAME)
                Dim emailAddress As String = dtUnauthorised.Rows(0).Field(Of String)(Silos.UnauthorisedSession.Fields.EMAILADDRESS)

                'DISABLE LOGIN
                Dim appDBServiceMaster As New AppDBService()
                ' This connection takes its credentials from DataLayer.DBConnection, not from the
                ' appDbService argument.
                appDBServiceMaster.OpenConn(DataLayer.DBConnection.AppDbCredentials.Server, "master", DataLayer.DBConnection.AppDbCredentials.UserName, DataLayer.DBConnection.AppDbCredentials.Password)
                ' Disabling comes first, so the login cannot open new connections while sessions
                ' are being ended and before it is dropped.
                Dim procResult = appDBServiceMaster.ExecuteSqlCommand($"ALTER LOGIN {SqlIdentifier(loginName)} DISABLE")
                If Not procResult.Success Then AddError(procResult.ExtendedErrorMessage)

                'FORCE LOGOUT AND DESTROY SPIDS
                procResult = appDbService.DBUser_Unauthorised.Execute(dbUserId)
                If Not procResult.Success Then AddError(procResult.ExtendedErrorMessage)

                'DROP LOGIN
                procResult = appDBServiceMaster.ExecuteSqlCommand($"DROP LOGIN {SqlIdentifier(loginName)}")
                If Not procResult.Success Then AddError(procResult.ExtendedErrorMessage)
                appDBServiceMaster.CloseConn()

                'EMAIL USER TO LET THEM KNOW AND DIRECT TO SYSTEM ADMIN
                Dim emailResult = SendEmail_UnauthorisedUserAlert(displayName, emailAddress, userName, AddInfo)
                If emailResult.IsCriticalError Then AddError(emailResult.CriticalErrorMessage)

                'BUILD EMAIL TO DIPLAY UNAUTHORISED AND AUTHORISED SESSIONS
                Dim sbEmailBody As New StringBuilder
                ' This plain-text body goes to the error log. The admin email built in
                ' SendEmail_UnauthorisedAdminAlert is a separate HTML version of the same facts.
                sbEmailBody.AppendLine($"The following account has been made inactive due to unusual activity, i.e. accessing SQL Server Database not via {RENNONOR.AppDisplayName}:")
                sbEmailBody.AppendLine()
                sbEmailBody.AppendLine($"Username: {userName}")

                sbEmailBody.AppendLine()
                sbEmailBody.AppendLine($"{dtUnauthorised.Rows.Count} Unauthorised Non-{RENNONOR.AppDisplayName} Session(s)")
                sbEmailBody.AppendLine()
                For Each r As DataRow In dtUnauthorised.Rows
                    sbEmailBody.AppendLine($"App: {r.Field(Of String)(Silos.UnauthorisedSession.Fields.APPNAME)}")
                    sbEmailBody.AppendLine($"Machine: {r.Field(Of String)(Silos.UnauthorisedSession.Fields.MACHINENAME)}")
                    sbEmailBody.AppendLine($"Login Date/Time: {r.Field(Of DateTime?)(Silos.UnauthorisedSession.Fields.LOGINDATETIME)}")
                    sbEmailBody.AppendLine($"SessionID: {r.Field(Of Short?)(Silos.UnauthorisedSession.Fields.SQLSESSIONID)}")
                    sbEmailBody.AppendLine($"ProcessID: {r.Field(Of Integer?)(Silos.UnauthorisedSession.Fields.PROCESSID)}")
                    sbEmailBody.AppendLine()
                Next
                sbEmailBody.AppendLine()
                ' RowCount is printed even when zero; the session detail lines follow only when
                ' there are rows.
                sbEmailBody.AppendLine($"{itemLoginSession.RowCount} Authorised {RENNONOR.AppDisplayName} Session(s)")
                sbEmailBody.AppendLine()
                If GeneralHelpers.IsNotEmpty(itemLoginSession.Data) Then
                    For Each r As DataRow In itemLoginSession.Data.Rows
                        sbEmailBody.AppendLine($"SessionID: {r.Field(Of Integer?)(Silos.LoginSession.Fields.SESSIONID)}")
                        sbEmailBody.AppendLine($"ProcessID: {r.Field(Of Integer?)(Silos.LoginSession.Fields.PROCESSID)}")
                        sbEmailBody.AppendLine($"Login Date/Time: {r.Field(Of DateTime?)(Silos.LoginSession.Fields.ADDEDDATETIME)}")
                        sbEmailBody.AppendLine()
                    Next
                End If

                'REPORT ERROR
                GeneralHelpers.LogError("Account Unauthorised", DAL.Constants.Enums.ErrorType.SecurityIssue, Nothing, sbEmailBody.ToString())

                'EMAIL SECURIY TO LET THEM KNOW
                emailResult = SendEmail_UnauthorisedAdminAlert(userName, dtUnauthorised, itemLoginSession.Data)
                ' Failure to send the admin alert is recorded through AddError, and the user is
                ' still marked as processed below.
                If emailResult.IsCriticalError Then AddError(emailResult.CriticalErrorMessage)

                'MARK AS PROCESSED
                procResult = RENNONOR.DataLayer.DBUser_Unauthorised.Execute(dbUserId)
                If Not procResult.Success Then AddError(procResult.ExtendedErrorMessage)
            Next
            Return New JobHelperResult()
        End Function

        ''' <summary>
        ''' Drops every database user listed by SQLUser_Invalid, reporting each one. The first
        ''' failed DROP returns, leaving the remaining users in place.
        ''' </summary>
        Private Shared Function ClearInvalidUsers(ByRef appDbService As AppDBService, AddInfo As Action(Of String, Boolean)) As JobHelperResult
            Dim itemSQLUser_Invalid = appDbService.SQLUser_Invalid.Get()
            If Not itemSQLUser_Invalid.Success Then Return New JobHelperResult(itemSQLUser_Invalid.ExtendedErrorMessage)
            For Each rowSQLUser_Invalid As DataRow In itemSQLUser_Invalid.Data.Rows
                Dim userName = rowSQLUser_Invalid.Field(Of String)(Silos.SQLUser_Invalid.Fields.USERNAME)
                Dim result = appDbService.ExecuteSqlCommand($"DROP USER {SqlIdentifier(userName)}")
                If Not result.Success Then Return New JobHelperResult(result.ExtendedErrorMessage)
                AddInfo($"Dropped inactive SQL User '{userName}'", False)
            Next
            Return New JobHelperResult()
        End Function

        ''' <summary>
        ''' Creates a database user for each row of SQLUser_Missing and warns about each one first.
        ''' Every creation needs the namespace login to already exist on the server.
        ''' </summary>
        Private Shared Function CreateMissingUsers(ByRef appDbService As AppDBService, AddWarning As Action(Of String)) As JobHelperResult
            Dim itemSQLUser_Missing = appDbService.SQLUser_Missing.Get()
            If Not itemSQLUser_Missing.Success Then Return New JobHelperResult(itemSQLUser_Missing.ExtendedErrorMessage)
            For Each rowSQLUser_Missing As DataRow In itemSQLUser_Missing.Data.Rows
                Dim userName = rowSQLUser_Missing.Field(Of String)(Silos.SQLUser_Missing.Fields.USERNAME)
                ' Same naming rule as ProcessUser, so the user is bound to the login that
                ' ProcessUser creates.
                Dim loginName = $"{appDbService.APPNAMESPACE}_{userName}" ' This must be unique accross all databases on the same server
                AddWarning($"The SQL User for '{userName}' does not exist, creating SQL User for Login '{loginName}' ...")
                Dim result = appDbService.ExecuteSqlCommand($"CREATE USER {SqlIdentifier(userName)} FOR LOGIN {SqlIdentifier(loginName)} WITH DEFAULT_SCHEMA = dbo")
                If Not result.Success Then Return New JobHelperResult(result.ExtendedErrorMessage)
            Next
            Return New JobHelperResult()
        End Function

        ''' <summary>
        ''' For each user whose reset email is pending, it creates or resets the login, emails the
        ''' temporary password and records a forced logout. Only then does it mark the email as
        ''' sent. Any critical error returns at once, and users later in the list are left for a
        ''' following run.
        ''' </summary>
        Private Shared Function ProcessPasswordResets(ByRef appDbService As AppDBService, AddInfo As Action(Of String, Boolean), AddError As Action(Of String)) As JobHelperResult
            Dim itemDBUser_IsAllPasswordResetEmailPending = DataLayer.DBUser_IsAllPasswordResetEmailPending.Get
            If Not itemDBUser_IsAllPasswordResetEmailPending.Success Then Return New JobHelperResult(itemDBUser_IsAllPasswordResetEmailPending.ExtendedErrorMessage)
            For Each row As DataRow In itemDBUser_IsAllPasswordResetEmailPending.Data.Rows
                ' isResetLogin True makes ProcessUser set the stored temporary password even on an
                ' existing login.
                Dim result = ProcessUser(row.Field(Of Integer)(Silos.DBUser_IsAllPasswordResetEmailPending.Fields.DBUSERID), appDbService, True)
                If result.IsCriticalError Then Return result

                ' The email result is kept and checked only after the forced logout is recorded.
                result = SendEmail_TemporaryPassword(row.Field(Of String)(Silos.DBUser_IsAllPasswordResetEmailPending.Fields.COMPOSITEUSERNAME), row.Field(Of String)(Silos.DBUser_IsAllPasswordResetEmailPending.Fields.DISPLAYNAME), row.Field(Of String)(Silos.DBUser_IsAllPasswordResetEmailPending.Fields.EMAILADDRESS), row.Field(Of String)(Silos.DBUser_IsAllPasswordResetEmailPending.Fields.TEMPORARYPASSWORD), AddInfo)

                ' The forced logout is written whether or not the email was sent, so a reset
                ' password always ends current sessions.
                Dim procResult As Framework.ProcResult = RENNONOR.DataLayer.DBUser_ForcedLogOutDateTime.Execute(row.Field(Of Integer)(Silos.DBUser_IsAllPasswordResetEmailPending.Fields.DBUSERID), "Your password has been reset")
                If Not procResult.Success Then Return New JobHelperResult(procResult.ExtendedErrorMessage)

                ' If the email failed, the method returns here and DBUser_PasswordResetEmailSent
                ' is not called for this user.
                If result.IsCriticalError Then Return result

                ' Reached only after the login change, email and logout all succeeded.
                procResult = appDbService.DBUser_PasswordResetEmailSent.Execute(row.Field(Of Integer)(Silos.DBUser_IsAllPasswordResetEmailPending.Fields.DBUSERID))
                If Not procResult.Success Then Return New JobHelperResult(procResult.ExtendedErrorMessage)
            Next
            Return New JobHelperResult()
        End Function

        ''' <summary>
        ''' Sends the two-factor setup email to each user listed as pending and logs each recipient.
        ''' The first critical error returns; appDbService and AddError are not used by this loop.
        ''' </summary>
        Private Shared Function ProcessTwoFactorSetupEmails(ByRef appDbService As AppDBService, AddInfo As Action(Of String, Boolean), AddError As Action(Of String)) As JobHelperResult
            Dim itemDBUser_IsTwoFactorAuthenticatorEmailPending = DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.Get
            If Not itemDBUser_IsTwoFactorAuthenticatorEmailPending.Success Then Return New JobHelperResult(itemDBUser_IsTwoFactorAuthenticatorEmailPending.ExtendedErrorMessage)
            For Each rowDBUser_Isnot2FactorSetUp As DataRow In itemDBUser_IsTwoFactorAuthenticatorEmailPending.Data.Rows
                Dim dbUserId = rowDBUser_Isnot2FactorSetUp.Field(Of Integer)(Silos.DBUser_IsTwoFactorAuthenticatorEmailPending.Fields.DBUSERID)
                Dim compositeUserName = rowDBUser_Isnot2FactorSetUp.Field(Of String)(Silos.DBUser_IsTwoFactorAuthenticatorEmailPending.Fields.COMPOSITEUSERNAME)
                Dim emailAddress = rowDBUser_Isnot2FactorSetUp.Field(Of String)(Silos.DBUser_IsTwoFactorAuthenticatorEmailPending.Fields.EMAILADDRESS)

                ' SendEmail_TwoFactorAuthenicatorApp also records that the email was sent, so that
                ' step is not repeated here.
                Dim emailResult = SendEmail_TwoFactorAuthenicatorApp(dbUserId)
                If emailResult.IsCriticalError Then Return emailResult
                AddInfo($"The two factor authentication setup for user {compositeUserName} has been emailed to {emailAddress}", False)
            Next

            Return New JobHelperResult()
        End Function

        ''' <summary>
        ''' Finds listed users with no namespace login on the server and requests a password reset
        ''' for each. Users whose reset email is already pending are skipped, so a repeat run does
        ''' not request a second reset.
        ''' </summary>
        Private Shared Function CheckForMissingLogins(ByRef appDbService As AppDBService, AddInfo As Action(Of String, Boolean), AddWarning As Action(Of String), AddError As Action(Of String)) As JobHelperResult
            Dim itemDBUserSQLServerList = appDbService.DBUser_SQLServerList.Get(True)
            If Not itemDBUserSQLServerList.Success Then Return New JobHelperResult(itemDBUserSQLServerList.ExtendedErrorMessage)

            Dim loginNamespace = appDbService.APPNAMESPACE.ToLower
            Dim appDBServiceMaster As New AppDBService()
            appDBServiceMaster.OpenConn(appDbService.DBConnection.AppDbCredentials.Server, "master", appDbService.DBConnection.AppDbCredentials.UserName, appDbService.DBConnection.AppDbCredentials.Password)
            Dim loginListResult As Framework.CacheItem = appDBServiceMaster.ExecuteSqlSelect(
                "SELECT Name As LoginName FROM sys.sql_logins WHERE type_desc = 'SQL_LOGIN'" &
                $" AND name COLLATE DATABASE_DEFAULT LIKE ('{SqlLiteral(loginNamespace)}[_]%')")
            ' The master connection is closed before the success check, so it is released on both
            ' outcomes.
            appDBServiceMaster.CloseConn()
            If Not loginListResult.Success Then Return New JobHelperResult(loginListResult.ExtendedErrorMessage)

            ' Both sides are lowercased before comparison, so login and user names that differ
            ' only in case still match.
            Dim loginList = (From row In loginListResult.Data Select row.Field(Of String)("LoginName").ToLower()).ToList()
            For Each row As DataRow In itemDBUserSQLServerList.Data.Rows
                Dim userName As String = row.Field(Of String)(Silos.DBUser_SQLServerList.Fields.USERNAME).ToLower()
                Dim loginName = $"{loginNamespace}_{userName}"
                ' For example, namespace "abc" and user "JSmith" become "abc_jsmith". A reset is
                ' requested only if that name is absent from loginList and the user's reset email
                ' is not already pending.
                If Not loginList.Contains(loginName) AndAlso Not row.Field(Of Boolean)(Silos.DBUser_SQLServerList.Fields.ISALLPASSWORDRESETEMAILPENDING) Then
                    AddWarning($"The SQL Login for '{userName}' is missing, requesting Password Reset ... ")
                    Dim procResult As Framework.ProcResult = appDbService.DBUser_PasswordResetRequest.Execute(row.Field(Of Integer)(Silos.DBUser_SQLServerList.Fields.DBUSERID), Nothing, True)
                    If Not procResult.Success Then Return New JobHelperResult(procResult.ExtendedErrorMessage)
                End If
            Next
            Return New JobHelperResult()
        End Function

        ''' <summary>
        ''' Drops every namespace login whose user part is not in sqlServerUserList. Each dropped
        ''' login is reported as a warning, and the first failed drop closes the master connection
        ''' and returns.
        ''' </summary>
        Private Shared Function ClearInactiveLogins(ByRef appDbService As AppDBService, sqlServerUserList As List(Of String), AddInfo As Action(Of String, Boolean), AddWarning As Action(Of String)) As JobHelperResult
            Dim loginNamespace = appDbService.APPNAMESPACE.ToLower
            Dim appDBServiceMaster As New AppDBService()
            appDBServiceMaster.OpenConn(appDbService.DBConnection.AppDbCredentials.Server, "master", appDbService.DBConnection.AppDbCredentials.UserName, appDbService.DBConnection.AppDbCredentials.Password)
            Dim sqlLoginListResult As Framework.CacheItem = appDBServiceMaster.ExecuteSqlSelect(
                "SELECT Name As LoginName FROM sys.sql_logins WHERE type_desc = 'SQL_LOGIN'" &
                $" AND name COLLATE DATABASE_DEFAULT LIKE ('{SqlLiteral(loginNamespace)}[_]%')")
            If Not sqlLoginListResult.Success Then
                appDBServiceMaster.CloseConn()
                Return New JobHelperResult(sqlLoginListResult.ExtendedErrorMessage)
            End If

            ' Login names are lowercased so they can be matched against the lowercase user list.
            Dim sqlLoginList = (From row In sqlLoginListResult.Data Select row.Field(Of String)("LoginName").ToLower()).ToList()
            ' Replace removes every occurrence of "namespace_", not only the leading one. For
            ' namespace "abc", "abc_jsmith" becomes "jsmith", which is then looked up in the list.
            Dim inactiveLogins = From sqlLogin In sqlLoginList Where Not sqlServerUserList.Contains(sqlLogin.Replace($"{loginNamespace}_", ""))
            ' inactiveLogins is a deferred query, evaluated as this loop enumerates it.
            For Each inactiveLogin In inactiveLogins
                Dim procResult = appDBServiceMaster.ExecuteSqlCommand($"DROP LOGIN {SqlIdentifier(inactiveLogin)}")
                If procResult.Success Then
                    Dim info = $"Dropped inactive SQL Login '{inactiveLogin}'"
                    AddWarning(info)
                Else
                    appDBServiceMaster.CloseConn()
                    Return New JobHelperResult(procResult.ExtendedErrorMessage)
                End If
            Next
            appDBServiceMaster.CloseConn()
            Return New JobHelperResult()
        End Function

        ''' <summary>
        ''' Posts a reset request for userName to the "passwordreset" path under url. It returns an
        ''' empty JobHelperResult on any 2xx response, and otherwise the server's ErrorMessage or
        ''' the HTTP reason phrase. Exceptions, including network failures, become the error text
        ''' instead of being thrown.
        ''' </summary>
        Public Shared Function PasswordReset(userName As String, url As String) As JobHelperResult
            Try
                Using httpClient = New HttpClient()
                    'Serialise json
                    httpClient.BaseAddress = New Uri(url)
                    Dim model As New PasswordResetModel()
                    model.UserName = userName
                    Dim request = New HttpRequestMessage(HttpMethod.Post, "passwordreset") With {.Content = New StringContent(JsonConvert.SerializeObject(model, Formatting.None), Encoding.UTF8, "application/json")}
                    ' .Result blocks the calling thread until the request completes; exceptions
                    ' thrown by the task surface in the Catch below.
                    Dim response = httpClient.SendAsync(request).Result
                    If Not response.IsSuccessStatusCode Then
                        Dim responseJson As String = response.Content.ReadAsStringAsync().Result
                        ' An empty error body falls back to the reason phrase, for example "Not
                        ' Found".
                        If String.IsNullOrEmpty(responseJson) Then Return New JobHelperResult($"An error occurred while verifying your login: {response.ReasonPhrase}")
                        Dim result As ErrorResult = JsonConvert.DeserializeObject(Of ErrorResult)(responseJson)
                        Return New JobHelperResult(result.ErrorMessage)
                    End If
                    Return New JobHelperResult()
                End Using
            Catch ex As Exception
                Return New JobHelperResult($"An error occurred while resetting your password: {ex.Message}")
            End Try
        End Function

        ''' <summary>
        ''' Calls the "passwordchange" endpoint on the server configured as the WebAPI remote
        ''' server, rather than on a caller-supplied URL. The remote-server row must exist and be
        ''' unique, or its error message is returned.
        ''' </summary>
        Public Shared Function ChangeUserPassword(loginName As String, oldPassword As String, newPassword As String) As JobHelperResult
            Try
                Using httpClient = New HttpClient()

                    Dim itemRemoteServer = RENNONOR.DataLayer.RemoteServer.Get(Silos.RemoteServer.Enums.RemoteServerType.WebAPI)
                    If Not itemRemoteServer.Success Then Return New JobHelperResult(itemRemoteServer.UserErrorMessage())
                    If Not itemRemoteServer.IsSingleRow Then Return New JobHelperResult(itemRemoteServer.SingleRowUserDataErrorMessage())
                    Dim serverName As String = itemRemoteServer.Data.Rows(0).Field(Of String)(Silos.RemoteServer.Fields.SERVERNAME)
                    Dim loginPassword As String = itemRemoteServer.Data.Rows(0).Field(Of String)(Silos.RemoteServer.Fields.LOGINPASSWORD)
                    Dim isSecure As Boolean = itemRemoteServer.Data.Rows(0).Field(Of Boolean)(Silos.RemoteServer.Fields.ISSECURE)
                    Dim port As Integer? = itemRemoteServer.Data.Rows(0).Field(Of Integer?)(Silos.RemoteServer.Fields.PORT)
                    Dim axiUrl As String = "http"
                    If isSecure Then axiUrl &= "s"
                    axiUrl &= "://"
                    axiUrl &= serverName
                    If port > 0 AndAlso port <> 80 Then axiUrl &= String.Format(":{0}", port)

                    httpClient.BaseAddress = New Uri(axiUrl)
                    ' The stored LOGINPASSWORD value is sent as-is in the authorization header;
                    ' TryAddWithoutValidation skips header-format checks, so any scheme or format
                    ' the server expects must already be in the stored value.
                    httpClient.DefaultRequestHeaders.TryAddWithoutValidation("authorization", loginPassword)

                    'Serialise json
                    Dim model As New PasswordChangeModel()
                    model.LoginName = loginName
                    model.OldPassword = oldPassword
                    model.NewPassword = newPassword
                    Dim request = New HttpRequestMessage(HttpMethod.Post, "passwordchange") With {.Content = New StringContent(JsonConvert.SerializeObject(model, Formatting.None), Encoding.UTF8, "application/json")}
                    Dim response = httpClient.SendAsync(request).Result
                    If Not response.IsSuccessStatusCode Then
                        Dim responseJson As String = response.Content.ReadAsStringAsync().Result
                        If String.IsNullOrEmpty(responseJson) Then Return New JobHelperResult($"An error occurred while verifying your login: {response.ReasonPhrase}")
                        Dim result As ErrorResult = JsonConvert.DeserializeObject(Of ErrorResult)(responseJson)
                        Return New JobHelperResult(result.ErrorMessage)
                    End If
                    Return New JobHelperResult()
                End Using
            Catch ex As Exception
                ' Unlike the other HTTP helpers, the exception message is returned without a
                ' prefix.
                Return New JobHelperResult(ex.Message)
            End Try
        End Function

        'This method does not call ValidateTwoFactorAccessCode
        Public Shared Function VerifyLogin(userName As String, password As String, deviceName As String, url As String, Optional twoFactorTypeID As Integer? = Nothing, Optional twoFactorAccessCode As String = Nothing, Optional isTrustDevice As Boolean = False) As VerifyLoginResult
            ' Posts credentials, device details and any two-factor code to "VerifyLogin" under
            ' url. It returns a VerifyLoginResult with Success True on any 2xx reply, and
            ' otherwise one whose ErrorMessage is set.
            Dim response As HttpResponseMessage
            Try
                Using httpClient = New HttpClient()
                    'Serialise json
                    httpClient.BaseAddress = New Uri(url)
                    Dim model As New VerifyLoginModel
                    model.UserName = userName
                    model.Password = password
                    model.DeviceName = deviceName
                    model.TwoFactorTypeID = twoFactorTypeID
                    model.TwoFactorAccessCode = twoFactorAccessCode
                    model.IsTrustDevice = isTrustDevice
                    ' The id of the calling process is sent with each login, so the server
                    ' receives it with each verification.
                    model.ProcessID = Process.GetCurrentProcess().Id
                    Dim request = New HttpRequestMessage(HttpMethod.Post, "VerifyLogin") With {.Content = New StringContent(JsonConvert.SerializeObject(model, Formatting.None), Encoding.UTF8, "application/json")}
                    response = httpClient.SendAsync(request).Result
                    If Not response.IsSuccessStatusCode Then
                        Dim responseJson As String = response.Content.ReadAsStringAsync().Result
                        If String.IsNullOrEmpty(responseJson) Then Return New VerifyLoginResult() With {.ErrorMessage = $"An error occurred while verifying your login: {response.ReasonPhrase}"}
                        Dim result2 As ErrorResult = JsonConvert.DeserializeObject(Of ErrorResult)(responseJson)
                        Return New VerifyLoginResult() With {.ErrorMessage = result2.ErrorMessage}
                    End If
                    ' The success body is parsed into the same structure the method returns.
                    Dim result As VerifyLoginResult = JsonConvert.DeserializeObject(Of VerifyLoginResult)(response.Content.ReadAsStringAsync().Result)
                    ' Only selected fields are copied: Success is set to True here rather than
                    ' taken from the reply, and the reply's ErrorMessage is dropped.
                    Dim vlr As New VerifyLoginResult With {.DBUserID = result.DBUserID, .Success = True, .IsTwoFactorAccessCodeRequired = result.IsTwoFactorAccessCodeRequired, .IsTwoFactorAuthenticatorEmailSent = result.IsTwoFactorAuthenticatorEmailSent, .DefaultTwoFactorTypeID = result.DefaultTwoFactorTypeID, .TwoFactorExpiryDays = result.TwoFactorExpiryDays, .MaskedEmailAddress = result.MaskedEmailAddress}
                    Return vlr
                End Using
            Catch ex As Exception
                ' Any exception, including a failure to parse JSON, becomes an error result with
                ' the message after two line breaks.
                Return New VerifyLoginResult() With {.ErrorMessage = $"An error occurred while verifying your login:{vbCrLf}{vbCrLf}{ex.Message}"}
            End Try
        End Function

        ''' <summary>
        ''' This method processes TwoFactorAuthenticatorRequest.  When successful, the Two Factor Setup email is being sent.
        ''' </summary>
        Public Shared Function TwoFactorAuthenticatorRequest(dbUserID As Integer?, url As String) As JobHelperResult
            ' Posts only the DBUserID to "TwoFactorAuthenticatorRequest", using the same
            ' BaseAddress resolution and error handling as PasswordReset. The empty-body fallback
            ' message reads "verifying your login" even though this is a setup request.
            Try
                Using httpClient = New HttpClient()
                    httpClient.BaseAddress = New Uri(url)

                    Dim model As New TwoFactorAuthenticatorRequestModel()
                    model.DBUserID = dbUserID

                    Dim request = New HttpRequestMessage(HttpMethod.Post, "TwoFactorAuthenticatorRequest") With {.Content = New StringContent(JsonConvert.SerializeObject(model, Formatting.None), Encoding.UTF8, "application/json")}
                    Dim response As HttpResponseMessage = httpClient.SendAsync(request).Result
                    If Not response.IsSuccessStatusCode Then
                        Dim responseJson As String = response.Content.ReadAsStringAsync().Result
                        If String.IsNullOrEmpty(responseJson) Then Return New JobHelperResult(String.Format("{0} verifying your login: {1}", AN_ERROR_OCCURRED_WHILE, response.ReasonPhrase))
                        Dim result As ErrorResult = JsonConvert.DeserializeObject(Of ErrorResult)(responseJson)
                        Return New JobHelperResult(result.ErrorMessage)
                    End If
                    Return New JobHelperResult()
                End Using
            Catch ex As Exception
                Return New JobHelperResult(String.Format("{0} requesting an Authenticator App Setup Email: {1}", AN_ERROR_OCCURRED_WHILE, ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' This method processes TwoFactorAccessCodeRequest.  When successful, the Access Code email is being sent.
        ''' </summary>
        Public Shared Function TwoFactorAccessCodeRequest(dbUserID As Integer?, url As String) As JobHelperResult
            ' Posts only the DBUserID to "TwoFactorAccessCodeRequest", handled like
            ' TwoFactorAuthenticatorRequest apart from the text of the exception message.
            Try
                Using httpClient = New HttpClient()
                    httpClient.BaseAddress = New Uri(url)

                    Dim model As New TwoFactorAccessCodeRequestModel()
                    model.DBUserID = dbUserID

                    Dim request = New HttpRequestMessage(HttpMethod.Post, "TwoFactorAccessCodeRequest") With {.Content = New StringContent(JsonConvert.SerializeObject(model, Formatting.None), Encoding.UTF8, "application/json")}
                    Dim response As HttpResponseMessage = httpClient.SendAsync(request).Result
                    If Not response.IsSuccessStatusCode Then
                        Dim responseJson As String = response.Content.ReadAsStringAsync().Result
                        If String.IsNullOrEmpty(responseJson) Then Return New JobHelperResult(String.Format("{0} verifying your login: {1}", AN_ERROR_OCCURRED_WHILE, response.ReasonPhrase))
                        Dim result As ErrorResult = JsonConvert.DeserializeObject(Of ErrorResult)(responseJson)
                        Return New JobHelperResult(result.ErrorMessage)
                    End If
                    Return New JobHelperResult()
                End Using
            Catch ex As Exception
                Return New JobHelperResult(String.Format("{0} requesting an Access Code: {1}", AN_ERROR_OCCURRED_WHILE, ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Builds the authenticator-app setup data from the user's stored secret key: a QR image in
        ''' two forms and the manual entry key. Any failure returns a TwoFactorSetupInfo with only
        ''' ErrorMessage set. A missing key is detected before the user row is read.
        ''' </summary>
        Public Shared Function GetTwoFactorSetup(dbUserID As Integer?) As TwoFactorSetupInfo
            Dim twoFactorSecretKey As String = GetTwoFactorSecretKey(dbUserID)
            If twoFactorSecretKey Is Nothing Then
                Return New TwoFactorSetupInfo() With {.ErrorMessage = String.Format("{0} retrieving Two Factor Authentication Setup Code: Two Factor Secret Key is not configured", AN_ERROR_OCCURRED_WHILE)}
            End If

            Dim itemDBUser = RENNONOR.DataLayer.DBUser.Get(dbUserID)
            If Not itemDBUser.Success Then Return New TwoFactorSetupInfo() With {.ErrorMessage = itemDBUser.UserErrorMessage()}
            ' The DBUser lookup must return exactly one row, because the composite user name is
            ' taken from its first row.
            If Not itemDBUser.IsSingleRow Then Return New TwoFactorSetupInfo() With {.ErrorMessage = itemDBUser.SingleRowDataErrorMessage}
            If twoFactorSecretKey Is Nothing Then Return New TwoFactorSetupInfo() With {.ErrorMessage = itemDBUser.UserErrorMessage()}
            Dim accountTitleNoSpaces As String = RENNONOR.AppDisplayName
            Dim suffix As String = RENNONOR.DataLayer.DBConnection.AppDbCredentials.Database.ToUpper
            ' The database name is appended only when it differs from AppNamespace, ignoring case.
            ' For example, namespace "abc" with database "abc_test" gives "<display name> -
            ' ABC_TEST".
            If Not RENNONOR.AppNamespace.ToUpper = suffix Then accountTitleNoSpaces &= String.Format(" - {0}", suffix)
            Dim twoFactorAuthenticator As New Google.Authenticator.TwoFactorAuthenticator()
            ' In Google.Authenticator the first argument is the issuer shown in the app and the
            ' second the account label. False means the secret key is passed as plain text rather
            ' than Base32, and 3 sets the QR pixels per module.
            Dim setupCode As Google.Authenticator.SetupCode = twoFactorAuthenticator.GenerateSetupCode(accountTitleNoSpaces, itemDBUser.Data.Rows(0).Field(Of String)(Silos.DBUser.Fields.COMPOSITEUSERNAME), twoFactorSecretKey, False, 3)
            If setupCode Is Nothing Then Return New TwoFactorSetupInfo() With {.ErrorMessage = String.Format("{0} retrieving Two Factor Authentication Setup Code", AN_ERROR_OCCURRED_WHILE)}

            ' QrCodeSetupImageUrl is a PNG data URI. Removing its "data:image/png;base64," prefix
            ' leaves Base64 that decodes to the PNG bytes attached to setup emails.
            Return New TwoFactorSetupInfo() With {.QRCodeBase64 = setupCode.QrCodeSetupImageUrl, .QRCode = Convert.FromBase64String(setupCode.QrCodeSetupImageUrl.Replace("data:image/png;base64,", "")), .ManualEntryKey = setupCode.ManualEntryKey}
        End Function

        ''' <summary>
        ''' Checks a two-factor code in one of two ways. For the authenticator type, the code is
        ''' checked locally against the user's secret key. For the email type, the
        ''' DBUser_TwoFactorAccessCode procedure decides. An empty JobHelperResult means the code
        ''' was accepted.
        ''' </summary>
        Public Shared Function ValidateTwoFactorAccessCode(twoFactorTypeID As Integer?, dbUserID As Integer?, twoFactorAccessCode As String) As JobHelperResult

            'This method does not call VerifyLogin

            Dim genericErrorMessage As String = "Two Factor Authentication failed"
            ' With a Nothing twoFactorTypeID both comparisons give Nothing, which If treats as not
            ' True, so the Else message is returned.
            If twoFactorTypeID = DAL.Constants.Enums.TwoFactorType.AuthenticatorApp Then
                Dim twoFactorSecretKey As String = GetTwoFactorSecretKey(dbUserID)
                If twoFactorSecretKey Is Nothing Then Return New JobHelperResult(genericErrorMessage)
                Dim twoFactorAuthenticator As New Google.Authenticator.TwoFactorAuthenticator()
                ' Spaces are removed first, so "123 456" is checked as "123456".
                ' twoFactorAccessCode must not be Nothing here because Replace is called on it,
                ' and False again means the key is not Base32.
                Dim isValid As Boolean = twoFactorAuthenticator.ValidateTwoFactorPIN(twoFactorSecretKey, twoFactorAccessCode.Replace(" ", ""), False)
                If Not isValid Then Return New JobHelperResult("The Authenticator Access Code is incorrect")
            ElseIf twoFactorTypeID = DAL.Constants.Enums.TwoFactorType.Email Then
                Dim itemDBUser = RENNONOR.DataLayer.DBUser.Get(dbUserID)
                If Not itemDBUser.Success Then Return New JobHelperResult(itemDBUser.UserErrorMessage(genericErrorMessage))
                ' The user must exist as a single row before the code is checked.
                If Not itemDBUser.IsSingleRow Then Return New JobHelperResult(itemDBUser.SingleRowUserDataErrorMessage(genericErrorMessage))

                ' Whether the code is accepted rests entirely on this procedure's success;
                ' dbUserID is passed as both the first and the last argument.
                Dim resultDBUser_TwoFactorAccessCode As Framework.ProcResult = RENNONOR.DataLayer.DBUser_TwoFactorAccessCode.Execute(dbUserID, twoFactorAccessCode, dbUserID)
                If Not resultDBUser_TwoFactorAccessCode.Success Then Return New JobHelperResult(resultDBUser_TwoFactorAccessCode.UserErrorMessage(genericErrorMessage))
            Else
                Return New JobHelperResult("Two Factor Authentication could not be validated, please select a Two Factor Autentication Type")
            End If

            Return New JobHelperResult()
        End Function

        ''' <summary>
        ''' Returns Nothing for a missing id or a failed read, and otherwise the stored key, which
        ''' may itself be Nothing. A successful read is assumed to have at least one row.
        ''' </summary>
        Private Shared Function GetTwoFactorSecretKey(dbUserID As Integer?) As String
            If Not dbUserID.HasValue Then Return Nothing
            Dim itemDBUser = RENNONOR.DataLayer.DBUser.Get(dbUserID)
            If Not itemDBUser.Success Then Return Nothing
            Return itemDBUser.Data.Rows(0).Field(Of String)(Silos.DBUser.Fields.TWOFACTORSECRETKEY)
        End Function

        ''' <summary>
        ''' This method sends the temporary password email.
        ''' </summary>
        Public Shared Function SendEmail_TemporaryPassword(compositeUserName As String, displayName As String, emailAddress As String, temporaryPassword As String, AddInfo As Action(Of String, Boolean)) As JobHelperResult
            ' Emails the user's composite name and temporary password as HTML. The info message is
            ' logged only after the send succeeds, and a send failure returns the sender's own
            ' result unchanged.
            Dim eh As New EmailHelper
            eh.Subject = "Your " & RENNONOR.AppDisplayName & " login details"
            eh.Body = "<p><font face='Arial' size='2'>" & String.Format("Please log in to <b>{0}</b> with your username and this temporary password. You will be required to change your password on first login.</p>", RENNONOR.AppDisplayName) &
                              "<p>Your login details are:</p><ul>" &
                              String.Format("<li>Username: {0}</li>", compositeUserName) &
                              String.Format("<li>Password: {0}</li>", temporaryPassword) &
                              "</ul></font>"

            eh.AddRecipient(emailAddress, displayName)
            Dim sendResult = eh.Send()
            If sendResult.IsCriticalError Then Return sendResult

            AddInfo($"The temporary password for user {compositeUserName} has been emailed to {emailAddress}", False)
            Return New JobHelperResult()
        End Function

        ''' <summary>
        ''' This method sends the Two Factor Authentication setup email.
        ''' </summary>
        Public Shared Function SendEmail_TwoFactorAuthenicatorApp(dbUserID As Integer?) As JobHelperResult
            ' Emails the QR code and manual key for authenticator setup, then records the email as
            ' sent. The user row and the config row must each exist as exactly one row, or an
            ' error result built with genericErrorMessage is returned.
            Dim genericErrorMessage As String = $"{ AN_ERROR_OCCURRED_WHILE } requesting a Two Factor Authenticator App setup email"
            Dim userErrorMessage As String = "Your Two Factor Authenticator App setup email could not be sent"

            'Get User Details
            Dim itemDBUser = RENNONOR.DataLayer.DBUser.Get(dbUserID)
            If Not itemDBUser.Success Then Return New JobHelperResult(itemDBUser.UserErrorMessage(), Nothing, False, Nothing, genericErrorMessage)
            If Not itemDBUser.IsSingleRow Then Return New JobHelperResult(itemDBUser.SingleRowDataErrorMessage, Nothing, False, Nothing, genericErrorMessage)
            ' The user row gives the address and greeting, but the QR label comes from a second
            ' DBUser read inside GetTwoFactorSetup.
            Dim userName As String = itemDBUser.Data.Rows(0).Field(Of String)(Silos.DBUser.Fields.COMPOSITEUSERNAME)
            Dim displayName As String = itemDBUser.Data.Rows(0).Field(Of String)(Silos.DBUser.Fields.DISPLAYNAME)
            Dim emailAddress As String = itemDBUser.Data.Rows(0).Field(Of String)(Silos.DBUser.Fields.EMAILADDRESS)
            Dim isWebUser As Boolean = itemDBUser.Data.Rows(0).Field(Of Boolean)(Silos.DBUser.Fields.ISWEBUSER)

            'Get Config Details
            Dim itemConfig = RENNONOR.DataLayer.Config.Get
            If Not itemConfig.Success Then Return New JobHelperResult(itemConfig.UserErrorMessage(), Nothing, False, Nothing, genericErrorMessage)
            If Not itemConfig.IsSingleRow Then Return New JobHelperResult(itemConfig.SingleRowDataErrorMessage, Nothing, False, Nothing, genericErrorMessage)
            Dim appName As String = RENNONOR.AppDisplayName

            'Get Two Factor Auth Setup Info
            'QRCode configured using SecurityHelper.GetTwoFactorSetup
            Dim twoFactorSetupInfo As SecurityHelper.TwoFactorSetupInfo = SecurityHelper.GetTwoFactorSetup(dbUserID)
            ' Any setup error, including a missing secret key, stops the email from being sent.
            If twoFactorSetupInfo.ErrorMessage IsNot Nothing Then Return New JobHelperResult(twoFactorSetupInfo.ErrorMessage)

            'Sent the QR code email
            Dim eh As New EmailHelper
            eh.Subject = $"{appName} Two Factor Authentication Setup"
            eh.Body = "<p><font face='Arial' size='2'>" & String.Format("<p>{0},</p>", displayName) &
                              String.Format("<p>Two factor authentication has been enabled on your {0} account.</p>", appName) &
                              String.Format("<p>You can set this up by opening your chosen authenticator app (e.g. {0}) and adding a new account using the attached QR code.</p>", RENNONOR.AuthenticatorAppName) &
                              "<p>If you are unable to scan the QR code, you can copy and paste the code below:</p>" &
                              String.Format("<p>{0}</p>", twoFactorSetupInfo.ManualEntryKey) &
                              "</font>"
            ' The QR image goes as an attachment named QR.png, and the manual key is in the body
            ' for users who cannot scan it.
            eh.AddAttachment("QR.png", twoFactorSetupInfo.QRCode)
            eh.AddRecipient(emailAddress, displayName)
            Dim sendResult As JobHelperResult = eh.Send()
            If sendResult.IsCriticalError Then Return New JobHelperResult(sendResult, genericErrorMessage)
            ' The sent flag is written only after a successful send, so a failed send leaves the
            ' user still marked as pending.
            Dim resultDBUser_TwoFactorAuthenticatorEmailSent = RENNONOR.DataLayer.DBUser_TwoFactorAuthenticatorEmailSent.Execute(dbUserID)
            If Not resultDBUser_TwoFactorAuthenticatorEmailSent.Success Then Return New JobHelperResult(resultDBUser_TwoFactorAuthenticatorEmailSent.ExtendedErrorMessage)
            Return New JobHelperResult()

        End Function

        ''' <summary>
        ''' This method sends the access code email.
        ''' </summary>
        Public Shared Function SendEmail_TwoFactorAccessCodeRequest(dbUserID As Integer?) As JobHelperResult
            ' Asks the database to issue an access code, then emails the code held on the user
            ' row, together with the configured expiry in minutes.
            Dim genericErrorMessage = $"{ AN_ERROR_OCCURRED_WHILE } requesting an access code"
            Dim userErrorMessage = "Your access code could not be sent"

            'Get Two Factor Acesss Code Email Settings
            Dim result = RENNONOR.DataLayer.DBUser_TwoFactorAccessCodeRequest.Execute(dbUserID)
            ' The user row is read only after this procedure succeeds, so the code emailed is
            ' whatever TWOFACTORACCESSCODE holds once the procedure has run.
            If Not result.Success Then Return New JobHelperResult(result, genericErrorMessage, userErrorMessage)

            'Get User Details
            Dim itemDBUser = RENNONOR.DataLayer.DBUser.Get(dbUserID)
            If Not itemDBUser.Success Then Return New JobHelperResult(itemDBUser, False, False, genericErrorMessage)
            If Not itemDBUser.IsSingleRow Then Return New JobHelperResult(itemDBUser, True, False, genericErrorMessage)
            Dim isWebUser As Boolean = itemDBUser.Data.Rows(0).Field(Of Boolean)(Silos.DBUser.Fields.ISWEBUSER)
            Dim displayName As String = itemDBUser.Data.Rows(0).Field(Of String)(Silos.DBUser.Fields.DISPLAYNAME)
            Dim emailAddress As String = itemDBUser.Data.Rows(0).Field(Of String)(Silos.DBUser.Fields.EMAILADDRESS)
            Dim twoFactorAccessCode As String = itemDBUser.Data.Rows(0).Field(Of String)(Silos.DBUser.Fields.TWOFACTORACCESSCODE)

            'Get Config Details
            Dim itemConfig = RENNONOR.DataLayer.Config.Get
            If Not itemConfig.Success Then Return New JobHelperResult(itemConfig, False, False, genericErrorMessage)
            If Not itemConfig.IsSingleRow Then Return New JobHelperResult(itemConfig, True, False, genericErrorMessage)
            ' If the config value is Nothing, String.Format prints it as empty and the sentence
            ' reads "expire in  minutes".
            Dim twoFactorAccessCodeExpiryMins As Integer? = itemConfig.Data.Rows(0).Field(Of Integer?)(Silos.Config.Fields.TWOFACTORACCESSCODEEXPIRYMINS)
            Dim appName As String = RENNONOR.AppDisplayName

            'Sent the access code email
            Dim eh As New EmailHelper
            eh.Subject = $"{appName} Access Code"
            eh.Body = "<p><font face='Arial' size='2'>" & String.Format("<p>{0},</p>", displayName) &
                              "<p>Please log in using the following access code:</p>" &
                              String.Format("<p><font face='Arial' size='4'><b>{0}</b></font></p>", twoFactorAccessCode) &
                              String.Format("<p>This code will expire in {0} minutes.</p>", twoFactorAccessCodeExpiryMins) &
                              "</font>"
            eh.AddRecipient(emailAddress, displayName)
            Dim sendResult As JobHelperResult = eh.Send()
            If sendResult.IsCriticalError Then Return New JobHelperResult(sendResult, genericErrorMessage)
            Return New JobHelperResult()
        End Function

        ''' <summary>
        ''' Tells the user their account was made inactive and asks them to contact their
        ''' administrator. The info message is logged only after a successful send, and a send
        ''' failure returns the sender's result.
        ''' </summary>
        Public Shared Function SendEmail_UnauthorisedUserAlert(displayName As String, emailAddress As String, userName As String, AddInfo As Action(Of String, Boolean)) As JobHelperResult
            Dim jr As JobHelperResult

            Dim eh As New EmailHelper()
            eh.Subject = $"Your {RENNONOR.AppDisplayName} account has been made inactive"
            eh.Body = "<p><font face='Arial' size='2'>" & String.Format("<p>{0},</p>", displayName) &
                               String.Format("<p>Your {0} account has been made inactive due to unusual activity.</p>", RENNONOR.AppDisplayName) &
                               "<p>Please contact your administrator to reactivate your account.</p><p>Thanks,</p>" &
                               String.Format("<p>The {0} team</p>", RENNONOR.AppDisplayName) &
                              "</font>"
            eh.AddRecipient(emailAddress, displayName)
            jr = eh.Send()
            If jr.IsCriticalError Then Return jr

            AddInfo($"The unauthorised account notification email for user {userName} has been emailed to {emailAddress}", False)
            Return New JobHelperResult()
        End Function


        ''' <summary>
        ''' Builds an HTML report of the unauthorised sessions and the user's authorised sessions
        ''' and sends it to RENNONOR.AlertEmailAddress. The sender's result is returned directly.
        ''' Both tables must be non-Nothing, because their row counts are read unconditionally.
        ''' </summary>
        Public Shared Function SendEmail_UnauthorisedAdminAlert(userName As String, unauthorisedSessionData As DataTable, loginSessionData As DataTable) As JobHelperResult
            Dim sb As New StringBuilder()
            sb.Append("<p>The following account has been unauthorised due to unusual activity, i.e. accessing SQL Server Database not via " & RENNONOR.AppDisplayName & ":</p>" &
                       "<ul>" &
                      String.Format(vbTab & "<li>Username: {0}</li>", userName) &
                       "</ul>" &
                      String.Format("<p style=""font-size:8pt;font-weight:700;"">{0} Unauthorised Non-{1} Session(s)</p>", unauthorisedSessionData.Rows.Count, RENNONOR.AppDisplayName) &
                       "<table style=""font-size:8pt; font-family:Arial; border-spacing:20px;"">" &
                       vbTab & "<tr>" &
                       vbTab & vbTab & "<th style=""text-align: left"">App</th>" &
                       vbTab & vbTab & "<th style=""text-align: left"">Machine</th>" &
                       vbTab & vbTab & "<th style=""text-align: left"">Login Date/Time</th>" &
                       vbTab & vbTab & "<th style=""text-align: left"">SessionID</th>" &
                       vbTab & vbTab & "<th style=""text-align: left"">ProcessID</th>" &
                       vbTab & "</tr>")
            For Each r As DataRow In unauthorisedSessionData.Rows
                sb.Append("<tr>" &
                          String.Format("<td>{0}</td>", r.Field(Of String)(Silos.UnauthorisedSession.Fields.APPNAME)) &
                          String.Format("<td>{0}</td>", r.Field(Of String)(Silos.UnauthorisedSession.Fields.MACHINENAME)) &
                          String.Format("<td>{0}</td>", r.Field(Of DateTime?)(Silos.UnauthorisedSession.Fields.LOGINDATETIME)) &
                          String.Format("<td>{0}</td>", r.Field(Of Short?)(Silos.UnauthorisedSession.Fields.SQLSESSIONID)) &
                          String.Format("<td>{0}</td>", r.Field(Of Integer?)(Silos.UnauthorisedSession.Fields.PROCESSID)) &
                          "</tr>")
            Next
            sb.Append("</table>")
            sb.Append("<br>")

            ' The authorised-session count is always shown, but its table is only added when there
            ' is at least one row.
            sb.Append($"<p style=""font-size:8pt;font-weight:700;"">{loginSessionData.Rows.Count} Authorised {RENNONOR.AppDisplayName} Session(s)</p>")
            If GeneralHelpers.IsNotEmpty(loginSessionData) Then
                sb.Append("<table style=""font-size:8pt; font-family:Arial; border-spacing:20px;"">" &
                          vbTab & "<tr>" &
                          vbTab & vbTab & "<th style=""text-align: left"">SessionID</th>" &
                          vbTab & vbTab & "<th style=""text-align: left"">ProcessID</th>" &
                          vbTab & vbTab & "<th style=""text-align: left"">Login Date/Time</th>" &
                          vbTab & "</tr>")
                For Each r As DataRow In loginSessionData.Rows
                    sb.Append("<tr>" &
                              String.Format("<td>{0}</td>", r.Field(Of Integer?)(Silos.LoginSession.Fields.SESSIONID)) &
                              String.Format("<td>{0}</td>", r.Field(Of Integer?)(Silos.LoginSession.Fields.PROCESSID)) &
                              String.Format("<td>{0}</td>", r.Field(Of DateTime?)(Silos.LoginSession.Fields.ADDEDDATETIME)) &
                              "</tr>")
                Next
                sb.Append("</table>")
            End If

            'SEND EMAIL
            Dim eh As New EmailHelper
            eh.Subject = $"Unauthorised due to unusual activity - {userName}"
            eh.Body = sb.ToString
            ' Only the alert address is given here, with no display name.
            eh.AddRecipient(RENNONOR.AlertEmailAddress)
            Return eh.Send()
        End Function

        ''' <summary>
        ''' Wraps a name in square brackets and doubles every closing bracket, so "a]b" becomes
        ''' "[a]]b]". Nothing becomes "[]".
        ''' </summary>
        Private Shared Function SqlIdentifier(name As String) As String
            Return "[" & If(name, "").Replace("]", "]]") & "]"
        End Function

        ''' <summary>
        ''' Doubles every single quote so the value can sit inside N'...': "O'Brien" becomes
        ''' "O''Brien". Nothing becomes an empty string.
        ''' </summary>
        Private Shared Function SqlLiteral(value As String) As String
            Return If(value, "").Replace("'", "''")
        End Function

    End Class

End Namespace
