' Configures the stock item return dialog for a purchase order line and drives its lifecycle for
' the host framework. Initialise creates the field, custom-method, binder, business-logic,
' controller and view objects, and each one receives this configuration as shared context.
' ShowScreen then clears the cached screen data, calls Refresh and marks the screen initialised.
' Refresh reloads controls through DataBinder, then has BusinessLogic reapply permissions and
' state before focus is placed. A ScreenDataException or any other error becomes an
' abort-and-close, which is reported to MainForm as a critical screen error.
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Common.Constants
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos

Namespace PurchaseOrderLine_StockReturn.Editor
    Public Class Configuration
        Inherits CloudStreet.WinForms.Base.Configuration

        'These fields are accessible through their corresponding Properties
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods

        'Configurable properties
        Property IsInitialised As Boolean = False
        Property SpawnParameters As SpawnParameters
        Friend Property CustomMethodResult As QUAVIRA.Common.Structures.ICustomMethodResult

        Friend Property IsCloseOnSave As Boolean = True
        Friend Property IsResetOnSave As Boolean = False

        'Property accessors to avoid referring to objects by their fields
        Friend ReadOnly Property Screen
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
                Return _fields
            End Get
        End Property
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

        ''' <summary>
        ''' Called with the spawn parameters before the screen is shown. IsInitialised is cleared so
        ''' that the next DataBinder.RefreshControls clears every field and reads
        ''' PurchaseOrderLineID from these parameters again.
        ''' </summary>
        Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
            Me.SpawnParameters = spawnParameters

            IsInitialised = False

            Me.ClearAbortAndClose()

            DialogWidth = 590
            DialogHeight = 516

            ScreenName = "PurchaseOrderLine_StockReturn.Editor"
            ScreenTitle = "Confirm Stock Item Return"

            Try
                ' Collaborators are created only when missing, so calling Initialise again on the
                ' same configuration reuses them, while CustomMethods.Initialise still runs on
                ' every call.
                If Me._fields Is Nothing Then _fields = New Fields(Me)
                If Me._customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
                If Me._dataBinder Is Nothing Then Me._dataBinder = New DataBinder(Me)
                If Me._businessLogic Is Nothing Then Me._businessLogic = New BusinessLogic(Me)
                If Me._controller Is Nothing Then Me._controller = New Controller(Me)
                If Me._view Is Nothing Then Me._view = New View(Me)
                Me._customMethods.Initialise()
            Catch ex As ScreenDataException
                Me.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                Me.SetAbortAndClose(ErrorTypes.Error_Unexpected_Type2, Nothing, ex)
            Finally
                ' The abort flag was cleared at the start of this method, so only an abort set
                ' during this call reaches ScreenCriticalError.
                If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        Public Overrides Sub ApplyInitialPermissions()
            With Me.Fields
                .DeliveryQtyTextBox.ControlPermissions.ApplyPermissionType()
                .DeliveryQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ItemQtyTextBox.ControlPermissions.ApplyPermissionType()
                .ItemQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
                .NotesTextBox.ControlPermissions.ApplyPermissionType()
                .NotesTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ProductFullNameTextBox.ControlPermissions.ApplyPermissionType()
                .ProductFullNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .PurchaseOrderNoTextTextBox.ControlPermissions.ApplyPermissionType()
                .PurchaseOrderNoTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ReturnQtyTextBox.ControlPermissions.ApplyPermissionType()
                .ReturnQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
                .SupplierNameTextBox.ControlPermissions.ApplyPermissionType()
                .SupplierNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .RotationNoTextBox.ControlPermissions.ApplyPermissionType()
                .RotationNoTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ReturnStockLocationIDComboBox.ControlPermissions.ApplyPermissionType()
                .ReturnStockLocationIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .Main_EditPurchaseOrderLine_RotationNoButton.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        Public Overrides Sub ShowScreen()
            ' Events are suppressed while the cached items are cleared, so control handlers do not
            ' react to the reset.
            WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing
            SCREENDATA.ReturnStockLocationIDComboBox_CACHEITEM = Nothing
            WFSV.IsSuppressEvents = False

            'General
            Me.Refresh()
            ' The Refresh above runs while IsInitialised is still False, so it always reloads from
            ' the database. Enter and Escape are then mapped to the save and cancel buttons.
            DialogForm.AcceptButton = Me.Fields.MainSaveButton.ButtonControl
            DialogForm.CancelButton = Me.Fields.MainCancelButton.ButtonControl
            Me.Fields.MainSaveButton.Caption = "C&onfirm"

            ' IsInitialised is set only after the first Refresh. Later Refresh calls therefore
            ' skip reloading unless the binder is dirty or the screen data is invalid.
            DataBinder.SetControlInitialValues()
            Me.IsInitialised = True
        End Sub

        ''' <summary>
        ''' The reload condition reduces to: not initialised, or IsDirty, or SCREENDATA invalid. For
        ''' example, when the screen is initialised, IsDirty is False and the data is valid, the
        ''' current control values are kept and only permissions, state and focus are refreshed.
        ''' </summary>
        Public Overrides Sub Refresh()
            Try
                'Refresh the control values from Screen Data(CacheItem) if the screen was
                '   (a)not initialised or 
                '   (b)if forced by cache changes or if no changes applied(IsDirty=false)
                If Not (Me.IsInitialised AndAlso Not Me._dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid() Then Me._dataBinder.RefreshControls()

                Me.IsContentShowing = True

                ' Permissions and state are reapplied on every Refresh, even when control values
                ' were not reloaded.
                Me._businessLogic.Main_RefreshControlPermissions(UserInteractionType.Form_Control_GotFocus)
                Me._businessLogic.RefreshState()
                Me.SelectInitialControl()
                If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
            Catch ex As ScreenDataException
                Me.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                Me.SetAbortAndClose(ErrorTypes.Error_Unexpected_Type2, Nothing, ex)
            Finally
                If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
            Me._businessLogic.KeyDown(key)
        End Sub

        ''' <summary>
        ''' Falls back to the first tab stop when no InitialControl has been set.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstControl()
            End If
        End Sub

        ''' <summary>
        ''' Moves focus among tab-stop controls, descending into containers and wrapping at the ends
        ''' of the tab order.
        ''' </summary>
        Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        ''' <summary>
        ''' Starting from the form itself selects its first tab-stop control. If that control is a
        ''' NonMaskedTextBox, its text selection is then reset.
        ''' </summary>
        Friend Sub SelectFirstControl()
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
            If TypeOf Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then DirectCast(Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
        End Sub

    End Class

    ''' <summary>
    ''' Immutable set of four flags describing the screen's mode and conditions. Values are set only
    ''' through the constructor, and a default State has all four flags False.
    ''' </summary>
    Public Structure State
        ReadOnly Property Add As Boolean
        ReadOnly Property Edit As Boolean
        ReadOnly Property HasNoReturnStockLocationID As Boolean
        ReadOnly Property StockTypeID_NotBonded As Boolean

        Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal HasNoReturnStockLocationID As Boolean, ByVal StockTypeID_NotBonded As Boolean)
            _Add = Add
            _Edit = Edit
            _HasNoReturnStockLocationID = HasNoReturnStockLocationID
            _StockTypeID_NotBonded = StockTypeID_NotBonded
        End Sub
    End Structure
End Namespace
