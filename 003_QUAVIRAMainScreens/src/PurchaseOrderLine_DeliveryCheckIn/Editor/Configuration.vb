' Runs the modal "Confirm Order Item Delivery" dialog for a purchase order line. Initialise builds
' the screen's helper objects, each handed this configuration so they can reach one another
' through its properties. ShowScreen then clears cached static screen data, refreshes and wires
' the dialog buttons. Only after that does it set IsInitialised, which lets later Refresh calls
' skip reloading controls while the data stays clean and valid. Any failure during initialise or
' refresh sets abort-and-close and reports a critical error to the main form.
Imports CloudStreet
Imports CloudStreet.WinForms.Settings


Namespace PurchaseOrderLine_DeliveryCheckIn.Editor
Public Class Configuration
Inherits CloudStreet.WinForms.Base.Configuration

#Region "Declarations"
    ''' <summary>
    ''' Helper objects are created lazily in Initialise and kept afterwards, so calling Initialise
    ''' again reuses the same instances rather than rebuilding them.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods
#End Region

#Region "Properties - Public"
    ''' <summary>
    ''' Stays False from the start of Initialise until the end of ShowScreen, so every Refresh
    ''' before then reloads the controls from the data binder.
    ''' </summary>
    Public Property IsInitialised As Boolean = False
    Public Property SpawnParameters As SpawnParameters
#End Region

#Region "Properties - Internal"
    Friend Property CustomMethodResult As Common.Structures.ICustomMethodResult
    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False
#End Region

#Region "Properties - Friend"
    Friend ReadOnly Property Screen As Object
        Get
            ' Returns the dialog form typed as Object, so ActiveControl and SelectNextControl used
            ' through it elsewhere in this class are resolved late-bound at run time.
            Return DialogForm '<-for modal MP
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
    Friend ReadOnly Property IsCancelButtonActive() As Boolean
        Get
            ' True only when the focused control's Name equals "CancelButton".
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property
    Friend ReadOnly Property CustomMethods As CustomMethods
        Get
            Return _customMethods
        End Get
    End Property
#End Region

    Public Overrides Sub Initialise(ByVal spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
        Me.SpawnParameters = spawnParameters
        ' The flag and the abort state are reset before anything is built, so an earlier failed
        ' run cannot leave either set.
        IsInitialised = False

        ClearAbortAndClose()
        DialogWidth = 570
        DialogHeight = 603
        ScreenName = "PurchaseOrderLine_DeliveryCheckIn.Editor"
        ScreenTitle = "Confirm Order Item Delivery"

        'CREATE SCREEN OBJECTS
        Try
            ' Each object is created only if missing and receives this configuration.
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)

            'customise methods
            _customMethods.Initialise()

        Catch ex As Common.Structures.ScreenDataException
            ' A ScreenDataException supplies its own error type, parameter text and user message;
            ' any other exception is passed whole with the fixed code 19.
            SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(19, , ex)
        Finally
            ' Runs after either catch, or after success, and reports only when one of the catches
            ' set abort-and-close.
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try
    End Sub

    Public Overrides Sub ApplyInitialPermissions()
        With Fields
            ' Each field and its label get their permission type applied; MainSaveButton is the
            ' only button handled here.
            .DeliveryQtyTextBox.ControlPermissions.ApplyPermissionType()
            .DeliveryQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
            .DeliveryRotationNoTextBox.ControlPermissions.ApplyPermissionType()
            .DeliveryRotationNoTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ItemQtyTextBox.ControlPermissions.ApplyPermissionType()
            .ItemQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
            .NotesTextBox.ControlPermissions.ApplyPermissionType()
            .NotesTextBox_Label.ControlPermissions.ApplyPermissionType()
            .OutstandingQtyTextBox.ControlPermissions.ApplyPermissionType()
            .OutstandingQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ProductFullNameTextBox.ControlPermissions.ApplyPermissionType()
            .ProductFullNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .PurchaseOrderLineNoTextTextBox.ControlPermissions.ApplyPermissionType()
            .PurchaseOrderLineNoTextTextBox_Label.ControlPermissions.ApplyPermissionType()
            .SupplierNameTextBox.ControlPermissions.ApplyPermissionType()
            .SupplierNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .FaultyQtyTextBox.ControlPermissions.ApplyPermissionType()
            .FaultyQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
            .NonDeliveryQtyTextBox.ControlPermissions.ApplyPermissionType()
            .NonDeliveryQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
            .RejectQtyTextBox.ControlPermissions.ApplyPermissionType()
            .RejectQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
            .DeliveryStockLocationIDComboBox.ControlPermissions.ApplyPermissionType()
            .DeliveryStockLocationIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Overrides Sub ShowScreen()
        'SUPPRESS EVENTS
        WFSV.IsSuppressEvents = True

        'NULL STATIC FIELDS
        SCREENDATA.CacheItem = Nothing
        ' Both cached items are nulled while events are suppressed, so clearing them does not fire
        ' screen event handling.
        SCREENDATA.DeliveryStockLocationIDComboBox_CACHEITEM = Nothing

        'ENGAGE EVENTEVENTS
        WFSV.IsSuppressEvents = False

        'DRAW SCREEN
        Refresh()

        'ACCEPT/CANCEL BUTTONS
        DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
        ' Enter triggers the save button and Escape the cancel button; the save caption is changed
        ' to read "Confirm".
        DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl
        Fields.MainSaveButton.Caption = "Confirm"

        ' Initial values are set after Refresh has loaded the controls and before IsInitialised is
        ' set, so this pass still counts as the first one.
        DataBinder.SetControlInitialValues()

        'NOW READY FOR REFRESH EVENTS
        IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()

        Try
            ' Reload is skipped only when all three conditions hold. The first call, from
            ' ShowScreen, always reloads because IsInitialised is still False.
            If IsInitialised AndAlso _dataBinder.IsDirty = False AndAlso SCREENDATA.IsValid Then
                'don't refresh, field data is ok
            Else
                _dataBinder.RefreshControls()
            End If

            ' Set whether or not the controls were reloaded; permissions, state and focus below
            ' are refreshed on every call.
            IsContentShowing = True

            'PERMISSIONS
            _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Program)
            _businessLogic.RefreshState()

            'SET FOCUS
            SelectInitialControl()

            'MENU
            If Common.Helpers.RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

        Catch ex As Common.Structures.ScreenDataException
            SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(19, , ex)
        Finally
            ' Same error reporting as Initialise, so a failure during refresh also ends the
            ' screen.
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try

    End Sub

    Public Overrides Function GetScreenView() As WinForms.Layout.Panels.LayoutPanel
        Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

#Region "Focus and Navigation"
    ''' <summary>
    ''' Focus then Select on the chosen initial control; with none set, falls back to the first
    ''' tab-stop control.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        Else
            SelectFirstControl()
        End If
    End Sub
    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub
    Friend Sub SelectFirstControl()
        ' Passing the form itself as the starting control makes the search begin before its first
        ' child. With wrap on, it selects the first tab-stop control in tab order.
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

        ' If that control is a NonMaskedTextBox, its text selection is reset.
        If TypeOf Screen.ActiveControl Is WinForms.Controls.TextBoxes.NonMaskedTextBox Then DirectCast(Screen.ActiveControl, WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
    End Sub
#End Region

End Class

''' <summary>
''' Read-only flags fixed by the constructor, which assigns the auto-property backing fields
''' directly since the properties have no setters.
''' </summary>
Public Structure State
    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property StockTypeID_NotBonded As Boolean
    Public Sub New(Add As Boolean, Edit As Boolean, StockTypeID_NotBonded As Boolean)
        _Add = Add
        _Edit = Edit
        _StockTypeID_NotBonded = StockTypeID_NotBonded
    End Sub
End Structure
End Namespace
