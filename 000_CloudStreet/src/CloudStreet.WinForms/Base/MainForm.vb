Imports System.Runtime.CompilerServices
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings

Namespace CloudStreet.WinForms.Base

  ''' <summary>
  ''' The main form: menus on the left and top, a logo, the open screens docked in the middle, a status
  ''' strip and a timer. It opens screens (docked) and dialogs (modal), forwards keys to the active screen,
  ''' collapses and expands its filter panel, and locks the other windows and the menus while a screen is
  ''' modal. The program's own main form inherits it.
  ''' </summary>
  Public Class MainForm
    Inherits Form

    Private _leftMenu As Menu.LeftMenu
    Private _topMenu As Menu.TopMenu
    Private _logoPictureBox As PictureBox
    Private _mainStatusStrip As StatusStrip
    Private _mainToolStripStatusLabel As ToolStripStatusLabel
    Private _versionToolStripLabel As ToolStripStatusLabel
    Private _screenDock As ScreenWindowDock
    Private _leftPanel As System.Windows.Forms.Panel
    Private _isExpireNextView As Boolean

    Protected statusBarTimer As System.Timers.Timer
    Protected _userActivityLog As New List(Of String)

    Public Enum eLogEntryType
      DefaultExceptionHandler = 1
    End Enum

    Public Enum ErrorTypeEnum
      CodeException = 1
    End Enum

    Public Sub New()
      App.SetMainForm(Me)
    End Sub

#Region " Parts "

    Public ReadOnly Property LeftMenu As Menu.LeftMenu
      Get
        Return _leftMenu
      End Get
    End Property

    Public ReadOnly Property TopMenu As Menu.TopMenu
      Get
        Return _topMenu
      End Get
    End Property

    Public ReadOnly Property LogoPictureBox As PictureBox
      Get
        Return _logoPictureBox
      End Get
    End Property

    Public ReadOnly Property MainStatusStrip As StatusStrip
      Get
        Return _mainStatusStrip
      End Get
    End Property

    Public ReadOnly Property MainToolStripStatusLabel As ToolStripStatusLabel
      Get
        Return _mainToolStripStatusLabel
      End Get
    End Property

    Public ReadOnly Property VersionToolStripLabel As ToolStripStatusLabel
      Get
        Return _versionToolStripLabel
      End Get
    End Property

    Public ReadOnly Property ScreenDock As ScreenWindowDock
      Get
        Return _screenDock
      End Get
    End Property

    ''' <summary>The icon of the dialogs.</summary>
    Public Property DialogIcon As Icon

    Public Property ApplicationColor As Color

    ''' <summary>True while a screen has unsaved changes: the menus open nothing.</summary>
    Public Property IsModal As Boolean

    ''' <summary>True while a screen runs a process that must not be interrupted: the form cannot be closed.</summary>
    Public Property IsLocked As Boolean

    Protected Property IsAutoLogOutInProgress As Boolean
    Protected Property IsAutoLogOutConfirmationVisible As Boolean

    ''' <summary>Builds the parts of the form: menus, logo, screen dock, status strip and timer.</summary>
    Protected Sub InitializeComponent()
      SuspendLayout()
      _mainToolStripStatusLabel = New ToolStripStatusLabel With {.Spring = True, .TextAlign = ContentAlignment.MiddleLeft}
      _versionToolStripLabel = New ToolStripStatusLabel With {.TextAlign = ContentAlignment.MiddleRight}
      _mainStatusStrip = New StatusStrip With {.Dock = DockStyle.Bottom}
      _mainStatusStrip.Items.AddRange({_mainToolStripStatusLabel, _versionToolStripLabel})
      _topMenu = New Menu.TopMenu With {.Dock = DockStyle.Top}
      _logoPictureBox = New PictureBox With {.Dock = DockStyle.Top, .Height = 90}
      _leftMenu = New Menu.LeftMenu With {.Dock = DockStyle.Fill}
      _leftPanel = New System.Windows.Forms.Panel With {.Dock = DockStyle.Left, .Width = 220}
      _leftPanel.Controls.Add(_leftMenu)
      _leftPanel.Controls.Add(_logoPictureBox)
      _screenDock = New ScreenWindowDock With {.Dock = DockStyle.Fill}
      Controls.Add(_screenDock)
      Controls.Add(_leftPanel)
      Controls.Add(_topMenu)
      Controls.Add(_mainStatusStrip)
      MainMenuStrip = _topMenu
      statusBarTimer = New System.Timers.Timer(60000) With {.AutoReset = True, .Enabled = False}
      AddHandler _screenDock.ActiveWindowChanged, AddressOf ScreenDock_ActiveWindowChanged
      AddHandler _screenDock.CloseRequested, Sub(s, e) CloseActiveScreen()
      ResumeLayout(False)
      PerformLayout()
    End Sub

    ''' <summary>Sets the form up for use: keys to the screens, a minimum size, the colours.</summary>
    Protected Sub SetupScreen()
      KeyPreview = True
      MinimumSize = New Size(1024, 700)
      StartPosition = FormStartPosition.CenterScreen
      If DialogIcon Is Nothing Then DialogIcon = Icon
      RefocusWhenEnabled(Me)
    End Sub

#End Region

#Region " Screens and dialogs "

    ''' <summary>
    ''' Opens a screen docked in the form (replaceWindow: an open screen of the same kind is closed first)
    ''' and makes it the active one.
    ''' </summary>
    Public Sub OpenScreen(spawnConfiguration As Type, spawnParameters As ISpawnParameters, Optional replaceWindow As Boolean = False)
      Dim window As BaseScreenWindow = Nothing
      Try
        MousePointerHelper.ShowUIHourGlass()
        WFSV.LogUserActivity?.Invoke($"OpenScreen {spawnConfiguration.FullName}")
        If replaceWindow Then
          For Each openWindow In ScreenDock.Windows.Where(Function(w) w.Configuration.GetType() Is spawnConfiguration)
            CloseScreen(openWindow.Configuration)
          Next
        End If
        Dim configuration = CType(Activator.CreateInstance(spawnConfiguration), Configuration)
        configuration.Initialise(spawnParameters)
        If configuration.IsAbortAndClose OrElse configuration.IsAborted Then Exit Sub
        window = New BaseScreenWindow(configuration, configuration.GetScreenView())
        configuration.ScreenWindow = window
        ScreenDock.AddWindow(window)
        configuration.ApplyInitialPermissions()
        configuration.ShowScreen()
        If Not configuration.IsAborted Then ScreenDock.SetCaption(window)
        If _isExpireNextView Then
          _isExpireNextView = False
          Refresh()
        End If
      Catch ex As Exception
        If window IsNot Nothing Then ScreenDock.RemoveWindow(window)
        LogHandledWindowsException("OpenScreen", $"The screen could not be opened:{vbNewLine}{vbNewLine}{ex.Message}", spawnConfiguration.FullName, ex)
        MessageBoxHelper.ShowOK($"The screen could not be opened:{vbNewLine}{vbNewLine}{ex.Message}", True)
      Finally
        MousePointerHelper.HideUIHourGlass()
      End Try
    End Sub

    ''' <summary>Opens a screen as a modal dialog and returns how it ended, with its fields.</summary>
    Public Function OpenDialog(spawnConfiguration As Type, spawnParameters As ISpawnParameters) As ScreenResult
      Dim result As New ScreenResult
      Try
        WFSV.LogUserActivity?.Invoke($"OpenDialog {spawnConfiguration.FullName}")
        Dim configuration = CType(Activator.CreateInstance(spawnConfiguration), Configuration)
        configuration.Initialise(spawnParameters)
        If configuration.IsAbortAndClose OrElse configuration.IsAborted Then Return result
        Using form As New DialogForm With {.Text = configuration.ScreenTitle, .ClientSize = New Size(configuration.DialogWidth, configuration.DialogHeight),
                                     .FormBorderStyle = FormBorderStyle.FixedDialog, .MaximizeBox = False, .MinimizeBox = False,
                                     .ShowInTaskbar = False, .KeyPreview = True, .StartPosition = FormStartPosition.CenterScreen}
          If DialogIcon IsNot Nothing Then form.Icon = DialogIcon
          Dim window As New BaseScreenWindow(configuration, configuration.GetScreenView())
          form.Controls.Add(window)
          configuration.DialogForm = form
          configuration.ScreenWindow = window
          RefocusWhenEnabled(form)
          AddHandler form.KeyDown, Sub(s, e)
                                     If e.Alt OrElse e.KeyCode >= Keys.F1 AndAlso e.KeyCode <= Keys.F24 Then CloudStreet.WinForms.Controls.Grids.Grid.CommitEditOfFocusedGrid(form)
                                     configuration.KeyDown(e)
                                     If Not form.ContainsFocus Then form.Focus()
                                   End Sub
          AddHandler form.Shown, Sub(s, e)
                                   ReleaseHeldModifierKeys()
                                   configuration.SelectInitialControl()
                                 End Sub
          configuration.ApplyInitialPermissions()
          configuration.ShowScreen()
          If Not configuration.IsAborted Then result.Result = form.ShowDialog(If(Visible, Me, Nothing))
          If configuration.IsAborted Then result.Result = DialogResult.Cancel
        End Using
        result.Fields = configuration.Fields
        result.HasRowVersionValidation = configuration.HasRowVersionValidation
      Catch ex As Exception
        LogHandledWindowsException("OpenDialog", $"The screen could not be opened:{vbNewLine}{vbNewLine}{ex.Message}", spawnConfiguration.FullName, ex)
        MessageBoxHelper.ShowOK($"The screen could not be opened:{vbNewLine}{vbNewLine}{ex.Message}", True)
        result.Result = DialogResult.Cancel
      End Try
      Return result
    End Function

    ''' <summary>
    ''' Under Mono (X11) the program knows that a modifier key is held only from the key events its own windows
    ''' receive, and forgets it only when one of them loses the focus. A dialog opened by a key press (Alt+F5 on the
    ''' login opens the full login) may appear after the key was let go while no window of the program had the focus:
    ''' Mono then still took Alt as held, and the first letter typed became Alt+letter (Alt+C = Cancel ended the
    ''' program). A dialog therefore starts, as after a change of focus, with no modifier key held.
    ''' </summary>
    Private Shared Sub ReleaseHeldModifierKeys()
      If ModifierKeys = Keys.None Then Exit Sub
      Dim keyboard = GetType(Control).Assembly.GetType("System.Windows.Forms.XplatUIX11")?.GetField("Keyboard", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)?.GetValue(Nothing)
      Dim keyState = TryCast(keyboard?.GetType().GetField("key_state_table", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)?.GetValue(keyboard), Byte())
      If keyState Is Nothing Then Exit Sub
      For Each key In {Keys.ShiftKey, Keys.ControlKey, Keys.Menu}
        keyState(key) = CByte(keyState(key) And &H7F)
      Next
    End Sub

    ''' <summary>
    ''' Under Mono, with no window manager to hand the focus back, no window of the program has the keyboard focus
    ''' once a modal window (a dialog, a message box) has closed, and the keys reached nothing, the screen's
    ''' shortcuts included, until a field was clicked. A form enabled again as its modal window closes therefore
    ''' takes the focus back to its active control.
    ''' </summary>
    Private Shared Sub RefocusWhenEnabled(form As Form)
      AddHandler form.EnabledChanged, Sub(s, e) If form.Enabled AndAlso form.IsHandleCreated Then form.BeginInvoke(New MethodInvoker(Sub() If form.Enabled AndAlso Not form.ContainsFocus Then form.Focus()))
    End Sub

    ''' <summary>
    ''' The form of a dialog. Mono's Enter makes the accept button the active control before it clicks it, also while
    ''' the button is disabled (OK on the login while the password is empty): the focus left the field for the greyed
    ''' button, and the keys typed next went to the buttons (the "c" of a password, the mnemonic of Cancel, ended the
    ''' program). Enter with the accept button disabled does nothing, as in .NET, and the focus stays in the field.
    ''' </summary>
    Private Class DialogForm
      Inherits Form

      Protected Overrides Function ProcessDialogKey(keyData As Keys) As Boolean
        Dim accept = TryCast(AcceptButton, Control)
        If keyData = Keys.Enter AndAlso accept IsNot Nothing AndAlso Not accept.CanSelect Then Return True
        Return MyBase.ProcessDialogKey(keyData)
      End Function

    End Class

    ''' <summary>Closes a screen: a dialog ends with Cancel, a docked screen leaves the form.</summary>
    Public Sub CloseScreen(configuration As Configuration)
      If configuration Is Nothing Then Exit Sub
      If configuration.DialogForm IsNot Nothing Then
        If configuration.DialogForm.Visible Then configuration.DialogForm.DialogResult = DialogResult.Cancel
        Exit Sub
      End If
      Dim window = configuration.ScreenWindow
      If window Is Nothing Then Exit Sub
      ScreenDock.RemoveWindow(window)
      ' The screen may close itself from one of its own event handlers: dispose of it afterwards.
      If IsHandleCreated Then BeginInvoke(New MethodInvoker(AddressOf window.Dispose)) Else window.Dispose()
    End Sub

    ''' <summary>Closes the active screen (its tab's Close, Ctrl+F4); refused, as leaving it is, while it holds unsaved changes.</summary>
    Friend Sub CloseActiveScreen()
      If Not ScreenDock.IsNonActiveWindowsLocked Then CloseScreen(ScreenDock.ActiveWindow?.Configuration)
    End Sub

    Public Sub CloseAllScreens()
      ScreenDock.IsQuiet = True
      Try
        For Each window In ScreenDock.Windows
          CloseScreen(window.Configuration)
        Next
      Finally
        ScreenDock.IsQuiet = False
      End Try
    End Sub

    ''' <summary>Releases the windows of closed screens that are still waiting to be disposed of.</summary>
    Public Sub RemoveAllReusableScreens()
      Application.DoEvents()
    End Sub

    ''' <summary>The next screen opened redraws the whole form.</summary>
    Public Sub ExpireNextView()
      _isExpireNextView = True
    End Sub

    ''' <summary>Refreshes the active screen.</summary>
    Public Sub RefreshScreen()
      ScreenDock.ActiveWindow?.Configuration.Refresh()
    End Sub

    ''' <summary>Frees the form after a screen failed: the other windows and the menus can be used again.</summary>
    Public Sub ResetAllWindows()
      SetNonActiveWindows(PermissionType.Enabled)
      LeftMenu.ControlPermissions.ApplyPermissionType()
      TopMenu.ControlPermissions.ApplyPermissionType()
    End Sub

    ''' <summary>With a permission below Enabled the user cannot leave the active screen for another.</summary>
    Public Sub SetNonActiveWindows(modalPermissionType As PermissionType)
      Dim level = ControlPermissions.Level(modalPermissionType)
      ScreenDock.IsNonActiveWindowsLocked = (level <> PermissionType.NotSet AndAlso level < PermissionType.Enabled)
    End Sub

    Public Sub ResetTabFilterEventTally()
      For Each window In ScreenDock.Windows
        window.Configuration.TabFilterEventTally.Reset()
      Next
    End Sub

    Private Sub ScreenDock_ActiveWindowChanged(sender As Object, e As EventArgs)
      Dim window = ScreenDock.ActiveWindow
      If window Is Nothing OrElse window.Configuration.IsAborted Then Exit Sub
      window.Configuration.Refresh()
    End Sub

#End Region

#Region " Filter panel "

    ''' <summary>Folds the active screen's filter panel to its narrow column, when its content is showing.</summary>
    Public Sub CollapseFilterPanel(isContentShowing As Boolean)
      If Not isContentShowing Then Exit Sub
      Dim expanded = ScreenDock.GetColumnByLayoutPanel(Constants.View.EXPANDED_FILTER_PANEL)
      Dim collapsed = ScreenDock.GetColumnByLayoutPanel(Constants.View.COLLAPSED_FILTER_PANEL)
      If expanded Is Nothing OrElse collapsed Is Nothing Then Exit Sub
      expanded.Width = 0
      collapsed.Width = If(collapsed.LaidOutWidth > 0, collapsed.LaidOutWidth, collapsed.ContentWidth)
    End Sub

    ''' <summary>Opens the active screen's filter panel again.</summary>
    Public Sub ExpandFilterPanel(isContentShowing As Boolean)
      Dim expanded = ScreenDock.GetColumnByLayoutPanel(Constants.View.EXPANDED_FILTER_PANEL)
      Dim collapsed = ScreenDock.GetColumnByLayoutPanel(Constants.View.COLLAPSED_FILTER_PANEL)
      If expanded Is Nothing Then Exit Sub
      expanded.Width = If(expanded.LaidOutWidth > 0, expanded.LaidOutWidth, expanded.ContentWidth)
      If collapsed IsNot Nothing Then collapsed.Width = 0
    End Sub

#End Region

#Region " Errors "

    ''' <summary>
    ''' Closes a screen that failed (SetAbortAndClose) and tells the user. The program's main form
    ''' overrides it to log the error.
    ''' </summary>
    Public Overridable Sub ScreenCriticalError(configuration As Configuration,
                                               Optional screenName As String = vbNullString,
                                               <CallerFilePath> Optional filePath As String = vbNullString,
                                               <CallerMemberName> Optional methodName As String = vbNullString)
      configuration.IsAborted = True
      CloseScreen(configuration)
      MessageBoxHelper.ShowOK(If(configuration.UserAbortErrorMessage, If(configuration.AbortErrorMessage, configuration.AbortException?.Message)), True)
      configuration.ClearAbortAndClose()
      ResetAllWindows()
    End Sub

    Public Sub ScreenCriticalError(cfg As Object,
                                   <CallerFilePath> Optional filePath As String = vbNullString,
                                   <CallerMemberName> Optional methodName As String = vbNullString,
                                   Optional dummy As Boolean = False)
      ScreenCriticalError(DirectCast(cfg, Configuration), vbNullString, filePath, methodName)
    End Sub

    ''' <summary>Logs an exception the form handled (a screen that could not be opened).</summary>
    Public Overridable Sub LogHandledWindowsException(eventName As String, userErrorMessage As String,
                                                      Optional parameterText As String = vbNullString, Optional ex As Exception = Nothing)
      Trace.WriteLine($"{eventName}: {userErrorMessage} {parameterText} {ex}")
    End Sub

#End Region

#Region " Form "

    ''' <summary>Folds the left menu away, for users who asked for it.</summary>
    Public Sub CollapseLeftMenu()
      If WFSV.IsAutoCollapseLeftMenu Then LeftMenu.Collapse()
    End Sub

    ''' <summary>Brings the application to the front.</summary>
    Public Sub SelectApplicationWindow()
      If WindowState = FormWindowState.Minimized Then WindowState = FormWindowState.Normal
      Activate()
      BringToFront()
    End Sub

    ''' <summary>
    ''' Ends the application at once. Under Mono, Environment.Exit can wait for ever in the runtime's clean-up
    ''' (on the finalizer) once the main form has run, so the process is ended outright there.
    ''' </summary>
    Public Sub MainForm_ForceExit()
      If Type.GetType("Mono.Runtime") IsNot Nothing Then Process.GetCurrentProcess().Kill()
      Environment.Exit(0)
    End Sub

    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
      MyBase.OnKeyDown(e)
      Dim configuration = ScreenDock?.ActiveWindow?.Configuration
      If configuration Is Nothing OrElse e.Handled Then Exit Sub
      If e.KeyData = (Keys.Control Or Keys.Tab) Then
        configuration.SelectNext()
        e.Handled = True
      ElseIf e.KeyData = (Keys.Control Or Keys.Shift Or Keys.Tab) Then
        configuration.SelectPrevious()
        e.Handled = True
      ElseIf e.KeyData = (Keys.Control Or Keys.F4) Then
        CloseActiveScreen()
        e.Handled = True
      Else
        If e.Alt OrElse e.KeyCode >= Keys.F1 AndAlso e.KeyCode <= Keys.F24 Then CloudStreet.WinForms.Controls.Grids.Grid.CommitEditOfFocusedGrid(Me)
        configuration.KeyDown(e)
        ' Under Mono a shortcut that selects a button while a cell is edited (F12, Alt+S) left the focus nowhere.
        If Not ContainsFocus Then Focus()
      End If
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
      If TopMenu IsNot Nothing AndAlso Not IsModal AndAlso TopMenu.OpenSection(keyData) Then Return True
      Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
      If IsLocked AndAlso e.CloseReason = CloseReason.UserClosing Then e.Cancel = True
      MyBase.OnFormClosing(e)
      ' Application.Exit raises ApplicationExit before it returns (the program logs out and ends there, after a
      ' Critical Error has started its new instance). Mono closes the forms but, when Application.Exit is called
      ' inside a modal dialog, leaves the message loop running and ApplicationExit unraised, so the old process
      ' lived on; there the handlers run here, and MainForm_ForceExit ends the process if they do not.
      If e.CloseReason = CloseReason.ApplicationExitCall AndAlso Not e.Cancel AndAlso Type.GetType("Mono.Runtime") IsNot Nothing Then
        Dim applicationExit = TryCast(GetType(Application).GetField("ApplicationExit", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)?.GetValue(Nothing), EventHandler)
        applicationExit?.Invoke(Nothing, EventArgs.Empty)
        MainForm_ForceExit()
      End If
    End Sub

#End Region

  End Class

End Namespace
