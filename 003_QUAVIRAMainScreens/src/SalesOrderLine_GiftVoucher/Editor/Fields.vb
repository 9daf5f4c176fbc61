' Builds the controls of a gift-voucher sales order line editor and exposes them as public
' properties, some of which satisfy IFields, together with nullable state values. The constructor
' creates the header labels, the Close, Save and Delete buttons, and seven input boxes, each
' paired with a caption label. Every input box and its label is put in the Sales security group.
' Price, notes and web shop reference get DesignPermissionType Allowed, while voucher number,
' pickup depot, product and sale-by are set ReadOnly.
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Helpers.StyleHelper
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Security.PermissionType
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Interfaces

Namespace SalesOrderLine_GiftVoucher.Editor

Public Class Fields
    Implements IFields

    Private ReadOnly _cfg As Configuration

    Public Sub New(configuration As Configuration)
        _cfg = configuration

        ' The title caption is fixed here; the subtitle gets only its font and colour, with no
        ' caption set in the constructor.
        HeaderPanelTitleLabel = New Label With {.Font = GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Gift Voucher"}
        HeaderPanelSubTitleLabel = New Label With {.Font = GetFont(12, False, False), .ForeColor = Color.Yellow}


        ' Only Cancel is given a Name, and it has no security group, while Save and Delete are
        ' marked IsDataAction and placed in the Sales group; all three share height 29 and
        ' DefaultTabStop False.
        MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
        MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        MainSaveButton.ControlPermissions.SecurityGroup = "Sales"
        MainDeleteButton = New Button With {.IsDataAction = True, .Caption = "&Delete", .Height = 29, .DefaultTabStop = False}
        MainDeleteButton.ControlPermissions.SecurityGroup = "Sales"

        ' Accepts 0 up to 1,000,000,000,000, a ceiling of 13 digits that matches MaxLength 13;
        ' "c4" shows the value as currency with four decimal places, so 25 displays as 25.0000
        ' with the culture's currency symbol.
        ItemPriceTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "ItemPriceTextBox", .IsRequired = True, .MinValue = 0D, .MaxValue = 1000000000000D, .MaxLength = 13, .FormatString = "c4", .Height = 23}
        ItemPriceTextBox.ControlPermissions.SecurityGroup = "Sales"
        ItemPriceTextBox.ControlPermissions.DesignPermissionType = Allowed
        ' The trailing asterisk matches IsRequired on the price box.
        ItemPriceTextBox_Label = New Label With {.Caption = "Item Price Inc VAT: *"}
        ItemPriceTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

        ' Allows up to 250 characters over multiple lines, though it starts at the same height of
        ' 23 as the single-line boxes.
        NotesTextBox = New NonMaskedTextBox With {.Name = "NotesTextBox", .MaxLength = 250, .IsMultiLine = True, .Height = 23}
        NotesTextBox.ControlPermissions.SecurityGroup = "Sales"
        NotesTextBox.ControlPermissions.DesignPermissionType = Allowed
        NotesTextBox_Label = New Label With {.Caption = "Admin Note:"}
        NotesTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

        ' No min, max or length limit is set; "d0" formats the integer with no zero padding, so 42
        ' shows as 42, and the ReadOnly permission below leaves it display-only.
        VoucherNoTextBox = New MaskedNumericTextBox(Of Integer) With {.Name = "VoucherNoTextBox", .FormatString = "d0", .Height = 23}
        VoucherNoTextBox.ControlPermissions.SecurityGroup = "Sales"
        VoucherNoTextBox.ControlPermissions.DesignPermissionType = [ReadOnly]
        VoucherNoTextBox_Label = New Label With {.Caption = "Voucher No:"}
        VoucherNoTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

        ' Editable, up to 25 characters.
        WooCommerceVoucherNoTextBox = New NonMaskedTextBox With {.Name = "WooCommerceVoucherNoTextBox", .MaxLength = 25, .Height = 23}
        WooCommerceVoucherNoTextBox.ControlPermissions.SecurityGroup = "Sales"
        WooCommerceVoucherNoTextBox.ControlPermissions.DesignPermissionType = Allowed
        WooCommerceVoucherNoTextBox_Label = New Label With {.Caption = "Web Shop Reference:"}
        WooCommerceVoucherNoTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

        ' This box and the product and sale-by boxes carry no MaxLength and are set ReadOnly, so
        ' they only display values.
        DispatchLocationNameTextBox = New NonMaskedTextBox With {.Name = "DispatchLocationNameTextBox", .Height = 23}
        DispatchLocationNameTextBox.ControlPermissions.SecurityGroup = "Sales"
        DispatchLocationNameTextBox.ControlPermissions.DesignPermissionType = [ReadOnly]
        DispatchLocationNameTextBox_Label = New Label With {.Caption = "Pickup Depot:"}
        DispatchLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

        ProductFullNameTextBox = New NonMaskedTextBox With {.Name = "ProductFullNameTextBox", .Height = 23}
        ProductFullNameTextBox.ControlPermissions.SecurityGroup = "Sales"
        ProductFullNameTextBox.ControlPermissions.DesignPermissionType = [ReadOnly]
        ProductFullNameTextBox_Label = New Label With {.Caption = "Product:"}
        ProductFullNameTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

        SaleByUserDisplayNameTextBox = New NonMaskedTextBox With {.Name = "SaleByUserDisplayNameTextBox", .Height = 23}
        SaleByUserDisplayNameTextBox.ControlPermissions.SecurityGroup = "Sales"
        SaleByUserDisplayNameTextBox.ControlPermissions.DesignPermissionType = [ReadOnly]
        SaleByUserDisplayNameTextBox_Label = New Label With {.Caption = "Sale By:"}
        SaleByUserDisplayNameTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

    End Sub

    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    ''' <summary>
    ''' Declared through IFields but not created in the constructor, so it is Nothing until
    ''' assigned.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
    Public Property AppScreenID As Integer? = 723

    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button
    Public Property MainDeleteButton As Button

    ''' <summary>
    ''' These state values all start as Nothing, and nothing in this class sets them.
    ''' </summary>
    Public Property IsCancelled As Boolean? = Nothing
    Public Property IsConfirmed As Boolean? = Nothing
    Public Property ProductTypeID As Integer? = Nothing
    Public Property SalesOrderID As Integer? = Nothing
    Public Property SalesOrderLineID As Integer? = Nothing
    Public Property SubtitleText As String = Nothing
    Public Property IsWebShopSaleLocation As Boolean? = Nothing

    Public Property ItemPriceTextBox_Label As Label
    Public Property ItemPriceTextBox As MaskedNumericTextBox(Of Decimal)
    Public Property NotesTextBox_Label As Label
    Public Property NotesTextBox As NonMaskedTextBox
    Public Property VoucherNoTextBox_Label As Label
    Public Property VoucherNoTextBox As MaskedNumericTextBox(Of Integer)
    Public Property WooCommerceVoucherNoTextBox_Label As Label
    Public Property WooCommerceVoucherNoTextBox As NonMaskedTextBox
    Public Property DispatchLocationNameTextBox_Label As Label
    Public Property DispatchLocationNameTextBox As NonMaskedTextBox
    Public Property ProductFullNameTextBox_Label As Label
    Public Property ProductFullNameTextBox As NonMaskedTextBox
    Public Property SaleByUserDisplayNameTextBox_Label As Label
    Public Property SaleByUserDisplayNameTextBox As NonMaskedTextBox

End Class

End Namespace
