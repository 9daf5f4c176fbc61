' Configuration builds and drives the Delivery Order Line editor dialog. Initialise sets the
' dialog size and names, then creates the shared Fields, CustomMethods, DataBinder, BusinessLogic,
' Controller and View parts, each receiving this Configuration as its context. ShowScreen clears
' cached screen data, runs Refresh, wires Enter and Escape to the save and cancel buttons, loads
' initial control values and only then marks the screen initialised. Initialise and Refresh both
' turn any exception into an abort-and-close state and report it to MainForm as a critical screen
' error.
Imports CloudStreet.WinForms

Namespace DeliveryOrderLine.Editor
  Partial Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration

#Region " PROPERTIES "
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    Private _customMethods As CustomMethods

    Public Property IsInitialised As Boolean = False

    Public Property SpawnParameters As SpawnParameters
    Friend Property CustomMethodResult As Common.Structures.ICustomMethodResult

    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False

    ''' <summary>
    ''' Returned as Object, so members such as ActiveControl and SelectNextControl used through it
    ''' are resolved late, at run time.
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

    Friend ReadOnly Property DataBinder() As DataBinder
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
        Return Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property

    Friend ReadOnly Property CustomMethods() As CustomMethods
      Get
        Return _customMethods
      End Get
    End Property
#End Region

#Region " PUBLIC METHODS "
    ''' <summary>
    ''' Calling this again reuses any part already created, because each part is built only while
    ''' its field is still Nothing.
    ''' </summary>
    Public Overrides Sub Initialise(spawnParams As CloudStreet.WinForms.Interfaces.ISpawnParameters)
      Me.SpawnParameters = spawnParams
      ' Cleared here so that the first Refresh, run from ShowScreen, always rebinds every control.
      Me.IsInitialised = False
      ' Resets any abort flag from an earlier run so the Finally block below reports only a
      ' failure from this call.
      Me.ClearAbortAndClose()

      Me.DialogWidth = 820
      Me.DialogHeight = 545
      Me.ScreenName = "DeliveryOrderLine.Editor"
      Me.ScreenTitle = "Delivery Order Line"

      Try

        If _fields Is Nothing Then _fields = New Fields(Me)
        If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)

        ' Controller is created after DataBinder and BusinessLogic because its constructor
        ' subscribes Fields events to BusinessLogic handlers. Both must already exist at that
        ' point.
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

      Catch ex As Common.Structures.ScreenDataException
        Me.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        Me.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorType.CodeError, Nothing, ex)
      Finally
        If IsAbortAndClose Then MainForm.ScreenCriticalError(Me, , , "Initialise")
      End Try

    End Sub

    ''' <summary>
    ''' Applies the permission type of each input, its label, the selector button and the Save and
    ''' Delete buttons, one control at a time.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
      With Me.Fields
        .ApproxWeightTextBox.ControlPermissions.ApplyPermissionType()
        .ApproxWeightTextBox_Label.ControlPermissions.ApplyPermissionType()
        .CollectionDateDatePicker.ControlPermissions.ApplyPermissionType()
        .CollectionDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
        .CollectionLocationTextBox.ControlPermissions.ApplyPermissionType()
        .CollectionLocationTextBox_Label.ControlPermissions.ApplyPermissionType()
        .DeliveryLocationTextBox.ControlPermissions.ApplyPermissionType()
        .DeliveryLocationTextBox_Label.ControlPermissions.ApplyPermissionType()
        .DeliveryServiceLevelIDComboBox.ControlPermissions.ApplyPermissionType()
        .DeliveryServiceLevelIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .LinePriceTextBox.ControlPermissions.ApplyPermissionType()
        .LinePriceTextBox_Label.ControlPermissions.ApplyPermissionType()
        .NoOfCasesTextBox.ControlPermissions.ApplyPermissionType()
        .NoOfCasesTextBox_Label.ControlPermissions.ApplyPermissionType()
        .NoOfPalletsTextBox.ControlPermissions.ApplyPermissionType()
        .NoOfPalletsTextBox_Label.ControlPermissions.ApplyPermissionType()
        .NoteTextBox.ControlPermissions.ApplyPermissionType()
        .NoteTextBox_Label.ControlPermissions.ApplyPermissionType()
        .RedsExcVATTextBox.ControlPermissions.ApplyPermissionType()
        .RedsExcVATTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ReleaseCodeTextBox.ControlPermissions.ApplyPermissionType()
        .ReleaseCodeTextBox_Label.ControlPermissions.ApplyPermissionType()
        .CurrencyCodeTextBox.ControlPermissions.ApplyPermissionType()
        .CurrencyCodeTextBox_Label.ControlPermissions.ApplyPermissionType()
        .RelatedPurchaseOrderIDSelector.ControlPermissions.ApplyPermissionType()
        .RelatedPurchaseOrderIDSelector_Label.ControlPermissions.ApplyPermissionType()
        .RelatedPurchaseOrderIDSelector_Button.ControlPermissions.ApplyPermissionType()
        .ScheduledDeliveryDateDatePicker.ControlPermissions.ApplyPermissionType()
        .ScheduledDeliveryDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
        .MainDeleteButton.ControlPermissions.ApplyPermissionType()
      End With
    End Sub

    Public Overrides Sub ShowScreen()
      ' Events are suppressed while the cached items are cleared so that no change handlers fire
      ' during the reset.
      Settings.WFSV.IsSuppressEvents = True
      SCREENDATA.CacheItem = Nothing
      SCREENDATA.DeliveryServiceLevelIDComboBox_CACHEITEM = Nothing
      Settings.WFSV.IsSuppressEvents = False

      Me.Refresh()
      ' These are the standard WinForms form buttons, so Enter clicks Save and Escape clicks
      ' Cancel.
      Me.DialogForm.AcceptButton = Me.Fields.MainSaveButton.ButtonControl
      Me.DialogForm.CancelButton = Me.Fields.MainCancelButton.ButtonControl
      Me.DataBinder.SetControlInitialValues()
      ' Set last, so that the Refresh above still treats the screen as uninitialised and reloads
      ' every control.
      Me.IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
      Try

        ' Controls are rebound only when the screen is not yet initialised, has unsaved changes,
        ' or its screen data fails validation. Otherwise the values now showing are kept as they
        ' are.
        If Not Me.IsInitialised OrElse Me._dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then Me._dataBinder.RefreshControls()
        Me.IsContentShowing = True
        ' NotSet is passed because this permission pass comes from a refresh rather than from a
        ' user action.
        Me._businessLogic.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.NotSet)
        Me.Fields.HeaderPanelSubTitleLabel.Caption = Me.DataBinder.GetScreenSubTitle
        Me._businessLogic.RefreshState()
        Me.SelectInitialControl()

        ' The main menu items are rebuilt only when this helper flag asks for a menu count
        ' refresh.
        If Common.Helpers.RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

      Catch ex As Common.Structures.ScreenDataException
        Me.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        Me.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorType.CodeError, Nothing, ex)
      Finally
        If IsAbortAndClose Then MainForm.ScreenCriticalError(Me, , , "Refresh")
      End Try
    End Sub

    Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
      Return _view.CreateScreen
    End Function

    Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
      Me._businessLogic.KeyDown(key)
    End Sub

    ''' <summary>
    ''' Focuses the screen's chosen initial control when one is set. Otherwise it falls back to the
    ''' first tab stop.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
      If Me.InitialControl IsNot Nothing Then
        Me.InitialControl.Focus()
        Me.InitialControl.Select()
      Else
        Me.SelectFirstControl()
      End If
    End Sub
#End Region

#Region " PRIVATE METHODS "
    ''' <summary>
    ''' Moves focus to the next or previous tab stop from currentControl, searching nested
    ''' containers and wrapping at either end.
    ''' </summary>
    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
      Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()
      ' Passing the form itself as the start control makes the search begin at the top of the tab
      ' order.
      Me.Screen.SelectNextControl(ctl:=Me.Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
      ' After selection, a NonMaskedTextBox that gains focus has its text selection reset.
      If TypeOf Me.Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then CType(Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
    End Sub
#End Region

  End Class

  ''' <summary>
  ''' State is an immutable snapshot of four mode flags, fixed when the structure is constructed.
  ''' </summary>
  Public Structure State
    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property IsConfirmedOrCancelled As Boolean
    Public ReadOnly Property IsPending As Boolean

    Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal IsConfirmedOrCancelled As Boolean, ByVal IsPending As Boolean)
      ' The underscore names are the compiler-generated backing fields of the ReadOnly
      ' auto-properties, which can be assigned only inside the constructor.
      Me._Add = Add
      Me._Edit = Edit
      Me._IsConfirmedOrCancelled = IsConfirmedOrCancelled
      Me._IsPending = IsPending
    End Sub
  End Structure
End Namespace
