' Holds the bonded pick list item editor's header labels, Save and Close buttons, the record's key
' values, and its input controls with their captions, exposed through IFields. The constructor
' builds each control once, sets its limits and display format, and puts it in the "Investment
' Stock" security group, adding a design permission type to the input controls. The nullable ID
' and quantity properties are plain values, not bound to any control here, so callers keep them in
' step with the controls themselves.
Imports CloudStreet
Imports CloudStreet.WinForms

Namespace BondedPickListItem.Editor
Public Class Fields
    Implements CloudStreet.WinForms.Interfaces.IFields

    ''' <summary>
    ''' Set only by the constructor and ReadOnly, so it stays the same instance for the object's
    ''' lifetime.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Title and subtitle are created in the constructor; the user info label is not, so it stays
    ''' Nothing until a caller assigns it.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

    ''' <summary>
    ''' Starts at a fixed screen identifier but is settable, so a caller can replace it.
    ''' </summary>
    Public Property AppScreenID As Integer? = 961
    Public Property MainSaveButton As WinForms.Controls.Buttons.Button
    Public Property MainCancelButton As WinForms.Controls.Buttons.Button

    ''' <summary>
    ''' Every record value below starts as Nothing, so Nothing means "not set" rather than zero or
    ''' False; IsConfirmed therefore has three states.
    ''' </summary>
    Public Property ActualItemQty As Decimal? = Nothing
    Public Property BondedPickListID As Integer? = Nothing
    Public Property BondedPickListItemID As Integer? = Nothing
    Public Property FromStockLocationID As Integer? = Nothing
    Public Property IsConfirmed As Boolean? = Nothing
    Public Property ProductID As Integer? = Nothing
    Public Property ProductTypeID As Integer? = Nothing
    Public Property PurchaseOrderLineID As Integer? = Nothing
    Public Property SalesOrderLineID As Integer? = Nothing
    Public Property ToStockLocationID As Integer? = Nothing

    ''' <summary>
    ''' Each input control is paired with a caption label property; all are created in the
    ''' constructor, so none is Nothing after construction.
    ''' </summary>
    Public Property BottlingCostExcVATTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property BottlingCostExcVATTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property FromRotationNoTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property FromRotationNoTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property MiscCostExcVATTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property MiscCostExcVATTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property NotesTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property NotesTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property ProductFullNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property ProductFullNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property PurchaseOrderLineNoTextTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property PurchaseOrderLineNoTextTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property ToItemQtyTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property ToItemQtyTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property ToRotationNoTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property ToRotationNoTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    ''' <summary>
    ''' The product picker is a text box, a "&gt;&gt;" button and ToProductID, which has no
    ''' initializer and so starts as Nothing like the other IDs.
    ''' </summary>
    Public Property ToProductIDSelector_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property ToProductIDSelector As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property ToProductIDSelector_Button As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property ToProductID As Integer?

    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration
        ' The title has a fixed caption in 14pt white; the subtitle is 12pt yellow with no caption
        ' here, so its text must be supplied later.
        Me.HeaderPanelTitleLabel = New WinForms.Controls.Labels.Label() With {.Font = WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Bottling Item"}
        Me.HeaderPanelSubTitleLabel = New WinForms.Controls.Labels.Label() With {.Font = WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
        ' The ampersands make Alt+C and Alt+S keyboard mnemonics. Only Save is a data action and
        ' is placed in the security group; Close is not.
        MainCancelButton = New Controls.Buttons.Button With {.Name = "CancelButton", .Height = 29, .Caption = "&Close", .DefaultTabStop = False}
        MainSaveButton = New Controls.Buttons.Button With {.Height = 29, .Caption = "&Save", .IsDataAction = True, .DefaultTabStop = False}
        MainSaveButton.ControlPermissions.SecurityGroup = "Investment Stock"
        ' Required, from 0 to 1,000,000,000,000. MaxLength 13 matches the 13 digits of that
        ' maximum. "c2" is the .NET currency format, so 1234.5 shows as 1,234.50 with the current
        ' culture's currency symbol.
        BottlingCostExcVATTextBox = New Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "BottlingCostExcVATTextBox", .IsRequired = True, .MinValue = 0, .MaxValue = 1000000000000D, .MaxLength = 13, .FormatString = "c2", .Height = 23}
        BottlingCostExcVATTextBox.ControlPermissions.SecurityGroup = "Investment Stock"
        ' The label's trailing asterisk matches this Required permission and the IsRequired flag
        ' above.
        BottlingCostExcVATTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Required
        BottlingCostExcVATTextBox_Label = New WinForms.Controls.Labels.Label() With {.Caption = "Bottling Cost Exc VAT: *"}
        BottlingCostExcVATTextBox_Label.ControlPermissions.SecurityGroup = "Investment Stock"

        ' No MaxLength is set, unlike the other free-text boxes; the permission type is Hidden.
        FromRotationNoTextBox = New Controls.TextBoxes.NonMaskedTextBox() With {.Name = "FromRotationNoTextBox", .Height = 23}
        FromRotationNoTextBox.ControlPermissions.SecurityGroup = "Investment Stock"
        FromRotationNoTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        FromRotationNoTextBox_Label = New WinForms.Controls.Labels.Label() With {.Caption = "From Rotation No:"}
        FromRotationNoTextBox_Label.ControlPermissions.SecurityGroup = "Investment Stock"
        ' Same limits and currency format as the bottling cost box, so the two costs accept the
        ' same range.
        MiscCostExcVATTextBox = New Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "MiscCostExcVATTextBox", .IsRequired = True, .MinValue = 0, .MaxValue = 1000000000000D, .MaxLength = 13, .FormatString = "c2", .Height = 23}
        MiscCostExcVATTextBox.ControlPermissions.SecurityGroup = "Investment Stock"
        MiscCostExcVATTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Required
        MiscCostExcVATTextBox_Label = New WinForms.Controls.Labels.Label() With {.Caption = "Misc Cost Exc VAT: *"}
        MiscCostExcVATTextBox_Label.ControlPermissions.SecurityGroup = "Investment Stock"
        ' Limited to 100 characters. The permission type is Required, but IsRequired is not set on
        ' the control and the caption has no asterisk.
        NotesTextBox = New Controls.TextBoxes.NonMaskedTextBox() With {.Name = "NotesTextBox", .MaxLength = 100, .Height = 23}
        NotesTextBox.ControlPermissions.SecurityGroup = "Investment Stock"
        NotesTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Required
        NotesTextBox_Label = New WinForms.Controls.Labels.Label() With {.Caption = "Notes:"}
        NotesTextBox_Label.ControlPermissions.SecurityGroup = "Investment Stock"
        ' The product name and purchase order line boxes both use the Hidden permission type. The
        ' caption reads "From Product", the source product, in contrast to the To Product picker
        ' below.
        ProductFullNameTextBox = New Controls.TextBoxes.NonMaskedTextBox() With {.Name = "ProductFullNameTextBox", .Height = 23}
        ProductFullNameTextBox.ControlPermissions.SecurityGroup = "Investment Stock"
        ProductFullNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        ProductFullNameTextBox_Label = New WinForms.Controls.Labels.Label() With {.Caption = "From Product:"}
        ProductFullNameTextBox_Label.ControlPermissions.SecurityGroup = "Investment Stock"
        PurchaseOrderLineNoTextTextBox = New Controls.TextBoxes.NonMaskedTextBox() With {.Name = "PurchaseOrderLineNoTextTextBox", .Height = 23}
        PurchaseOrderLineNoTextTextBox.ControlPermissions.SecurityGroup = "Investment Stock"
        PurchaseOrderLineNoTextTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        PurchaseOrderLineNoTextTextBox_Label = New WinForms.Controls.Labels.Label() With {.Caption = "Purchase Order No:"}
        PurchaseOrderLineNoTextTextBox_Label.ControlPermissions.SecurityGroup = "Investment Stock"
        ' Allows 0 to 100,000,000,000, with MaxLength 28. "n0" shows whole numbers with group
        ' separators, so 12500 displays as 12,500 even though the value type is Decimal.
        ToItemQtyTextBox = New Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "ToItemQtyTextBox", .IsRequired = True, .MinValue = 0, .MaxValue = 100000000000D, .MaxLength = 28, .FormatString = "n0", .Height = 23}
        ToItemQtyTextBox.ControlPermissions.SecurityGroup = "Investment Stock"
        ToItemQtyTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Required
        ToItemQtyTextBox_Label = New WinForms.Controls.Labels.Label() With {.Caption = "To Item Qty: *"}
        ToItemQtyTextBox_Label.ControlPermissions.SecurityGroup = "Investment Stock"
        ' Allows up to 25 characters with a Required permission type. IsRequired is not set and
        ' the caption has no asterisk, as with Notes.
        ToRotationNoTextBox = New Controls.TextBoxes.NonMaskedTextBox() With {.Name = "ToRotationNoTextBox", .MaxLength = 25, .Height = 23}
        ToRotationNoTextBox.ControlPermissions.SecurityGroup = "Investment Stock"
        ToRotationNoTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Required
        ToRotationNoTextBox_Label = New WinForms.Controls.Labels.Label() With {.Caption = "To Rotation No:"}
        ToRotationNoTextBox_Label.ControlPermissions.SecurityGroup = "Investment Stock"

        ' Marked as a data action like Save, and shares the same security group.
        ToProductIDSelector_Button = New Controls.Buttons.Button With {.Caption = ">>", .IsDataAction = True}
        ToProductIDSelector_Button.ControlPermissions.SecurityGroup = "Investment Stock"
        ' IsRequired is True and the caption carries an asterisk, yet the permission type is
        ' Hidden. No Height is set, unlike the other text boxes, which all use 23.
        ToProductIDSelector = New Controls.TextBoxes.NonMaskedTextBox With {.IsRequired = True, .Name = "ToProductIDSelector"}
        ToProductIDSelector.ControlPermissions.SecurityGroup = "Investment Stock"
        ToProductIDSelector.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        ToProductIDSelector_Label = New WinForms.Controls.Labels.Label() With {.Caption = "To Product: *"}
        ToProductIDSelector_Label.ControlPermissions.SecurityGroup = "Investment Stock"

    End Sub

End Class
End Namespace
