' Builds and holds the set of controls and context values behind a purchase order line editor
' screen. The constructor creates the header labels, the Close, Save and Delete buttons, and a
' label and input control for each field. It tags every field control and label with the
' "Purchases" security group, and gives editable inputs a Write design permission and display-only
' ones a Read design permission. Labels whose captions end in "*" sit beside controls marked
' IsRequired. The nullable context properties start as Nothing, and nothing in this class assigns
' them, so whatever fills in the screen must set them.
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security

Namespace PurchaseOrderLine.Editor
Public Class Fields
    Implements IFields
    ''' <summary>
    ''' Configuration passed to the constructor, kept for the lifetime of the instance.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' These three labels implement IFields, so code working through the interface can reach the
    ''' header. The constructor creates only the title and subtitle labels, so the user info label
    ''' stays Nothing until someone assigns it.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

    ''' <summary>
    ''' The screen ID has a fixed default, unlike the other nullable context properties, which start
    ''' as Nothing.
    ''' </summary>
    Public Property AppScreenID As Integer? = 653
    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button
    Public Property MainDeleteButton As Button

    ''' <summary>
    ''' These status flags are nullable, so an unset state (Nothing) can be told apart from an
    ''' explicit False.
    ''' </summary>
    Public Property IsCancelled As Boolean? = Nothing 'Purchase Order
    Public Property IsConfirmed As Boolean? = Nothing
    Public Property IsDelivered As Boolean? = Nothing
    Public Property IsPending As Boolean? = Nothing
    Public Property PurchaseOrderID As Integer? = Nothing
    Public Property PurchaseOrderLineID As Integer? = Nothing
    Public Property SubtitleText As String = Nothing

    ''' <summary>
    ''' Keys for the supplier, stock type and delivery location, which the matching Read-permission
    ''' name text boxes display as names.
    ''' </summary>
    Public Property DeliveryLocationID As Integer? = Nothing
    Public Property InBondDelivery As Boolean? = Nothing
    Public Property StockTypeID As Integer? = Nothing
    Public Property SupplierID As Integer? = Nothing

    ''' <summary>
    ''' The batch price box is the only numeric input declared without a paired label property.
    ''' </summary>
    Public Property BatchPriceTextBox As MaskedNumericTextBox(Of Decimal)
    Public Property BatchQtyTextBox_Label As Label
    Public Property BatchQtyTextBox As MaskedNumericTextBox(Of Decimal)
    Public Property BatchSizeTextBox_Label As Label
    Public Property BatchSizeTextBox As MaskedNumericTextBox(Of Integer)
    Public Property DeliveryRotationNoTextBox_Label As Label
    Public Property DeliveryRotationNoTextBox As NonMaskedTextBox
    Public Property ExtraQtyTextBox_Label As Label
    Public Property ExtraQtyTextBox As MaskedNumericTextBox(Of Decimal)
    Public Property ItemQtyTextBox_Label As Label
    Public Property ItemQtyTextBox As MaskedNumericTextBox(Of Decimal)
    Public Property LinePriceTextBox_Label As Label
    Public Property LinePriceTextBox As MaskedNumericTextBox(Of Decimal)
    Public Property NotesTextBox_Label As Label
    Public Property NotesTextBox As NonMaskedTextBox
    Public Property PurchaseOrderLineNoTextTextBox_Label As Label
    Public Property PurchaseOrderLineNoTextTextBox As NonMaskedTextBox
    Public Property CurrencyCodeTextBox_Label As Label
    Public Property CurrencyCodeTextBox As NonMaskedTextBox
    Public Property DeliveryLocationNameTextBox_Label As Label
    Public Property DeliveryLocationNameTextBox As NonMaskedTextBox
    Public Property OrderDateTimeTextBox_Label As Label
    Public Property OrderDateTimeTextBox As MaskedDateTimeTextBox(Of Date?) 'Order date entered at the Purchase Order level
    Public Property StockTypeNameTextBox_Label As Label
    Public Property StockTypeNameTextBox As NonMaskedTextBox
    Public Property SupplierNameTextBox_Label As Label
    Public Property SupplierNameTextBox As NonMaskedTextBox

    Public Property ProductIDComboBox_Label As Label
    Public Property ProductIDComboBox As ComboBox
    Public Property SupplierQuoteIDComboBox_Label As Label
    Public Property SupplierQuoteIDComboBox As ComboBox

    ''' <summary>
    ''' Build order doesn't matter for correctness, since each control is configured on its own. It
    ''' is created with its With block first, and its ControlPermissions are then set on the
    ''' finished instance.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        _cfg = configuration

        HeaderPanelTitleLabel = New Label With {
            .Font = StyleHelper.GetFont(14, False, False), .ForeColor = System.Drawing.Color.White, .Caption = "Purchase Order Line"
        }
        HeaderPanelSubTitleLabel = New Label With {
            .Font = StyleHelper.GetFont(12, False, False), .ForeColor = System.Drawing.Color.Yellow
        }

        ' The Close button gets no security group here, unlike Save and Delete, so it carries no
        ' Purchases permission setting from this class.
        MainCancelButton = New Button With {.Name = "CancelButton", .Height = 29, .Caption = "&Close", .DefaultTabStop = False}
        ' Save and Delete are flagged IsDataAction and placed in the Purchases security group,
        ' which sets them apart from the Close button.
        MainSaveButton = New Button With {
            .IsDataAction = True, .Height = 29, .Caption = "&Save", .DefaultTabStop = False
        }
        MainSaveButton.ControlPermissions.SecurityGroup = "Purchases"

        MainDeleteButton = New Button With {
            .IsDataAction = True, .Height = 29, .Caption = "&Delete", .DefaultTabStop = False
        }
        MainDeleteButton.ControlPermissions.SecurityGroup = "Purchases"

        ' The upper bound of 1,000,000,000,000 has 13 digits, which matches MaxLength 13. The "n4"
        ' format shows four decimal places, so 12.5 displays as 12.5000 with group separators from
        ' the current culture.
        BatchPriceTextBox = New MaskedNumericTextBox(Of Decimal) With {
            .Name = "BatchPriceTextBox",
            .IsRequired = True,
            .MinValue = 0, .MaxValue = 1000000000000D, .MaxLength = 13,
            .FormatString = "n4",
            .Height = 23
        }
        BatchPriceTextBox.ControlPermissions.SecurityGroup = "Purchases"
        BatchPriceTextBox.ControlPermissions.DesignPermissionType = PermissionType.Write

        ' The quantity is held as Decimal but shown with "n0", so no decimals appear: 1500
        ' displays as 1,500 and 3.6 displays rounded to 4. The bound of 100,000,000,000 is 12
        ' digits, while MaxLength allows 28 characters.
        BatchQtyTextBox = New MaskedNumericTextBox(Of Decimal) With {
            .Name = "BatchQtyTextBox",
            .IsRequired = True,
            .MinValue = 0, .MaxValue = 100000000000D, .MaxLength = 28,
            .FormatString = "n0",
            .Height = 23
        }

        BatchQtyTextBox.ControlPermissions.SecurityGroup = "Purchases"
        BatchQtyTextBox.ControlPermissions.DesignPermissionType = PermissionType.Write

        BatchQtyTextBox_Label = New Label With {.Caption = "Quantity (Cases): *"}
        BatchQtyTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"

        ' Case size is an Integer. Its bound of 2,000,000,000 stays below Int32.MaxValue
        ' (2,147,483,647), and its ten digits match MaxLength 10.
        BatchSizeTextBox = New MaskedNumericTextBox(Of Integer) With {
            .Name = "BatchSizeTextBox",
            .IsRequired = True, .MinValue = 0, .MaxValue = 2000000000, .MaxLength = 10,
            .FormatString = "n0",
            .Height = 23
        }

        BatchSizeTextBox.ControlPermissions.SecurityGroup = "Purchases"
        BatchSizeTextBox.ControlPermissions.DesignPermissionType = PermissionType.Write

        BatchSizeTextBox_Label = New Label With {.Caption = "Case Size: *"}
        BatchSizeTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"

        ' The rotation/order number is free text capped at 25 characters and is not required, so
        ' its label has no "*".
        DeliveryRotationNoTextBox = New NonMaskedTextBox With {
            .Name = "DeliveryRotationNoTextBox",
            .MaxLength = 25,
            .Height = 23
        }

        DeliveryRotationNoTextBox.ControlPermissions.SecurityGroup = "Purchases"
        DeliveryRotationNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.Write

        DeliveryRotationNoTextBox_Label = New Label With {.Caption = "Rotation/Order No:"}
        DeliveryRotationNoTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"

        ' Extra items use the same Decimal type, range, length and "n0" display as the case and
        ' item quantity boxes. Keep the three in step if one of them changes.
        ExtraQtyTextBox = New MaskedNumericTextBox(Of Decimal) With {
            .Name = "ExtraQtyTextBox",
            .IsRequired = True,
            .MinValue = 0, .MaxValue = 100000000000D, .MaxLength = 28,
            .FormatString = "n0",
            .Height = 23
        }

        ExtraQtyTextBox.ControlPermissions.SecurityGroup = "Purchases"
        ExtraQtyTextBox.ControlPermissions.DesignPermissionType = PermissionType.Write

        ExtraQtyTextBox_Label = New Label With {.Caption = "Extra Items: *"}
        ExtraQtyTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"

        ' The item quantity is required and writable, and takes values from 0 to 100,000,000,000.
        ItemQtyTextBox = New MaskedNumericTextBox(Of Decimal) With {
            .Name = "ItemQtyTextBox",
            .IsRequired = True,
            .MinValue = 0, .MaxValue = 100000000000D, .MaxLength = 28,
            .FormatString = "n0",
            .Height = 23
        }

        ItemQtyTextBox.ControlPermissions.SecurityGroup = "Purchases"
        ItemQtyTextBox.ControlPermissions.DesignPermissionType = PermissionType.Write

        ItemQtyTextBox_Label = New Label With {.Caption = "Quantity (Items): *"}
        ItemQtyTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"

        ' The line price has no IsRequired flag and no Min/Max bounds, and it gets Read
        ' permission. "n2" shows two decimals, so 1234.5 displays as 1,234.50.
        LinePriceTextBox = New MaskedNumericTextBox(Of Decimal) With {
            .Name = "LinePriceTextBox",
            .FormatString = "n2", .Height = 23
        }

        LinePriceTextBox.ControlPermissions.SecurityGroup = "Purchases"
        LinePriceTextBox.ControlPermissions.DesignPermissionType = PermissionType.Read

        LinePriceTextBox_Label = New Label With {.Caption = "Line Price:"}
        LinePriceTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"

        ' Notes accept up to 250 characters across several lines, yet start at the same 23-pixel
        ' height as the single-line boxes.
        NotesTextBox = New NonMaskedTextBox With {
            .Name = "NotesTextBox",
            .MaxLength = 250, .IsMultiLine = True, .Height = 23
        }
        NotesTextBox.ControlPermissions.SecurityGroup = "Purchases"
        NotesTextBox.ControlPermissions.DesignPermissionType = PermissionType.Write

        NotesTextBox_Label = New Label With {.Caption = "Notes:"}
        NotesTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"

        ' The line number is display-only, with Read permission and no length limit.
        PurchaseOrderLineNoTextTextBox = New NonMaskedTextBox With {.Name = "PurchaseOrderLineNoTextTextBox", .Height = 23}
        PurchaseOrderLineNoTextTextBox.ControlPermissions.SecurityGroup = "Purchases"
        PurchaseOrderLineNoTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.Read

        PurchaseOrderLineNoTextTextBox_Label = New Label With {.Caption = "Line No:"}
        PurchaseOrderLineNoTextTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"

        ' The currency code box is marked IsRequired but gets only Read permission, so its value
        ' is expected to be supplied by code rather than typed in.
        CurrencyCodeTextBox = New NonMaskedTextBox With {.Name = "CurrencyCodeTextBox", .IsRequired = True, .Height = 23}
        CurrencyCodeTextBox.ControlPermissions.SecurityGroup = "Purchases"
        CurrencyCodeTextBox.ControlPermissions.DesignPermissionType = PermissionType.Read

        ' This caption reads "Case Price" although it is paired with the currency code box.
        CurrencyCodeTextBox_Label = New Label With {.Caption = "Case Price: *"}
        CurrencyCodeTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"

        DeliveryLocationNameTextBox = New NonMaskedTextBox With {.Name = "DeliveryLocationNameTextBox", .Height = 23}
        DeliveryLocationNameTextBox.ControlPermissions.SecurityGroup = "Purchases"
        DeliveryLocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Read

        DeliveryLocationNameTextBox_Label = New Label With {.Caption = "Delivery Depot:"}
        DeliveryLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"

        ' The nullable Date type lets the box be empty. The format shows a two-digit day, an
        ' abbreviated month name, a four-digit year and a 24-hour time.
        OrderDateTimeTextBox = New MaskedDateTimeTextBox(Of Date?) With {
            .Name = "OrderDateTimeTextBox",
            .FormatString = "dd MMM yyyy HH:mm",
            .Height = 23
        }
        OrderDateTimeTextBox.ControlPermissions.SecurityGroup = "Purchases"
        OrderDateTimeTextBox.ControlPermissions.DesignPermissionType = PermissionType.Read

        OrderDateTimeTextBox_Label = New Label With {.Caption = "Purchase Order Date:"}
        OrderDateTimeTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"

        ' Stock type, supplier and delivery depot names below are all Read-permission text boxes
        ' with matching labels.
        StockTypeNameTextBox = New NonMaskedTextBox With {.Name = "StockTypeNameTextBox", .Height = 23}
        StockTypeNameTextBox.ControlPermissions.SecurityGroup = "Purchases"
        StockTypeNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Read

        StockTypeNameTextBox_Label = New Label With {.Caption = "Stock Type:"}
        StockTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"

        SupplierNameTextBox = New NonMaskedTextBox With {.Name = "SupplierNameTextBox", .Height = 23}
        SupplierNameTextBox.ControlPermissions.SecurityGroup = "Purchases"
        SupplierNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Read

        SupplierNameTextBox_Label = New Label With {.Caption = "Supplier:"}
        SupplierNameTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"

        ' Product is the only combo box marked IsRequired, which its "*" caption reflects. Both
        ' combo boxes are writable.
        ProductIDComboBox = New ComboBox() With {.Name = "ProductIDComboBox", .IsRequired = True, .Height = 23}
        ProductIDComboBox.ControlPermissions.SecurityGroup = "Purchases"
        ProductIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Write

        ProductIDComboBox_Label = New Label With {.Caption = "Product: *"}
        ProductIDComboBox_Label.ControlPermissions.SecurityGroup = "Purchases"

        ' Choosing a supplier quote is optional, so this box has no IsRequired flag and its label
        ' has no "*".
        SupplierQuoteIDComboBox = New ComboBox() With {.Name = "SupplierQuoteIDComboBox", .Height = 23}
        SupplierQuoteIDComboBox.ControlPermissions.SecurityGroup = "Purchases"
        SupplierQuoteIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Write

        SupplierQuoteIDComboBox_Label = New Label With {.Caption = "Supplier Quote:"}
        SupplierQuoteIDComboBox_Label.ControlPermissions.SecurityGroup = "Purchases"
    End Sub


End Class
End Namespace
