' Builds and drives the address editor dialog. Initialise creates the field set, data binder,
' business logic, event wiring and view once per instance. ShowScreen clears the shared SCREENDATA
' cache and runs the first Refresh, and each Refresh reloads controls when needed before
' reapplying permissions, state and focus. IsInitialised is False from Initialise until ShowScreen
' finishes, and that flag separates the first load from later refreshes. Errors during
' construction or refresh become an abort-and-close request, which is reported to MainForm as a
' critical screen error.
Namespace Address.Editor
Public Class Configuration
  Inherits CloudStreet.WinForms.Base.Configuration

  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller

  Public Property IsInitialised As Boolean = False
  Public Overloads Property SpawnParameters As SpawnParameters
  Friend Property IsCloseOnSave As Boolean = True
  Friend Property IsResetOnSave As Boolean = False

  Friend ReadOnly Property Screen As Object
    Get
      Return Me.DialogForm
    End Get
  End Property
  Friend ReadOnly Property BusinessLogic() As BusinessLogic
    Get
      Return _businessLogic
    End Get
  End Property
  Friend ReadOnly Property DataBinder As DataBinder
    Get
      Return _dataBinder
    End Get
  End Property
  ''' <summary>
  ''' Shadows the base Fields so callers get this screen's Fields type; the instance is created in
  ''' Initialise.
  ''' </summary>
  Friend Shadows ReadOnly Property Fields() As Fields
    Get
      Return _fields
    End Get
  End Property

  Friend ReadOnly Property IsCancelButtonActive As Boolean
    Get
      ' True only when the focused control is named exactly "CancelButton"; Screen is typed as
      ' Object, so ActiveControl and Name are resolved at run time.
      Return Me.Screen.ActiveControl.Name = "CancelButton"
    End Get
  End Property

  Public Overrides Sub Initialise(ByVal spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
    Me.SpawnParameters = spawnParameters
    ' Reset so the next Refresh treats this as a first load and blanks and reloads every control.
    Me.IsInitialised = False

    Me.ClearAbortAndClose()
    Me.DialogWidth = 620
    Me.DialogHeight = 429
    Me.ScreenName = "Address.Editor"
    Me.ScreenTitle = "Address"

    ' Order matters here. Controller's constructor attaches handlers from Fields controls to
    ' BusinessLogic methods, so both must exist before it. The Is Nothing checks stop a repeated
    ' Initialise from building a second Controller, which would attach every handler again.
    Try
      If _fields Is Nothing Then _fields = New Fields(Me)
      If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
      If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
      If _controller Is Nothing Then _controller = New Controller(Me)
      If _view Is Nothing Then _view = New View(Me)

    Catch screenDataEx As QUAVIRA.Common.Structures.ScreenDataException
      Me.SetAbortAndClose(screenDataEx.ErrorType, screenDataEx.Message, , screenDataEx.ParameterText, screenDataEx.UserErrorMessage)

    Catch ex As Exception
      Me.SetAbortAndClose(, , ex)

    Finally
      ' Runs on success too; since ClearAbortAndClose ran at the start, only an abort set during
      ' this call is reported.
      If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)

    End Try

  End Sub

  Public Overrides Sub ApplyInitialPermissions()
    With Me.Fields
      .Address1TextBox.ControlPermissions.ApplyPermissionType()
      .Address1TextBox_Label.ControlPermissions.ApplyPermissionType()
      .Address2TextBox.ControlPermissions.ApplyPermissionType()
      .Address2TextBox_Label.ControlPermissions.ApplyPermissionType()
      .Address3TextBox.ControlPermissions.ApplyPermissionType()
      .Address3TextBox_Label.ControlPermissions.ApplyPermissionType()
      .CountryTextBox.ControlPermissions.ApplyPermissionType()
      .CountryTextBox_Label.ControlPermissions.ApplyPermissionType()
      .CountyTextBox.ControlPermissions.ApplyPermissionType()
      .CountyTextBox_Label.ControlPermissions.ApplyPermissionType()
      .IsMainDeliveryAddressCheckBox.ControlPermissions.ApplyPermissionType()
      .IsMainDeliveryAddressCheckBox_Label.ControlPermissions.ApplyPermissionType()
      .IsMainInvoiceAddressCheckBox.ControlPermissions.ApplyPermissionType()
      .IsMainInvoiceAddressCheckBox_Label.ControlPermissions.ApplyPermissionType()
      .PostcodeTextBox.ControlPermissions.ApplyPermissionType()
      .PostcodeTextBox_Label.ControlPermissions.ApplyPermissionType()
      .TownTextBox.ControlPermissions.ApplyPermissionType()
      .TownTextBox_Label.ControlPermissions.ApplyPermissionType()
      .Main_ExtPostcodeMapButton.ControlPermissions.ApplyPermissionType()
      .MainSaveButton.ControlPermissions.ApplyPermissionType()
      .MainDeleteButton.ControlPermissions.ApplyPermissionType()
    End With
  End Sub

  Public Overrides Sub ShowScreen()
    ' The cached row is cleared with event suppression on. IsInitialised is still False, so the
    ' Refresh that follows runs RefreshControls, which blanks the controls and loads the row named
    ' by SpawnParameters.
    WFSV.IsSuppressEvents = True
    SCREENDATA.CacheItem = Nothing
    WFSV.IsSuppressEvents = False
    Me.Refresh()

    ' Enter triggers Save and Escape triggers Cancel through the form's accept and cancel buttons.
    DirectCast(Me.DialogForm, Form).AcceptButton = Me.Fields.MainSaveButton.ButtonControl
    DirectCast(Me.DialogForm, Form).CancelButton = Me.Fields.MainCancelButton.ButtonControl

    Me.Fields.MainDeleteButton.Caption = "Clear"
    Me.DataBinder.SetControlInitialValues()
    ' From here on, Refresh reloads controls only when the binder is dirty or SCREENDATA reports
    ' itself invalid.
    Me.IsInitialised = True
  End Sub

  Public Overrides Sub Refresh()
    Try
      If Not Me.IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
        _dataBinder.RefreshControls()
      End If
      Me.IsContentShowing = True

      ' Permissions and state are reapplied on every refresh, even when the controls were not
      ' reloaded.
      _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Program)
      _businessLogic.RefreshState()
      Me.SelectInitialControl()
      If Common.Helpers.RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

    Catch screenDataEx As QUAVIRA.Common.Structures.ScreenDataException
      Me.SetAbortAndClose(screenDataEx.ErrorType, screenDataEx.Message, , screenDataEx.ParameterText, screenDataEx.UserErrorMessage)

    Catch ex As Exception
      Me.SetAbortAndClose(, , ex)

    Finally
      If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)

    End Try
  End Sub

  Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
    Return _view.CreateScreen
  End Function

  Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
    _businessLogic.KeyDown(key)
  End Sub

  Public Overrides Sub SelectInitialControl()
    ' Falls back to the first tab stop when no initial control has been set.
    If Me.InitialControl IsNot Nothing Then
      Me.InitialControl.Focus()
      Me.InitialControl.[Select]()
    Else
      Me.SelectFirstControl()
    End If
  End Sub

  Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
    Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
  End Sub
  Friend Sub SelectFirstControl()
    ' Starting from the screen itself with wrap on selects the first tab-stop control; if that is
    ' a NonMaskedTextBox, its selection is then reset.
    Me.Screen.SelectNextControl(ctl:=Me.Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
    If TypeOf Me.Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
      DirectCast(Me.Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
    End If
  End Sub

End Class
End Namespace
