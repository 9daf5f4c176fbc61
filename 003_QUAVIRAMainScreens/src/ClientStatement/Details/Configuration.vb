' Hosts the Client Statement Details screen: it owns the Fields, CustomMethods, DataBinder,
' BusinessLogic, Controller and View objects and hands each one a reference to itself. Initialise
' builds these collaborators, and then the host calls ShowScreen, which clears the caches and
' grids before running Refresh. Refresh reloads control values when needed, redraws whichever tab
' is selected, then updates the subtitle, state and focus. Any failure is recorded through
' SetAbortAndClose and reported to MainForm as a critical screen error. IsInitialised stays False
' until ShowScreen finishes, and Refresh uses it to decide whether to reload controls.
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Structures

Namespace ClientStatement.Details

Public Class Configuration
Inherits CloudStreet.WinForms.Base.Configuration

#Region "Declaration"

  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller
  Private _customMethods As CustomMethods
#End Region

#Region "Constructor"
  Public Sub New()
    IsInitialised = False
  End Sub
#End Region

#Region "Properties"
  Public Property IsInitialised As Boolean
  Public Property SpawnParameters As SpawnParameters
  Friend Property CustomMethodResult As QUAVIRA.Common.Structures.ICustomMethodResult
  ''' <summary>
  ''' Untyped, so calls through it are late-bound. It looks up the content panel by its constant id
  ''' on every access, and the focus and selection helpers below use it.
  ''' </summary>
  Friend ReadOnly Property Screen
    Get
      Return Me.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing)
    End Get
  End Property

  Friend ReadOnly Property BusinessLogic As BusinessLogic
    Get
      Return _businessLogic
    End Get
  End Property
  Friend ReadOnly Property DataBinder As DataBinder
    Get
      Return _dataBinder
    End Get
  End Property
  Friend ReadOnly Property Fields As Fields
    Get
      Return _fields
    End Get
  End Property
  Friend ReadOnly Property IsCancelButtonActive As Boolean
    Get
      ' True only when the focused control inside the content panel has the exact name
      ' "CancelButton".
      Return Screen.ActiveControl.Name = "CancelButton"
    End Get
  End Property
  Friend ReadOnly Property CustomMethods As CustomMethods
    Get
      Return _customMethods
    End Get
  End Property
#End Region

#Region "Methods"
  ''' <summary>
  ''' Resets IsInitialised and clears any earlier abort, so the Finally block only reacts to
  ''' failures from this call.
  ''' </summary>
  Public Overrides Sub Initialise(ByVal spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
    Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)
    Me.IsInitialised = False
    Me.ClearAbortAndClose()
    ScreenName = "ClientStatement.Details"
    ScreenTitle = "Client Statement Details"
    Try
      ' Each collaborator is created only while still Nothing, so a repeated Initialise reuses the
      ' existing instances. Fields and BusinessLogic must exist before Controller, because the
      ' Controller constructor reads both to attach its event handlers.
      If _fields Is Nothing Then
        _fields = New Fields(Me)
      End If
      If _customMethods Is Nothing Then
        _customMethods = New CustomMethods(Me)
      End If
      If _dataBinder Is Nothing Then
        _dataBinder = New DataBinder(Me)
      End If
      If _businessLogic Is Nothing Then
        _businessLogic = New BusinessLogic(Me)
      End If
      If _controller Is Nothing Then
        _controller = New Controller(Me)
      End If
      If _view Is Nothing Then
        _view = New View(Me)
      End If

      _customMethods.Initialise()
      Fields.Tabs.SelectDefaultTab(True)
      _view.Initialise()
    Catch ex As ScreenDataException
      ' A ScreenDataException supplies its own error type, parameter text and user message, while
      ' any other exception is passed whole.
      Me.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      Me.SetAbortAndClose(19, Nothing, ex)
    Finally
      If Me.IsAbortAndClose Then
        MainForm.ScreenCriticalError(Me)
      End If
    End Try

  End Sub

  ''' <summary>
  ''' Applies the permission type to each listed control and to its label, and also to the action
  ''' buttons and tabs. A control missing from this list keeps whatever state it had.
  ''' </summary>
  Public Overrides Sub ApplyInitialPermissions()
    With Fields
        .Age30DaysTextBox.ControlPermissions.ApplyPermissionType()
        .Age30DaysTextBox_Label.ControlPermissions.ApplyPermissionType()
        .Age60DaysTextBox.ControlPermissions.ApplyPermissionType()
        .Age60DaysTextBox_Label.ControlPermissions.ApplyPermissionType()
        .Age90DaysTextBox.ControlPermissions.ApplyPermissionType()
        .Age90DaysTextBox_Label.ControlPermissions.ApplyPermissionType()
        .AgeCurrentTextBox.ControlPermissions.ApplyPermissionType()
        .AgeCurrentTextBox_Label.ControlPermissions.ApplyPermissionType()
        .AgeOlderDaysTextBox.ControlPermissions.ApplyPermissionType()
        .AgeOlderDaysTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ClientNameTextBox.ControlPermissions.ApplyPermissionType()
        .ClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .IsSentCheckBox.ControlPermissions.ApplyPermissionType()
        .IsSentCheckBox_Label.ControlPermissions.ApplyPermissionType()
        .LocationIDComboBox.ControlPermissions.ApplyPermissionType()
        .LocationIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .NotesTextBox.ControlPermissions.ApplyPermissionType()
        .NotesTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ReceiptTotalTextBox.ControlPermissions.ApplyPermissionType()
        .ReceiptTotalTextBox_Label.ControlPermissions.ApplyPermissionType()
        .SaleTotalTextBox.ControlPermissions.ApplyPermissionType()
        .SaleTotalTextBox_Label.ControlPermissions.ApplyPermissionType()
        .SentDateTimeTextBox.ControlPermissions.ApplyPermissionType()
        .SentDateTimeTextBox_Label.ControlPermissions.ApplyPermissionType()
        .StatementBalanceTextBox.ControlPermissions.ApplyPermissionType()
        .StatementBalanceTextBox_Label.ControlPermissions.ApplyPermissionType()
        .StatementDateTextBox.ControlPermissions.ApplyPermissionType()
        .StatementDateTextBox_Label.ControlPermissions.ApplyPermissionType()
        .StatementNoTextTextBox.ControlPermissions.ApplyPermissionType()
        .StatementNoTextTextBox_Label.ControlPermissions.ApplyPermissionType()
        .EditClientReceipt_BalanceButton.ControlPermissions.ApplyPermissionType()
        .UpdateClientStatementButton.ControlPermissions.ApplyPermissionType()
        .DeleteButton.ControlPermissions.ApplyPermissionType()
        .EmailClientStatementButton.ControlPermissions.ApplyPermissionType()
        .MainTab.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
        .OrdersTab.ControlPermissions.ApplyPermissionType()
        .ClientStatementReportTab.ControlPermissions.ApplyPermissionType()
    End With
  End Sub

  Public Overrides Sub ShowScreen()

    ' Drawing is suspended here and resumed at the end of Refresh, so clearing, reloading and
    ' repainting show as one redraw.
    Fields.Tabs.SuspendDrawing()

    ' Clear the screen data cache
    WFSV.IsSuppressEvents = True
    ' These resets run while IsSuppressEvents is raised, so clearing the combo cache and both
    ' grids happens with events flagged as suppressed.
    SCREENDATA.CacheItem = Nothing
    SCREENDATA.LocationIDComboBox_CACHEITEM = Nothing
    ClientStatementReceiptGrid_DATA.CacheItem = Nothing
    Fields.ClientStatementReceiptGrid.Clear()
    ClientStatementSalesOrderGrid_DATA.CacheItem = Nothing
    Fields.ClientStatementSalesOrderGrid.Clear()

    WFSV.IsSuppressEvents = False

    ' Redraw the screen
    Refresh()

    ' Set the initial values on the screen
    DataBinder.SetControlInitialValues()

    'Can set screen IsInitilised
    Me.IsInitialised = True
  End Sub

  Public Overrides Sub Refresh()
    Try
      Fields.Tabs.SuspendDrawing()

      'Refresh control values
      If Not (Me.IsInitialised AndAlso Not Me._dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid() Then
        _dataBinder.RefreshControls()
      End If

      Me.IsContentShowing = True

      'Refresh per tab with real data from cache
      Select Case Fields.Tabs.SelectedTab
        Case "Main"
              _businessLogic.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Refresh)
        Case "Orders"
          If Me.IsContentShowing Then
            _businessLogic.RefreshGrids_OrdersTab(Nothing, Nothing)
          End If
        Case "ClientStatementReport"
          If Me.IsContentShowing Then
            _dataBinder.ClientStatementReportTab_BindReport()
            _view.DisplayClientStatementReportReportPanel()
          End If
        Case Else

      End Select

      ' Set the screen sub title
      Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()

      ' Runs after the tab work and the subtitle, so the state reflects the freshly bound data.
      _businessLogic.RefreshState()

      SelectInitialControl()

      'Refresh menu count if applicable
      If QUAVIRA.Common.Helpers.RENNONOR.IsRefreshMenuCount Then
        MainForm.RefreshMenuItems()
      End If

      Fields.Tabs.ResumeDrawing()
    Catch ex As ScreenDataException
      Me.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      Me.SetAbortAndClose(19, Nothing, ex)
    Finally
      ' After a failure the dirty flag is cleared, so the screen no longer counts as having
      ' unsaved edits.
      If Me.IsAbortAndClose Then
        Me.DataBinder.IsDirty = False 'Make sure adding comes back next time.
        Me.BusinessLogic.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Refresh)
        MainForm.ScreenCriticalError(Me)
      End If
    End Try
  End Sub

  Public Overrides Function GetScreenView() As LayoutPanel
    ' Depends on Initialise having created _view.
    Return _view.CreateScreen()
  End Function

  Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
    _businessLogic.KeyDown(key)
  End Sub

  Public Overrides Sub SelectNext()
    ' Guards against calls that arrive before Initialise has built Fields.
    If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
      Fields.Tabs.SelectNext()
    End If
  End Sub
  Public Overrides Sub SelectPrevious()
    If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
      Fields.Tabs.SelectPrevious()
    End If
  End Sub

  Public Overrides Sub SelectInitialControl()
    ' An explicitly set InitialControl takes priority. Otherwise focus goes to the first tab-stop
    ' control in the content panel.
    If Me.InitialControl IsNot Nothing Then
      Me.InitialControl.Focus()
      Me.InitialControl.Select()
    Else
      Me.SelectFirstControl()
    End If
  End Sub
  Friend Sub SelectNextControl(currentControl As Windows.Forms.Control, isForward As Boolean)
    ' Walks tab-stop controls through nested containers and wraps from the last control back to
    ' the first.
    Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
  End Sub
  Friend Sub SelectFirstControl()
    ' Starting from the panel itself with wrap on lands on its first tab-stop descendant. If that
    ' control is a NonMaskedTextBox, its selection is reset.
    Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
    If TypeOf Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
      DirectCast(Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
    End If
  End Sub

#End Region

End Class
End Namespace
