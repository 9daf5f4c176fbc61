' Runs a gift voucher sales order line editor dialog and serves as the shared hub for its parts.
' Initialise sets the dialog's size and title and creates the fields, data binder, business logic,
' controller and view, passing each this configuration. ShowScreen then calls Refresh, which
' reloads controls through the data binder when needed and then refreshes permissions, subtitle,
' state and focus. Any exception in Initialise or Refresh sets the abort-and-close flag, and the
' main form is then told of a critical error.
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers

Namespace SalesOrderLine_GiftVoucher.Editor
Public Class Configuration

  Inherits CloudStreet.WinForms.Base.Configuration

#Region " Private Variables "

  Private _view As View

  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller

#End Region

#Region " Properties "

  ''' <summary>
  ''' Stays False through Initialise and the first Refresh, so DataBinder.RefreshControls resets
  ''' every field and applies new-mode defaults once. It becomes True only at the end of ShowScreen.
  ''' </summary>
  Public Property IsInitialised As Boolean = False
  Public Property SpawnParameters As SpawnParameters

  Friend Property IsCloseOnSave As Boolean = True
  Friend Property IsResetOnSave As Boolean = False

#End Region

#Region " Friend Properties "

  Friend ReadOnly Property Screen As Object
    Get
      Return DialogForm
    End Get
  End Property

  Friend ReadOnly Property BusinessLogic() As BusinessLogic
    Get
      Return _businessLogic
    End Get
  End Property

  Friend ReadOnly Property DataBinder() As DataBinder
    Get
      Return _dataBinder
    End Get
  End Property

  Friend ReadOnly Property Fields() As Fields
    Get
      Return CType(_fields, Fields)
    End Get
  End Property

  ''' <summary>
  ''' Checks if the active control on the screen is the Cancel Button.
  ''' </summary>
  Friend ReadOnly Property IsCancelButtonActive() As Boolean
    Get
      ' Screen is typed Object, so this call is late bound. It compares the Name of the focused
      ' control with the literal "CancelButton".
      Return Screen.ActiveControl.Name = "CancelButton"
    End Get
  End Property

#End Region

#Region " Public Methods : Overrides "

  Public Overrides Sub Initialise(spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)

    Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

    ' Resetting this means the next Refresh reloads controls and the data binder's first-run
    ' branch runs again.
    IsInitialised = False

    ' Clears any abort flag left from an earlier run, so the Finally block reports only errors
    ' raised here.
    ClearAbortAndClose()
    DialogWidth = 560
    DialogHeight = 471

    ScreenName = "SalesOrderLine_GiftVoucher.Editor"
    ScreenTitle = "Gift Voucher"

    Try

      ' Each part is created only once. The order matters: Controller's constructor attaches
      ' handlers to Fields and BusinessLogic, so both must exist before it.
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

    Catch ex As Common.Structures.ScreenDataException
      SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, Nothing, ex)
    Finally
      ' Runs on success or failure. It escalates only when a catch above, or something else, left
      ' the abort flag set.
      If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
    End Try

  End Sub

  Public Overrides Sub ApplyInitialPermissions()

    With Fields
      .ItemPriceTextBox.ControlPermissions.ApplyPermissionType()
      .ItemPriceTextBox_Label.ControlPermissions.ApplyPermissionType()
      .NotesTextBox.ControlPermissions.ApplyPermissionType()
      .NotesTextBox_Label.ControlPermissions.ApplyPermissionType()
      .VoucherNoTextBox.ControlPermissions.ApplyPermissionType()
      .VoucherNoTextBox_Label.ControlPermissions.ApplyPermissionType()
      .WooCommerceVoucherNoTextBox.ControlPermissions.ApplyPermissionType()
      .WooCommerceVoucherNoTextBox_Label.ControlPermissions.ApplyPermissionType()
      .DispatchLocationNameTextBox.ControlPermissions.ApplyPermissionType()
      .DispatchLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
      .ProductFullNameTextBox.ControlPermissions.ApplyPermissionType()
      .ProductFullNameTextBox_Label.ControlPermissions.ApplyPermissionType()
      .SaleByUserDisplayNameTextBox.ControlPermissions.ApplyPermissionType()
      .SaleByUserDisplayNameTextBox_Label.ControlPermissions.ApplyPermissionType()
      .MainSaveButton.ControlPermissions.ApplyPermissionType()
      .MainDeleteButton.ControlPermissions.ApplyPermissionType()
    End With

  End Sub

  Public Overrides Sub ShowScreen()

    ' Event suppression is on only while the cached data is cleared, so any handlers tied to it
    ' stay quiet.
    WFSV.IsSuppressEvents = True

    SCREENDATA.CacheItem = Nothing

    WFSV.IsSuppressEvents = False

    ' Runs while IsInitialised is still False, so the reload branch is always taken on first show.
    Me.Refresh()

    ' Enter on the dialog acts as Save and Escape acts as Cancel, through the standard WinForms
    ' AcceptButton and CancelButton.
    DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
    DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl

    Me.DataBinder.SetControlInitialValues()

    ' Set last, so later Refresh calls can skip reloading.
    IsInitialised = True

  End Sub

  Public Overrides Sub Refresh()

    Try

      ' Reloading is skipped only when all three hold: the screen was shown before, nothing is
      ' marked dirty, and the stored data is still valid. On first show IsInitialised is False, so
      ' RefreshControls always runs.
      If IsInitialised AndAlso _dataBinder.IsDirty = False AndAlso SCREENDATA.IsValid Then

        'do nothing - do not reload controls from stored data as it was already done on the previous refresh

      Else

        _dataBinder.RefreshControls()

      End If

      IsContentShowing = True

      ' Permissions are recomputed on every refresh, before RefreshState, so state changes start
      ' from the current permission settings.
      _businessLogic.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.EditorScreen)

      Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()

      _businessLogic.RefreshState()

      ' Focus is set after the state refresh, so it reflects the latest control settings.
      SelectInitialControl()

      If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

    Catch ex As Common.Structures.ScreenDataException
      SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, Nothing, ex)
    Finally
      If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
    End Try

  End Sub

  ''' <summary>
  ''' Class For the Main Screen Tiles. Creates a Screen Instance.
  ''' </summary>
  Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
    Return _view.CreateScreen()
  End Function

  ''' <summary>
  ''' Enable the Form to Close<BR></BR>
  ''' Note:   Set a condition to turn off the Close to enable
  '''         Input into the screen for Arrow Keys
  ''' </summary>
  Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
    _businessLogic.KeyDown(key)
  End Sub

  Public Overrides Sub SelectInitialControl()
    ' Focus plus Select moves the caret into the preferred control. Without one, the first tab
    ' stop is used.
    If (InitialControl IsNot Nothing) Then
      InitialControl.Focus()
      InitialControl.Select()
    Else
      SelectFirstControl()
    End If
  End Sub

#End Region

#Region " Friend Methods "

  Friend Sub SelectNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean)
    ' With wrap set, tabbing past the last tab stop returns to the first, and nested containers
    ' are included.
    Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
  End Sub

  Friend Sub SelectFirstControl()
    ' Starting from the form itself selects its first tab stop. A text box landed on this way gets
    ' its selection reset.
    Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
    If TypeOf (Screen.ActiveControl) Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then CType(Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
  End Sub

#End Region

End Class
End Namespace
