' Sets up and runs the invoice address editor dialog. Initialise fixes the dialog's size and title
' and creates the Fields, DataBinder, BusinessLogic, Controller and View helpers, passing each
' this configuration. ShowScreen must come after Initialise, because it calls Refresh, which uses
' the binder and business logic. Refresh reloads controls when needed, reapplies permissions and
' state, then moves focus to a starting control. IsInitialised is the shared flag: Initialise sets
' it False so the next load starts fresh, and ShowScreen sets it True once the screen is shown.
Imports System.ComponentModel
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Helpers
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Structures

Namespace Address_SalesOrderInvoice.Editor
Public Class Configuration : Inherits CloudStreet.WinForms.Base.Configuration

    ''' <summary>
    ''' These are created in Initialise and kept afterwards, so they live as long as this
    ''' configuration does.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    Public Sub New()
        IsInitialised = False
        IsCloseOnSave = True
        IsResetOnSave = False
    End Sub

    Public Property IsInitialised As Boolean

    Public Property SpawnParameters As SpawnParameters

    Friend Property IsCloseOnSave As Boolean

    Friend Property IsResetOnSave As Boolean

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

    Friend ReadOnly Property Fields As Fields
        Get
            Return CType(_fields, Fields)
        End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            ' True only when the focused control's Name is exactly "CancelButton". Screen is typed
            ' Object, so ActiveControl is resolved late-bound.
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

    Public Overrides Sub Initialise(ByVal spawnParams As CloudStreet.WinForms.Interfaces.ISpawnParameters)
        Me.SpawnParameters = spawnParams

        ' Resetting this makes the next RefreshControls clear every field and read AddressID again
        ' from the new spawn parameters.
        Me.IsInitialised = False

        ' The Finally block below checks IsAbortAndClose, so an abort flag left from an earlier
        ' run must be cleared first, or ScreenCriticalError would be raised wrongly.
        ClearAbortAndClose()
        DialogWidth = 620
        DialogHeight = 429
        ScreenName = "Address_SalesOrderInvoice.Editor"
        ScreenTitle = "Invoice Address"

        Try
            ' Each helper is built only if it is missing, so a repeated Initialise reuses the
            ' existing instances. If a constructor throws, the helpers after it stay Nothing and
            ' the screen is marked to abort.
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)
        Catch ex As ScreenDataException
            ' A ScreenDataException passes on its own error type, parameter text and user message.
            ' Any other exception is recorded below as ErrorType.Other.
            SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ErrorType.Other, Nothing, ex)
        Finally
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try

    End Sub

    ''' <summary>
    ''' Applies the configured permission type to each input control and its label, and to the
    ''' postcode map, save and delete buttons.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
        With Fields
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
            .IsClientAddressUpdateCheckBox.ControlPermissions.ApplyPermissionType()
            .IsClientAddressUpdateCheckBox_Label.ControlPermissions.ApplyPermissionType()
            .Main_ExtPostcodeMapButton.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
            .MainDeleteButton.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Overrides Sub ShowScreen()
        ' The cached row is cleared while events are suppressed, so no change handlers run against
        ' the emptied data.
        WFSV.IsSuppressEvents = True
        SCREENDATA.CacheItem = Nothing
        WFSV.IsSuppressEvents = False
        ' IsInitialised is still False here after Initialise, so this Refresh always reloads the
        ' controls.
        Refresh()
        ' Linking the form's Accept and Cancel buttons makes Enter trigger Save and Escape trigger
        ' Cancel.
        CType(DialogForm, Form).AcceptButton = Fields.MainSaveButton.ButtonControl
        CType(DialogForm, Form).CancelButton = Fields.MainCancelButton.ButtonControl
        Fields.MainDeleteButton.Caption = "Clear"
        DataBinder.SetControlInitialValues()
        IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
        Try
            ' Controls are reloaded when the screen is not yet initialised, when the binder is
            ' dirty, or when SCREENDATA is not valid. For example, an initialised, clean screen
            ' with valid data keeps its current control values.
            If Not (Me.IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid Then
                _dataBinder.RefreshControls()
            End If
            IsContentShowing = True
            ' Permissions are recomputed as a program-driven change, not as a user action.
            _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Program)
            _businessLogic.RefreshState()
            SelectInitialControl()
            ' The main menu is refreshed only when RENNONOR asks for menu counts to be refreshed.
            If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
        Catch ex As ScreenDataException
            SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex1 As Exception
            SetAbortAndClose(ErrorType.Other, Nothing, ex1)
        Finally
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try
    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
        Return _view.CreateScreen
    End Function

    Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectInitialControl()
        ' Uses the configured initial control if there is one. Otherwise focus goes to the first
        ' tab stop.
        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        Else
            SelectFirstControl()
        End If
    End Sub

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
        ' With wrap on, moving forward from the last tab stop returns to the first, and moving
        ' back from the first goes to the last.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()
        ' Starting from the form itself selects its first tab stop. A NonMaskedTextBox that gets
        ' focus has its text selection reset.
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
        If TypeOf Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then CType(Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
    End Sub

End Class

''' <summary>
''' Holds four read-only flags, which can only be set through the constructor.
''' </summary>
Public Structure State

    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property HasNoPostcode As Boolean
    Public ReadOnly Property IsNotClientAddressUpdate As Boolean

    Public Sub New(Add As Boolean, Edit As Boolean, HasNoPostcode As Boolean, IsNotClientAddressUpdate As Boolean)
        _Add = Add
        _Edit = Edit
        _HasNoPostcode = HasNoPostcode
        _IsNotClientAddressUpdate = IsNotClientAddressUpdate
    End Sub

End Structure
End Namespace
