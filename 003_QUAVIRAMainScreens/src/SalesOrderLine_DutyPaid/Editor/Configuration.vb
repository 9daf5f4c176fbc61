' Runs a sales order line editor dialog (duty paid) on top of the base screen configuration.
' Initialise sizes and names the dialog and builds the Fields, CustomMethods, DataBinder,
' BusinessLogic, Controller and View helpers once each, passing each this configuration so they
' all share its state. ShowScreen clears cached items, calls Refresh, wires Enter and Esc to the
' save and cancel buttons, loads initial values and only then marks the screen initialised.
' Refresh reloads controls when needed, runs PostInitialise on its first pass, and reapplies
' permissions, state, focus and the traffic light. Errors from Initialise or Refresh become an
' abort-and-close that MainForm.ScreenCriticalError reports.
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers
Namespace SalesOrderLine_DutyPaid.Editor
Partial Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration
    Dim _view As View
    Dim _dataBinder As DataBinder
    Dim _businessLogic As BusinessLogic
    Dim _controller As Controller
    Dim _customMethods As CustomMethods
    Public Property IsInitialised As Boolean = False
    Public Property SpawnParameters As SpawnParameters
    Friend Property CustomMethodResult As ICustomMethodResult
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
    Friend ReadOnly Property DataBinder As DataBinder
        Get
            Return _dataBinder
        End Get
    End Property
    Friend Overloads ReadOnly Property Fields As Fields
        Get
            Return _fields
        End Get
    End Property
    Friend ReadOnly Property IsCancelButtonActive() As Boolean
        Get
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property
    Friend ReadOnly Property CustomMethods As CustomMethods
        Get
            Return _customMethods
        End Get
    End Property
    Public Overrides Sub Initialise(ByVal spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
        Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
        IsInitialised = False
        ' Clears any earlier abort flag so the Finally check below reflects only failures from
        ' this call.
        ClearAbortAndClose()
        DialogWidth = 620
        DialogHeight = 632
        ScreenName = "SalesOrderLine_DutyPaid.Editor"
        ScreenTitle = "Sales Order Line (Duty Paid)"
        Try
            ' Order matters: the Controller constructor reads Fields and BusinessLogic to attach
            ' handlers, so both must exist before it runs, or it would throw. The Is Nothing
            ' guards mean a repeated Initialise reuses the same objects, so event handlers are not
            ' attached a second time.
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)
            _customMethods.Initialise()
        Catch err As ScreenDataException
            SetAbortAndClose(err.ErrorType, err.Message, Nothing, err.ParameterText, err.UserErrorMessage)
        Catch err As Exception
            SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, Nothing, err)
        Finally
            ' Set by SetAbortAndClose in either Catch; the screen is then reported to the main
            ' form as a critical error.
            If IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Applies the configured permission type to each data field, its label and the rotation, save
    ''' and delete buttons; MainCancelButton is not in this list.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
        With Fields
            .BatchQtyTextBox.ControlPermissions.ApplyPermissionType()
            .BatchQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
            .DiscPercentTextBox.ControlPermissions.ApplyPermissionType()
            .DiscPercentTextBox_Label.ControlPermissions.ApplyPermissionType()
            .DispatchRotationNoTextBox.ControlPermissions.ApplyPermissionType()
            .DispatchRotationNoTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ExtraQtyTextBox.ControlPermissions.ApplyPermissionType()
            .ExtraQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ItemListPriceTextBox.ControlPermissions.ApplyPermissionType()
            .ItemListPriceTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ItemPriceTextBox.ControlPermissions.ApplyPermissionType()
            .ItemPriceTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ItemQtyTextBox.ControlPermissions.ApplyPermissionType()
            .ItemQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
            .LinePriceTextBox.ControlPermissions.ApplyPermissionType()
            .LinePriceTextBox_Label.ControlPermissions.ApplyPermissionType()
            .MagicNoTextBox.ControlPermissions.ApplyPermissionType()
            .MagicNoTextBox_Label.ControlPermissions.ApplyPermissionType()
            .NotesTextBox.ControlPermissions.ApplyPermissionType()
            .NotesTextBox_Label.ControlPermissions.ApplyPermissionType()
            .RequestedQtyTextBox.ControlPermissions.ApplyPermissionType()
            .RequestedQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
            .StockQtyTextBox.ControlPermissions.ApplyPermissionType()
            .StockQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
            .TotalOutstandingQtyTextBox.ControlPermissions.ApplyPermissionType()
            .TotalOutstandingQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
            .DispatchLocationNameTextBox.ControlPermissions.ApplyPermissionType()
            .DispatchLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ProductIDComboBox.ControlPermissions.ApplyPermissionType()
            .ProductIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .SaleByUserDisplayNameTextBox.ControlPermissions.ApplyPermissionType()
            .SaleByUserDisplayNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .Main_EditPurchaseOrderLine_RotationNoButton.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
            .MainDeleteButton.ControlPermissions.ApplyPermissionType()
        End With
    End Sub
    Public Overrides Sub ShowScreen()
        ' The cached items are reset while IsSuppressEvents is on, then it is switched back off so
        ' the Refresh that follows runs with events live.
        WFSV.IsSuppressEvents = True
        SCREENDATA.CacheItem = Nothing
        SCREENDATA.ProductIDComboBox_CACHEITEM = Nothing
        WFSV.IsSuppressEvents = False
        Refresh()
        ' Standard form behaviour: Enter then clicks the save button and Esc clicks the cancel
        ' button.
        DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
        DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl
        DataBinder.SetControlInitialValues()
        ' Set last so the Refresh call above still sees IsInitialised = False, which forces a
        ' control reload and runs PostInitialise.
        IsInitialised = True
    End Sub
    Public Overrides Sub Refresh()
        Try
            ' Controls are skipped only when the screen is initialised, the binder is not dirty
            ' and SCREENDATA.IsValid() is True. Example: on the first pass IsInitialised is False,
            ' so Not (False AndAlso …) = True and controls reload. When initialised and dirty, Not
            ' (True AndAlso False) = True, so they also reload.
            If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid() Then _dataBinder.RefreshControls()
            IsContentShowing = True
            ' True only during the Refresh called from ShowScreen, so PostInitialise runs once per
            ' showing. A result carrying a message is thrown and ends in abort-and-close.
            If Not IsInitialised Then
                CustomMethodResult = _customMethods.PostInitialise()
                If CustomMethodResult.HasMessage Then Throw New ScreenDataException(CustomMethodResult)
            End If
            _businessLogic.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Refresh)
            Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()
            _businessLogic.RefreshState()
            SelectInitialControl()
            _businessLogic.ApplyTrafficLight()
            ' Menu counts are refreshed only when RENNONOR.IsRefreshMenuCount is set.
            If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
        Catch err As ScreenDataException
            SetAbortAndClose(err.ErrorType, err.Message, Nothing, err.ParameterText, err.UserErrorMessage)
        Catch err As Exception
            SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, Nothing, err)
        Finally
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try
    End Sub
    Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
        Return _view.CreateScreen()
    End Function
    Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub
    ''' <summary>
    ''' Focuses InitialControl when one is set, otherwise the first tab stop on the form.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
        If Not InitialControl Is Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        Else
            SelectFirstControl()
        End If
    End Sub
    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
        ' With wrap:=True, moving forward from the last tab stop returns to the first one, and
        ' moving back from the first goes to the last.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub
    Friend Sub SelectFirstControl()
        ' Starting the search from the form itself selects its first tab stop; a plain text box
        ' then gets ResetSelection so its text is not left in an odd selection state.
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
        If TypeOf Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
            DirectCast(Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
        End If
    End Sub
End Class
End Namespace
