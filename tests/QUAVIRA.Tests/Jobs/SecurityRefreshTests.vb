Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Jobs
Imports EventStatus = QUAVIRA.Common.DAL.Constants.Enums.EventStatus

Namespace Jobs

    ''' <summary>
    ''' The Security Refresh job (JobID 674) run by JobManager as the seeded administrator, through the
    ''' SQL Server stand-in and the database (both started by ./start --services).
    ''' </summary>
    <Collection("RENNONOR.DataLayer")>
    Public Class SecurityRefreshTests

        <Fact>
        Public Sub ANewRoleAndItsNewUserGetTheirLogins()
            ' Each test puts a fresh AppDBService in the shared RENNONOR.DataLayer and opens it as
            ' the admin login. The assertion's message carries the connection error when opening
            ' fails.
            RENNONOR.DataLayer = New AppDBService()
            Assert.True(RENNONOR.DataLayer.OpenConn("sqlserver.example", "QUAVIRA", RENNONOR.AppNamespace & "_admin", "Quavira-Admin-1"), RENNONOR.DataLayer.DBConnection.ConnectionError)
            Try
                ' Eight hex characters of a GUID give a name unique to this run, for example
                ' "Test3f9a1c2b". The role, the user and the logins derived from them then clash
                ' with nothing left by earlier runs.
                Dim name As String = "Test" & Guid.NewGuid().ToString("N").Substring(0, 8)
                ' Saving with Nothing as the ID creates a new role. Its ReturnValue is the role ID
                ' that the user below is saved with.
                Dim role = RENNONOR.DataLayer.DBUserRole.Save(Nothing, name, 1, False, True)
                Assert.True(role.Success, role.ExtendedErrorMessage)
                ' The user is saved active and in the new role, so the refresh has one new role
                ' and one new user to act on.
                Dim user = RENNONOR.DataLayer.DBUser.Save(Nothing, name, $"{name}@quavira.example", True, Nothing, Nothing, name, role.ReturnValue, False, Nothing, False)
                Assert.True(user.Success, user.ExtendedErrorMessage)

                ' The refresh is run by its job ID through JobManager, as the service would run
                ' it.
                Dim result = JobManager.Execute(jobID:=674)

                Assert.True(result.Result = EventStatus.Completed, result.NotesText)
                ' Both the database role (namespace, "_Role_", name) and the login (namespace,
                ' "_", name) must exist afterwards. IsSingleRow requires exactly one match for
                ' each.
                Dim sqlRole = RENNONOR.DataLayer.ExecuteSqlSelect($"SELECT name FROM sys.database_principals WHERE name = N'{RENNONOR.AppNamespace}_Role_{name}'")
                Assert.True(sqlRole.IsSingleRow, sqlRole.ExtendedErrorMessage)
                Dim login = RENNONOR.DataLayer.ExecuteSqlSelect($"SELECT name FROM sys.sql_logins WHERE name = N'{RENNONOR.AppNamespace}_{name}'")
                Assert.True(login.IsSingleRow, login.ExtendedErrorMessage)
            Finally
                ' The connection is closed whether or not an assertion failed. The role, user and
                ' login made here are not removed.
                RENNONOR.DataLayer.CloseConn()
            End Try
        End Sub

        <Fact>
        Public Sub AnInactiveUsersDatabaseUserIsDroppedOnceAndItsLoginLeftDoesNotAbortLaterRefreshes()
            RENNONOR.DataLayer = New AppDBService()
            Assert.True(RENNONOR.DataLayer.OpenConn("sqlserver.example", "QUAVIRA", RENNONOR.AppNamespace & "_admin", "Quavira-Admin-1"), RENNONOR.DataLayer.DBConnection.ConnectionError)
            ' The name is set before Try so that Finally can drop the login even when an assertion
            ' inside fails.
            Dim name As String = "Test" & Guid.NewGuid().ToString("N").Substring(0, 8)
            Try
                Dim role = RENNONOR.DataLayer.DBUserRole.Save(Nothing, name, 1, False, True)
                Dim user = RENNONOR.DataLayer.DBUser.Save(Nothing, name, $"{name}@quavira.example", True, Nothing, Nothing, name, role.ReturnValue, False, Nothing, False)
                Assert.True(user.Success, user.ExtendedErrorMessage)
                ' The first refresh gives the still active user its login and database user.
                Assert.True(JobManager.Execute(jobID:=674).Result = EventStatus.Completed)
                ' The same user is saved again, by its ID, with the active flag now False.
                user = RENNONOR.DataLayer.DBUser.Save(user.ReturnValue, name, $"{name}@quavira.example", False, Nothing, Nothing, name, role.ReturnValue, False, Nothing, False)
                Assert.True(user.Success, user.ExtendedErrorMessage)

                ' The second refresh must complete and log the drop of the now inactive user's
                ' database user.
                Dim result = JobManager.Execute(jobID:=674)

                Assert.True(result.Result = EventStatus.Completed, result.NotesText)
                Assert.Contains($"Dropped inactive SQL User '{name}'", result.NotesText)
                ' A third refresh must still complete, with the login left in place, and must not
                ' log the same drop again.
                result = JobManager.Execute(jobID:=674)
                Assert.True(result.Result = EventStatus.Completed, result.NotesText)
                Assert.DoesNotContain($"Dropped inactive SQL User '{name}'", result.NotesText)
            Finally
                ' The login is dropped directly because the refresh leaves it. The command's
                ' result is not checked.
                RENNONOR.DataLayer.ExecuteSqlCommand($"DROP LOGIN [{RENNONOR.AppNamespace}_{name}]")
                RENNONOR.DataLayer.CloseConn()
            End Try
        End Sub

        <Fact>
        Public Sub ALoginMadeByTheProgramKeepsItsRightsWhenItsRoleMembershipIsDropped()
            RENNONOR.DataLayer = New AppDBService()
            Assert.True(RENNONOR.DataLayer.OpenConn("sqlserver.example", "QUAVIRA", RENNONOR.AppNamespace & "_admin", "Quavira-Admin-1"), RENNONOR.DataLayer.DBConnection.ConnectionError)
            Dim name As String = "Test" & Guid.NewGuid().ToString("N").Substring(0, 8)
            ' A second data layer, kept apart from the admin one, is used to connect as the new
            ' login itself.
            Dim asUser As New AppDBService()
            ' The user is saved in role 1 before Try so that Finally can read its ID. A failed
            ' save is reported by the first assertion inside Try, and the cleanup still runs.
            Dim user = RENNONOR.DataLayer.DBUser.Save(Nothing, name, $"{name}@quavira.example", True, Nothing, Nothing, name, 1, False, Nothing, False)
            Try
                Assert.True(user.Success, user.ExtendedErrorMessage)
                ' Processing the user with a password gives it a login the test can connect with.
                ' Only a critical error fails the check.
                Assert.False(SecurityHelper.ProcessUser(user.ReturnValue, RENNONOR.DataLayer, True, "Test-Pass-1").IsCriticalError)
                ' All role memberships are added and rights revoked and granted again, as the
                ' refresh does before it drops memberships.
                Assert.True(RENNONOR.DataLayer.SQLRoleMember_AddAll.Execute().Success)
                Assert.True(RENNONOR.DataLayer.RevokeAndGrant.Execute().Success)
                ' What the refresh's "Dropping all Role Memberships" does to this login alone
                Assert.True(RENNONOR.DataLayer.ExecuteSqlCommand($"ALTER ROLE [{RENNONOR.AppNamespace}_Role_Admin] DROP MEMBER [{RENNONOR.AppNamespace}_{name}]").Success)

                ' The connection is made as the program-made login, using the password given to
                ' ProcessUser.
                Assert.True(asUser.OpenConn("sqlserver.example", "QUAVIRA", RENNONOR.AppNamespace & "_" & name, "Test-Pass-1"), asUser.DBConnection.ConnectionError)
                ' This read stands for the refresh's next step. Its success shows the login still
                ' has the rights it needs after losing its Role_Admin membership.
                Dim nextStep = asUser.DBUserRole_InvalidSQLRole.Get()

                Assert.True(nextStep.Success, nextStep.ExtendedErrorMessage)
            Finally
                ' The new login's own connection is closed first, so its database user and login
                ' can be dropped.
                asUser.CloseConn()
                RENNONOR.DataLayer.ExecuteSqlCommand($"DROP USER [{name}]")
                RENNONOR.DataLayer.ExecuteSqlCommand($"DROP LOGIN [{RENNONOR.AppNamespace}_{name}]")
                ' The program's user is saved again with the active flag False. The user, role and
                ' login then no longer count as active.
                RENNONOR.DataLayer.DBUser.Save(user.ReturnValue, name, $"{name}@quavira.example", False, Nothing, Nothing, name, 1, False, Nothing, False)
                RENNONOR.DataLayer.CloseConn()
            End Try
        End Sub

    End Class

End Namespace
