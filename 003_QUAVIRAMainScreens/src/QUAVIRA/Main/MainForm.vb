' Hosts the application's main window: the constructor wires shared callbacks and handlers, OnLoad
' runs the login sequence, and a recurring timer then watches the session. PerformLogin loops
' through the instance or full login dialogs, the web-service and two-factor checks and the
' database user checks until a connection stays open. PostLoginProcess then loads the Config
' values that RunTimer, PowerModeChanged and LogUserActivity read. RunTimer compares the login
' time and RENNONOR.LastActivityDateTime, which LogUserActivity refreshes, against those limits
' and ends the session through PerformLogOut. Screen aborts and unhandled exceptions are logged
' and shown; critical ones can be emailed and are followed by a restart, and MenuItemSelected maps
' menu keys to screens.
Imports QUAVIRA.Main.Screens
Imports System.Reflection
Imports System.Threading
Imports CloudStreet.Reporting
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace Global.QUAVIRA.Main
    Partial Public Class MainForm

        Inherits CloudStreet.WinForms.Base.MainForm

#Region " Constants "

        ''' <summary>
        ''' Matched as a substring of exception messages in ScreenCriticalError and
        ''' LogUnhandledException. A match there means the error is rethrown, or all screens are
        ''' closed and the application exits, instead of being handled for a single screen.
        ''' </summary>
        Protected Const WINDOW_HANDLE_ERROR_MESSAGE As String = "Error creating window handle"
        ''' <summary>
        ''' Compared against Exception.Message text, not the exception type, so only a message
        ''' containing this exact text counts as out of memory. In LogUnhandledException a match
        ''' also stops the automatic restart of a new instance.
        ''' </summary>
        Protected Const OUT_OF_MEMORY_ERROR_MESSAGE As String = "System.OutOfMemoryException"

#End Region

#Region " Constructor "

        ''' <summary>
        ''' Order matters here: shared settings are set before the designer code runs, and every
        ''' callback and event handler is registered in the constructor, which runs before OnLoad
        ''' starts PerformLogin.
        ''' </summary>
        Public Sub New()
            ' Must run first; later lines read RENNONOR and WFSV settings.
            CustomSV.InitialiseRENNONOR(False)
            ' Falls back to black when no colour has been persisted. PostLoginProcess saves the
            ' Config colour into this setting, so from the second start on the window opens in
            ' that colour before anyone logs in.
            MAINFORMSV.ApplicationColor = If(WFSV.PersistentSettings.LastApplicationBackColor, Color.Black)
            MAINFORMSV.ForeColor = Color.White
            WFSV.AppTitle = RENNONOR.AppDisplayName
            ' Captured on the thread that constructs the form. HandleDALIsMaxRows compares the
            ' calling thread against it, so the large-result warning only appears for calls made
            ' on this thread.
            WFSV.MainThreadId = Environment.CurrentManagedThreadId
            RENNONOR.AssemblyName = Assembly.GetExecutingAssembly().GetName().Name
            ' The base layout and setup run first, then this class's designer code; both must
            ' finish before the control properties below are set.
            MyBase.InitializeComponent()
            MyBase.SetupScreen()
            InitializeComponent()
            LogoPictureBox.BackColor = Color.White
            LogoPictureBox.SizeMode = PictureBoxSizeMode.Zoom
            LogoPictureBox.Padding = New Padding(0)
            Icon = My.Resources.WindowsApplicationIcon
            DialogIcon = Icon
            With My.Application.Info.Version
                ' The version text comes from VersionHelper, and the same string goes into the
                ' body of the critical error email built in LogUnhandledException.
                VersionToolStripLabel.Text = $"Version {VersionHelper.GetAssemblyVersionAsString()}"
            End With
            ' The timer's Elapsed event drives RunTimer. RunTimer disables the timer for the
            ' length of each cycle, re-enables it in a Finally, and pushes UI work through Invoke.
            AddHandler statusBarTimer.Elapsed, AddressOf RunTimer
            ' PowerModeChanged is a static SystemEvents event, so this subscription stays for the
            ' life of the process. Depending on which Config limit is set, the handler logs out on
            ' suspend or reruns the timer on resume.
            AddHandler Microsoft.Win32.SystemEvents.PowerModeChanged, AddressOf PowerModeChanged
            ' Both menus share one handler that only reads e.MenuItem, so the same key raised from
            ' either menu opens the same screen.
            AddHandler LeftMenu.MenuItemSelected, AddressOf MenuItemSelected
            AddHandler TopMenu.MenuItemSelected, AddressOf MenuItemSelected
            ' The data layer and the reporting layer call these delegates instead of the form.
            ' Each Show/Hide pair below forwards to the MousePointerHelper method of the same
            ' name.
            RENNONOR.ShowDALHourGlass = AddressOf ShowDALHourGlass
            RENNONOR.HideDALHourGlass = AddressOf HideDALHourGlass
            RENNONOR.ShowProcessHourGlass = AddressOf ShowProcessHourGlass
            RENNONOR.HideProcessHourGlass = AddressOf HideProcessHourGlass
            RENNONOR.ShowEmailHourGlass = AddressOf ShowEmailHourGlass
            RENNONOR.HideEmailHourGlass = AddressOf HideEmailHourGlass
            ' HandleError shows a critical message box, and HandleDALIsMaxRows warns the user that
            ' a result set was cut off at its row limit.
            RENNONOR.HandleError = AddressOf HandleError
            RENNONOR.HandleDALIsMaxRows = AddressOf HandleDALIsMaxRows
            REPORTSV.ShowHourGlass = AddressOf ShowReportingHourGlass
            REPORTSV.HideHourGlass = AddressOf HideReportingHourGlass
            ' Reporting and form settings are given the same TrafficLightHelper functions, so both
            ' map a value to the same background and foreground colours.
            REPORTSV.TrafficLightBGColour = AddressOf TrafficLightHelper.TrafficLightBGColour
            REPORTSV.TrafficLightFGColour = AddressOf TrafficLightHelper.TrafficLightFGColour
            REPORTSV.TrafficLightList = AddressOf TrafficLightHelper.ReportingTrafficLightList
            WFSV.TrafficLightBGColour = AddressOf TrafficLightHelper.TrafficLightBGColour
            WFSV.TrafficLightFGColour = AddressOf TrafficLightHelper.TrafficLightFGColour
            ' Every WFSV.LogUserActivity call lands in LogUserActivity. That method refreshes
            ' RENNONOR.LastActivityDateTime, which is the timestamp RunTimer's idle-logout and
            ' sleep checks measure from.
            WFSV.LogUserActivity = AddressOf LogUserActivity
            ' Callers of RENNONOR.GetCredentials receive the current login's user name and
            ' password only when they ask for the server that is already connected.
            RENNONOR.GetCredentials = AddressOf GetCredentials
            ' Sets en-GB number and date formatting on the constructing thread. The status bar
            ' text built inside RunTimer's Invoke runs on this thread, so its month abbreviation
            ' follows this culture.
            Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.CreateSpecificCulture("en-GB")
            Thread.CurrentThread.CurrentUICulture = Globalization.CultureInfo.CreateSpecificCulture("en-GB")
            ' Exceptions escaping a non-UI thread arrive through AppDomain.UnhandledException and
            ' those escaping the UI message loop through Application.ThreadException; both
            ' handlers funnel into LogUnhandledException.
            AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf UnhandledExceptionHandler
            AddHandler Application.ThreadException, AddressOf UnhandledThreadExceptionHandler
            ' When the application exits, OnExit runs PerformLogOut with no message and no
            ' restart.
            AddHandler Application.ApplicationExit, Sub() OnExit()
        End Sub

#End Region

#Region " Overrides "

        ''' <summary>
        ''' Opens the password editor for the current user and returns whether the session may
        ''' continue. It returns True after a save, or after a cancel when the change is not
        ''' mandatory. When the change is mandatory, a cancel asks Yes/No: Yes reopens the editor
        ''' through a recursive call, so each cancel-then-retry adds one call level, and No logs out
        ''' and returns False. PostLoginProcess calls it as mandatory for temporary passwords, and
        ''' the ChangePassword menu key calls it as optional.
        ''' </summary>
        Public Function ShowPasswordEditor(isMandatory As Boolean) _
            As Boolean

            With OpenDialog(GetType(Main.Screens.DBUserPassword.Editor.Configuration),
                             New Main.Screens.DBUserPassword.Editor.SpawnParameters With {.DBUserID = WFSV.CurrentUser.UserID})

                ' Both conditions must hold. A cancel that comes from the ChangePassword menu
                ' falls straight through to Return True without any prompt.
                If .Result = DialogResult.Cancel _
                        AndAlso isMandatory _
                        Then

                    ' Show a warning that the form is mandatory.
                    If MessageBoxHelper.ShowYesNo($"You must change your password before you can use the application.{vbNewLine}{vbNewLine}Please click 'Yes' to change it now, or 'No' to log out.", False) = DialogResult.Yes _
                        Then
                        Return ShowPasswordEditor(True)
                    Else
                        ' PerformLogOut with no message and no restart still logs the logout and
                        ' ends the process through MainForm_ForceExit in its Finally.
                        PerformLogOut()
                        Return False
                    End If

                End If

                ' Reached after a saved password, or after any cancel when the change was not
                ' mandatory.
                Return True

            End With

        End Function

#End Region

#Region " Timer "

        ''' <summary>
        ''' Performs the periodic session checks and background tasks.
        ''' </summary>
        Protected Sub RunTimer(sender As Object,
                               e As EventArgs)

            ' The two delegates separate deciding from doing. The first Try, which can run away
            ' from the UI thread, only decides what to do and stores the work here. The second Try
            ' then runs the stored work through Invoke on the form's thread.
            Dim InvokeUIUpdate As MethodInvoker = Nothing
            ' Set only when no logout is due and the sleep threshold has not been reached. It
            ' refreshes the status bar text and the menu count badges.
            Dim InvokeHandledFailureUIUpdate As MethodInvoker = Nothing
            ' Receives the number of hours since login (DateInterval.Hour), and that value is
            ' written into the "Session (hours)" line of the session-length error log.
            Dim UpdateLogInMins As Integer
            Dim IsReachedLogoutHours As Boolean
            Dim IsReachedLogoutInactivityMins As Boolean
            Dim IsReachedSleepInactivityMins As Boolean
            Dim LogInHours As Integer

            ' Any error in the checks or the database poll is logged by the Catch. The Finally
            ' re-enables the timer whatever happens, so a failing call does not stop later ticks.
            Try
                ' Stop Timer until this cycle has completed.
                statusBarTimer.Enabled = False

                ' PerformLogOut sets IsAutoLogOutInProgress as its first step. Once a logout has
                ' begun, later ticks skip every check below and only restamp and re-enable the
                ' timer.
                If Not IsAutoLogOutInProgress Then
                    ' .Value needs WFSV.LogInDateTime to be set, and PostLoginProcess sets it
                    ' before the first forced run. Worked example: logged in at 08:00 with
                    ' SessionLogoutHours 12, a tick at 20:00 gives 12 hours; 12 >= 12, so
                    ' IsReachedLogoutHours is True.
                    UpdateLogInMins = DateDiff(DateInterval.Hour, WFSV.LogInDateTime.Value, DateTime.Now)
                    LogInHours = UpdateLogInMins
                    IsReachedLogoutHours = (LogInHours >= WFSV.SessionLogoutHours)
                    ' A Nothing limit turns this check off. Example: with a limit of 30, last
                    ' activity at 09:00 and a tick at 09:31, the idle time is 31 minutes; 31 >=
                    ' 30, so the session is logged out and the application restarted.
                    IsReachedLogoutInactivityMins = (If(WFSV.SessionLogoutInactivityMins Is Nothing, False, (DateDiff(DateInterval.Minute, RENNONOR.LastActivityDateTime, DateTime.Now) >= WFSV.SessionLogoutInactivityMins)))
                    ' Uses the same activity timestamp. Once idle time reaches
                    ' TimerSleepInactivityMins, the tick still runs but skips the forced-logout
                    ' poll and the status bar refresh. PostLoginProcess requires exactly one of
                    ' this limit and the logout limit to be configured.
                    IsReachedSleepInactivityMins = (If(WFSV.TimerSleepInactivityMins Is Nothing, False, (DateDiff(DateInterval.Minute, RENNONOR.LastActivityDateTime, DateTime.Now) >= WFSV.TimerSleepInactivityMins)))

                    ' Checks run in this order: session length, then idle logout, then the sleep
                    ' test. Only the first branch that matches runs on a given tick.
                    If IsReachedLogoutHours Then

                        ' Need to Log Out if the User remained logged in for longer than the configured session logout hours.
                        Dim LogOutMessage As String = $"Your session has exceeded the maximum allowed duration.{vbNewLine}{vbNewLine}Click 'OK' to restart {RENNONOR.AppDisplayName}."
                        ' Logged immediately on the checking thread as a security issue, with the
                        ' database, the current, login and last-activity times and the session
                        ' hours; the logout itself waits for the UI delegate.
                        LogError("Session Hours Logout", DAL.Constants.Enums.ErrorType.SecurityIssue, LogOutMessage,
                                 Nothing, $"Database: {RENNONOR.DataLayer.DBConnection.AppDbCredentials.Database}{vbNewLine}Current Date/Time: {DateTime.Now}{vbNewLine}Login Date/Time: {WFSV.LogInDateTime}{vbNewLine}Session (hours): {UpdateLogInMins}{vbNewLine}Last User Activity Date/Time: {RENNONOR.LastActivityDateTime}{vbNewLine}")
                        InvokeUIUpdate = Sub()
                                             ' True asks for a restart, so PerformLogOut launches
                                             ' a new copy of the executable before it exits.
                                             PerformLogOut(LogOutMessage, True)
                                         End Sub

                    ElseIf IsReachedLogoutInactivityMins Then

                        ' Need to Log Out if the User has been inactive for more than the configured session inactivity minutes.
                        InvokeUIUpdate = Sub()
                                             ' No separate error entry is written on this path,
                                             ' because PerformLogOut logs its message under the
                                             ' Login error type.
                                             PerformLogOut($"Your session has expired due to inactivity.{vbNewLine}{vbNewLine}Click 'OK' to restart {RENNONOR.AppDisplayName}.",
                                                           True)
                                         End Sub

                    ElseIf Not IsReachedSleepInactivityMins Then

                        ' Perform tasks. Cannot execute background tasks if the timer process was not run recently.
                        ' Note tasks that require a UI update will need to be completed in a single InvokeUIUpdate task.
                        Dim IsDeploymentInProgress As Boolean
                        Dim ForcedLogOutDateTime As DateTime?
                        Dim LogOutNotes As String

                        ' Get a flag from the database to force the user to log out so it can be immediately implemented.
                        With RENNONOR.DataLayer.DBUser_ForcedLogOut.Get(WFSV.CurrentUser.UserID)
                            If .Success _
                                    Then

                                ' A result with more or fewer than one row is logged as a data
                                ' error, and no forced logout is evaluated on that tick.
                                If Not .IsSingleRow Then
                                    LogError("RunTimer DBUser_ForcedLogOut Data Error", DAL.Constants.Enums.ErrorType.WindowsMethodException, .SingleRowUserDataErrorMessage,
                                             .SingleRowDataErrorMessage)
                                Else

                                    ' Field(Of DateTime?) keeps a missing forced logout time as
                                    ' Nothing, which the comparison below relies on.
                                    ForcedLogOutDateTime = .Data.Rows(0).Field(Of DateTime?)(Silos.DBUser_ForcedLogOut.Fields.FORCEDLOGOUTDATETIME)
                                    IsDeploymentInProgress = .Data.Rows(0).Field(Of Boolean)(Silos.DBUser_ForcedLogOut.Fields.ISDEPLOYMENTINPROGRESS)
                                    LogOutNotes = .Data.Rows(0).Field(Of String)(Silos.DBUser_ForcedLogOut.Fields.LOGOUTNOTES)

                                    ' Both sides are nullable. When no forced time is stored, the
                                    ' comparison yields Nothing, which If treats as False, so
                                    ' nothing happens. Only users who logged in at or before the
                                    ' forced time are affected; anyone who logs in after it
                                    ' carries on.
                                    If WFSV.LogInDateTime <= ForcedLogOutDateTime Then
                                        InvokeUIUpdate = Sub()
                                                             ' Worked example with a forced time of 10:00. At
                                                             ' 10:04 or later the application closes without
                                                             ' asking. Before that it closes at once unless a
                                                             ' deployment is in progress; in that case the user
                                                             ' is asked, and may cancel to save work first.
                                                             If DateDiff(DateInterval.Minute, Convert.ToDateTime(ForcedLogOutDateTime), DateTime.Now) >= 4 Then
                                                                 PerformLogOut($"{LogOutNotes}{vbNewLine}{vbNewLine}Click 'OK' to close {RENNONOR.AppDisplayName}.", False)
                                                             ElseIf Not IsDeploymentInProgress Then
                                                                 PerformLogOut($"{LogOutNotes}{vbNewLine}{vbNewLine}Click 'OK' to close {RENNONOR.AppDisplayName}.", False)
                                                             ElseIf Not IsAutoLogOutConfirmationVisible Then
                                                                 IsAutoLogOutConfirmationVisible = True
                                                                 If MessageBoxHelper.ShowOKCancel($"{LogOutNotes}{vbNewLine}{vbNewLine}Click 'OK' to close {RENNONOR.AppDisplayName} immediately, or else click 'Cancel' to save your work then close the application manually.") = DialogResult.OK Then
                                                                     PerformLogOut()
                                                                 ElseIf DateDiff(DateInterval.Minute, Convert.ToDateTime(ForcedLogOutDateTime), DateTime.Now) >= 5 Then
                                                                     PerformLogOut($"The time limit has been exceeded so the application must now close.{vbNewLine}{vbNewLine}Click 'OK' to close {RENNONOR.AppDisplayName}.", False)
                                                                 Else
                                                                     ' Cleared so a later tick can ask again. Until the
                                                                     ' four-minute mark, each tick that finds the same
                                                                     ' forced logout can prompt once more.
                                                                     IsAutoLogOutConfirmationVisible = False
                                                                 End If
                                                             End If
                                                         End Sub
                                    End If

                                End If

                            End If

                        End With

                        ' Update the status bar and the menu counts.
                        InvokeHandledFailureUIUpdate = Sub()
                                                           ' Shows the application name, RENNONOR.SysDateTime
                                                           ' in dd MMM yyyy HH:mm format, and
                                                           ' RENNONOR.MainToolStripStatusSuffix. The month
                                                           ' abbreviation follows the culture set on the UI
                                                           ' thread in the constructor.
                                                           MainToolStripStatusLabel.Text = $"{RENNONOR.AppDisplayName}, {RENNONOR.SysDateTime:dd MMM yyyy HH:mm} {RENNONOR.MainToolStripStatusSuffix}"
                                                           ' Refreshes the two menu badge counts;
                                                           ' RefreshMenuItems also clears
                                                           ' RENNONOR.IsRefreshMenuCount.
                                                           RefreshMenuItems()
                                                       End Sub

                    End If

                End If

            Catch ex As Exception
                ' The exception is logged and swallowed. Any delegate already stored before the
                ' failure is still invoked below.
                LogError("RunTimer", DAL.Constants.Enums.ErrorType.WindowsMethodException, Nothing, Nothing, Nothing, ex)
            Finally

                'Reset last Timer run DateTime.
                WFSV.LastTimerRunDateTime = DateTime.Now
                'Start Timer.
                statusBarTimer.Enabled = True

            End Try

            Try
                ' UI work is skipped while the form is disposing, since calling Invoke on a form
                ' that is being torn down is not possible.
                If Not Disposing Then

                    If InvokeUIUpdate IsNot Nothing Then
                        ' Invoke waits until the delegate has finished on the UI thread. When
                        ' RunTimer is already on the UI thread, for example right after login or
                        ' from the RefreshCache menu key, the delegate runs in place.
                        Invoke(InvokeUIUpdate)
                    End If

                    If InvokeHandledFailureUIUpdate IsNot Nothing Then
                        ' When both delegates were set on the same tick, this one runs after the
                        ' forced-logout delegate.
                        Invoke(InvokeHandledFailureUIUpdate)
                    End If

                End If

            Catch ex As Exception
                ' Failures inside the UI delegates, including the message boxes shown by
                ' PerformLogOut, are logged here and do not leave the timer handler.
                LogError("RunTimer UI Update Failure", DAL.Constants.Enums.ErrorType.WindowsMethodException, Nothing, Nothing, Nothing, ex)
            End Try

        End Sub

        ''' <summary>
        ''' Handles operating-system suspend and resume. With an idle logout limit set, a suspend
        ''' logs out and restarts unless a logout is already in progress. Otherwise, with a sleep
        ''' limit set and a user logged in, a resume runs RunTimer at once so the time spent asleep
        ''' is checked immediately. PostLoginProcess allows only one of the two limits, so only one
        ''' of these branches applies to a session.
        ''' </summary>
        Private Sub PowerModeChanged(sender As Object,
                                     e As Microsoft.Win32.PowerModeChangedEventArgs)

            If WFSV.SessionLogoutInactivityMins.HasValue Then

                ' Need to Log Out if the computer enters sleep mode.
                If e.Mode = Microsoft.Win32.PowerModes.Suspend _
                        AndAlso Not IsAutoLogOutInProgress Then
                    PerformLogOut($"Your session has expired because your computer entered sleep mode.{vbNewLine}{vbNewLine}Click 'OK' to restart {RENNONOR.AppDisplayName}.",
                                  True)
                End If

            ElseIf WFSV.TimerSleepInactivityMins.HasValue _
                    AndAlso WFSV.IsUserLoggedIn Then

                ' Need to run the Timer every time the computer resumes.
                If e.Mode = Microsoft.Win32.PowerModes.Resume Then
                    ' The power event arguments are passed through; RunTimer does not read its
                    ' parameters.
                    RunTimer(sender, e)
                End If

            End If

        End Sub

#End Region

#Region " Login/Logout "

        ''' <summary>
        ''' Each pass of the outer loop gathers credentials; for instance logins only, it checks
        ''' them with the security web service and the two-factor steps. It then opens the database
        ''' and checks the DBUser row, the password, the permissions and the forced-logout row. Any
        ''' failure shows a message and starts a new pass. After the loop come the deployment and
        ''' version gates, saving the chosen login, PostLoginProcess, a first timer cycle and
        ''' restoring the window. It returns False when PostLoginProcess returns False.
        ''' </summary>
        Protected Function PerformLogin() As Boolean

            Dim Credentials As Main.Models.LoginCredentials
            ' These locals seed the first dialog from persisted settings and are overwritten on
            ' every pass, so a retry reopens the dialog with the user name and instance entered
            ' last.
            Dim Username As String = WFSV.PersistentSettings.LastDatabaseUser
            Dim AppInstance As Integer? = WFSV.PersistentSettings.LastAppInstance
            Dim Server As String = WFSV.PersistentSettings.LastDatabaseServer
            Dim Database As String = WFSV.PersistentSettings.LastDatabase
            Dim LoginSuccess As Boolean = False
            Dim IsFullLogoutPerformed As Boolean
            Dim IsProductionDeploymentInProgress As Boolean
            ' Appended both to database login failures and to failed password checks, so the user
            ' sees the same hint in either case.
            Dim LoginFailureMessage As String = "Please verify that you have entered the correct login details."

            ' A data layer is assigned before the loop so that the While condition has a
            ' DBConnection to test.
            RENNONOR.DataLayer = New QUAVIRA.Common.DAL.AppDBService()

            ' Get Security Credentials 
            Credentials = New Main.Models.LoginCredentials With {
                .AppInstance = WFSV.PersistentSettings.LastAppInstance,
                .Username = WFSV.PersistentSettings.LastDatabaseUser,
                .Server = WFSV.PersistentSettings.LastDatabaseServer,
                .Database = WFSV.PersistentSettings.LastDatabase
            }
            ' The loop ends once the connection is still open at the bottom of a pass. Every
            ' failure after OpenConn leaves WFSV.IsUserLoggedIn False, and the CloseConn at the
            ' bottom of the loop then closes the connection.
            While Not RENNONOR.DataLayer.DBConnection.IsOpen

                ' Reset on every pass; it becomes True only when the user came through the full
                ' login dialog.
                IsFullLogoutPerformed = False
                ' Reopens the instance dialog with the last user name and instance, taken from
                ' persisted settings on the first pass and from the previous attempt after that.
                Credentials = GetInstanceLoginCredentials(AppInstance, Username)
                Username = Credentials.Username
                AppInstance = Credentials.AppInstance
                Server = Credentials.Server
                Database = Credentials.Database

                ' Even on cancel, the instance dialog reports IsFullLogin. When it is set, the
                ' user is switched to the full login dialog, pre-filled with the server, database
                ' and user name from the instance dialog.
                If Credentials.Cancelled _
                        Then
                    If Credentials.IsFullLogin _
                            Then
                        ' Get Full Login Credentials manually.
                        Credentials = GetFullLoginCredentials(Server, Database, Username)
                        ' Cancelling the full login dialog exits the application.
                        If Credentials.Cancelled _
                                Then
                            MainForm_ForceExit()
                        End If

                        ' Marks the pass as a full login, so the instance-pair check below applies
                        ' and the web-service verification is skipped.
                        IsFullLogoutPerformed = True
                    Else
                        ' User has cancelled.
                        MainForm_ForceExit()
                    End If
                End If

                ' A full login may not target a server and database pair listed in
                ' MAINFORMSV.AppInstances, compared case-insensitively. Such a pair has to go
                ' through the instance dialog, so the pass ends here and the instance dialog
                ' reopens.
                If IsFullLogoutPerformed _
                        AndAlso MAINFORMSV.AppInstances.Find(Function(x) x.Server.ToUpper = Credentials.Server.ToUpper And x.Database.ToUpper = Credentials.Database.ToUpper) IsNot Nothing Then
                    MessageBoxHelper.ShowOK("Login to this database is not allowed from here. Please login in using the standard Login screen.", False)
                    Continue While
                End If

                ' Only instance logins are verified by the security web service and two-factor
                ' steps; full logins go straight to opening the database.
                If Not IsFullLogoutPerformed Then
                    'Verify User Login
                    Dim LoginResult As QUAVIRA.Common.Helpers.SecurityHelper.VerifyLoginResult
                    ' The two Nothing arguments sit where the later call passes the two-factor
                    ' type and the access code, and the final False sits where it passes the
                    ' trust-device choice, so this first check runs without any two-factor data.
                    LoginResult = QUAVIRA.Common.Helpers.SecurityHelper.VerifyLogin(Credentials.Username,
                                                                               Credentials.Password,
                                                                               Net.Dns.GetHostName(),
                                                                               Credentials.SecurityWebServiceURL,
                                                                               Nothing,
                                                                               Nothing,
                                                                               False)
                    If Not LoginResult.Success Then
                        MessageBoxHelper.ShowOK(LoginResult.ErrorMessage, False)
                        ' Continue While here restarts the outer login loop, which reopens the
                        ' instance dialog.
                        Continue While
                    End If
                    ' Records whether the authenticator setup request still has to be sent. It
                    ' starts True unless the first check already emailed it, and it is cleared
                    ' after one successful send, so repeated type choices do not send it again.
                    Dim SetupTextVisible As Boolean = Not LoginResult.IsTwoFactorAuthenticatorEmailSent
                    ' Repeats the type-selection dialog until a code is validated. The Continue
                    ' While statements inside this loop restart this loop, not the outer login
                    ' loop, and so bring the type dialog back.
                    While LoginResult.IsTwoFactorAccessCodeRequired
                        ' Recomputed from LoginResult on every pass and passed to the validation
                        ' dialog; it does not follow the SetupTextVisible flag.
                        Dim IsAppSetupTextVisible As Boolean = Not LoginResult.IsTwoFactorAuthenticatorEmailSent
                        Dim TwoFactorEditor As CloudStreet.WinForms.Layout.Screens.ScreenResult

                        TwoFactorEditor = OpenDialog(GetType(Main.Screens.Login_TwoFactor.Editor.Configuration),
                                                     New Main.Screens.Login_TwoFactor.Editor.SpawnParameters With {.TwoFactorTypeID = LoginResult.DefaultTwoFactorTypeID})

                        ' Cancelling the type-selection dialog exits the application.
                        If TwoFactorEditor.Result = DialogResult.Cancel Then
                            ' User has cancelled so close the app.
                            MainForm_ForceExit()
                        End If

                        ' Read as a nullable value; when no type is selected it is Nothing and the
                        ' type dialog is shown again.
                        Dim TwoFactorTypeID As Integer? = CType(TwoFactorEditor.Fields, Main.Screens.Login_TwoFactor.Editor.Fields).TwoFactorTypeIDComboBox.SelectedValue
                        If TwoFactorTypeID Is Nothing Then
                            MessageBoxHelper.ShowOK("Please select Two Factor Authentication Type", False)
                            Continue While
                        End If
                        ' Stored in LoginResult so the type dialog reopens with this choice if the
                        ' user comes back to it.
                        LoginResult.DefaultTwoFactorTypeID = TwoFactorTypeID

                        ' Type 1 asks the web service for a fresh access code each time it is
                        ' chosen. Type 2 sends the authenticator setup request at most once, while
                        ' SetupTextVisible is still True.
                        If TwoFactorTypeID = 1 Then
                            Dim ResendCodeResult As JobHelperResult

                            ' A critical error from the request shows its message and brings back
                            ' the type dialog.
                            ResendCodeResult = SecurityHelper.TwoFactorAccessCodeRequest(LoginResult.DBUserID, Credentials.SecurityWebServiceURL)
                            If ResendCodeResult.IsCriticalError Then
                                MessageBoxHelper.ShowOK(ResendCodeResult.CriticalErrorMessage, False)
                                Continue While
                            End If
                        Else
                            If TwoFactorTypeID = 2 _
                                AndAlso SetupTextVisible Then
                                Dim SendCodeSetupTextResult As JobHelperResult

                                ' On a critical error SetupTextVisible stays True, so the next
                                ' pass that selects type 2 tries the request again.
                                SendCodeSetupTextResult = SecurityHelper.TwoFactorAuthenticatorRequest(LoginResult.DBUserID, Credentials.SecurityWebServiceURL)
                                If SendCodeSetupTextResult.IsCriticalError Then
                                    MessageBoxHelper.ShowOK(SendCodeSetupTextResult.CriticalErrorMessage, False)
                                    Continue While
                                End If

                                SetupTextVisible = False
                            End If
                        End If

                        Dim IsTwoFactorSuccess As Boolean = False
                        ' Inner loop: the validation dialog keeps reopening until a code verifies
                        ' or the user cancels.
                        While Not IsTwoFactorSuccess
                            ' Passes the user name, the web service URL, the chosen type, the
                            ' expiry days, the masked email address and the setup-text flag; the
                            ' access code and trust-device choice are read back from the dialog's
                            ' fields.
                            Dim TwoFactorValidateEditor As CloudStreet.WinForms.Layout.Screens.ScreenResult = OpenDialog(GetType(Main.Screens.Login_TwoFactorValidate.Editor.Configuration),
                                                                                                                         New Main.Screens.Login_TwoFactorValidate.Editor.SpawnParameters With {.CompositeUserName = Credentials.Username, .SecurityWebServiceURL = Credentials.SecurityWebServiceURL,
                                                                                                                         .TwoFactorTypeID = TwoFactorTypeID, .TwoFactorExpiryDays = LoginResult.TwoFactorExpiryDays, .MaskedEmailAddress = LoginResult.MaskedEmailAddress, .IsAppSetupTextVisible = IsAppSetupTextVisible})

                            ' Cancel leaves only the inner loop. IsTwoFactorAccessCodeRequired is
                            ' still True, so the outer two-factor loop shows the type dialog
                            ' again.
                            If TwoFactorValidateEditor.Result = DialogResult.Cancel Then
                                Exit While
                            End If

                            ' Second verification with the same user name, password and host, plus
                            ' the chosen type, the entered code and the trust-device checkbox.
                            Dim AuthenticateResult As QUAVIRA.Common.Helpers.SecurityHelper.VerifyLoginResult = SecurityHelper.VerifyLogin(Credentials.Username, Credentials.Password, Net.Dns.GetHostName(),
                                                                                                                                      Credentials.SecurityWebServiceURL, TwoFactorTypeID, CType(CType(TwoFactorValidateEditor.Fields, Main.Screens.Login_TwoFactorValidate.Editor.Fields).AccessCodeTextBox.Value, String), CType(TwoFactorValidateEditor.Fields, Main.Screens.Login_TwoFactorValidate.Editor.Fields).IsTrustDeviceCheckBox.IsChecked)
                            If AuthenticateResult.Success Then
                                IsTwoFactorSuccess = True
                                ' Clearing this flag ends the outer two-factor loop once the inner
                                ' loop exits, and the login moves on to the database.
                                LoginResult.IsTwoFactorAccessCodeRequired = False
                            Else
                                ' A rejected code shows the service's message and keeps the inner
                                ' loop running, so the validation dialog reopens.
                                MessageBoxHelper.ShowOK(AuthenticateResult.ErrorMessage, False)
                            End If
                        End While
                    End While
                End If

                'Setup Database connection
                RENNONOR.DataLayer = New QUAVIRA.Common.DAL.AppDBService()

                ' Opens the connection with Credentials.FullUsername and the password, while the
                ' DBUser lookup and the password check below use Credentials.Username.
                If RENNONOR.DataLayer.OpenConn(Credentials.Server, Credentials.Database, Credentials.FullUsername, Credentials.Password) Then

                    '# User must be listed in the DBUser table to access the application.
                    Dim dbUserResult = RENNONOR.DataLayer.DBUser_ByUserName.Get(Credentials.Username)
                    ' Each failure in this chain shows one message and then ends the pass at
                    ' CloseConn, because WFSV.IsUserLoggedIn stays False.
                    If Not dbUserResult.Success Then
                        MessageBoxHelper.ShowOK(dbUserResult.UserErrorMessage, False)
                    ElseIf Not GeneralHelpers.IsSingleRow(dbUserResult.Data) Then
                        MessageBoxHelper.ShowOK($"The User '{Credentials.Username}' does not exist or is invalid", False)
                    ElseIf Not dbUserResult.Data.Rows(0).Field(Of Boolean)(Silos.DBUser_ByUserName.Fields.ISWINDOWSUSER) Then
                        MessageBoxHelper.ShowOK($"The User '{Credentials.Username}' does not have permission to access this application", False)
                    Else
                        ' DBUSERID and USERROLEID are read as nullable values and passed on to the
                        ' password check, the permissions read and the forced-logout read.
                        Dim DBUserID As Integer? = dbUserResult.Data.Rows(0).Field(Of Integer?)(Silos.DBUser_ByUserName.Fields.DBUSERID)
                        Dim UserRoleID As Integer? = dbUserResult.Data.Rows(0).Field(Of Integer?)(Silos.DBUser_ByUserName.Fields.USERROLEID)

                        'check password
                        Dim ChkPasswordResult = RENNONOR.DataLayer.DBUser_CheckPassword.Execute(DBUserID, Credentials.Password, Nothing)
                        If Not ChkPasswordResult.Success Then
                            ' Uses the shared LoginFailureMessage hint after naming the user.
                            MessageBoxHelper.ShowOK($"Login failed for user: {Credentials.Username}{vbNewLine}{vbNewLine}{LoginFailureMessage}", True)
                        Else

                            'Check User role
                            Dim PermissionsResult = RENNONOR.DataLayer.Permissions.Get(UserRoleID)
                            ' Both reads run before either result is checked; when both fail, the
                            ' permissions error is the one shown.
                            Dim DBUserForcedLogOutResult = RENNONOR.DataLayer.DBUser_ForcedLogOut.Get(DBUserID)

                            If Not PermissionsResult.Success Then
                                MessageBoxHelper.ShowOK(PermissionsResult.UserErrorMessage, False)
                            ElseIf Not DBUserForcedLogOutResult.Success Then
                                MessageBoxHelper.ShowOK(DBUserForcedLogOutResult.UserErrorMessage, False)
                            ElseIf Not DBUserForcedLogOutResult.IsSingleRow Then
                                MessageBoxHelper.ShowOK(DBUserForcedLogOutResult.SingleRowUserDataErrorMessage, False)
                            Else

                                ' Kept for the deployment gate after the loop, which applies to
                                ' every user role except 8.
                                IsProductionDeploymentInProgress = DBUserForcedLogOutResult.Data.Rows(0).Field(Of Boolean)(Silos.DBUser_ForcedLogOut.Fields.ISDEPLOYMENTINPROGRESS)

                                ' Login.Execute runs before the logged-in flag is set. From the
                                ' next line on, the CloseConn at the end of the pass is skipped,
                                ' the connection stays open and the loop ends.
                                RENNONOR.DataLayer.Login.Execute()
                                WFSV.IsUserLoggedIn = True
                                ' CurrentUser is built from the DBUser row plus a SecurityContext
                                ' over the permission data. DatabaseID is filled in later by
                                ' PostLoginProcess.
                                WFSV.CurrentUser = New CloudStreet.WinForms.Security.DBUser With {.UserID = DBUserID,
                                                                                 .UserRoleID = UserRoleID,
                                                                                 .UserName = dbUserResult.Data.Rows(0).Field(Of String)(Silos.DBUser_ByUserName.Fields.USERNAME),
                                                                                 .DisplayName = dbUserResult.Data.Rows(0).Field(Of String)(Silos.DBUser_ByUserName.Fields.DISPLAYNAME),
                                                                                 .UserRole = dbUserResult.Data.Rows(0).Field(Of String)(Silos.DBUser_ByUserName.Fields.USERROLENAME),
                                                                                 .EmailAddress = dbUserResult.Data.Rows(0).Field(Of String)(Silos.DBUser_ByUserName.Fields.EMAILADDRESS),
                                                                                 .IsTemporaryPassword = dbUserResult.Data.Rows(0).Field(Of Boolean)(Silos.DBUser_ByUserName.Fields.ISTEMPORARYPASSWORD),
                                                                                 .SecurityContext = New CloudStreet.WinForms.Security.SecurityContext(PermissionsResult.Data)}
                                ' Per-user layout preferences read from the same DBUser row.
                                WFSV.IsAutoCollapseLeftMenu = dbUserResult.Data.Rows(0).Field(Of Boolean)(Silos.DBUser_ByUserName.Fields.ISAUTOCOLLAPSELEFTMENU)
                                WFSV.IsAutoCollapseFilterPanel = dbUserResult.Data.Rows(0).Field(Of Boolean)(Silos.DBUser_ByUserName.Fields.ISAUTOCOLLAPSEFILTERPANEL)

                            End If

                        End If

                    End If
                Else
                    ' ConnectionError holds the text describing why OpenConn returned False.
                    Dim s As String = RENNONOR.DataLayer.DBConnection.ConnectionError

                    ' NOTE
                    ' Code below will just return 'Tracing' error message while the service is restarting.
                    ' This has been noticed when a process makes a DAL call to the database before the service is back up.

                    Dim i = InStr(s, "This session has been assigned a tracing")
                    ' InStr is 1-based and returns 0 when the phrase is absent. Example: if the
                    ' phrase starts at position 41, Left keeps the first 40 characters and drops
                    ' the phrase and everything after it.
                    If i > 0 Then
                        s = Strings.Left(s, i - 1)
                    End If
                    ' Removes the application namespace prefix from the database login name and
                    ' adds the hint. Example: with namespace ABC, "Login failed for user
                    ' 'ABC_user1'" becomes "Login failed for user 'user1'", followed by
                    ' LoginFailureMessage.
                    If s.Contains("Login failed for user") Then
                        s = $"{s.Replace($"{RENNONOR.AppNamespace}_", "")}{vbNewLine}{vbNewLine}{LoginFailureMessage}"
                    End If
                    MessageBoxHelper.ShowOK(s, True)
                End If

                'If User is NOT logged in via Service->close db connection.
                If Not WFSV.IsUserLoggedIn Then RENNONOR.DataLayer.CloseConn()

            End While

            ' The gates run in this order: a deployment in progress (skipped for user role 8), a
            ' failed version lookup, a pre-release version, then an older release. Each one shows
            ' a message and calls MainForm_ForceExit. GetVersionStatus is called once for each
            ' test, up to three times in all.
            If WFSV.CurrentUser.UserRoleID <> 8 _
                AndAlso IsProductionDeploymentInProgress _
                Then

                MessageBoxHelper.ShowOK($"A new version of the {WFSV.AppTitle} application is currently being deployed. You will receive an email confirmation when the new version is available.", False)
                MainForm_ForceExit()

            ElseIf VersionHelper.GetVersionStatus() = VersionHelper.VersionStatus.Failed Then

                MessageBoxHelper.ShowOK($"{AN_ERROR_OCCURRED_WHILE} looking up the application version", False)
                MainForm_ForceExit()

            ElseIf VersionHelper.GetVersionStatus() = VersionHelper.VersionStatus.PreRelease Then

                ' Prevent user logging into a version that doesn't exist.
                MessageBoxHelper.ShowOK($"This {WFSV.AppTitle} application version has not been released yet.{vbNewLine}{vbNewLine}Please wait for the new Release to complete.", False)
                MainForm_ForceExit()

            ElseIf VersionHelper.GetVersionStatus() = VersionHelper.VersionStatus.PreviousRelease Then

                ' The download link comes from the first Config row. When SafeRows gives no row,
                ' the null-conditional yields Nothing and the interpolation prints nothing in its
                ' place.
                MessageBoxHelper.ShowOK($"A new version of the {WFSV.AppTitle} application is available.{vbNewLine}{vbNewLine}Please download this from: {GeneralHelpers.SafeRows(RENNONOR.DataLayer.Config.Get().Data, 0)?.Field(Of String)(Silos.Config.Fields.DOWNLOADURL)}", False)
                MainForm_ForceExit()

            End If

            ' Save the previous Login Credentials which will populate the Instance Login Form the next time it is shown.
            Try
                ' The nullable AppInstance comparison gives Nothing rather than True when either
                ' side is Nothing, so that term on its own does not force a save. VB string
                ' comparison treats Nothing and an empty string as equal in the other three terms.
                If WFSV.PersistentSettings.LastAppInstance <> Credentials.AppInstance _
                        OrElse WFSV.PersistentSettings.LastDatabaseServer <> Credentials.Server _
                        OrElse WFSV.PersistentSettings.LastDatabase <> Credentials.Database _
                        OrElse WFSV.PersistentSettings.LastDatabaseUser <> Credentials.Username _
                        Then

                    ' Only save when the persisted values differ to avoid raising OnPropertyChange before the new user has logged in.
                    WFSV.PersistentSettings.LastAppInstance = Credentials.AppInstance
                    ' All four values are written and then saved in one Save call. If that fails,
                    ' the error is logged, the previously saved values stay for the next login,
                    ' and login continues.
                    WFSV.PersistentSettings.LastDatabaseServer = Credentials.Server
                    WFSV.PersistentSettings.LastDatabase = Credentials.Database
                    WFSV.PersistentSettings.LastDatabaseUser = Credentials.Username
                    WFSV.PersistentSettings.Save()

                End If

            Catch ex As Exception
                LogError("Persistent Login Credentials Not Saved", DAL.Constants.Enums.ErrorType.WindowsMethodException, Nothing,
                         $"{AN_ERROR_OCCURRED_WHILE} updating the Persistent Login credentials, the previously saved credentials will be provided for the next login", Nothing, ex)
            End Try

            ' Load the User Screen.
            Try
                ' The UI hourglass is hidden again at the end of this Try block.
                MousePointerHelper.ShowUIHourGlass()

                ' PostLoginProcess loads Config, may log the user out, and passes back the result
                ' of the mandatory password editor for temporary passwords. A False result ends
                ' login without restoring the window.
                If Not PostLoginProcess() Then

                    Return False

                End If

                ' Force run timer straight after the user has logged in
                RunTimer(Nothing, Nothing)

                ' Made visible only here, after PostLoginProcess and the first timer run have
                ' completed.
                Visible = True
                ' A maximized window keeps its maximized bounds; any other state gets the saved
                ' location and size back.
                WindowState = WFSV.PersistentSettings.AppWindowState
                If WindowState <> FormWindowState.Maximized Then
                    Location = WFSV.PersistentSettings.AppWindowLoc
                    Size = WFSV.PersistentSettings.AppWindowSize
                End If

                ' Enforce minimum resolution.
                If Screen.PrimaryScreen.WorkingArea.Width < MinimumSize.Width _
                    OrElse Screen.PrimaryScreen.WorkingArea.Height < MinimumSize.Height - 30 Then
                    ' The height test allows 30 pixels less than the minimum. Example: with
                    ' MinimumSize 1024x768, a working area of 1024x740 passes because 740 is not
                    ' below 738, while a width of 1000 gets this warning.
                    MessageBoxHelper.ShowOK("Your screen is below the minimum resolution for this application. You may find you may need to use scrollbars to view all the content.", False)
                End If

                ' The status strip takes the Config colour applied in PostLoginProcess, or
                ' otherwise the persisted or black default chosen in the constructor.
                MainStatusStrip.BackColor = MAINFORMSV.ApplicationColor
                MainStatusStrip.ForeColor = MAINFORMSV.ForeColor

                MousePointerHelper.HideUIHourGlass()

            Catch ex As Exception
                ' An error while restoring the window is shown to the user, but login still counts
                ' as successful below.
                MessageBoxHelper.ShowOK(ex.Message, False)
            End Try

            LoginSuccess = True
            Return LoginSuccess

        End Function

        ''' <summary>
        ''' Reads the single Config row into shared session settings, loads the optional images and
        ''' colour, rebuilds the menus and forces a password change for temporary passwords. A
        ''' failed validation calls PerformLogOut with a restart. It returns False only when
        ''' ShowPasswordEditor returns False, that is, when the user declines a mandatory change and
        ''' chooses to log out.
        ''' </summary>
        Private Function PostLoginProcess() _
            As Boolean

            ' Currently gathering Config values specifically.
            With RENNONOR.DataLayer _
                 .Config _
                 .Get()
                ' A failed read, a row count other than one, or a missing DATABASEID each end the
                ' session. The rest of this block indexes Rows(0) and depends on this check having
                ' passed.
                If Not .Success OrElse Not .IsSingleRow OrElse .Data.Rows(0).Field(Of Integer?)(Silos.Config.Fields.DATABASEID) Is Nothing Then

                    ' The User cannot logon if these details are not populated.
                    ' Force the User to logoff.
                    PerformLogOut($"{AN_ERROR_OCCURRED_WHILE} looking up DatabaseID from Config table", True)
                End If

                ' The login time comes from RENNONOR.LocalDateTime, while the timer measures against
                ' DateTime.Now.
                WFSV.LogInDateTime = RENNONOR.LocalDateTime
                ' RunTimer later reads LogInDateTime.Value, so a missing login time ends the
                ' session here.
                If WFSV.LogInDateTime Is Nothing _
                        Then
                    PerformLogOut($"{AN_ERROR_OCCURRED_WHILE} looking up current Date / Time", True)
                End If

                WFSV.CurrentUser.DatabaseID = .Data.Rows(0).Field(Of Integer?)(Silos.Config.Fields.DATABASEID)
                ' These four values drive the session timing: the idle-logout and sleep thresholds
                ' in minutes used by RunTimer and PowerModeChanged, the longest expected gap
                ' between timer runs checked in LogUserActivity, and the maximum session length in
                ' hours.
                WFSV.SessionLogoutInactivityMins = .Data.Rows(0).Field(Of Integer?)(Silos.Config.Fields.SESSIONLOGOUTINACTIVITYMINS)
                WFSV.TimerSleepInactivityMins = .Data.Rows(0).Field(Of Integer?)(Silos.Config.Fields.TIMERSLEEPINACTIVITYMINS)
                WFSV.MaxTimerIntervalMins = .Data.Rows(0).Field(Of Integer)(Silos.Config.Fields.MAXTIMERINTERVALMINS)
                WFSV.SessionLogoutHours = .Data.Rows(0).Field(Of Integer)(Silos.Config.Fields.SESSIONLOGOUTHOURS)

                ' Exactly one of the two limits must be set. Example: logout 30 with sleep Nothing
                ' passes; both Nothing, or both set, ends the session.
                If (WFSV.TimerSleepInactivityMins Is Nothing AndAlso WFSV.SessionLogoutInactivityMins Is Nothing) _
                        OrElse (WFSV.TimerSleepInactivityMins IsNot Nothing AndAlso WFSV.SessionLogoutInactivityMins IsNot Nothing) Then

                    PerformLogOut($"{AN_ERROR_OCCURRED_WHILE} validating Config: 'Session Logout' or 'Timer Sleep' must be configured", True)

                End If

                ' Each image is optional. A non-null byte array is decoded into a Bitmap through a
                ' MemoryStream; the application image also replaces the logo, and both report
                ' images are stored on RENNONOR.
                If .Data.Rows(0).Field(Of Byte())(Silos.Config.Fields.APPLICATIONIMAGE) IsNot Nothing Then
                    RENNONOR.ApplicationImage = New Bitmap(New IO.MemoryStream(.Data.Rows(0).Field(Of Byte())(Silos.Config.Fields.APPLICATIONIMAGE)))
                    LogoPictureBox.Image = RENNONOR.ApplicationImage
                End If
                If .Data.Rows(0).Field(Of Byte())(Silos.Config.Fields.REPORTIMAGE) IsNot Nothing Then
                    RENNONOR.ReportImage = New Bitmap(New IO.MemoryStream(.Data.Rows(0).Field(Of Byte())(Silos.Config.Fields.REPORTIMAGE)))
                End If
                If .Data.Rows(0).Field(Of Byte())(Silos.Config.Fields.ADDITIONALREPORTIMAGE) IsNot Nothing Then
                    RENNONOR.AdditionalReportImage = New Bitmap(New IO.MemoryStream(.Data.Rows(0).Field(Of Byte())(Silos.Config.Fields.ADDITIONALREPORTIMAGE)))
                End If

                ' The Config colour is converted with ConvertIntToColor and persisted, so the next
                ' start can use it before login. Because of this, the settings file is saved on
                ' every login where a colour is configured.
                If .Data.Rows(0).Field(Of Integer?)(Silos.Config.Fields.APPLICATIONCOLOR) IsNot Nothing Then
                    MAINFORMSV.ApplicationColor = GeneralHelpers.ConvertIntToColor(.Data.Rows(0).Field(Of Integer?)(Silos.Config.Fields.APPLICATIONCOLOR))
                    WFSV.PersistentSettings.LastApplicationBackColor = MAINFORMSV.ApplicationColor
                    WFSV.PersistentSettings.Save()
                End If

            End With

            ' Rebuild menu based on user permissions.
            Main.Menu.MenuManager.CreateMenus(LeftMenu, TopMenu)

            ' IsTemporaryPassword comes from the DBUser row that PerformLogin read.
            If WFSV.CurrentUser.IsTemporaryPassword _
                Then
                ' Show the Change Password screen here.
                MessageBoxHelper.ShowOK($"You must change your password now. Click OK to enter your new password.", False)
                Return ShowPasswordEditor(True)
            End If

            Return True

        End Function

        ''' <summary>
        ''' Shows the instance login dialog seeded with the last user name and instance. On cancel
        ''' it returns the user name, server, database and the IsFullLogin choice, but no password,
        ''' so PerformLogin can pre-fill the full login dialog. On OK it also returns the password,
        ''' the instance and the security web service URL.
        ''' </summary>
        Private Function GetInstanceLoginCredentials(appInstance As Integer?,
                                                     username As String) _
            As Models.LoginCredentials

            With OpenDialog(GetType(Screens.Login_Instance.Editor.Configuration),
                             New Screens.Login_Instance.Editor.SpawnParameters With {.UserName = username,
                                                                                     .AppInstance = appInstance})

                If .Result = DialogResult.Cancel Then
                    Dim credentials As New Models.LoginCredentials
                    credentials.Username = CType(.Fields, Screens.Login_Instance.Editor.Fields).UserNameTextBox.Value
                    ' SelectedDataRow?. yields Nothing when no instance is selected, which leaves
                    ' Server and Database as Nothing.
                    credentials.Server = CType(.Fields, Screens.Login_Instance.Editor.Fields).AppInstanceComboBox.SelectedDataRow?.Field(Of String)("SERVER")
                    credentials.Database = CType(.Fields, Screens.Login_Instance.Editor.Fields).AppInstanceComboBox.SelectedDataRow?.Field(Of String)("DATABASE")
                    credentials.Cancelled = True
                    credentials.IsFullLogin = CType(.Fields, Screens.Login_Instance.Editor.Fields).IsFullLogin.Value
                    Return credentials
                Else

                    Dim credentials As New Models.LoginCredentials
                    credentials.Username = CType(.Fields, Screens.Login_Instance.Editor.Fields).UserNameTextBox.Value
                    credentials.Password = CType(.Fields, Screens.Login_Instance.Editor.Fields).PasswordNameTextBox.Value
                    credentials.AppInstance = CType(.Fields, Screens.Login_Instance.Editor.Fields).AppInstanceComboBox.SelectedValue
                    credentials.Server = CType(.Fields, Screens.Login_Instance.Editor.Fields).AppInstanceComboBox.SelectedDataRow?.Field(Of String)("SERVER")
                    credentials.Database = CType(.Fields, Screens.Login_Instance.Editor.Fields).AppInstanceComboBox.SelectedDataRow?.Field(Of String)("DATABASE")
                    credentials.SecurityWebServiceURL = CType(.Fields, Screens.Login_Instance.Editor.Fields).AppInstanceComboBox.SelectedDataRow?.Field(Of String)("SECURITYWEBSERVICEURL")
                    ' Always False on this branch, because the Cancel case has already returned
                    ' above.
                    credentials.Cancelled = .Result = DialogResult.Cancel
                    Return credentials

                End If

            End With

        End Function

        ''' <summary>
        ''' Shows the full login dialog pre-filled with the given server, database and user name,
        ''' and returns what was entered. No security web service URL is set, and the instance is
        ''' copied from persisted settings, so the save step in PerformLogin sees no change for that
        ''' field.
        ''' </summary>
        Private Function GetFullLoginCredentials(server As String,
                                                 database As String,
                                                 username As String) _
                                                 As Models.LoginCredentials

            With OpenDialog(GetType(Screens.Login_Full.Editor.Configuration),
                             New Screens.Login_Full.Editor.SpawnParameters With {.ServerName = server,
                                                                                 .DatabaseName = database,
                                                                                 .UserName = username})

                Dim credentials As New Models.LoginCredentials
                credentials.Server = CType(.Fields, Screens.Login_Full.Editor.Fields).ServerNameTextBox.Value
                credentials.Database = CType(.Fields, Screens.Login_Full.Editor.Fields).DatabaseNameTextBox.Value
                credentials.Username = CType(.Fields, Screens.Login_Full.Editor.Fields).UserNameTextBox.Value
                credentials.Password = CType(.Fields, Screens.Login_Full.Editor.Fields).PasswordNameTextBox.Value
                credentials.Cancelled = .Result = DialogResult.Cancel
                credentials.AppInstance = WFSV.PersistentSettings.LastAppInstance
                Return credentials

            End With

        End Function

        ''' <summary>
        ''' Ends the session: it stops further timer work, logs, clears the stored database
        ''' password, shows the optional message and closes all screens. In the Finally it
        ''' optionally starts a new process and then calls MainForm_ForceExit; the Finally still
        ''' runs when closing the screens throws.
        ''' </summary>
        Public Sub PerformLogOut(Optional logOutMessage As String = Nothing,
                                 Optional isRestart As Boolean = False)
            Try
                ' Set first, so RunTimer and PowerModeChanged do not begin another logout while
                ' this one is in progress.
                IsAutoLogOutInProgress = True

                ' Stop Timer until this cycle has completed.
                statusBarTimer.Enabled = False

                ' The message, which may be Nothing, is logged under the Login error type.
                LogError("Logout", DAL.Constants.Enums.ErrorType.Login, logOutMessage)

                WFSV.IsUserLoggedIn = False
                ' Clearing the password also means GetCredentials hands out a Nothing password
                ' from this point on.
                RENNONOR.DataLayer.DBConnection.AppDbCredentials.Password = Nothing

                If logOutMessage _
                    IsNot Nothing Then
                    MessageBoxHelper.ShowOK(logOutMessage, False)
                End If

                CloseAllScreens()

            Catch ex As Exception
                MessageBoxHelper.ShowOK($"{AN_ERROR_OCCURRED_WHILE} logging out: {ex.Message}", False)
            Finally
                ' A restart launches the same executable before this process exits.
                If isRestart Then

                    ' Start up a new instance of the application.
                    Process.Start(Application.ExecutablePath)

                End If
                MainForm_ForceExit()
            End Try

        End Sub

#End Region

#Region " Error Handling "

        ''' <summary>
        ''' Handles a screen abort: it fills in any missing user and log messages, logs the error,
        ''' closes the screen, shows the message, then restores menu permissions and windows.
        ''' Window-handle and out-of-memory exceptions are rethrown to the caller instead of being
        ''' handled here.
        ''' </summary>
        Public Overrides Sub ScreenCriticalError(configuration As CloudStreet.WinForms.Base.Configuration,
                                                 Optional screenName As String = vbNullString,
                                                 <Runtime.CompilerServices.CallerFilePath> Optional filePath As String = vbNullString,
                                                 <Runtime.CompilerServices.CallerMemberName> Optional methodName As String = vbNullString)

            ' Do not trap these errors as they cause an instability with the whole app.
            If configuration.AbortException?.Message.Contains(WINDOW_HANDLE_ERROR_MESSAGE) _
                    OrElse configuration.AbortException?.Message.Contains(OUT_OF_MEMORY_ERROR_MESSAGE) _
                    Then
                Throw configuration.AbortException

            End If

            ' Ensure flags turn off
            WFSV.IsSuppressEvents = False
            ' Clears the modal and lock flags; MenuItemSelected ignores every selection while
            ' IsModal is True.
            IsModal = False
            IsLocked = False

            ' Set up custom error message for user if none provided.
            If configuration.UserAbortErrorMessage _
                Is Nothing Then

                ' none specified so use generic message.
                If configuration.AbortException _
                    IsNot Nothing Then
                    ' The user-facing message names the ScreenTitle, while the log message built
                    ' below names the ScreenName.
                    configuration.UserAbortErrorMessage = $"The '{configuration.ScreenTitle}' screen was closed due to an unhandled exception:{vbNewLine}{vbNewLine}{configuration.AbortException.Message}"
                Else
                    configuration.UserAbortErrorMessage = $"The '{configuration.ScreenTitle}' screen was closed due to an error:{vbNewLine}{vbNewLine}{configuration.AbortErrorMessage}"
                End If

            End If

            ' Set up custom error message for the Error Log if none provided in Config.
            If configuration.AbortErrorMessage _
                Is Nothing Then

                ' none specified so use generic message.
                If configuration.AbortException _
                    IsNot Nothing Then
                    configuration.AbortErrorMessage = $"The '{configuration.ScreenName}' screen was closed due to an unhandled exception:{vbNewLine}{vbNewLine}{configuration.AbortException.Message}"
                Else
                    configuration.AbortErrorMessage = $"The '{configuration.ScreenName}' screen was closed due to an error:{vbNewLine}{vbNewLine}{configuration.AbortErrorMessage}"
                End If

            End If

            ' If still no error message then show the default message.
            If configuration.AbortErrorMessage _
                    Is Nothing Then
                ' When no log message could be built, the user message is logged instead.
                configuration.AbortErrorMessage = configuration.UserAbortErrorMessage
            End If

            ' set up the error type if not set prior to this.
            Dim contextFileName As String = String.Format("{0} - {1}", If(screenName, TrimBeforeFirst(TrimAfter(TrimAfter(filePath.ToString, ".Main\Screens\Gen\"), "\"), "\")), methodName)
            ' The context joins screenName, or a name cut from the caller's file path with
            ' TrimAfter and TrimBeforeFirst, with the caller's method name. An AbortErrorType of
            ' zero or less is replaced by type 19.
            LogError(contextFileName, If(configuration.AbortErrorType > 0, configuration.AbortErrorType, 19), configuration.UserAbortErrorMessage, configuration.AbortErrorMessage, configuration.AbortDebugInfo, configuration.AbortException, Nothing, Nothing, Nothing, configuration.AbortParameterText)

            ' Set the Configuration to aborted so the screen will close.
            configuration.IsAborted = True

            ' Send a message to the Configuration so that it sets any relevant variables.
            MyBase.CloseScreen(configuration)

            ' The message is shown after CloseScreen; ClearAbortAndClose then resets the abort
            ' state on the configuration.
            MessageBoxHelper.ShowOK(configuration.UserAbortErrorMessage, False)
            configuration.ClearAbortAndClose()
            ' Both menus go back to Editable, in step with the IsModal reset above.
            LeftMenu.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Editable
            TopMenu.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Editable

            ' Windows not released so reset them.
            MyBase.ResetAllWindows()

        End Sub

        ''' <summary>
        ''' Logs a failed ProcResult under ScreenProcResultError, using the user message, extended
        ''' message and parameter text. CallerFilePath and CallerMemberName supply the location at
        ''' the call site, and being Shared it needs no MainForm instance.
        ''' </summary>
        Public Shared Sub LogScreenProcResultError(procResult As Common.DAL.Framework.ProcResult,
                                                   <Runtime.CompilerServices.CallerFilePath> Optional filePath As String = vbNullString,
                                                   <Runtime.CompilerServices.CallerMemberName> Optional methodName As String = vbNullString)

            ' set up the error type if not set prior to this.
            Dim contextFileName As String = String.Format("{0} - {1}", TrimBeforeFirst(TrimAfter(TrimAfter(filePath.ToString, ".Main\Screens\Gen\"), "\"), "\"), methodName)
            LogError(contextFileName, DAL.Constants.Enums.ErrorType.ScreenProcResultError, procResult.UserErrorMessage(), procResult.ExtendedErrorMessage, Nothing, Nothing, Nothing, Nothing, Nothing, procResult.ParameterText)

        End Sub

        ''' <summary>
        ''' Shared logger for exceptions caught inside screen methods. It builds the context the
        ''' same way as LogScreenProcResultError and logs under CustomMethodException.
        ''' </summary>
        Public Shared Sub LogCustomMethodException(ex As Exception,
                                                   <Runtime.CompilerServices.CallerFilePath> Optional filePath As String = vbNullString,
                                                   <Runtime.CompilerServices.CallerMemberName> Optional methodName As String = vbNullString)

            ' set up the error type if not set prior to this.
            Dim contextFileName As String = String.Format("{0} - {1}", TrimBeforeFirst(TrimAfter(TrimAfter(filePath.ToString, ".Main\Screens\Gen\"), "\"), "\"), methodName)
            LogError(contextFileName, DAL.Constants.Enums.ErrorType.CustomMethodException, Nothing, Nothing, Nothing, ex)

        End Sub

        ''' <summary>
        ''' Logs a handled exception under WindowsMethodException, using the event name as the
        ''' context together with the user message and parameter text.
        ''' </summary>
        Public Overrides Sub LogHandledWindowsException(eventName As String,
                                                         userErrorMessage As String,
                                                         Optional parameterText As String = vbNullString,
                                                         Optional ex As Exception = Nothing)

            LogError(eventName, DAL.Constants.Enums.ErrorType.WindowsMethodException, userErrorMessage, Nothing, Nothing, ex, Nothing, Nothing, Nothing, parameterText)
        End Sub

        ''' <summary>
        ''' Logs plain text as ScreenRuntimeError. The text goes in the same argument position where
        ''' ScreenCriticalError passes its log message.
        ''' </summary>
        Public Sub LogScreenRuntimeError(errorMessage As String,
                                         <Runtime.CompilerServices.CallerFilePath> Optional filePath As String = vbNullString,
                                         <Runtime.CompilerServices.CallerMemberName> Optional methodName As String = vbNullString)

            ' set up the error type if not set prior to this.
            Dim contextFileName As String = String.Format("{0} - {1}", TrimBeforeFirst(TrimAfter(TrimAfter(filePath.ToString, ".Main\Screens\Gen\"), "\"), "\"), methodName)
            LogError(contextFileName, DAL.Constants.Enums.ErrorType.ScreenRuntimeError, Nothing, errorMessage)

        End Sub

        ''' <summary>
        ''' Forwards AppDomain unhandled exceptions; ExceptionObject is passed straight to
        ''' LogUnhandledException.
        ''' </summary>
        Private Sub UnhandledExceptionHandler(sender As Object,
                                              e As UnhandledExceptionEventArgs)
            LogUnhandledException(e.ExceptionObject)
        End Sub

        Private Sub UnhandledThreadExceptionHandler(sender As Object,
                                                    e As ThreadExceptionEventArgs)
            LogUnhandledException(e.Exception)
        End Sub

        ''' <summary>
        ''' Last-resort handler. Resource errors close all screens and show a fixed message; other
        ''' errors open the critical error dialog and, on OK, email a report with a screenshot to
        ''' RENNONOR.AlertEmailAddress. In both cases the error is logged, a new instance starts
        ''' unless the message reports out of memory, and the application exits. If any step throws,
        ''' the Catch retries the log and the restart, each guarded on its own, and then exits.
        ''' </summary>
        Private Sub LogUnhandledException(ex As Exception)

            Dim systemMessage As String = Nothing
            Dim feedback As String = Nothing
            Dim stackTrace As String = Nothing

            Try

                Call ResetTabFilterEventTally()
                ' While the form is disposing, nothing is logged and no restart happens.
                If Disposing _
                        Then
                    Exit Sub
                End If

                Dim IsWindowHandleError As Boolean = ex.Message.Contains(WINDOW_HANDLE_ERROR_MESSAGE)
                Dim IsOutOfMemoryError As Boolean = ex.Message.Contains(OUT_OF_MEMORY_ERROR_MESSAGE)

                ' Do not trap these errors as they cause an instability with the whole app.
                If IsWindowHandleError _
                        OrElse IsOutOfMemoryError _
                        Then

                    ' Screens and cached reusable screens are released before the message box
                    ' opens.
                    CloseAllScreens()
                    RemoveAllReusableScreens()

                    ' Show the error message to the User.
                    If IsOutOfMemoryError Then

                        ' try to collect any memory, not sure if this will help.
                        GC.Collect()

                        systemMessage = $"There is not enough system memory to open this screen.{vbNewLine}{vbNewLine}Click 'OK' to close { RENNONOR.AppDisplayName}, it is recommended that you restart your computer."

                    Else
                        systemMessage = $"There are not enough system resources to open this screen.{vbNewLine}{vbNewLine}Click 'OK' to restart { RENNONOR.AppDisplayName}.{vbNewLine}{vbNewLine}If this happens again you may need to restart your computer."

                    End If

                    MessageBoxHelper.ShowOK(systemMessage, False)

                Else
                    ' This text is logged as the system message when the critical error dialog
                    ' path runs.
                    systemMessage = "Critical Error Editor"
                    ' Example: the marker is 35 characters long, so if it starts at index 100, the
                    ' trace kept starts at index 135. When the marker is absent, the whole trace
                    ' is used.
                    Dim contextToSearch As String = "System.Environment.get_StackTrace()"

                    Dim contextIndex As Integer
                    contextIndex = ex.StackTrace.IndexOf(contextToSearch,
                                                         System.StringComparison.OrdinalIgnoreCase)
                    If contextIndex >= 0 Then
                        stackTrace = ex.StackTrace.Substring(contextIndex + contextToSearch.Length)
                    Else
                        stackTrace = ex.StackTrace
                    End If

                    With OpenDialog(GetType(Screens.CriticalError.Editor.Configuration),
                                    New Screens.CriticalError.Editor.SpawnParameters)

                        ' Only OK in the dialog sends the email; on Cancel the error is still
                        ' logged and the restart still happens below.
                        If .Result = DialogResult.OK Then

                            With CType(.Fields, Screens.CriticalError.Editor.Fields)

                                ' The database name appears both in the email body and in the
                                ' subject.
                                Dim dbName As String = RENNONOR.DataLayer.DBConnection.AppDbCredentials.Database
                                Dim body As New Text.StringBuilder
                                feedback = .NotesTextBox.Value

                                ' The HTML body lists the application, database, version, user,
                                ' optional feedback, exception message and trimmed stack trace, in
                                ' that order.
                                body.Append("<p style=""font-size : 10pt; font-family : Helvetica"">")
                                body.Append($"<b>Application:</b> {RENNONOR.AppDisplayName}<br>")
                                body.Append($"<b>Database:</b> {dbName}<br>")
                                body.Append($"<b>Version:</b> {VersionHelper.GetAssemblyVersionAsString()}<br>")
                                body.Append($"<b>User:</b> {WFSV.CurrentUser.DisplayName}<br>")
                                If feedback IsNot Nothing Then
                                    body.Append($"<br><b>User's Feedback / Description:</b><br>{feedback}<br>")
                                End If
                                body.Append($"<br><b>Exception:</b><br>{ex.Message}<br>")
                                body.Append($"<br><b>Stack Trace:</b><br>{stackTrace}<br>")
                                body.Append("</p>")

                                Dim mail As New EmailHelper(Nothing, Nothing)
                                With mail
                                    .IsHideFooter = True
                                    .Subject = $"{dbName} - Critical Error"
                                    ' Blocks while the screenshot attempts run; when both attempts
                                    ' fail, a note is added to the body instead of an attachment.
                                    Dim screenshotByteArray As Byte() = GetApplicationScreenshot()
                                    If screenshotByteArray IsNot Nothing Then
                                        .AddAttachment("screenshot.jpg", screenshotByteArray)
                                    Else
                                        ' Screenshot failed.
                                        body.Append("<p><b>Error: Screenshot Failed</b></p>")
                                    End If
                                    .Body = body.ToString()
                                    .AddRecipient(RENNONOR.AlertEmailAddress, Nothing)
                                    .Send(True, Nothing, 2)
                                End With

                            End With
                        End If
                    End With
                End If

                ' Logged after the message or the email, with the user's feedback as the last
                ' argument.
                LogError("Critical Error", DAL.Constants.Enums.ErrorType.AppCriticalError, systemMessage, Nothing, Nothing, ex, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, feedback)

                ' No restart after an out-of-memory error; the message shown earlier recommends
                ' restarting the computer instead.
                If Not IsOutOfMemoryError Then

                    ' Start up a new instance of the application.
                    Process.Start(Application.ExecutablePath)

                End If
                Application.Exit()
            Catch
                ' Each recovery step has its own Try, so a failing log does not block the restart,
                ' and neither of them blocks the exit.
                Try
                    LogError("Critical Error", DAL.Constants.Enums.ErrorType.AppCriticalError, systemMessage, Nothing, Nothing, ex, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, feedback)
                Catch
                End Try
                Try
                    If Not ex.Message.Contains(OUT_OF_MEMORY_ERROR_MESSAGE) Then
                        Process.Start(Application.ExecutablePath)
                    End If
                Catch
                End Try
                Application.Exit()
            End Try

        End Sub

        ''' <summary>
        ''' Makes two attempts. The first waits 2 s for focus and 2 s for the clipboard, the retry
        ''' waits 5 s and 10 s, so when both fail the caller is blocked for at least 19 seconds.
        ''' </summary>
        Private Function GetApplicationScreenshot() _
            As Byte()

            GetApplicationScreenshot = TryGetApplicationScreenshot()
            If GetApplicationScreenshot Is Nothing Then
                GetApplicationScreenshot = TryGetApplicationScreenshot(True)
            End If

        End Function

        ''' <summary>
        ''' Focuses the application window, sends Alt+Print Screen (% is Alt in SendKeys), waits,
        ''' and then reads a Bitmap from the clipboard, which replaces whatever the clipboard held.
        ''' An exception or a clipboard without a bitmap returns Nothing.
        ''' </summary>
        Private Function TryGetApplicationScreenshot(Optional isRetry As Boolean = False) _
            As Byte()

            Try
                SelectApplicationWindow()

                ' Allow time for the application to be focused on.
                Thread.Sleep(If(isRetry, 5000, 2000))

                ' Copy an image of the App to the Clipboard.
                SendKeys.SendWait("%{PRTSC}")

                ' Wait for the application screenshot to be copied then release the Clipboard data.
                Thread.Sleep(If(isRetry, 10000, 2000))

                Dim bt As Bitmap = CType(Clipboard.GetDataObject.GetData(DataFormats.Bitmap),
                                         Bitmap)

                If bt Is Nothing Then

                    Return Nothing

                End If

                ' ImageConverter turns the Bitmap into a Byte array; the attachment name is chosen
                ' by the caller.
                Dim converter = New ImageConverter
                Return CType(converter.ConvertTo(bt,
                                                 GetType(Byte())),
                             Byte())

            Catch
                Return Nothing
            End Try

        End Function

#End Region

#Region " Form Event Handlers "

        Protected Overrides Sub OnFormClosing(e As System.Windows.Forms.FormClosingEventArgs)
            MyBase.OnFormClosing(e)
        End Sub

        ''' <summary>
        ''' Opens the screen for a menu key from either menu, and nothing opens while IsModal is
        ''' True. List and details keys go through OpenScreen with True as the third argument,
        ''' editor keys through OpenDialog, and two of those pass the current user's ID. A key
        ''' without a case throws ApplicationException, so every key the menus can raise must appear
        ''' here.
        ''' </summary>
        Public Sub MenuItemSelected(ByVal sender As Object,
                                    e As CloudStreet.WinForms.Events.MenuItemSelectedEventArgs)

            ' This is to prevent the MainForm stealing focus when the F10 key has been pressed.
            LeftMenu.Focus()

            ' Focus has already moved to the left menu, even when the selection is ignored here.
            If IsModal Then

                ' Don't allow the opening of another Screen
                Exit Sub

            End If

            Select Case e.MenuItem

                ' Every list and details case follows this pattern: a Configuration type and a new
                ' SpawnParameters with nothing set. This key also carries the action-count badge
                ' set by RefreshMenuItems.
                Case "Action_List" : OpenScreen(GetType(Screens.Action.List.Configuration),
                                                New Screens.Action.List.SpawnParameters,
                                                True)

                Case "ContactLog_List" : OpenScreen(GetType(Screens.ContactLog.List.Configuration),
                                                    New Screens.ContactLog.List.SpawnParameters,
                                                    True)

                Case "SalesOrder_List" : OpenScreen(GetType(Screens.SalesOrder.List.Configuration),
                                                    New Screens.SalesOrder.List.SpawnParameters,
                                                    True)

                Case "SalesOrderLine_Pending_List" : OpenScreen(GetType(Screens.SalesOrderLine_Pending.List.Configuration),
                                                                New Screens.SalesOrderLine_Pending.List.SpawnParameters,
                                                                True)

                Case "SalesOrderLine_ShortQty_List" : OpenScreen(GetType(Screens.SalesOrderLine_ShortQty.List.Configuration),
                                                                 New Screens.SalesOrderLine_ShortQty.List.SpawnParameters,
                                                                 True)


                Case "ClientReceipt_List" : OpenScreen(GetType(Screens.ClientReceipt.List.Configuration),
                                                    New Screens.ClientReceipt.List.SpawnParameters,
                                                    True)


                Case "Client_List" : OpenScreen(GetType(Screens.Client.List.Configuration),
                                                New Screens.Client.List.SpawnParameters,
                                                True)

                Case "ProductList_Details" : OpenScreen(GetType(Screens.ProductList.Details.Configuration),
                                                        New Screens.ProductList.Details.SpawnParameters,
                                                        True)

                Case "ProductSelection_List" : OpenScreen(GetType(Screens.ProductSelection.List.Configuration),
                                                          New Screens.ProductSelection.List.SpawnParameters,
                                                          True)

                Case "Product_Flag_List" : OpenScreen(GetType(Screens.Product_Flag.List.Configuration),
                                                      New Screens.Product_Flag.List.SpawnParameters,
                                                      True)

                Case "ProductPrice_List" : OpenScreen(GetType(Screens.ProductPrice.List.Configuration),
                                                      New Screens.ProductPrice.List.SpawnParameters,
                                                      True)

                Case "ClientPrice_Details" : OpenScreen(GetType(Screens.ClientPrice.Details.Configuration),
                                                        New Screens.ClientPrice.Details.SpawnParameters,
                                                        True)

                Case "ClientPriceGroup_List" : OpenScreen(GetType(Screens.ClientPriceGroup.List.Configuration),
                                                          New Screens.ClientPriceGroup.List.SpawnParameters,
                                                          True)

                Case "ClientPriceGroupPrice_Details" : OpenScreen(GetType(Screens.ClientPriceGroupPrice.Details.Configuration),
                                                       New Screens.ClientPriceGroupPrice.Details.SpawnParameters,
                                                       True)

                Case "SalesOrder_Dispatch_List" : OpenScreen(GetType(Screens.SalesOrder_Dispatch.List.Configuration),
                                                             New Screens.SalesOrder_Dispatch.List.SpawnParameters,
                                                             True)

                Case "TillReconciliation_List" : OpenScreen(GetType(Screens.TillReconciliation.List.Configuration),
                                                            New Screens.TillReconciliation.List.SpawnParameters,
                                                            True)

                Case "WooCommerceExport_Details" : OpenScreen(GetType(Screens.WooCommerceExport.Details.Configuration),
                                                              New Screens.WooCommerceExport.Details.SpawnParameters,
                                                              True)

                ' This key also carries a retry-count badge that RefreshMenuItems sets from the
                ' import log count.
                Case "WooCommerceImport_Details" : OpenScreen(GetType(Screens.WooCommerceImport.Details.Configuration),
                                                              New Screens.WooCommerceImport.Details.SpawnParameters,
                                                              True)

                Case "PurchaseOrder_List" : OpenScreen(GetType(Screens.PurchaseOrder.List.Configuration),
                                                       New Screens.PurchaseOrder.List.SpawnParameters,
                                                       True)

                Case "PurchaseOrderLine_Analysis_List" : OpenScreen(GetType(Screens.PurchaseOrderLine_Analysis.List.Configuration),
                                                                    New Screens.PurchaseOrderLine_Analysis.List.SpawnParameters,
                                                                    True)

                Case "SupplierPrice_List" : OpenScreen(GetType(Screens.SupplierPrice.List.Configuration),
                                                       New Screens.SupplierPrice.List.SpawnParameters,
                                                       True)

                Case "SupplierQuote_List" : OpenScreen(GetType(Screens.SupplierQuote.List.Configuration),
                                                       New Screens.SupplierQuote.List.SpawnParameters,
                                                       True)

                Case "Supplier_List" : OpenScreen(GetType(Screens.Supplier.List.Configuration),
                                                  New Screens.Supplier.List.SpawnParameters,
                                                  True)

                Case "Stock_Total_List" : OpenScreen(GetType(Screens.Stock_Total.List.Configuration),
                                                     New Screens.Stock_Total.List.SpawnParameters,
                                                     True)

                Case "Stock_Location_List" : OpenScreen(GetType(Screens.Stock_Location.List.Configuration),
                                                        New Screens.Stock_Location.List.SpawnParameters,
                                                        True)

                Case "Stock_Manage_List" : OpenScreen(GetType(Screens.Stock_Manage.List.Configuration),
                                                      New Screens.Stock_Manage.List.SpawnParameters,
                                                      True)

                Case "PurchaseOrder_DeliveryCheckIn_List" : OpenScreen(GetType(Screens.PurchaseOrder_DeliveryCheckIn.List.Configuration),
                                                                       New Screens.PurchaseOrder_DeliveryCheckIn.List.SpawnParameters,
                                                                       True)

                Case "PickList_List" : OpenScreen(GetType(Screens.PickList.List.Configuration),
                                                  New Screens.PickList.List.SpawnParameters,
                                                  True)

                Case "StockTake_List" : OpenScreen(GetType(Screens.StockTake.List.Configuration),
                                                   New Screens.StockTake.List.SpawnParameters,
                                                   True)

                Case "PurchaseOrder_StockReturn_List" : OpenScreen(GetType(Screens.PurchaseOrder_StockReturn.List.Configuration),
                                                                   New Screens.PurchaseOrder_StockReturn.List.SpawnParameters,
                                                                   True)

                Case "StockTarget_List" : OpenScreen(GetType(Screens.StockTarget.List.Configuration),
                                                     New Screens.StockTarget.List.SpawnParameters,
                                                     True)

                Case "Stock_Discontinuation_List" : OpenScreen(GetType(Screens.Stock_Discontinuation.List.Configuration),
                                                               New Screens.Stock_Discontinuation.List.SpawnParameters,
                                                               True)

                Case "Stock_Movement_List" : OpenScreen(GetType(Screens.Stock_Movement.List.Configuration),
                                                        New Screens.Stock_Movement.List.SpawnParameters,
                                                        True)

                Case "PurchaseOrder_GRNIAnalysis_List" : OpenScreen(GetType(Screens.PurchaseOrder_GRNIAnalysis.List.Configuration),
                                                                    New Screens.PurchaseOrder_GRNIAnalysis.List.SpawnParameters,
                                                                    True)

                Case "Stock_AgedReport_List" : OpenScreen(GetType(Screens.Stock_AgedReport.List.Configuration),
                                                          New Screens.Stock_AgedReport.List.SpawnParameters,
                                                          True)

                Case "WineSearcherReport_List" : OpenScreen(GetType(Screens.WineSearcherReport.List.Configuration),
                                                            New Screens.WineSearcherReport.List.SpawnParameters,
                                                            True)

                Case "Movement_RetailStock_Details" : OpenScreen(GetType(Screens.Movement_RetailStock.Details.Configuration),
                                                                 New Screens.Movement_RetailStock.Details.SpawnParameters,
                                                                 True)

                Case "BrokingClientPrice_List" : OpenScreen(GetType(Screens.BrokingClientPrice.List.Configuration),
                                                             New Screens.BrokingClientPrice.List.SpawnParameters,
                                                             True)

                Case "BrokingStock_List" : OpenScreen(GetType(Screens.BrokingStock.List.Configuration),
                                                      New Screens.BrokingStock.List.SpawnParameters,
                                                      True)

                Case "BrokingBondedStock_List" : OpenScreen(GetType(Screens.BrokingBondedStock.List.Configuration),
                                                            New Screens.BrokingBondedStock.List.SpawnParameters,
                                                            True)

                Case "CombinedBrokingReport_List" : OpenScreen(GetType(Screens.CombinedBrokingReport.List.Configuration),
                                                               New Screens.CombinedBrokingReport.List.SpawnParameters,
                                                               True)
                Case "SageExport_Details" : OpenScreen(GetType(Screens.SageExport.Details.Configuration),
                                                         New Screens.SageExport.Details.SpawnParameters,
                                                         True)

                Case "ClientStock_List" : OpenScreen(GetType(Screens.ClientStock.List.Configuration),
                                                               New Screens.ClientStock.List.SpawnParameters,
                                                               True)

                Case "BondedStock_List" : OpenScreen(GetType(Screens.BondedStock.List.Configuration),
                                                     New Screens.BondedStock.List.SpawnParameters,
                                                     True)

                Case "BondedPickList_List" : OpenScreen(GetType(Screens.BondedPickList.List.Configuration),
                                                        New Screens.BondedPickList.List.SpawnParameters,
                                                        True)

                Case "BondedStockTransfer_List" : OpenScreen(GetType(Screens.BondedStockTransfer.List.Configuration),
                                                             New Screens.BondedStockTransfer.List.SpawnParameters,
                                                             True)

                Case "SalesOrderLine_SalesAnalysis_Details" : OpenScreen(GetType(Screens.SalesOrderLine_SalesAnalysis.Details.Configuration),
                                                                         New Screens.SalesOrderLine_SalesAnalysis.Details.SpawnParameters,
                                                                         True)

                Case "VoucherNo_List" : OpenScreen(GetType(Screens.VoucherNo.List.Configuration),
                                                   New Screens.VoucherNo.List.SpawnParameters,
                                                   True)

                Case "SalesOrderLine_TradingComparison_List" : OpenScreen(GetType(Screens.SalesOrderLine_TradingComparison.List.Configuration),
                                                                          New Screens.SalesOrderLine_TradingComparison.List.SpawnParameters,
                                                                          True)

                Case "ClientInvoiceSummary_Details" : OpenScreen(GetType(Screens.ClientInvoiceSummary.Details.Configuration),
                                                                 New Screens.ClientInvoiceSummary.Details.SpawnParameters,
                                                                 True)
                Case "ClientStatement_List" : OpenScreen(GetType(Screens.ClientStatement.List.Configuration),
                                                   New Screens.ClientStatement.List.SpawnParameters,
                                                   True)

                Case "ClientReceipt_Balance_List" : OpenScreen(GetType(Screens.ClientReceipt_Balance.List.Configuration),
                                                    New Screens.ClientReceipt_Balance.List.SpawnParameters,
                                                    True)

                Case "ClientDirectDebit_List" : OpenScreen(GetType(Screens.ClientDirectDebit.List.Configuration),
                                                   New Screens.ClientDirectDebit.List.SpawnParameters,
                                                   True)

                Case "ClientReceipt_Allocation_List" : OpenScreen(GetType(Screens.ClientReceipt_Allocation.List.Configuration),
                                                    New Screens.ClientReceipt_Allocation.List.SpawnParameters,
                                                    True)

                Case "SupplierInvoice_List" : OpenScreen(GetType(Screens.SupplierInvoice.List.Configuration),
                                               New Screens.SupplierInvoice.List.SpawnParameters,
                                               True)

                Case "SupplierInvoice_Balance_List" : OpenScreen(GetType(Screens.SupplierInvoice_Balance.List.Configuration),
                                                   New Screens.SupplierInvoice_Balance.List.SpawnParameters,
                                                   True)

                Case "SupplierInvoice_Allocation_List" : OpenScreen(GetType(Screens.SupplierInvoice_Allocation.List.Configuration),
                                              New Screens.SupplierInvoice_Allocation.List.SpawnParameters,
                                              True)

                Case "ClientType_List" : OpenScreen(GetType(Screens.ClientType.List.Configuration),
                                                     New Screens.ClientType.List.SpawnParameters,
                                                     True)

                Case "Colour_List" : OpenScreen(GetType(Screens.Colour.List.Configuration),
                                                 New Screens.Colour.List.SpawnParameters,
                                                 True)

                Case "Currency_List" : OpenScreen(GetType(Screens.Currency.List.Configuration),
                                                 New Screens.Currency.List.SpawnParameters,
                                                 True)

                Case "DirectDebitScheduleType_List" : OpenScreen(GetType(Screens.DirectDebitScheduleType.List.Configuration),
                                                           New Screens.DirectDebitScheduleType.List.SpawnParameters,
                                                           True)

                Case "DeliveryMethod_List" : OpenScreen(GetType(Screens.DeliveryMethod.List.Configuration),
                                         New Screens.DeliveryMethod.List.SpawnParameters,
                                         True)

                Case "Location_List" : OpenScreen(GetType(Screens.Location.List.Configuration),
                                                           New Screens.Location.List.SpawnParameters,
                                                           True)

                Case "ExciseCode_List" : OpenScreen(GetType(Screens.ExciseCode.List.Configuration),
                                                           New Screens.ExciseCode.List.SpawnParameters,
                                                           True)

                Case "Region_Details" : OpenScreen(GetType(Screens.Region.Details.Configuration),
                                                           New Screens.Region.Details.SpawnParameters,
                                                           True)

                Case "RemoteServer_List" : OpenScreen(GetType(Screens.RemoteServer.List.Configuration),
                                                           New Screens.RemoteServer.List.SpawnParameters,
                                                           True)

                Case "Producer_List" : OpenScreen(GetType(Screens.Producer.List.Configuration),
                                                   New Screens.Producer.List.SpawnParameters,
                                                   True)

                Case "ProductTag_List" : OpenScreen(GetType(Screens.ProductTag.List.Configuration),
                                             New Screens.ProductTag.List.SpawnParameters,
                                             True)

                Case "ProductType_List" : OpenScreen(GetType(Screens.ProductType.List.Configuration),
                                         New Screens.ProductType.List.SpawnParameters,
                                         True)

                Case "ProductCategory_List" : OpenScreen(GetType(Screens.ProductCategory.List.Configuration),
                                         New Screens.ProductCategory.List.SpawnParameters,
                                         True)

                Case "ProductSubCategory_List" : OpenScreen(GetType(Screens.ProductSubCategory.List.Configuration),
                                         New Screens.ProductSubCategory.List.SpawnParameters,
                                         True)

                Case "StockLocation_List" : OpenScreen(GetType(Screens.StockLocation.List.Configuration),
                                         New Screens.StockLocation.List.SpawnParameters,
                                         True)

                Case "SupplierType_List" : OpenScreen(GetType(Screens.SupplierType.List.Configuration),
                                                 New Screens.SupplierType.List.SpawnParameters,
                                                 True)

                Case "Title_List" : OpenScreen(GetType(Screens.Title.List.Configuration),
                                                         New Screens.Title.List.SpawnParameters,
                                                         True)

                Case "Variety_List" : OpenScreen(GetType(Screens.Variety.List.Configuration),
                                                   New Screens.Variety.List.SpawnParameters,
                                                   True)

                Case "VATRate_List" : OpenScreen(GetType(Screens.VATRate.List.Configuration),
                                         New Screens.VATRate.List.SpawnParameters,
                                         True)

                Case "VATType_List" : OpenScreen(GetType(Screens.VATType.List.Configuration),
                                         New Screens.VATType.List.SpawnParameters,
                                         True)

                Case "EventLog_List" : OpenScreen(GetType(Screens.EventLog.List.Configuration),
                                                 New Screens.EventLog.List.SpawnParameters,
                                                 True)

                Case "ErrorLog_List" : OpenScreen(GetType(Screens.ErrorLog.List.Configuration),
                                                 New Screens.ErrorLog.List.SpawnParameters,
                                                 True)

                Case "DBUser_List" : OpenScreen(GetType(Screens.DBUser.List.Configuration),
                                                 New Screens.DBUser.List.SpawnParameters,
                                                 True)

                Case "DBUserRole_List" : OpenScreen(GetType(Screens.DBUserRole.List.Configuration),
                                                  New Screens.DBUserRole.List.SpawnParameters,
                                                  True)

                Case "DBUserRoleSecurity_List" : OpenScreen(GetType(Screens.DBUserRoleSecurity.List.Configuration),
                                                  New Screens.DBUserRoleSecurity.List.SpawnParameters,
                                                  True)

                ' Passes the signed-in user's ID from WFSV.CurrentUser.
                Case "DBUser_CurrentLocation_Editor" : OpenDialog(GetType(Screens.DBUser_CurrentLocation.Editor.Configuration),
                                                            New Screens.DBUser_CurrentLocation.Editor.SpawnParameters With {.DBUserID = WFSV.CurrentUser.UserID})

                Case "Config_Editor" : OpenDialog(GetType(Screens.Config.Editor.Configuration),
                                                  New Screens.Config.Editor.SpawnParameters With {.ConfigID = 1})

                Case "DBUser_Options_Editor" : OpenDialog(GetType(Screens.DBUser_Options.Editor.Configuration),
                                                            New Screens.DBUser_Options.Editor.SpawnParameters With {.DBUserID = WFSV.CurrentUser.UserID})

                Case "About_Editor" : OpenDialog(GetType(Screens.About.Editor.Configuration),
                                                 New Screens.About.Editor.SpawnParameters)

                Case "RedrawNextView" : ExpireNextView()

                ' Not mandatory: a cancel simply closes the editor, and the return value is not
                ' used.
                Case "ChangePassword" : ShowPasswordEditor(False)

                ' Calls ExpireAllCache, refreshes the current screen and runs a timer cycle at
                ' once, so the status bar and badges update; any exception is swallowed.
                Case "RefreshCache"
                    Try
                        RENNONOR.DataLayer.ExpireAllCache()
                        RefreshScreen()
                        RunTimer(Nothing, Nothing)
                    Catch ex As Exception
                        ' Do no need to throw error here.
                    End Try

                ' An unmatched key raises an exception instead of being silently ignored.
                Case Else : Throw New ApplicationException("Unknown Menu Option detected")

            End Select

        End Sub

        ''' <summary>
        ''' Updates the two menu badges when a user is logged in, then clears
        ''' RENNONOR.IsRefreshMenuCount in every case. When SafeRows gives no row, the ?. operator
        ''' passes Nothing as the count.
        ''' </summary>
        Public Sub RefreshMenuItems()

            If WFSV.IsUserLoggedIn _
            Then
                ' Action-list badge under the SalesAndPricing group, taken from CONTACTLOGCOUNT in
                ' ContactLog_ActionCount.
                LeftMenu.SetMenuOptionCount("SalesAndPricing",
                                        "Action_List",
                                        GeneralHelpers.SafeRows(RENNONOR.DataLayer.ContactLog_ActionCount.Get().Data, 0)?.Field(Of Integer?)(Silos.ContactLog_ActionCount.Fields.CONTACTLOGCOUNT))

            End If

            If WFSV.IsUserLoggedIn _
            Then
                ' Import details badge under the same group, taken from RETRYCOUNT in the import
                ' log count.
                LeftMenu.SetMenuOptionCount("SalesAndPricing",
                                        "WooCommerceImport_Details",
                                        GeneralHelpers.SafeRows(RENNONOR.DataLayer.WooCommerceImport_LogCount.Get().Data, 0)?.Field(Of Integer?)(Silos.WooCommerceImport_LogCount.Fields.RETRYCOUNT))

            End If

            RENNONOR.IsRefreshMenuCount = False

        End Sub

        ''' <summary>
        ''' Login runs after the base OnLoad, and its boolean result is not used.
        ''' </summary>
        Protected Overrides Sub OnLoad(e As EventArgs)
            MyBase.OnLoad(e)
            PerformLogin()
        End Sub

        ''' <summary>
        ''' Tied to Application.ApplicationExit in the constructor.
        ''' </summary>
        Private Sub OnExit()
            PerformLogOut()
        End Sub

#End Region

#Region " Processing HourGlass "

        ''' <summary>
        ''' Target of the DAL hourglass delegate set in the constructor; the methods below form
        ''' matching pairs for process, email and reporting work.
        ''' </summary>
        Private Sub ShowDALHourGlass()
            MousePointerHelper.ShowDALHourGlass()
        End Sub

        Private Sub HideDALHourGlass()
            MousePointerHelper.HideDALHourGlass()
        End Sub

        Private Sub ShowProcessHourGlass()
            MousePointerHelper.ShowProcessHourGlass()
        End Sub

        Private Sub HideProcessHourGlass()
            MousePointerHelper.HideProcessHourGlass()
        End Sub

        Private Sub ShowEmailHourGlass()
            MousePointerHelper.ShowEmailHourGlass()
        End Sub

        Private Sub HideEmailHourGlass()
            MousePointerHelper.HideEmailHourGlass()
        End Sub

        Private Sub ShowReportingHourGlass()
            MousePointerHelper.ShowReportingHourGlass()
        End Sub

        Private Sub HideReportingHourGlass()
            MousePointerHelper.HideReportingHourGlass()
        End Sub

#End Region

#Region " DAL Events "

        ''' <summary>
        ''' Target of RENNONOR.HandleError; shows a critical MsgBox with the assembly's title in the
        ''' caption.
        ''' </summary>
        Private Sub HandleError(errorMessage As String)
            MsgBox(errorMessage, MsgBoxStyle.Critical, My.Application.Info.Title)
        End Sub

        ''' <summary>
        ''' Only the thread recorded in WFSV.MainThreadId sees the warning; calls from other threads
        ''' return without a message. Example: with MaxRows 5000 the text reads "Only the top 5000
        ''' rows are being displayed."
        ''' </summary>
        Private Sub HandleDALIsMaxRows(cacheItem As QUAVIRA.Common.DAL.Framework.CacheItem)
            If Environment.CurrentManagedThreadId = WFSV.MainThreadId _
                Then
                MessageBoxHelper.ShowOK($"Your search returned a large volume of data.{vbNewLine}{vbNewLine}Only the top {cacheItem.MaxRows} rows are being displayed.", False)
            End If
        End Sub

#End Region

#Region " WF Event "

        ''' <summary>
        ''' Target of WFSV.LogUserActivity. It keeps a rolling list of timestamped event names,
        ''' checks that the timer is still running, then records the activity time used by
        ''' RunTimer's idle checks and collapses the left menu. A Nothing event name skips the list
        ''' but still counts as activity.
        ''' </summary>
        Private Sub LogUserActivity(eventName As String)

            If eventName _
                IsNot Nothing Then
                ' Once the list holds 1000 entries, the oldest is removed before the new one is
                ' added, so adds made here keep it at 1000.
                If _userActivityLog.Count >= 1000 _
                    Then
                    _userActivityLog.RemoveAt(0)
                End If
                ' Each entry is a timestamp in dd/MM/yyyy HH:mm:ss.fff format, then " - " and the
                ' event name.
                _userActivityLog.Add($"{DateTime.Now:dd/MM/yyyy HH:mm:ss.fff} - {eventName}")
            End If

            ' Reset the User Activity timer when every an action from this screen has been completed.
            If WFSV.LastTimerRunDateTime _
                IsNot Nothing Then
                ' Holds the minutes since the last RunTimer Finally stamp. Example: with
                ' MaxTimerIntervalMins 5, a last run at 10:00 and activity at 10:07, the value is
                ' 7, so a Timer Failure entry is considered.
                Dim SecondsBetweenRuns As Long = DateDiff(DateInterval.Minute, CDate(WFSV.LastTimerRunDateTime), DateTime.Now)

                If SecondsBetweenRuns >= WFSV.MaxTimerIntervalMins _
                    Then
                    ' Only log this the first time in this iteration of this looped section.
                    If WFSV.LastTimerFailureErrorLogDateTime Is Nothing _
                            OrElse DateDiff(DateInterval.Minute, CDate(WFSV.LastTimerFailureErrorLogDateTime), DateTime.Now) > 0 Then
                        ' Limited to one entry per minute: activity is not logged again until
                        ' DateDiff reports more than zero minutes since the previous failure log.
                        LogError("Timer Failure", DAL.Constants.Enums.ErrorType.WindowsMethodException, Nothing, "An unexpected error occurred while running the timer background process", $"Database: {RENNONOR.DataLayer.DBConnection.AppDbCredentials.Database}{vbNewLine}Application Current Date/Time: {DateTime.Now}{vbNewLine}Login Date/Time: {WFSV.LogInDateTime}{vbNewLine}Last User Activity Date/Time: {RENNONOR.LastActivityDateTime}{vbNewLine}Last Timer Run Date/Time: {WFSV.LastTimerRunDateTime} (seconds){vbNewLine}Timer Interval: 60 (seconds)")
                        WFSV.LastTimerFailureErrorLogDateTime = DateTime.Now
                    End If
                End If
            End If
            ' Written after the health check, so the check measures timer health first and this
            ' stamp then resets the idle clock for RunTimer.
            RENNONOR.LastActivityDateTime = DateTime.Now
            CollapseLeftMenu()

        End Sub

#End Region

#Region " Security "

        ''' <summary>
        ''' Developer defined method to direct the Reporting function to a particular Application database.
        ''' </summary>
        ''' <returns>An instance of AppDBCredentials to determine the database the Reporting function will access.</returns>
        Friend Function GetCredentials(appNameSpace As String,
                                       server As String,
                                       database As String) _
                                       As QUAVIRA.Common.DAL.Framework.AppDBCredentials

            '##################################################################################################################################################
            ' Only allow access to the database of the previously logged on User.
            '##################################################################################################################################################
            If server _
                .ToUpper = RENNONOR.DataLayer.DBConnection.AppDbCredentials.Server _
                        .ToUpper Then

                ' The server name is compared case-insensitively with the open connection's
                ' server; the namespace and database arguments are not consulted. A match returns
                ' the current user name and password, and the password is Nothing after
                ' PerformLogOut.
                Return New QUAVIRA.Common.DAL.Framework.AppDBCredentials _
                    With {
                        .UserName = RENNONOR.DataLayer.DBConnection.AppDbCredentials.UserName,
                        .Password = RENNONOR.DataLayer.DBConnection.AppDbCredentials.Password
                    }

            Else

                ' Return empty credentials so the Reporting windows will be unable to connect to any other Application database.
                Return New QUAVIRA.Common.DAL.Framework.AppDBCredentials

            End If

        End Function

#End Region

#Region " Tab Key Processing "

        ''' <summary>
        ''' Shared, with a KeyDown handler signature, so any screen can attach it. The Tab is queued
        ''' with SendKeys.Send rather than SendWait, and the pressed key is suppressed; if Send
        ''' throws, the pressed key is left unsuppressed.
        ''' </summary>
        Friend Shared Sub SendTabKeyPress(sender As Object,
                                          ByVal e As KeyEventArgs)

            Try
                ' Initiate a Tab key press to set toolbar button colour and user action enabled state.
                SendKeys.Send("{TAB}")
                e.SuppressKeyPress = True
            Catch
            End Try

        End Sub

#End Region

    End Class

End Namespace
