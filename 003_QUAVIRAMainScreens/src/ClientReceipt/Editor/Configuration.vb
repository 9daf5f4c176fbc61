' Builds and drives the sale receipt editor dialog. Initialise creates the fields, custom methods,
' data binder, business logic, controller and view, and each one is handed this object as its
' shared context. ShowScreen clears the cached items, calls Refresh, sets the dialog's accept and
' cancel buttons and fills initial values. It marks the screen initialised only at the end.
' Failures in Initialise and Refresh become an abort-and-close request that is reported to
' MainForm.
Option Infer Off
Option Explicit On

Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common

Namespace ClientReceipt.Editor

Public Class Configuration
  Inherits CloudStreet.WinForms.Base.Configuration

  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller
  Private _customMethods As CustomMethods

#Region "Configuration Data"

  ''' <summary>
  ''' Stays False during the Refresh that ShowScreen makes, because ShowScreen sets it only after
  ''' that call. So PostInitialise runs there and not on later refreshes, until Initialise resets
  ''' the flag.
  ''' </summary>
  Public Property IsInitialised As Boolean = False
  Public Property SpawnParameters As SpawnParameters

  Friend Property CustomMethodResult As QUAVIRA.Common.Structures.ICustomMethodResult
  Friend Property IsCloseOnSave As Boolean = True
  Friend Property IsResetOnSave As Boolean = False

#End Region

#Region "Component Shortcuts"

  ''' <summary>
  ''' Returns the dialog typed as Object, so the ActiveControl and SelectNextControl calls made
  ''' through it are late-bound at run time.
  ''' </summary>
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

  Friend ReadOnly Property DataBinder As DataBinder
    Get
      Return _dataBinder
    End Get
  End Property

  ''' <summary>
  ''' Casts the base class's field holder to this screen's Fields type. It is Nothing until
  ''' Initialise creates it.
  ''' </summary>
  Friend ReadOnly Property Fields As Fields
    Get
      Return CType(_fields, Fields)
    End Get
  End Property

  ''' <summary>
  ''' True only when the focused control's Name is exactly the literal "CancelButton".
  ''' </summary>
  Friend ReadOnly Property IsCancelButtonActive As Boolean
    Get
      Return Screen.ActiveControl.Name = "CancelButton"
    End Get
  End Property

  Friend ReadOnly Property CustomMethods As CustomMethods
    Get
      Return _customMethods
    End Get
  End Property

#End Region

#Region "Initialise Screen"

  Public Overrides Sub Initialise(spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
    Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
    IsInitialised = False

    ClearAbortAndClose()
    DialogWidth = 620
    DialogHeight = 458
    ScreenName = "ClientReceipt.Editor"
    ScreenTitle = "Sale Receipt"

    Try
      ' Each component is created only when missing, so calling Initialise again reuses the
      ' existing ones. Fields and BusinessLogic must exist before Controller, because the
      ' Controller constructor wires handlers between them.
      If _fields Is Nothing Then _fields = New Fields(Me)
      If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
      If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
      If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
      If _controller Is Nothing Then _controller = New Controller(Me)
      If _view Is Nothing Then _view = New View(Me)

      _customMethods.Initialise()

    Catch ex As Common.Structures.ScreenDataException
      SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      SetAbortAndClose(19, , ex)
    Finally
      ' Runs after either catch, so any abort that was recorded is reported to the main form.
      If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
    End Try

  End Sub

#End Region

#Region "Apply Permissions"

  Public Overrides Sub ApplyInitialPermissions()

    With Fields
      .ClientIDSelector.ControlPermissions.ApplyPermissionType()
      .ClientIDSelector_Label.ControlPermissions.ApplyPermissionType()
      .ClientIDSelector_Button.ControlPermissions.ApplyPermissionType()
      .PaymentMethodIDComboBox.ControlPermissions.ApplyPermissionType()
      .PaymentMethodIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .ReceiptDateTimeDateTimePicker.ControlPermissions.ApplyPermissionType()
      .ReceiptDateTimeDateTimePicker_Label.ControlPermissions.ApplyPermissionType()
      .VoucherNoTextTextBox.ControlPermissions.ApplyPermissionType()
      .VoucherNoTextTextBox_Label.ControlPermissions.ApplyPermissionType()
      .Amount_TenderedTextBox.ControlPermissions.ApplyPermissionType()
      .Amount_TenderedTextBox_Label.ControlPermissions.ApplyPermissionType()
      .ChangeTextBox.ControlPermissions.ApplyPermissionType()
      .ChangeTextBox_Label.ControlPermissions.ApplyPermissionType()
      .Client_BalanceTextBox.ControlPermissions.ApplyPermissionType()
      .Client_BalanceTextBox_Label.ControlPermissions.ApplyPermissionType()
      .LocationNameTextBox.ControlPermissions.ApplyPermissionType()
      .LocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
      .ReceiptAmtTextBox.ControlPermissions.ApplyPermissionType()
      .ReceiptAmtTextBox_Label.ControlPermissions.ApplyPermissionType()
      .Main_EditVoucherNoButton.ControlPermissions.ApplyPermissionType()
      .MainSaveButton.ControlPermissions.ApplyPermissionType()
    End With

  End Sub

#End Region

#Region "Methods - Base Class Overrides"

  Public Overrides Sub ShowScreen()
    ' The two cached items are cleared while WFSV.IsSuppressEvents is True. The flag is set back
    ' to False before Refresh runs.
    WFSV.IsSuppressEvents = True
    SCREENDATA.CacheItem = Nothing
    SCREENDATA.PaymentMethodIDComboBox_CACHEITEM = Nothing
    WFSV.IsSuppressEvents = False

    ' IsInitialised is still False here, so this Refresh always rebinds the controls and runs
    ' PostInitialise.
    Refresh()
    DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
    DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl

    DataBinder.SetControlInitialValues()

    IsInitialised = True
  End Sub

  Public Overrides Sub Refresh()
    Try
      ' Controls are rebound unless the screen is initialised, the binder is clean and SCREENDATA
      ' is valid. For example, initialised True, dirty False and valid True skips the rebind,
      ' while dirty True makes the inner test False and forces it.
      If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid() Then
        _dataBinder.RefreshControls()
      End If
      IsContentShowing = True

      If Not IsInitialised Then
        CustomMethodResult = _customMethods.PostInitialise()
        ' A result that carries a message is rethrown as a ScreenDataException, so the catch below
        ' aborts the screen with that result's details.
        If CustomMethodResult.HasMessage Then
          Throw New Common.Structures.ScreenDataException(CustomMethodResult)
        End If
      End If

      _businessLogic.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Refresh, Nothing)
      _businessLogic.RefreshState()
      SelectInitialControl()

      If Common.Helpers.RENNONOR.IsRefreshMenuCount Then
        MainForm.RefreshMenuItems()
      End If

    Catch ex As Common.Structures.ScreenDataException
      SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      SetAbortAndClose(19, , ex)
    Finally
      If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
    End Try

  End Sub

  Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
    Return _view.CreateScreen()
  End Function

  Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
    _businessLogic.KeyDown(key)
  End Sub

  Public Overrides Sub SelectInitialControl()
    If Not (InitialControl Is Nothing) Then
      InitialControl.Focus()
      InitialControl.Select()
    Else
      SelectFirstControl()
    End If
  End Sub

#End Region

#Region "Select Control Methods"

  Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)
    Screen.SelectNextControl(currentControl, isForward, True, True, True)
  End Sub

  Friend Sub SelectFirstControl()
    ' Starts from the form itself with forward, tab-stop-only, nested and wrap all True, which
    ' lands on the first tab stop. If that control is a NonMaskedTextBox, its selection is then
    ' reset.
    Screen.SelectNextControl(Screen, True, True, True, True)

    If TypeOf Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
      CType(Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
    End If
  End Sub

#End Region

End Class

End Namespace
