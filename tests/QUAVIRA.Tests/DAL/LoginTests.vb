Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.Helpers
Imports Silos = QUAVIRA.Common.DAL.Silos

''' <summary>
''' The data calls of MainForm.PerformLogin, in its order, as the seeded administrator, through the
''' SQL Server stand-in and the database (both started by ./start --services).
''' </summary>
<Collection("RENNONOR.DataLayer")>
Public Class LoginTests

    ''' <summary>
    ''' The database login is RENNONOR.AppNamespace &amp; "_" &amp; USER_NAME, while the data calls
    ''' use the bare USER_NAME. The same password serves both the database login and the
    ''' application's password check.
    ''' </summary>
    Private Const SERVER As String = "sqlserver.example"
    Private Const USER_NAME As String = "admin"
    Private Const PASSWORD As String = "Quavira-Admin-1"

    <Fact>
    Public Sub TheAdministratorLogsIn()
        RENNONOR.DataLayer = New AppDBService()
        Assert.True(RENNONOR.DataLayer.OpenConn(SERVER, "QUAVIRA", RENNONOR.AppNamespace & "_" & USER_NAME, PASSWORD), RENNONOR.DataLayer.DBConnection.ConnectionError)
        Try
            ' Each step below feeds the next from this one row, the user's ID and role ID, in the
            ' order the sign-in takes them.
            Dim dbUser = RENNONOR.DataLayer.DBUser_ByUserName.Get(USER_NAME)
            Assert.True(dbUser.IsSingleRow, dbUser.ExtendedErrorMessage)
            Dim row = dbUser.Data.Rows(0)
            ' The seeded administrator must be flagged as a Windows user.
            Assert.True(row.Field(Of Boolean)(Silos.DBUser_ByUserName.Fields.ISWINDOWSUSER))

            ' The application password check takes the user ID from the row and the same password
            ' that opened the connection; its third argument is Nothing.
            Dim passwordCheck = RENNONOR.DataLayer.DBUser_CheckPassword.Execute(row.Field(Of Integer?)(Silos.DBUser_ByUserName.Fields.DBUSERID), PASSWORD, Nothing)
            Assert.True(passwordCheck.Success, passwordCheck.ExtendedErrorMessage)

            Dim permissions = RENNONOR.DataLayer.Permissions.Get(row.Field(Of Integer?)(Silos.DBUser_ByUserName.Fields.USERROLEID))
            ' The role must grant at least one permission. An empty result with Success still
            ' fails this check.
            Assert.True(permissions.Success AndAlso Not permissions.IsEmpty, permissions.ExtendedErrorMessage)

            Dim forcedLogOut = RENNONOR.DataLayer.DBUser_ForcedLogOut.Get(row.Field(Of Integer?)(Silos.DBUser_ByUserName.Fields.DBUSERID))
            Assert.True(forcedLogOut.IsSingleRow, forcedLogOut.ExtendedErrorMessage)
            ' The forced-log-out read must return one row, and in the seeded database its
            ' deployment flag is off.
            Assert.False(forcedLogOut.Data.Rows(0).Field(Of Boolean)(Silos.DBUser_ForcedLogOut.Fields.ISDEPLOYMENTINPROGRESS))

            Dim config = RENNONOR.DataLayer.Config.Get(Nothing)
            ' Config must be a single row whose DatabaseID is set, not DBNull.
            Assert.True(config.IsSingleRow AndAlso config.Data.Rows(0)(Silos.Config.Fields.DATABASEID) IsNot DBNull.Value, config.ExtendedErrorMessage)
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub AWrongPasswordIsAValidationTheUserSees()
        RENNONOR.DataLayer = New AppDBService()
        Assert.True(RENNONOR.DataLayer.OpenConn(SERVER, "QUAVIRA", RENNONOR.AppNamespace & "_" & USER_NAME, PASSWORD), RENNONOR.DataLayer.DBConnection.ConnectionError)
        Try
            Dim dbUserID = RENNONOR.DataLayer.DBUser_ByUserName.Get(USER_NAME).Data.Rows(0).Field(Of Integer?)(Silos.DBUser_ByUserName.Fields.DBUSERID)

            ' The connection is open and the user exists, so only the password is wrong here.
            Dim passwordCheck = RENNONOR.DataLayer.DBUser_CheckPassword.Execute(dbUserID, "not the password", Nothing)

            Assert.False(passwordCheck.Success)
            ' A wrong password is a validation error whose user-facing message names the problem,
            ' not a connection or system failure.
            Assert.Equal(Constants.Enums.ErrorType.SQLValidation, passwordCheck.ErrorTypeID)
            Assert.Contains("password is incorrect", passwordCheck.UserErrorMessage())
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub AWrongDatabasePasswordDoesNotOpen()
        RENNONOR.DataLayer = New AppDBService()
        ' A rejected database login makes OpenConn return False and leaves no open connection
        ' behind.
        Assert.False(RENNONOR.DataLayer.OpenConn(SERVER, "QUAVIRA", RENNONOR.AppNamespace & "_" & USER_NAME, "not the password"))
        Assert.False(RENNONOR.DataLayer.DBConnection.IsOpen)
    End Sub

    <Fact>
    Public Sub ASecondOpenClosesTheFirstConnection()
        ' Uses a Connection directly, not through the shared data layer, and the Using disposes it
        ' at the end.
        Using connection As New Common.DAL.Framework.Connection()
            Assert.True(connection.OpenConn(SERVER, "QUAVIRA", RENNONOR.AppNamespace & "_" & USER_NAME, PASSWORD), connection.ConnectionError)
            ' Keeps the first underlying connection, so after the second OpenConn on the same
            ' object it can be checked that the first was closed and not left open.
            Dim first = connection.Conn

            Assert.True(connection.OpenConn(SERVER, "QUAVIRA", RENNONOR.AppNamespace & "_" & USER_NAME, PASSWORD), connection.ConnectionError)

            Assert.Equal(ConnectionState.Closed, first.State)
        End Using
    End Sub

    <Fact>
    Public Sub AnAdministratorResetsAUsersPasswordFromTheUsersList()
        RENNONOR.DataLayer = New AppDBService()
        Assert.True(RENNONOR.DataLayer.OpenConn(SERVER, "QUAVIRA", RENNONOR.AppNamespace & "_" & USER_NAME, PASSWORD), RENNONOR.DataLayer.DBConnection.ConnectionError)
        Try
            ' Takes eight hex characters of a new GUID, so each run creates a user no earlier run
            ' used.
            Dim name As String = "Test" & Guid.NewGuid().ToString("N").Substring(0, 8)
            ' The same name serves as the user name, the e-mail local part and one more field.
            ' ReturnValue is the new user's ID, used by the reset below.
            Dim user = RENNONOR.DataLayer.DBUser.Save(Nothing, name, $"{name}@quavira.example", True, Nothing, Nothing, name, 1, False, Nothing, False)
            Assert.True(user.Success, user.ExtendedErrorMessage)

            Dim reset = RENNONOR.DataLayer.DBUser_PasswordResetRequest.Execute(user.ReturnValue)

            Assert.True(reset.Success, reset.ExtendedErrorMessage)
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

    <Fact>
    Public Sub AnUnauthorisedUserShowsLockedInTheUsersList()
        RENNONOR.DataLayer = New AppDBService()
        Assert.True(RENNONOR.DataLayer.OpenConn(SERVER, "QUAVIRA", RENNONOR.AppNamespace & "_" & USER_NAME, PASSWORD), RENNONOR.DataLayer.DBConnection.ConnectionError)
        Try
            Dim name As String = "Test" & Guid.NewGuid().ToString("N").Substring(0, 8)
            Dim user = RENNONOR.DataLayer.DBUser.Save(Nothing, name, $"{name}@quavira.example", True, Nothing, Nothing, name, 1, False, Nothing, False)
            Assert.True(user.Success, user.ExtendedErrorMessage)
            ' Marks the new user unauthorised. The list, filtered on the unique name, must then
            ' hold that one user shown as fully locked.
            Assert.True(RENNONOR.DataLayer.DBUser_Unauthorised.Execute(user.ReturnValue).Success)

            Dim list = RENNONOR.DataLayer.DBUser_List.Get(name)

            Assert.True(list.GetSingleValue(Of Boolean)(Silos.DBUser_List.Fields.ISALLLOCKED))
        Finally
            RENNONOR.DataLayer.CloseConn()
        End Try
    End Sub

End Class
