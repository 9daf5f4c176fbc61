Imports WINFW = CloudStreet.WinForms
Imports DAL = QUAVIRA.Common.DAL
Imports WWFS = QUAVIRA.Common.Structures
Imports WWFH = QUAVIRA.Common.Helpers
Imports WWFC = QUAVIRA.Common.Constants
Imports WINFS = CloudStreet.WinForms.Structures
Imports WINFC = CloudStreet.WinForms.Constants
Imports WINFSV = CloudStreet.WinForms.Settings.WFSV
Imports WINFHMBX = CloudStreet.WinForms.Helpers.MessageBoxHelper
Imports QUAVIRA.Main.Screens.ClientPayment.Editor.Fields

Namespace ClientPayment.Editor
''' <summary>
''' Holds the screen's objects, creates each one once and drives initialise, show and refresh. Abort
''' errors are collected through SetAbortAndClose and reported in each Finally.
''' </summary>
Public Class Configuration
  Inherits WINFW.Base.Configuration

  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller
  Private _customMethods As CustomMethods

  ''' <summary>
  ''' Stays False until ShowScreen has finished its first Refresh. Refresh and
  ''' DataBinder.RefreshControls check it so that first-time defaults and PostInitialise run only
  ''' once.
  ''' </summary>
  Public Property IsInitialised As Boolean = False
  Public Property SpawnParameters As SpawnParameters
  Friend Property CustomMethodResult As WWFS.ICustomMethodResult
  Friend Property IsCloseOnSave As Boolean = True
  Friend Property IsResetOnSave As Boolean = False

  ' ========================================================================
  ' ==== Screen objects
  ' ========================================================================

  Friend ReadOnly Property Screen As Object
    Get
      Return MyBase.DialogForm
    End Get
  End Property
  ' --------------------------------------------------------------------------------
  Friend ReadOnly Property BusinessLogic As BusinessLogic
    Get
      Return _businessLogic
    End Get
  End Property
  ' --------------------------------------------------------------------------------
  Friend ReadOnly Property DataBinder As DataBinder
    Get
      Return _dataBinder
    End Get
  End Property
  ' --------------------------------------------------------------------------------
  Friend ReadOnly Property Fields As Fields
    Get
      Return CType(_fields, Fields)
    End Get
  End Property
  ' --------------------------------------------------------------------------------
  Friend ReadOnly Property IsCancelButtonActive As Boolean
    Get
      ' True only when the focused control is named "CancelButton".
      Return Me.Screen.ActiveControl.Name = "CancelButton"
    End Get
  End Property
  ' --------------------------------------------------------------------------------
  Friend ReadOnly Property CustomMethods As CustomMethods
    Get
      Return _customMethods
    End Get
  End Property

  ' ========================================================================
  ' ==== Prepare screen
  ' ========================================================================

  Public Overrides Sub Initialise(ByVal spawnParameters As WINFW.Interfaces.ISpawnParameters)
    ' -------------------------* (1) Prepare initial values and position the screen
    Me.SpawnParameters = spawnParameters
    Me.IsInitialised = False

    ' Clears any abort left from an earlier use of this object, so the Finally below does not
    ' report an old error.
    Me.ClearAbortAndClose()
    Me.DialogWidth = 620
    Me.DialogHeight = 371

    Me.ScreenName = "ClientPayment.Editor"
    Me.ScreenTitle = "Client Payment/Refund"

    ' -------------------------* (2) Create screen objects and custom methods
    Try

      ' Each object is created only when missing, so calling Initialise again reuses the existing
      ' ones. Because the Controller is reused, its event handlers are not added a second time.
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

      ' The Controller binds events to Fields and to the BusinessLogic instance, so it must be
      ' created after both of them.
      If _controller Is Nothing Then
        _controller = New Controller(Me)
      End If

      If _view Is Nothing Then
        _view = New View(Me)
      End If

      _customMethods.Initialise()

    Catch ex As WWFS.ScreenDataException
      ' Both catches turn the error into abort-and-close, and the Finally then hands the screen to
      ' MainForm as a critical error.
      Me.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      Me.SetAbortAndClose(19, Nothing, ex)
    Finally
      If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
    End Try

  End Sub
  ' --------------------------------------------------------------------------------
  Public Overrides Sub ApplyInitialPermissions()
    ' -------------------------* set control permissions
    With Me.Fields

      .ClientIDSelector.ControlPermissions.ApplyPermissionType()
      .ClientIDSelector_Label.ControlPermissions.ApplyPermissionType()
      .ClientIDSelector_Button.ControlPermissions.ApplyPermissionType()

      .PaymentMethodIDComboBox.ControlPermissions.ApplyPermissionType()
      .PaymentMethodIDComboBox_Label.ControlPermissions.ApplyPermissionType()


      .ReceiptAmtTextBox.ControlPermissions.ApplyPermissionType()
      .ReceiptAmtTextBox_Label.ControlPermissions.ApplyPermissionType()

      .ReceiptDateTimeDateTimePicker.ControlPermissions.ApplyPermissionType()
      .ReceiptDateTimeDateTimePicker_Label.ControlPermissions.ApplyPermissionType()

      .Client_BalanceTextBox.ControlPermissions.ApplyPermissionType()
      .Client_BalanceTextBox_Label.ControlPermissions.ApplyPermissionType()

      .LocationNameTextBox.ControlPermissions.ApplyPermissionType()
      .LocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()

      .MainSaveButton.ControlPermissions.ApplyPermissionType()

    End With
  End Sub
  ' ========================================================================
  ' ==== Show screen
  ' ========================================================================

  Public Overrides Sub ShowScreen()
    ' -------------------------* (1) Reset screen data
    WINFSV.IsSuppressEvents = True

    ' Events are suppressed here so that clearing the cached data does not fire change handlers.
    SCREENDATA.CacheItem = Nothing

    SCREENDATA.PaymentMethodIDComboBox_CACHEITEM = Nothing

    WINFSV.IsSuppressEvents = False

    ' This first Refresh runs while IsInitialised is still False, so it does the full reload and
    ' PostInitialise. IsInitialised is set only afterwards.
    Me.Refresh()

    ' Enter saves and Esc cancels.
    Me.DialogForm.AcceptButton = Me.Fields.MainSaveButton.ButtonControl
    Me.DialogForm.CancelButton = Me.Fields.MainCancelButton.ButtonControl

    ' Runs after Refresh has filled the date picker, so the recorded initial value is the loaded
    ' or defaulted date.
    Me.DataBinder.SetControlInitialValues()

    Me.IsInitialised = True

  End Sub
  ' --------------------------------------------------------------------------------
  Public Overrides Sub Refresh()
    ' ======================================================================== screen refresh
    Try
      ' Reloads controls on the first pass, when nothing has been edited, or when the cached data
      ' is no longer valid. Otherwise the user's unsaved edits are kept.
      If Not Me.IsInitialised OrElse Not Me._dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
        Me._dataBinder.RefreshControls()
      End If

      ' -------------------------* (1) Make sure screen is displayed!
      Me.IsContentShowing = True


      ' -------------------------* (2) Custom screen data initialisation (called once only)
      If Not Me.IsInitialised Then
        ' If you need custom screen intialisation it is done here. ( The Screen is normally 
        ' populated by a SQL attribute or a custom method for each control and does not need
        ' any custom initialisation here.)
        Me.CustomMethodResult = _customMethods.PostInitialise()
        ' A message from PostInitialise is raised as ScreenDataException, so the catch below
        ' closes the screen.
        If Me.CustomMethodResult.HasMessage Then Throw New WWFS.ScreenDataException(Me.CustomMethodResult)
      End If

      ' -------------------------* (3) Set screen state appropriately 
      ' (Sets control Permissions (where dependent on screen state, such as read-only after save, etc.)
      Me._businessLogic.Main_RefreshControlPermissions(WINFC.UserInteractionType.AfterControlDataRefresh, Nothing)

      ' Permissions are applied first, then the state is refreshed, and focus is set last.
      Me._businessLogic.RefreshState()
      Me.SelectInitialControl()

      ' -------------------------* (4) check for a request to refresh the top menu
      If WWFH.RENNONOR.IsRefreshMenuCount Then
        MainForm.RefreshMenuItems()
      End If


    Catch ex As WWFS.ScreenDataException
      Me.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      Me.SetAbortAndClose(19, Nothing, ex)
    Finally
      If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
    End Try
    ' ======================================================================== screen refresh
  End Sub

  ' ========================================================================
  ' ==== View, Data-binding, Controller, Business-logic
  ' ========================================================================

  Public Overrides Function GetScreenView() As WINFW.Layout.Panels.LayoutPanel
    Return _view.CreateScreen()
  End Function
  ' --------------------------------------------------------------------------------
  Public Overrides Sub KeyDown(key As KeyEventArgs)
    Me._businessLogic.KeyDown(key)
  End Sub
  ' --------------------------------------------------------------------------------
  Public Overrides Sub SelectInitialControl()  ' -------------------------* sets the focus
    ' This shifts the selection to the 'first' field on the screen.
    ' To disable, comment out the following, so the focus stays with the last control selected.
    ' You can also set the initial control by setting the tab order to 0 in the Screen Designer.
    ' ========================================================================
    If Not Me.InitialControl Is Nothing Then

      Me.InitialControl.Focus()
      Me.InitialControl.Select()

    Else

      Me.SelectFirstControl()

    End If
  End Sub
  ' --------------------------------------------------------------------------------
  Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
    ' With wrap set, tabbing past the last tab stop returns to the first one.
    Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
  End Sub
  ' --------------------------------------------------------------------------------
  Friend Sub SelectFirstControl()
    ' -------------------------* This code steps to the first control on the page.
    ' Why is this code required? The first control to receive focus is the top tab
    ' stop control.
    '
    ' See SelectInitialControl for another way to ensure 'proper' initial control  
    ' selection.
    Me.Screen.SelectNextControl(ctl:=Me.Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
    ' Entering a text box this way resets its text selection.
    If TypeOf Me.Screen.ActiveControl Is WINFW.Controls.TextBoxes.NonMaskedTextBox Then
      CType(Me.Screen.ActiveControl, WINFW.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
    End If
  End Sub
  ' --------------------------------------------------------------------------------

End Class
End Namespace
