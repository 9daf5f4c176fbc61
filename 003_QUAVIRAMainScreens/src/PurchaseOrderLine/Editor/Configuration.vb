' Sets up the purchase order line editor dialog. Configuration builds and holds the screen's
' Fields, CustomMethods, DataBinder, BusinessLogic, Controller and View, and passes itself to each
' so they can reach one another through it. Initialise must run first: it creates these parts
' once, reuses them on later calls, and then runs CustomMethods.Initialise. ShowScreen then clears
' three SCREENDATA cache items, refreshes the screen, sets the Enter and Escape buttons and loads
' initial control values. Refresh reloads controls only when needed, then reapplies permissions,
' the subtitle and state through BusinessLogic. Controller routes button and field events to
' BusinessLogic handlers, and State is an immutable bundle of Boolean flags.
Option Explicit On
Option Infer Off

Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Constants
Imports QUAVIRA.Common.Helpers

Namespace PurchaseOrderLine.Editor

    Public Class Configuration
        Inherits CloudStreet.WinForms.Base.Configuration

#Region "Screen Layout and Code Blocks"

        ''' <summary>
        ''' Screen parts created lazily by Initialise; each stays Nothing until Initialise has run
        ''' at least once.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods

        ''' <summary>
        ''' Defaults: not yet shown, close the dialog after a save, and do not reset it after a
        ''' save.
        ''' </summary>
        Public Sub New()
            Me.IsInitialised = False
            Me.IsCloseOnSave = True
            Me.IsResetOnSave = False
        End Sub

        ''' <summary>Is the Screen just displayed?</summary>
        Public Property IsInitialised As Boolean

        ''' <summary>This is a generic Spawn Object set earlier</summary>
        Public Overloads Property SpawnParameters As SpawnParameters

        ''' <summary>
        ''' Close and reset flags are Friend, so only code in this assembly can change the save
        ''' behaviour.
        ''' </summary>
        Friend Property CustomMethodResult As QUAVIRA.Common.Structures.ICustomMethodResult
        Friend Property IsCloseOnSave As Boolean
        Friend Property IsResetOnSave As Boolean

        ''' <summary>
        ''' Typed as Object, so calls such as ActiveControl and SelectNextControl on it are
        ''' late-bound and resolved at run time against the dialog form.
        ''' </summary>
        Friend ReadOnly Property Screen As Object
            Get
                Return Me.DialogForm
            End Get
        End Property

        Friend ReadOnly Property BusinessLogic As QUAVIRA.Main.Screens.PurchaseOrderLine.Editor.BusinessLogic
            Get
                Return _businessLogic
            End Get
        End Property

        Friend ReadOnly Property DataBinder As QUAVIRA.Main.Screens.PurchaseOrderLine.Editor.DataBinder
            Get
                Return _dataBinder
            End Get
        End Property

        ''' <summary>These are GUI controls</summary>
        Friend Overloads ReadOnly Property Fields() As Fields
            Get
                ' DirectCast narrows the base _fields to this screen's Fields type; if _fields
                ' held any other type, the cast would throw InvalidCastException.
                Return DirectCast(_fields, Fields)
            End Get
        End Property

        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                ' Compares the Name of whichever control currently has focus on the dialog form;
                ' this needs a non-null ActiveControl.
                Return (Me.Screen.ActiveControl.Name = "CancelButton")
            End Get
        End Property

        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property
#End Region

#Region "Screen Methods"

        Public Overrides Sub Initialise(ByVal ISpawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)

            ' The cast sits outside the Try, so passing any other ISpawnParameters type throws
            ' straight to the caller instead of going through SetAbortAndClose.
            Me.SpawnParameters = DirectCast(ISpawnParameters, Editor.SpawnParameters)

            ' Reset here so the Refresh that runs inside ShowScreen sees a first showing and
            ' forces a full control reload.
            Me.IsInitialised = False

            ' Clearing first means that IsAbortAndClose in the Finally block reflects only
            ' failures from this call.
            Me.ClearAbortAndClose()

            Me.DialogWidth = 860
            Me.DialogHeight = 429

            Me.ScreenName = "PurchaseOrderLine.Editor"
            Me.ScreenTitle = "Purchase Order Line"

            Try

                'CP-8297 fix by doing first load check and thus doing configuration doing initialize only on first load
                If _fields Is Nothing Then _fields = New Screens.PurchaseOrderLine.Editor.Fields(Me)
                ' Creation order matters: Controller's constructor reads config.Fields and
                ' config.BusinessLogic to attach handlers, so both must exist before it is built.
                If _customMethods Is Nothing Then _customMethods = New Screens.PurchaseOrderLine.Editor.CustomMethods(Me)
                If _dataBinder Is Nothing Then _dataBinder = New Screens.PurchaseOrderLine.Editor.DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New Screens.PurchaseOrderLine.Editor.BusinessLogic(Me)
                ' Because Controller is built only once, its AddHandler calls run once; later
                ' Initialise calls on the same Configuration do not attach the same handlers a
                ' second time.
                If _controller Is Nothing Then _controller = New Screens.PurchaseOrderLine.Editor.Controller(Me)
                If _view Is Nothing Then _view = New Screens.PurchaseOrderLine.Editor.View(Me)

                _customMethods.Initialise()

            Catch ex As QUAVIRA.Common.Structures.ScreenDataException
                ' A ScreenDataException brings its own error type, message, parameter text and
                ' user message into the abort record.
                Me.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)

            Catch ex As Exception
                ' Any other exception is recorded as UnexpectedError, with the exception object
                ' kept and no message text.
                Me.SetAbortAndClose(ScreenAbortAndCloseCode.UnexpectedError, Nothing, ex, Nothing, Nothing, Nothing)

            Finally
                ' Reports the failure with this method's name, so the report points to Initialise
                ' rather than Refresh.
                If Me.IsAbortAndClose Then

                    QUAVIRA.Main.MainForm.ScreenCriticalError(Me, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\PurchaseOrderLine\PurchaseOrderLine.Editor\Configuration.vb", "Initialise")

                End If
            End Try

        End Sub

        ''' <summary>
        ''' Applies permissions to each listed input control and its label, to both combo boxes and
        ''' to the save and delete buttons, one call per control.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()

            With Me.Fields
                .BatchPriceTextBox.ControlPermissions.ApplyPermissionType()
                .BatchQtyTextBox.ControlPermissions.ApplyPermissionType()
                .BatchQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
                .BatchSizeTextBox.ControlPermissions.ApplyPermissionType()
                .BatchSizeTextBox_Label.ControlPermissions.ApplyPermissionType()
                .DeliveryRotationNoTextBox.ControlPermissions.ApplyPermissionType()
                .DeliveryRotationNoTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ExtraQtyTextBox.ControlPermissions.ApplyPermissionType()
                .ExtraQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ItemQtyTextBox.ControlPermissions.ApplyPermissionType()
                .ItemQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
                .LinePriceTextBox.ControlPermissions.ApplyPermissionType()
                .LinePriceTextBox_Label.ControlPermissions.ApplyPermissionType()
                .NotesTextBox.ControlPermissions.ApplyPermissionType()
                .NotesTextBox_Label.ControlPermissions.ApplyPermissionType()
                .PurchaseOrderLineNoTextTextBox.ControlPermissions.ApplyPermissionType()
                .PurchaseOrderLineNoTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .CurrencyCodeTextBox.ControlPermissions.ApplyPermissionType()
                .CurrencyCodeTextBox_Label.ControlPermissions.ApplyPermissionType()
                .DeliveryLocationNameTextBox.ControlPermissions.ApplyPermissionType()
                .DeliveryLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .OrderDateTimeTextBox.ControlPermissions.ApplyPermissionType()
                .OrderDateTimeTextBox_Label.ControlPermissions.ApplyPermissionType()
                .StockTypeNameTextBox.ControlPermissions.ApplyPermissionType()
                .StockTypeNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .SupplierNameTextBox.ControlPermissions.ApplyPermissionType()
                .SupplierNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ProductIDComboBox.ControlPermissions.ApplyPermissionType()
                .ProductIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .SupplierQuoteIDComboBox.ControlPermissions.ApplyPermissionType()
                .SupplierQuoteIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainDeleteButton.ControlPermissions.ApplyPermissionType()
            End With

        End Sub

        Public Overrides Sub ShowScreen()

            ' The three cache entries are cleared while WFSV.IsSuppressEvents is True, and the
            ' flag is set back to False straight afterwards.
            WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing
            SCREENDATA.ProductIDComboBox_CACHEITEM = Nothing
            SCREENDATA.SupplierQuoteIDComboBox_CACHEITEM = Nothing
            WFSV.IsSuppressEvents = False

            ' Runs while IsInitialised is still False, so Refresh always calls RefreshControls on
            ' the first showing.
            Me.Refresh()

            ' Enter triggers the save button and Escape triggers the cancel button on the dialog.
            Me.DialogForm.AcceptButton = Me.Fields.MAINSAVEBUTTON.ButtonControl
            Me.DialogForm.CancelButton = Me.Fields.MAINCANCELBUTTON.ButtonControl

            Me.DataBinder.SetControlInitialValues()

            ' From now on, Refresh reloads controls only when the DataBinder is dirty or
            ' SCREENDATA.IsValid is False.
            Me.IsInitialised = True

        End Sub

        ''' <summary>Repaints the Screen</summary>
        Public Overrides Sub Refresh()

            Try

                ' Example: on a later refresh with IsInitialised True, IsDirty False and IsValid
                ' True, the reload is skipped and the values on screen are kept, while
                ' permissions, subtitle and state are still refreshed below.
                If Me.IsInitialised = False OrElse _dataBinder.IsDirty OrElse SCREENDATA.IsValid = False Then
                    _dataBinder.RefreshControls()
                End If

                Me.IsContentShowing = True

                ' Permissions are reapplied with the ScreenRefresh interaction type before the
                ' subtitle and state, so each refresh starts from current permissions.
                _businessLogic.Main_RefreshControlPermissions(UserInteractionType.ScreenRefresh, Nothing)
                Me.Fields.HeaderPanelSubTitleLabel.Caption = Me.DataBinder.GetScreenSubTitle()
                _businessLogic.RefreshState()
                ' Focus is set last, after permissions and state have been applied to the
                ' controls.
                Me.SelectInitialControl()

                'Cloudstreet Palette issue - need to reset to enable/disable new menu selections.
                If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

            Catch ex As QUAVIRA.Common.Structures.ScreenDataException
                ' Errors are handled as in Initialise, but the critical error report below names
                ' Refresh.
                Me.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)

            Catch ex As Exception
                Me.SetAbortAndClose(ScreenAbortAndCloseCode.UnexpectedError, Nothing, ex, Nothing, Nothing, Nothing)

            Finally
                If Me.IsAbortAndClose Then
                    QUAVIRA.Main.MainForm.ScreenCriticalError(Me, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\PurchaseOrderLine\PurchaseOrderLine.Editor\Configuration.vb", "Refresh")
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Uses the View built in Initialise, so it must not be called before Initialise.
        ''' </summary>
        Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel

            Return _view.CreateScreen()

        End Function

        ''' <summary>
        ''' Key presses go straight to BusinessLogic; this class does no key handling of its own.
        ''' </summary>
        Public Overrides Sub KeyDown(key As KeyEventArgs)

            _businessLogic.KeyDown(key)

        End Sub

        Public Overrides Sub SelectInitialControl()

            'Must be overridden because some forms specify a specific initial control to choose
            If Me.InitialControl IsNot Nothing Then
                ' Focus is called first and then Select, so the chosen control both gets input
                ' focus and is activated in its container.
                Me.InitialControl.Focus()
                Me.InitialControl.Select()
            Else
                Me.SelectFirstControl()
            End If

        End Sub

        Friend Sub SelectNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean)

            ' Only tab-stop controls are considered, including those inside containers, and wrap
            ' sends the search back to the first control after the last one.
            Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

        End Sub

        Friend Sub SelectFirstControl()

            ' Passing the form itself as the start control selects the first tab-stop control in
            ' tab order.
            Me.Screen.SelectNextControl(ctl:=Me.Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

            If TypeOf Me.Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
                ' For a non-masked text box, the text selection is reset after it receives focus.
                DirectCast(Me.Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
            End If

        End Sub


#End Region

    End Class

    ''' <summary>
    ''' Immutable set of Boolean flags; all ten values are fixed when the structure is constructed.
    ''' </summary>
    Public Structure State
        Public Sub New(ByVal Add As Boolean, ByVal BondedAndIsDelivered As Boolean, ByVal Edit As Boolean, ByVal InBondDelivery As Boolean, ByVal IsCancelled As Boolean, ByVal IsConfirmed As Boolean, ByVal IsPending As Boolean, ByVal ProductID_HasNoSupplierPrice As Boolean, ByVal StockTypeID_DutyOnly As Boolean, ByVal StockTypeID_DutyPaid As Boolean)
            ' Me.New() sets every field to its default before the ten assignments below overwrite
            ' them.
            Me.New()
            _Add = Add
            _BondedAndIsDelivered = BondedAndIsDelivered
            _Edit = Edit
            _InBondDelivery = InBondDelivery
            _IsCancelled = IsCancelled
            _IsConfirmed = IsConfirmed
            _IsPending = IsPending
            _ProductID_HasNoSupplierPrice = ProductID_HasNoSupplierPrice
            _StockTypeID_DutyOnly = StockTypeID_DutyOnly
            _StockTypeID_DutyPaid = StockTypeID_DutyPaid
        End Sub
        public ReadOnly Property Add As Boolean
        public ReadOnly Property BondedAndIsDelivered As Boolean
        public ReadOnly Property Edit As Boolean
        public ReadOnly Property InBondDelivery As Boolean
        public ReadOnly Property IsCancelled As Boolean
        public ReadOnly Property IsConfirmed As Boolean
        public ReadOnly Property IsPending As Boolean
        public ReadOnly Property ProductID_HasNoSupplierPrice As Boolean
        public ReadOnly Property StockTypeID_DutyOnly As Boolean
        public ReadOnly Property StockTypeID_DutyPaid As Boolean
    End Structure

    ''' <summary>
    ''' Exists only to attach event handlers in its constructor; it keeps no reference to the
    ''' configuration.
    ''' </summary>
    Public Class Controller
        Public Sub New(ByVal config As Configuration)
            With config
                ' The delete, save and cancel buttons each go to their own BusinessLogic click
                ' handler.
                AddHandler .Fields.MAINDELETEBUTTON.Click, AddressOf .BusinessLogic.DeleteButton_Click
                AddHandler .Fields.MAINSAVEBUTTON.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MAINCANCELBUTTON.Click, AddressOf .BusinessLogic.CancelButton_Click

                ' Each numeric box is cast to its masked type to reach its typed TextChanged
                ' event, and to Control to reach the standard Validated event, giving one handler
                ' for typing and one for leaving a valid field.
                AddHandler CType(.Fields.BATCHPRICETEXTBOX, CloudStreet.WinForms.Controls.TextBoxes.MaskedTextBox(Of Decimal)).TextChanged, AddressOf .BusinessLogic.BatchPriceTextBox_TextChanged
                AddHandler DirectCast(.Fields.BATCHPRICETEXTBOX, System.Windows.Forms.Control).Validated, AddressOf .BusinessLogic.BatchPriceTextBox_Validated
                AddHandler CType(.Fields.BATCHQTYTEXTBOX, CloudStreet.WinForms.Controls.TextBoxes.MaskedTextBox(Of Decimal)).TextChanged, AddressOf .BusinessLogic.BatchQtyTextBox_TextChanged
                AddHandler DirectCast(.Fields.BATCHQTYTEXTBOX, System.Windows.Forms.Control).Validated, AddressOf .BusinessLogic.BatchQtyTextBox_Validated
                ' Batch size is cast as MaskedTextBox(Of Integer), unlike the Decimal casts used
                ' for the price and quantity boxes.
                AddHandler CType(.Fields.BATCHSIZETEXTBOX, CloudStreet.WinForms.Controls.TextBoxes.MaskedTextBox(Of Integer)).TextChanged, AddressOf .BusinessLogic.BatchSizeTextBox_TextChanged
                AddHandler DirectCast(.Fields.BATCHSIZETEXTBOX, System.Windows.Forms.Control).Validated, AddressOf .BusinessLogic.BatchSizeTextBox_Validated
                ' Delivery rotation number and notes are wired for TextChanged only, with no
                ' Validated handler.
                AddHandler .Fields.DELIVERYROTATIONNOTEXTBOX.TextChanged, AddressOf .BusinessLogic.DeliveryRotationNoTextBox_TextChanged
                AddHandler CType(.Fields.EXTRAQTYTEXTBOX, CloudStreet.WinForms.Controls.TextBoxes.MaskedTextBox(Of Decimal)).TextChanged, AddressOf .BusinessLogic.ExtraQtyTextBox_TextChanged
                AddHandler DirectCast(.Fields.EXTRAQTYTEXTBOX, System.Windows.Forms.Control).Validated, AddressOf .BusinessLogic.ExtraQtyTextBox_Validated
                AddHandler CType(.Fields.ITEMQTYTEXTBOX, CloudStreet.WinForms.Controls.TextBoxes.MaskedTextBox(Of Decimal)).TextChanged, AddressOf .BusinessLogic.ItemQtyTextBox_TextChanged
                AddHandler DirectCast(.Fields.ITEMQTYTEXTBOX, System.Windows.Forms.Control).Validated, AddressOf .BusinessLogic.ItemQtyTextBox_Validated
                AddHandler .Fields.NOTESTEXTBOX.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged
                ' Both combo boxes react to SelectedValueChanged, not to text edits.
                AddHandler .Fields.PRODUCTIDCOMBOBOX.SelectedValueChanged, AddressOf .BusinessLogic.ProductIDComboBox_SelectedValueChanged
                AddHandler .Fields.SUPPLIERQUOTEIDCOMBOBOX.SelectedValueChanged, AddressOf .BusinessLogic.SupplierQuoteIDComboBox_SelectedValueChanged
            End With

        End Sub

    End Class


End Namespace
