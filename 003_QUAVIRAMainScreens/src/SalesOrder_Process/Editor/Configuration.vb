' Sets up and runs the sales order processing dialog. Initialise fixes the dialog size and names,
' builds the helper objects once, each given this configuration, and then runs the custom
' initialisation. ShowScreen clears cached combo selections, refreshes, wires the Enter and Esc
' buttons and marks the screen initialised. Refresh reloads controls only when needed, runs
' post-initialise only on the first pass, then reapplies permissions, subtitle and state. Failures
' in Initialise and Refresh become an abort-and-close state that is reported to the main form.
' Controller routes control events to BusinessLogic, and State is a fixed set of flags.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Enums
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers

Imports System.Windows.Forms

Namespace SalesOrder_Process.Editor
    Public Class Configuration
        Inherits CloudStreet.WinForms.Base.Configuration

#Region "Screen Object Fields"

        Dim _view As View
        Dim _dataBinder As DataBinder
        Dim _businessLogic As BusinessLogic
        Dim _controller As Controller
        Dim _customMethods As CustomMethods
#End Region


#Region "Initialise"
        ''' <summary>
        ''' Clears any existing dynamic ( ie user edited ) information
        ''' Non dynamic information such as dialog form size, fields etc is only set once.
        ''' </summary>
        Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)

            ' The cast happens before the Try block, so a failure here reaches the caller instead
            ' of the abort-and-close handling.
            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
            ' Resetting the flag makes the next Refresh reload all controls and run PostInitialise
            ' again.
            IsInitialised = False

            ' Clears any earlier abort so the Finally check below reflects only this call.
            ClearAbortAndClose()

            'Basic form information set up
            DialogWidth = 620
            DialogHeight = 632
            ScreenName = "SalesOrder_Process.Editor"
            ScreenTitle = "Sales Order Processing"
            '---------------------------------------

            Try

                ' Each helper is created only when missing, so a repeated Initialise reuses the
                ' existing instances and their state.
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

                ' Controller's constructor reads Fields and BusinessLogic to attach handlers, so
                ' it must be built after both. Building it only once also keeps the handlers from
                ' being attached twice.
                If _controller Is Nothing Then
                    _controller = New Controller(Me)
                End If

                If _view Is Nothing Then
                    _view = New View(Me)
                End If

                ' Runs only after every helper exists, so the custom code can reach any of them
                ' through this configuration.
                _customMethods.Initialise()


            Catch ex As ScreenDataException
                ' A ScreenDataException keeps its own error type and user message. Any other
                ' exception is recorded below as ScreenCorruption with the exception attached.
                SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)

            Catch ex As Exception
                SetAbortAndClose(CommonErrorTypes.ScreenCorruption, Nothing, ex, Nothing, Nothing, Nothing)

            Finally
                ' The critical error is raised only when one of the catches, or code they call,
                ' has set the abort flag.
                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrder_Process\SalesOrder_Process.Editor\Configuration.vb", "Initialise")
                End If
            End Try
        End Sub
#End Region


#Region "Apply Initial Permissions"
        ''' <summary>
        ''' Applies the configured permission to each listed control and its label. The save button
        ''' has no label entry, and the cancel button is not in this list.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                .DeliveryMethodNameTextBox.ControlPermissions.ApplyPermissionType()
                .DeliveryMethodNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .OutstandingReceiptAmtTextBox.ControlPermissions.ApplyPermissionType()
                .OutstandingReceiptAmtTextBox_Label.ControlPermissions.ApplyPermissionType()
                .CommTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                .CommTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .IsAddToClientInvoiceSummaryCheckBox.ControlPermissions.ApplyPermissionType()
                .IsAddToClientInvoiceSummaryCheckBox_Label.ControlPermissions.ApplyPermissionType()
                .IsGiftFormatCheckBox.ControlPermissions.ApplyPermissionType()
                .IsGiftFormatCheckBox_Label.ControlPermissions.ApplyPermissionType()
                .IsMarkAllItemsAsDispatchedCheckBox.ControlPermissions.ApplyPermissionType()
                .IsMarkAllItemsAsDispatchedCheckBox_Label.ControlPermissions.ApplyPermissionType()
                .IsPrintDispatchNoteCheckBox.ControlPermissions.ApplyPermissionType()
                .IsPrintDispatchNoteCheckBox_Label.ControlPermissions.ApplyPermissionType()
                .IsPrintEmailInvoiceCheckBox.ControlPermissions.ApplyPermissionType()
                .IsPrintEmailInvoiceCheckBox_Label.ControlPermissions.ApplyPermissionType()
                .IsPrintEmailTastingNotesCheckBox.ControlPermissions.ApplyPermissionType()
                .IsPrintEmailTastingNotesCheckBox_Label.ControlPermissions.ApplyPermissionType()
                .PaymentMethodComboBox.ControlPermissions.ApplyPermissionType()
                .PaymentMethodComboBox_Label.ControlPermissions.ApplyPermissionType()
                .TastingNotesContactIDComboBox.ControlPermissions.ApplyPermissionType()
                .TastingNotesContactIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
            End With
        End Sub
#End Region


#Region "ShowScreen"

        Public Overrides Sub ShowScreen()

            'Clear combos etc
            WFSV.IsSuppressEvents = True
            ' These cache items are cleared while events are suppressed, so the
            ' SelectedValueChanged handlers wired in Controller do not fire for the resets.
            SCREENDATA.CacheItem = Nothing
            SCREENDATA.CommTypeIDComboBox_CACHEITEM = Nothing
            SCREENDATA.PaymentMethodComboBox_CACHEITEM = Nothing
            SCREENDATA.TastingNotesContactIDComboBox_CACHEITEM = Nothing
            WFSV.IsSuppressEvents = False

            ' IsInitialised is still False at this point, so this Refresh always reloads the
            ' controls and runs PostInitialise.
            Refresh()

            ' Enter triggers the save handler and Esc triggers the cancel handler through the
            ' dialog form.
            CType(DialogForm, Form).AcceptButton = Fields.MainSaveButton.ButtonControl
            CType(DialogForm, Form).CancelButton = Fields.MainCancelButton.ButtonControl

            Fields.MainSaveButton.Caption = "Process"
            ' Initial values are set after Refresh has loaded the controls and before the screen
            ' is flagged as initialised.
            _dataBinder.SetControlInitialValues()
            IsInitialised = True
        End Sub

#End Region

#Region "Refresh"
        Public Overrides Sub Refresh()
            Try
                ' Example: once ShowScreen has finished, the binder is not dirty and SCREENDATA is
                ' valid, so the controls are left as they are. If the binder becomes dirty, the
                ' next Refresh reloads them.
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
                    _dataBinder.RefreshControls()
                End If

                IsContentShowing = True

                ' PostInitialise runs only on the first pass. A result carrying a message is
                ' rethrown as a ScreenDataException, which sends it to the abort-and-close path
                ' below.
                If Not IsInitialised Then
                    CustomMethodResult = _customMethods.PostInitialise()
                    If CustomMethodResult.HasMessage Then
                        Throw New ScreenDataException(CustomMethodResult)
                    End If
                End If

                ' Control permissions are recomputed on every refresh, passing
                ' UserInteractionType.Other because no specific control triggered the refresh.
                _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Other, Nothing)

                Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()

                _businessLogic.RefreshState()
                SelectInitialControl()

                ' The main menu is rebuilt only when that flag asks for it.
                If RENNONOR.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If
            Catch ex As ScreenDataException
                SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                SetAbortAndClose(CommonErrorTypes.ScreenCorruption, Nothing, ex, Nothing, Nothing, Nothing)

            Finally
                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrder_Process\SalesOrder_Process.Editor\Configuration.vb", "Refresh")
                End If
            End Try
        End Sub

#End Region

        ''' <summary>
        ''' Builds the layout through the View created in Initialise, so it needs Initialise to have
        ''' run first.
        ''' </summary>
        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

#Region "Select"

        ''' <summary>
        ''' A preset InitialControl gets both focus and selection. Without one, focus goes to the
        ''' first tab stop.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()

            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstControl()
            End If

        End Sub

        Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)
            ' With wrap on, moving past the last tab stop returns to the first, and nested
            ' containers are searched as well.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstControl()
            ' Starting the search from the form itself lands on its first tab stop.
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

            ' When that first control is a NonMaskedTextBox, its text selection is reset.
            If TypeOf Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
                CType(Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
            End If
        End Sub
#End Region

#Region "Subclasses"


        ''' <summary>
        ''' Typed as Object, so calls such as SelectNextControl and ActiveControl on it are
        ''' late-bound and resolved at run time.
        ''' </summary>
        Friend ReadOnly Property Screen() As Object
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
                ' The base class holds _fields under its own type, so it is cast to this screen's
                ' Fields here.
                Return CType(_fields, Fields)
            End Get
        End Property


#End Region


#Region "Accessor Properties"

#Region "Initialise"

        Public Property IsInitialised As Boolean = False

        Public Property SpawnParameters As SpawnParameters


#End Region

#Region "File Specific Properties"

        Friend Property CustomMethodResult As ICustomMethodResult
        Friend Property IsCloseOnSave As Boolean = True

        Friend Property IsResetOnSave As Boolean = False

        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                ' Returns True only when the focused control's Name is exactly "CancelButton".
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property


#End Region

#End Region

    End Class

    ''' <summary>
    ''' An immutable snapshot of thirteen flags, set once through the constructor and read-only
    ''' afterwards.
    ''' </summary>
    Public Structure State
        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property ClientID_Anonymous As Boolean
        Public ReadOnly Property Edit As Boolean
        Public ReadOnly Property HasClientInvoiceSummaryID As Boolean
        Public ReadOnly Property HasGiftVoucher As Boolean
        Public ReadOnly Property HasNoSalesOrderLineItem As Boolean
        Public ReadOnly Property IsAnonymousNotFullyPaid As Boolean
        Public ReadOnly Property IsDutyOnly As Boolean
        Public ReadOnly Property IsDutyPaidDispatchFromBond As Boolean
        Public ReadOnly Property IsFullyDispatched As Boolean
        Public ReadOnly Property IsFullyPaid As Boolean
        Public ReadOnly Property IsNotMarkAllItemsAsDispatched As Boolean
        Public ReadOnly Property IsNotPrintEmailTastingNotes As Boolean
        ''' <summary>
        ''' The arguments are positional, so callers must pass the flags in this exact order. Each
        ''' one is stored in the backing field of its read-only auto-property.
        ''' </summary>
        Public Sub New(Add As Boolean, ClientID_Anonymous As Boolean, Edit As Boolean, HasClientInvoiceSummaryID As Boolean, HasGiftVoucher As Boolean, HasNoSalesOrderLineItem As Boolean, IsAnonymousNotFullyPaid As Boolean, IsDutyOnly As Boolean, IsDutyPaidDispatchFromBond As Boolean, IsFullyDispatched As Boolean, IsFullyPaid As Boolean, IsNotMarkAllItemsAsDispatched As Boolean, IsNotPrintEmailTastingNotes As Boolean)
            _Add = Add
            _ClientID_Anonymous = ClientID_Anonymous
            _Edit = Edit
            _HasClientInvoiceSummaryID = HasClientInvoiceSummaryID
            _HasGiftVoucher = HasGiftVoucher
            _HasNoSalesOrderLineItem = HasNoSalesOrderLineItem
            _IsAnonymousNotFullyPaid = IsAnonymousNotFullyPaid
            _IsDutyOnly = IsDutyOnly
            _IsDutyPaidDispatchFromBond = IsDutyPaidDispatchFromBond
            _IsFullyDispatched = IsFullyDispatched
            _IsFullyPaid = IsFullyPaid
            _IsNotMarkAllItemsAsDispatched = IsNotMarkAllItemsAsDispatched
            _IsNotPrintEmailTastingNotes = IsNotPrintEmailTastingNotes
        End Sub
    End Structure


    ''' <summary>
    ''' Exists only to wire events in its constructor and keeps no reference to the configuration.
    ''' </summary>
    Public Class Controller
        Public Sub New(config As Configuration)
            ' Each click, toggle or value change is routed to the BusinessLogic handler of the
            ' same name. The cancel button goes to CancelButton_Click. None of these handlers are
            ' removed here.
            With config
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.CommTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CommTypeIDComboBox_SelectedValueChanged
                AddHandler .Fields.IsAddToClientInvoiceSummaryCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsAddToClientInvoiceSummaryCheckBox_ToggleStateChanged
                AddHandler .Fields.IsGiftFormatCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsGiftFormatCheckBox_ToggleStateChanged
                AddHandler .Fields.IsMarkAllItemsAsDispatchedCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsMarkAllItemsAsDispatchedCheckBox_ToggleStateChanged
                AddHandler .Fields.IsPrintDispatchNoteCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsPrintDispatchNoteCheckBox_ToggleStateChanged
                AddHandler .Fields.IsPrintEmailInvoiceCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsPrintEmailInvoiceCheckBox_ToggleStateChanged
                AddHandler .Fields.IsPrintEmailTastingNotesCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsPrintEmailTastingNotesCheckBox_ToggleStateChanged
                AddHandler .Fields.PaymentMethodComboBox.SelectedValueChanged, AddressOf .BusinessLogic.PaymentMethodComboBox_SelectedValueChanged
                AddHandler .Fields.TastingNotesContactIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TastingNotesContactIDComboBox_SelectedValueChanged
            End With
        End Sub
    End Class

End Namespace
