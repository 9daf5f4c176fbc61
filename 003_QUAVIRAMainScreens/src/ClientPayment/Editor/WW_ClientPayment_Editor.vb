' Defines the controls, cached-data check and opening parameters for the "Client Payment/Refund"
' screen. Fields builds every label, button and input in its constructor and puts each one into
' the "Sales" security group. SCREENDATA holds two module-level cache items shared by every user
' of the module, and IsValid reports whether they are still usable. SpawnParameters carries the
' values a caller supplies when opening the screen and sets HasSpawnCallValue once a meaningful
' value arrives.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Base.ControlInterfaces
Imports CloudStreet.WinForms.Controls.SelectionControls
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Main.Screens.WooTransaction.Editor
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.GeneratedClasses
Imports QUAVIRA.Common.Data
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Interfaces
Imports System.Data.SqlClient

Namespace ClientPayment.Editor

''' <summary>
''' Holds the header labels, main buttons, data values and input controls of the screen; all of them
''' are created in the constructor rather than where they are declared.
''' </summary>
Public Class Fields
    Implements IFields

#Region " CUSTOM MEMBER VARIABLES & PROPERTIES "

    ''' <summary>
    ''' Set once from the constructor argument; nothing else in this class reads it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#End Region

#Region " NEW28 FIELDS "

    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
    Public Property AppScreenID As Integer? = 733

#End Region

#Region " NEW28 CONTROLS "

    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button


#End Region

#Region " GENERATED MODEL CONTROLS "

    ''' <summary>
    ''' These plain values start as Nothing and have no control of their own. ClientID below also
    ''' defaults to Nothing, because it has no initializer.
    ''' </summary>
    Public Property ClientReceiptID As Integer? = Nothing
    Public Property VoucherNo As Integer? = Nothing
    Public Property WooCommerceTransactionID As String = Nothing
    Public Property IsPayment As Boolean? = Nothing
    Public Property SalesOrderID As Integer? = Nothing
    Public Property LocationID As Integer? = Nothing

    Public Property ClientIDSelector_Label As Label
    Public Property ClientIDSelector As NonMaskedTextBox
    Public Property ClientIDSelector_Button As Button
    Public Property ClientID As Integer?

    Public Property PaymentMethodIDComboBox_Label As Label
    Public Property PaymentMethodIDComboBox As ComboBox
    Public Property ReceiptAmtTextBox_Label As Label
    Public Property ReceiptAmtTextBox As MaskedNumericTextBox(Of Decimal)
    Public Property ReceiptDateTimeDateTimePicker_Label As Label
    Public Property ReceiptDateTimeDateTimePicker As DateTimePicker
    Public Property Client_BalanceTextBox_Label As Label
    Public Property Client_BalanceTextBox As MaskedNumericTextBox(Of Decimal)
    Public Property LocationNameTextBox_Label As Label
    Public Property LocationNameTextBox As NonMaskedTextBox

#End Region

    ''' <summary>
    ''' The configuration is stored before any control is built, so it is already set when the
    ''' constructor returns.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)
#Region " BEGIN CUSTOM NEW LOGIC "

        _cfg = configuration

#End Region

        Me.HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Client Payment/Refund"}
        Me.HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

        ' Unlike Save, Close is given no security group, so the "Sales" permissions are not
        ' applied to it.
        Me.MainCancelButton = New Button() With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
        ' Save and the client ">>" button are the only controls marked IsDataAction.
        Me.MainSaveButton = New Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}

        Me.MainSaveButton.ControlPermissions.SecurityGroup = "Sales"

        ClientIDSelector_Button = New Button() With {.Caption = ">>", .IsDataAction = True}
        ClientIDSelector_Button.ControlPermissions.SecurityGroup = "Sales"
        ClientIDSelector = New NonMaskedTextBox() With {.IsRequired = True, .Name = "ClientIDSelector"}
        ClientIDSelector.ControlPermissions.SecurityGroup = "Sales"
        ' The client text box gets DeleteOrViewOnly, while the payment type, amount and date
        ' inputs below get FullAccess.
        ClientIDSelector.ControlPermissions.DesignPermissionType = PermissionType.DeleteOrViewOnly
        ClientIDSelector_Label = New Label() With {.Caption = "Client: *"}
        ClientIDSelector_Label.ControlPermissions.SecurityGroup = "Sales"

        PaymentMethodIDComboBox = New ComboBox() With {.IsRequired = True, .Name = "PaymentMethodIDComboBox", .Height = 23}
        PaymentMethodIDComboBox.ControlPermissions.SecurityGroup = "Sales"
        PaymentMethodIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.FullAccess
        PaymentMethodIDComboBox_Label = New Label() With {.Caption = "Payment Type: *"}
        PaymentMethodIDComboBox_Label.ControlPermissions.SecurityGroup = "Sales"

        ' The amount must lie between 0 and 1000000000000 and is shown as currency with two
        ' decimals. MaxLength 13 matches the thirteen digits of that maximum, and 0 passes the
        ' range check.
        ReceiptAmtTextBox = New MaskedNumericTextBox(Of Decimal)() With {.IsRequired = True, .MinValue = 0D, .MaxValue = 1000000000000D, .MaxLength = 13, .FormatString = "c2", .Name = "ReceiptAmtTextBox", .Height = 23}
        ReceiptAmtTextBox.ControlPermissions.SecurityGroup = "Sales"
        ReceiptAmtTextBox.ControlPermissions.DesignPermissionType = PermissionType.FullAccess
        ReceiptAmtTextBox_Label = New Label() With {.Caption = "Payment/Refund Amount: *"}
        ReceiptAmtTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

        ' The range limits are given as strings. The display format is day first, then month, with
        ' a 24-hour time.
        ReceiptDateTimeDateTimePicker = New DateTimePicker() With {.IsRequired = True, .MinValue = "01/01/1900 00:00", .MaxValue = "01/01/2050 00:00", .FormatString = "dd/MM/yyyy HH:mm", .Name = "ReceiptDateTimeDateTimePicker", .Height = 23}
        ReceiptDateTimeDateTimePicker.ControlPermissions.SecurityGroup = "Sales"
        ReceiptDateTimeDateTimePicker.ControlPermissions.DesignPermissionType = PermissionType.FullAccess
        ReceiptDateTimeDateTimePicker_Label = New Label() With {.Caption = "Date: *"}
        ReceiptDateTimeDateTimePicker_Label.ControlPermissions.SecurityGroup = "Sales"

        ' The balance is not required and has no range set. Together with DeleteOrViewOnly, this
        ' makes it a display of a value rather than an input.
        Client_BalanceTextBox = New MaskedNumericTextBox(Of Decimal)() With {.Name = "Client_BalanceTextBox", .FormatString = "c2", .Height = 23}
        Client_BalanceTextBox.ControlPermissions.SecurityGroup = "Sales"
        Client_BalanceTextBox.ControlPermissions.DesignPermissionType = PermissionType.DeleteOrViewOnly
        Client_BalanceTextBox_Label = New Label() With {.Caption = "Client Balance:"}
        Client_BalanceTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

        ' The depot name is shown as text, while its key is kept separately in LocationID.
        LocationNameTextBox = New NonMaskedTextBox() With {.Name = "LocationNameTextBox", .Height = 23}
        LocationNameTextBox.ControlPermissions.SecurityGroup = "Sales"
        LocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.DeleteOrViewOnly
        LocationNameTextBox_Label = New Label() With {.Caption = "Depot:"}
        LocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Sales"


    End Sub

End Class

''' <summary>
''' The module's properties are shared across the whole assembly, so every instance of the screen
''' sees the same cache items.
''' </summary>
Friend Module SCREENDATA

    Public Property CacheItem() As CacheItem

    Public Property PaymentMethodIDComboBox_CACHEITEM() As CacheItem

    ''' <summary>
    ''' Returns False when there is no main cache item. It also returns False when either item no
    ''' longer exists in the data layer or has expired, and it clears the failing item first. A
    ''' missing payment-method item is allowed and does not make the result False.
    ''' </summary>
    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then
            Return False
        End If

        ' Or evaluates both operands, so CacheExists is called even when the expiry test already
        ' fails. An expiry equal to the current time counts as expired.
        If Not RENNONOR.DataLayer.ClientReceipt.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now() Then
            CacheItem = Nothing
            Return False
        End If

        ' The payment-method cache is only checked after the main cache has passed. If the main
        ' cache fails, a stale payment-method item stays in place until a later call.
        If Not PaymentMethodIDComboBox_CACHEITEM Is Nothing Then
            If Not RENNONOR.DataLayer.PaymentMethod.CacheExists(PaymentMethodIDComboBox_CACHEITEM.CacheItemID) Or PaymentMethodIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now() Then
                PaymentMethodIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If

        Return True

    End Function

End Module


Public Class SpawnParameters
    Implements ISpawnParameters

    Private _ClientID As Integer?
    Private _ClientReceiptID As Integer?
    Private _IsPayment As Boolean?
    Private _SalesOrderID As Integer?

    ''' <summary>
    ''' Both flags start False, and IsPayment starts as False rather than Nothing.
    ''' </summary>
    Public Sub New()
        Me.HasSpawnCallValue = False
        Me.HasVisibleFilterSpawnCallValue = False

        Me._IsPayment = False
    End Sub

    Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    Public Property ClientID As Integer?
        Get
            Return _ClientID
        End Get
        Set(value As Integer?)
            _ClientID = value
            ' The setters can only switch HasSpawnCallValue on. Assigning Nothing later leaves it
            ' True, and HasVisibleFilterSpawnCallValue is never changed after the constructor.
            If value IsNot Nothing Then HasSpawnCallValue = True
        End Set
    End Property

    Public Property ClientReceiptID As Integer?
        Get
            Return _ClientReceiptID
        End Get
        Set(value As Integer?)
            _ClientReceiptID = value
            If value IsNot Nothing Then HasSpawnCallValue = True
        End Set
    End Property

    Public Property IsPayment As Boolean?
        Get
            Return _IsPayment
        End Get
        Set(value As Boolean?)
            _IsPayment = value
            ' A nullable Boolean in an If counts as true only when it holds True. Both False and
            ' Nothing leave the flag unchanged, which is why the constructor's default of False
            ' does not mark a spawn value.
            If value Then HasSpawnCallValue = True
        End Set
    End Property

    Public Property SalesOrderID As Integer?
        Get
            Return _SalesOrderID
        End Get
        Set(value As Integer?)
            _SalesOrderID = value
            If value IsNot Nothing Then HasSpawnCallValue = True
        End Set
    End Property

End Class

End Namespace
