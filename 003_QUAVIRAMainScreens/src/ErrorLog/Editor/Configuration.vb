' Configures the read-only error log dialog: it sets the dialog's size and names, creates the
' screen's parts once, and drives loading and focus. The expected order is Initialise, then
' ShowScreen, which clears the cached data and calls Refresh so that the first load happens. Later
' Refresh calls reload only when needed. Failures in Initialise and Refresh become an
' abort-and-close and are reported through MainForm.ScreenCriticalError.
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers

Namespace ErrorLog.Editor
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
      Return DialogForm
    End Get
  End Property

  Friend ReadOnly Property BusinessLogic As BusinessLogic
    Get
      Return _businessLogic
    End Get
  End Property

  Friend ReadOnly Property DataBinder() As DataBinder
    Get
      Return _dataBinder
    End Get
  End Property

  Friend Overloads ReadOnly Property Fields() As Fields
    Get
      Return _fields
    End Get
  End Property

  ''' <summary>
  ''' True when the dialog's focused control is named "CancelButton"; Screen is typed Object, so
  ''' this member access is resolved at run time.
  ''' </summary>
  Friend ReadOnly Property IsCancelButtonActive() As Boolean
    Get
      Return Screen.ActiveControl.Name = "CancelButton"
    End Get
  End Property

  Public Overrides Sub Initialise(ByVal spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
    Me.SpawnParameters = spawnParameters
    ' Cleared here so that the next Refresh takes the first-load path again.
    IsInitialised = False
    ClearAbortAndClose()
    DialogWidth = 700
    DialogHeight = 730
    ScreenName = "ErrorLog.Editor"
    ScreenTitle = "Error Log"
    Try
      ' Each part is created only when missing, so a repeated Initialise keeps the same instances.
      If _fields Is Nothing Then
        _fields = New Fields(Me)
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
    Catch ex As QUAVIRA.Common.Structures.ScreenDataException
      SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
    Finally
      If IsAbortAndClose Then
        MainForm.ScreenCriticalError(Me)
      End If
    End Try

  End Sub

  Public Overrides Sub ApplyInitialPermissions()
    With Fields
      .ErrorTypeNameTextBox.ControlPermissions.ApplyPermissionType()
      .ErrorTypeNameTextBox_Label.ControlPermissions.ApplyPermissionType()
      .ErrorNoTextBox.ControlPermissions.ApplyPermissionType()
      .ErrorNoTextBox_Label.ControlPermissions.ApplyPermissionType()
      .AddedDateTimeTextBox.ControlPermissions.ApplyPermissionType()
      .AddedDateTimeTextBox_Label.ControlPermissions.ApplyPermissionType()
      .EventNameTextBox.ControlPermissions.ApplyPermissionType()
      .EventNameTextBox_Label.ControlPermissions.ApplyPermissionType()
      .UserNameTextBox.ControlPermissions.ApplyPermissionType()
      .UserNameTextBox_Label.ControlPermissions.ApplyPermissionType()
      .WebUserNameTextBox.ControlPermissions.ApplyPermissionType()
      .WebUserNameTextBox_Label.ControlPermissions.ApplyPermissionType()
      .VersionTextBox.ControlPermissions.ApplyPermissionType()
      .VersionTextBox_Label.ControlPermissions.ApplyPermissionType()
      .ErrorTextTextBox.ControlPermissions.ApplyPermissionType()
      .ErrorTextTextBox_Label.ControlPermissions.ApplyPermissionType()
      .ParameterTextTextBox.ControlPermissions.ApplyPermissionType()
      .ParameterTextTextBox_Label.ControlPermissions.ApplyPermissionType()
    End With
  End Sub


  Public Overrides Sub ShowScreen()
    WFSV.IsSuppressEvents = True
    ' Dropping the cache item makes SCREENDATA.IsValid false, which forces the Refresh below to
    ' reload; events are suppressed around the change.
    SCREENDATA.CacheItem = Nothing
    WFSV.IsSuppressEvents = False
    Refresh()
    ' Pressing Escape on the dialog now acts as the Cancel button.
    DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl
    DataBinder.SetControlInitialValues()
    ' This is set only after the first Refresh, so that call took the first-load path and read
    ' ErrorLogID from SpawnParameters.
    IsInitialised = True
  End Sub

  Public Overrides Sub Refresh()
    Try
      ' Controls reload unless the screen is initialised, not dirty and its cache still valid. On
      ' the first call IsInitialised is False, so the left side is True and the controls load.
      ' After that, a dirty binder or an expired or missing cache item also forces a reload.
      If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid Then
        _dataBinder.RefreshControls()
      End If
      IsContentShowing = True
      SelectInitialControl()
      ' The main form's menu items are refreshed only when the shared flag asks for it.
      If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
    Catch ex As QUAVIRA.Common.Structures.ScreenDataException
      SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
    Finally
      If IsAbortAndClose Then
        MainForm.ScreenCriticalError(Me)
      End If
    End Try
  End Sub

  Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
    Return _view.CreateScreen
  End Function

  Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
    _businessLogic.KeyDown(key)
  End Sub

  Public Overrides Sub SelectInitialControl()
    ' Nothing happens when no initial control was set.
    If Me.InitialControl IsNot Nothing Then
      Me.InitialControl.Focus()
      Me.InitialControl.Select()
      Return
    End If
  End Sub

  Friend Sub SelectNextControl(ByVal currentControl As Windows.Forms.Control, ByVal isForward As Boolean)
    ' Moves focus among tab stops, including nested controls, and wraps around at the ends.
    Screen.SelectNextControl(currentControl, isForward, True, True, True)
  End Sub

End Class
End Namespace
