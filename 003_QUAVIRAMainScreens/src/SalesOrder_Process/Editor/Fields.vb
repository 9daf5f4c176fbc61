' Builds and holds the controls and state values for a sales order processing editor screen. The
' constructor first sets every nullable state property to Nothing and keeps the configuration. It
' then creates the header labels, the Close and Save buttons, and each input control with its
' caption label, putting them all except the Close button and the header labels in the "Sales"
' security group. The header and button properties implement the IFields and ICommonActionFields
' interfaces. The other properties are public, so the rest of the editor reads and fills them
' directly.
Imports CloudStreet.WinForms.Controls

Namespace SalesOrder_Process.Editor
Public Class Fields
    Implements CloudStreet.WinForms.Interfaces.IFields, CloudStreet.WinForms.Interfaces.ICommonActionFields

    ''' <summary>
    ''' Set only from the constructor argument; ReadOnly means no other member can replace it after
    ''' construction.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Built in the constructor with a 14-point white font and the fixed caption "Sales Order
    ''' Processing".
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel

    ''' <summary>
    ''' Built with a 12-point yellow font but no caption, so any subtitle text has to be assigned by
    ''' code outside this class.
    ''' </summary>
    Public Property HeaderPanelSubTitleLabel As Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel

    ''' <summary>
    ''' The constructor never assigns this label, so it stays Nothing until other code sets it;
    ''' anything reading it through IFields must allow for Nothing.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

    ''' <summary>
    ''' The initializer runs before the constructor body, and the constructor does not touch this
    ''' property, so every new instance starts at 356 until a caller changes it.
    ''' </summary>
    Public Property AppScreenID As Integer? = 356

    Public Property MainSaveButton As CloudStreet.WinForms.Controls.Buttons.Button Implements CloudStreet.WinForms.Interfaces.ICommonActionFields.MainSaveButton

    Public Property MainCancelButton As CloudStreet.WinForms.Controls.Buttons.Button Implements CloudStreet.WinForms.Interfaces.ICommonActionFields.MainCancelButton

    ''' <summary>
    ''' These state values are all nullable and start as Nothing, so the Boolean? flags below have
    ''' three states and callers must tell Nothing apart from False.
    ''' </summary>
    Public Property ClientID As Integer?
    Public Property ClientInvoiceSummaryID As Integer?
    Public Property ClientName As String
    Public Property ClientTypeID As Integer?
    ''' <summary>
    ''' Decimal? amounts stay Nothing until assigned, which is different from a zero amount.
    ''' </summary>
    Public Property CompositeDeliveryCost As Decimal?
    Public Property HasCreditLineItem As Boolean?
    Public Property HasGiftVoucher As Boolean?
    Public Property HasLineItem As Boolean?
    Public Property HasSalesOrderLineItem As Boolean?
    Public Property IsConfirmed As Boolean?
    Public Property IsDutyOnly As Boolean?
    Public Property IsDutyPaidDispatchFromBond As Boolean?
    Public Property IsFullyDispatched As Boolean?
    Public Property IsFullyPaid As Boolean?
    Public Property OrderContactID As Integer?
    Public Property ParentClientTypeID As Integer?
    Public Property RemoteServerID As Integer?
    Public Property SaleLocationTypeID As Integer?
    Public Property SalesOrderID As Integer?
    Public Property SalesOrderNoText As String
    Public Property StockTypeID As Integer?
    Public Property TotalReceiptAmt As Decimal?

    ''' <summary>
    ''' These two strings are plain values with no control bound to them here; they start as Nothing
    ''' like the state block above.
    ''' </summary>
    Public Property TastingNotesContactEmailAddress As String
    Public Property TastingNotesContactName As String

    ''' <summary>
    ''' Each control below is paired with a caption label named after it with a "_Label" suffix, and
    ''' the constructor creates both halves of every pair.
    ''' </summary>
    Public Property DeliveryMethodNameTextBox_Label As Labels.Label
    Public Property DeliveryMethodNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property OutstandingReceiptAmtTextBox_Label As Labels.Label
    ''' <summary>
    ''' The Decimal type argument fixes the value type; with the "c2" format set in the constructor,
    ''' a value of 12.5 displays as 12.50 with the current culture's currency symbol.
    ''' </summary>
    Public Property OutstandingReceiptAmtTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)

    Public Property CommTypeIDComboBox_Label As Labels.Label
    Public Property CommTypeIDComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox

    Public Property IsAddToClientInvoiceSummaryCheckBox_Label As Labels.Label
    Public Property IsAddToClientInvoiceSummaryCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox

    Public Property IsGiftFormatCheckBox_Label As Labels.Label
    Public Property IsGiftFormatCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox

    Public Property IsMarkAllItemsAsDispatchedCheckBox_Label As Labels.Label
    Public Property IsMarkAllItemsAsDispatchedCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox

    Public Property IsPrintDispatchNoteCheckBox_Label As Labels.Label
    Public Property IsPrintDispatchNoteCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox

    Public Property IsPrintEmailInvoiceCheckBox_Label As Labels.Label
    Public Property IsPrintEmailInvoiceCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox

    Public Property IsPrintEmailTastingNotesCheckBox_Label As Labels.Label
    Public Property IsPrintEmailTastingNotesCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox

    Public Property PaymentMethodComboBox_Label As Labels.Label
    Public Property PaymentMethodComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox

    Public Property TastingNotesContactIDComboBox_Label As Labels.Label
    Public Property TastingNotesContactIDComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox

    ''' <summary>
    ''' Runs in a fixed order: clear state, store configuration, build header, build buttons, then
    ''' build each control followed by its label. Every control property exists once construction
    ''' finishes, except HeaderPanelUserInfoLabel.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        ' Nullable and String auto-properties already default to Nothing on a new instance, so
        ' these assignments only make the starting state explicit and do not change behaviour.
        ClientID = Nothing
        ClientInvoiceSummaryID = Nothing
        ClientName = Nothing
        ClientTypeID = Nothing
        CompositeDeliveryCost = Nothing
        HasCreditLineItem = Nothing
        HasGiftVoucher = Nothing
        HasLineItem = Nothing
        HasSalesOrderLineItem = Nothing
        IsConfirmed = Nothing
        IsDutyOnly = Nothing
        IsDutyPaidDispatchFromBond = Nothing
        IsFullyDispatched = Nothing
        IsFullyPaid = Nothing
        OrderContactID = Nothing
        ParentClientTypeID = Nothing
        RemoteServerID = Nothing
        SaleLocationTypeID = Nothing
        SalesOrderID = Nothing
        SalesOrderNoText = Nothing
        StockTypeID = Nothing
        TotalReceiptAmt = Nothing

        TastingNotesContactEmailAddress = Nothing
        TastingNotesContactName = Nothing

        ' Stored as given; nothing in this constructor reads it.
        _cfg = configuration

        ' Form header strings
        HeaderPanelTitleLabel = New Labels.Label() With {
            .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14.0F, False, False),
            .ForeColor = Drawing.Color.White,
            .Caption = "Sales Order Processing"
        }

        ' Uses a smaller font than the title (12 against 14) and yellow rather than white text.
        HeaderPanelSubTitleLabel = New Labels.Label() With {
            .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12.0F, False, False),
            .ForeColor = Drawing.Color.Yellow
        }

        ' Only the Close button gets a Name. Neither button takes part in default tab order, and
        ' both share the 29-pixel height, taller than the 23-pixel inputs.
        MainCancelButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
        ' IsDataAction is set on Save only, which separates it from the Close button.
        MainSaveButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}

        ' Only Save joins the "Sales" security group; the Close button gets no group, so its
        ' permissions are not tied to that group.
        MainSaveButton.ControlPermissions.SecurityGroup = "Sales"

        ' Every input control below gets a Name equal to its property name and a height of 23.
        DeliveryMethodNameTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "DeliveryMethodNameTextBox", .Height = 23}
        DeliveryMethodNameTextBox.ControlPermissions.SecurityGroup = "Sales"
        ' ReadOnly design permission: the delivery method is shown to the user but not meant for
        ' entry here, unlike the EditEnabled controls further down.
        DeliveryMethodNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.[ReadOnly]

        ' Labels get a security group but no DesignPermissionType, so they keep whatever default
        ' the label control carries.
        DeliveryMethodNameTextBox_Label = New Labels.Label() With {.Caption = "Delivery Method:"}
        DeliveryMethodNameTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

        ' The only numeric box on the screen, and the only one formatted as currency.
        OutstandingReceiptAmtTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)() With {.Name = "OutstandingReceiptAmtTextBox", .FormatString = "c2", .Height = 23}
        OutstandingReceiptAmtTextBox.ControlPermissions.SecurityGroup = "Sales"
        ' ReadOnly like the delivery method box, so the outstanding amount is display-only on this
        ' screen.
        OutstandingReceiptAmtTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.[ReadOnly]

        OutstandingReceiptAmtTextBox_Label = New Labels.Label() With {.Caption = "Payment Total:"}
        OutstandingReceiptAmtTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

        ' First of the EditEnabled controls; every combo box and check box from here to the end of
        ' the constructor uses EditEnabled with the "Sales" group.
        CommTypeIDComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "CommTypeIDComboBox", .Height = 23}
        CommTypeIDComboBox.ControlPermissions.SecurityGroup = "Sales"
        CommTypeIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.EditEnabled

        ' The caption "Print or Email:" is the visible text for the CommTypeID combo, so the user
        ' sees the wording, not the property name.
        CommTypeIDComboBox_Label = New Labels.Label() With {.Caption = "Print or Email:"}
        CommTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Sales"

        ' The check boxes from here on differ only in Name and caption; each follows the same
        ' three steps of create, assign group, assign EditEnabled.
        IsAddToClientInvoiceSummaryCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {.Name = "IsAddToClientInvoiceSummaryCheckBox", .Height = 23}
        IsAddToClientInvoiceSummaryCheckBox.ControlPermissions.SecurityGroup = "Sales"
        IsAddToClientInvoiceSummaryCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.EditEnabled

        IsAddToClientInvoiceSummaryCheckBox_Label = New Labels.Label() With {.Caption = "Add to Client Invoice Summary?:"}
        IsAddToClientInvoiceSummaryCheckBox_Label.ControlPermissions.SecurityGroup = "Sales"

        IsGiftFormatCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {.Name = "IsGiftFormatCheckBox", .Height = 23}
        IsGiftFormatCheckBox.ControlPermissions.SecurityGroup = "Sales"
        IsGiftFormatCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.EditEnabled

        IsGiftFormatCheckBox_Label = New Labels.Label() With {.Caption = "Use Gift Format?:"}
        IsGiftFormatCheckBox_Label.ControlPermissions.SecurityGroup = "Sales"

        IsMarkAllItemsAsDispatchedCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {.Name = "IsMarkAllItemsAsDispatchedCheckBox", .Height = 23}
        IsMarkAllItemsAsDispatchedCheckBox.ControlPermissions.SecurityGroup = "Sales"
        IsMarkAllItemsAsDispatchedCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.EditEnabled

        IsMarkAllItemsAsDispatchedCheckBox_Label = New Labels.Label() With {.Caption = "Mark All Items As Dispatched?:"}
        IsMarkAllItemsAsDispatchedCheckBox_Label.ControlPermissions.SecurityGroup = "Sales"

        IsPrintDispatchNoteCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {.Name = "IsPrintDispatchNoteCheckBox", .Height = 23}
        IsPrintDispatchNoteCheckBox.ControlPermissions.SecurityGroup = "Sales"
        IsPrintDispatchNoteCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.EditEnabled

        IsPrintDispatchNoteCheckBox_Label = New Labels.Label() With {.Caption = "Print Dispatch Note?:"}
        IsPrintDispatchNoteCheckBox_Label.ControlPermissions.SecurityGroup = "Sales"

        IsPrintEmailInvoiceCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {.Name = "IsPrintEmailInvoiceCheckBox", .Height = 23}
        IsPrintEmailInvoiceCheckBox.ControlPermissions.SecurityGroup = "Sales"
        IsPrintEmailInvoiceCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.EditEnabled

        IsPrintEmailInvoiceCheckBox_Label = New Labels.Label() With {.Caption = "Print/Email Invoice?:"}
        IsPrintEmailInvoiceCheckBox_Label.ControlPermissions.SecurityGroup = "Sales"

        IsPrintEmailTastingNotesCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {.Name = "IsPrintEmailTastingNotesCheckBox", .Height = 23}
        IsPrintEmailTastingNotesCheckBox.ControlPermissions.SecurityGroup = "Sales"
        IsPrintEmailTastingNotesCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.EditEnabled

        IsPrintEmailTastingNotesCheckBox_Label = New Labels.Label() With {.Caption = "Print/Email Tasting Notes?:"}
        IsPrintEmailTastingNotesCheckBox_Label.ControlPermissions.SecurityGroup = "Sales"

        PaymentMethodComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "PaymentMethodComboBox", .Height = 23}
        PaymentMethodComboBox.ControlPermissions.SecurityGroup = "Sales"
        PaymentMethodComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.EditEnabled

        ' The payment method combo is shown under the caption "Payment In Full:", which does not
        ' match the property name, so search by caption and property name separately when tracing
        ' UI text.
        PaymentMethodComboBox_Label = New Labels.Label() With {.Caption = "Payment In Full:"}
        PaymentMethodComboBox_Label.ControlPermissions.SecurityGroup = "Sales"

        ' The last control built; together with the two TastingNotesContact strings it covers
        ' tasting-notes recipients, but the constructor does not link the combo to those strings.
        TastingNotesContactIDComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "TastingNotesContactIDComboBox", .Height = 23}
        TastingNotesContactIDComboBox.ControlPermissions.SecurityGroup = "Sales"
        TastingNotesContactIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.EditEnabled

        ' After this label, construction is complete, and the header user-info label is still the
        ' only property left at Nothing.
        TastingNotesContactIDComboBox_Label = New Labels.Label() With {.Caption = "Email Tasting Notes To:"}
        TastingNotesContactIDComboBox_Label.ControlPermissions.SecurityGroup = "Sales"
    End Sub
End Class
End Namespace
