' Builds and holds the controls and state for the duty-paid sales order line editor. The
' constructor creates the header labels, the action buttons and, for each field, an input control
' paired with a caption label. It sets each one's name, size, range and format, and puts every
' control it creates except the two header labels and the Close button into the "Sales" security
' group. Nullable properties carry the line's keys, flags and figures, and stay Nothing until a
' caller fills them. Other code reaches all of it through public properties, because the class
' itself does no layout, binding or data access.
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Helpers.StyleHelper

Namespace SalesOrderLine_DutyPaid.Editor
    ''' <summary>
    ''' Only the three header labels are exposed through IFields. Every other member is reachable
    ''' only through the concrete Fields type.
    ''' </summary>
    Public Class Fields
        Implements IFields

        Private ReadOnly _cfg As Configuration

        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

        ''' <summary>
        ''' Starts at 724 and, being Nullable, can be cleared to Nothing by a caller.
        ''' </summary>
        Public Property AppScreenID As Integer? = 724

        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button
        Public Property MainDeleteButton As Button

        Public Property Main_EditPurchaseOrderLine_RotationNoButton As Button

        ''' <summary>
        ''' Keys, flags and figures for the line being edited. Each starts as Nothing, so readers
        ''' must treat Nothing as "not set" rather than as zero or False.
        ''' </summary>
        Public Property BatchSize As Integer? = Nothing
        Public Property ClientPriceID As Integer? = Nothing
        ''' <summary>
        ''' A Boolean? has three states, and Nothing is distinct from False. Check HasValue before
        ''' reading Value, because Value throws InvalidOperationException when the property is
        ''' Nothing.
        ''' </summary>
        Public Property IsCancelled As Boolean? = Nothing
        Public Property IsConfirmed As Boolean? = Nothing
        Public Property MarginPercent As Decimal? = Nothing
        Public Property RelatedPurchaseOrderLineID As Integer? = Nothing
        Public Property SalesOrderID As Integer? = Nothing
        Public Property SalesOrderLineID As Integer? = Nothing
        ''' <summary>
        ''' The only String here. vbNullString makes it start as a Nothing reference, not as an
        ''' allocated string.
        ''' </summary>
        Public Property SubtitleText As String = vbNullString
        Public Property WooCommerceID As Integer? = Nothing
        Public Property StockQtyTrafficLightID As Integer? = Nothing

        ''' <summary>
        ''' Client, dispatch and pricing context for the line, under the same Nothing-until-set
        ''' rule. The margins, cost price and percentages are Decimal? rather than floating point,
        ''' so they keep exact decimal digits.
        ''' </summary>
        Public Property ClientID As Integer? = Nothing
        Public Property ClientTypeID As Integer? = Nothing
        Public Property DispatchLocationID As Integer? = Nothing
        Public Property IsDispatchTilburyDutyPaid As Boolean? = Nothing
        Public Property IsDutyPaidDispatchFromBond As Boolean? = Nothing
        Public Property MarginFloorPercent As Decimal? = Nothing
        Public Property PriceHasVAT As Boolean? = Nothing
        Public Property ItemCostPrice As Decimal? = Nothing

        ''' <summary>
        ''' Every control is created here, exactly once. None of the control properties has an
        ''' initializer, so each stays Nothing until this constructor has run.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            _cfg = configuration

            ' The header labels get only a font and colour, and only the title gets a fixed
            ' caption. The subtitle's text is not set here.
            HeaderPanelTitleLabel = New Label() With {.Font = GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Sales Order Line (Duty Paid)"}
            HeaderPanelSubTitleLabel = New Label() With {.Font = GetFont(12, False, False), .ForeColor = Color.Yellow}

            ' Close is neither a data action nor in a security group, while Save and Delete are
            ' both. All three are 29 pixels high and start with DefaultTabStop off.
            MainCancelButton = New Button() With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
            MainSaveButton = New Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            ' SecurityGroup is set on the ControlPermissions object in a separate statement
            ' because a VB object initializer cannot assign a nested member. The same two-step
            ' pattern follows every control below.
            MainSaveButton.ControlPermissions.SecurityGroup = "Sales"
            MainDeleteButton = New Button() With {.IsDataAction = True, .Caption = "&Delete", .Height = 29, .DefaultTabStop = False}
            MainDeleteButton.ControlPermissions.SecurityGroup = "Sales"

            ' The ">>" button is 23 pixels high like the field boxes and, unlike Save and Delete,
            ' is not a data action.
            Main_EditPurchaseOrderLine_RotationNoButton = New Button() With {.Caption = ">>", .Name = "EditPurchaseOrderLine_RotationNo", .Height = 23, .IsDataAction = False}
            Main_EditPurchaseOrderLine_RotationNoButton.ControlPermissions.SecurityGroup = "Sales"

            ' Read as a .NET format string, n0 shows whole numbers with group separators, so 1234
            ' appears as 1,234. The range is 0 to 100,000,000,000 with MaxLength 28. The extra,
            ' item and requested quantity boxes use the same limits and format.
            BatchQtyTextBox = New MaskedNumericTextBox(Of Decimal)() With {.Name = "BatchQtyTextBox", .MinValue = 0, .MaxValue = 100000000000, .MaxLength = 28, .FormatString = "n0", .Height = 23}
            BatchQtyTextBox.ControlPermissions.SecurityGroup = "Sales"
            ' The quantity, discount, price, rotation number, notes and product controls get the
            ' ReadOnly design permission type. List price, line price, ref, stock, pending
            ' quantity, depot and sale-by get Filterable instead.
            BatchQtyTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
            BatchQtyTextBox_Label = New Label() With {.Caption = "Quantity (Cases):"}
            BatchQtyTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

            ' This is the only box whose range allows negatives, from -100,000,000,000 to
            ' 100,000,000,000. Under p4 the value is multiplied by 100 and shown with four
            ' decimals, so 0.125 displays as 12.5000 %.
            DiscPercentTextBox = New MaskedNumericTextBox(Of Decimal)() With {.Name = "DiscPercentTextBox", .MinValue = -100000000000, .MaxValue = 100000000000, .MaxLength = 28, .FormatString = "p4", .Height = 23}
            DiscPercentTextBox.ControlPermissions.SecurityGroup = "Sales"
            DiscPercentTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
            DiscPercentTextBox_Label = New Label() With {.Caption = "Discount:"}
            DiscPercentTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

            ' A free-text box capped at 25 characters. The ">>" button created above is named
            ' after the same rotation number.
            DispatchRotationNoTextBox = New NonMaskedTextBox() With {.Name = "DispatchRotationNoTextBox", .MaxLength = 25, .Height = 23}
            DispatchRotationNoTextBox.ControlPermissions.SecurityGroup = "Sales"
            DispatchRotationNoTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
            DispatchRotationNoTextBox_Label = New Label() With {.Caption = "Pickup Rotation No:"}
            DispatchRotationNoTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

            ExtraQtyTextBox = New MaskedNumericTextBox(Of Decimal)() With {.Name = "ExtraQtyTextBox", .MinValue = 0, .MaxValue = 100000000000, .MaxLength = 28, .FormatString = "n0", .Height = 23}
            ExtraQtyTextBox.ControlPermissions.SecurityGroup = "Sales"
            ExtraQtyTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
            ExtraQtyTextBox_Label = New Label() With {.Caption = "Extra Items:"}
            ExtraQtyTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

            ' Like LinePriceTextBox, this box sets no range or length, only the c2 format, so 12.5
            ' shows as a currency amount with two decimals.
            ItemListPriceTextBox = New MaskedNumericTextBox(Of Decimal)() With {.Name = "ItemListPriceTextBox", .FormatString = "c2", .Height = 23}
            ItemListPriceTextBox.ControlPermissions.SecurityGroup = "Sales"
            ItemListPriceTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Filterable
            ItemListPriceTextBox_Label = New Label() With {.Caption = "List Price Inc VAT:"}
            ItemListPriceTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

            ' Required, with a range of 0 to 1,000,000,000,000. The c4 format shows four decimals,
            ' two more than the list and line prices. The trailing "*" in its caption marks it as
            ' required, like item quantity and product.
            ItemPriceTextBox = New MaskedNumericTextBox(Of Decimal)() With {.Name = "ItemPriceTextBox", .IsRequired = True, .MinValue = 0, .MaxValue = 1000000000000, .MaxLength = 13, .FormatString = "c4", .Height = 23}
            ItemPriceTextBox.ControlPermissions.SecurityGroup = "Sales"
            ItemPriceTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
            ItemPriceTextBox_Label = New Label() With {.Caption = "Item Price Inc VAT: *"}
            ItemPriceTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

            ' Required, so its caption also ends in "*". The batch, extra and requested quantity
            ' boxes share its range but are not required.
            ItemQtyTextBox = New MaskedNumericTextBox(Of Decimal)() With {.Name = "ItemQtyTextBox", .IsRequired = True, .MinValue = 0, .MaxValue = 100000000000, .MaxLength = 28, .FormatString = "n0", .Height = 23}
            ItemQtyTextBox.ControlPermissions.SecurityGroup = "Sales"
            ItemQtyTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
            ItemQtyTextBox_Label = New Label() With {.Caption = "Or Quantity (Items): *"}
            ItemQtyTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

            LinePriceTextBox = New MaskedNumericTextBox(Of Decimal)() With {.Name = "LinePriceTextBox", .FormatString = "c2", .Height = 23}
            LinePriceTextBox.ControlPermissions.SecurityGroup = "Sales"
            LinePriceTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Filterable
            LinePriceTextBox_Label = New Label() With {.Caption = "Line Price Inc VAT:"}
            LinePriceTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

            ' Like the depot and sale-by boxes, this one sets no MaxLength. The rotation number
            ' box caps at 25 characters and the notes box at 250.
            MagicNoTextBox = New NonMaskedTextBox() With {.Name = "MagicNoTextBox", .Height = 23}
            MagicNoTextBox.ControlPermissions.SecurityGroup = "Sales"
            MagicNoTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Filterable
            MagicNoTextBox_Label = New Label() With {.Caption = "Ref:"}
            MagicNoTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

            ' Accepts multiple lines up to 250 characters, yet it starts at the same 23-pixel
            ' height as the single-line boxes.
            NotesTextBox = New NonMaskedTextBox() With {.Name = "NotesTextBox", .MaxLength = 250, .IsMultiLine = True, .Height = 23}
            NotesTextBox.ControlPermissions.SecurityGroup = "Sales"
            NotesTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
            NotesTextBox_Label = New Label() With {.Caption = "Admin Note:"}
            NotesTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

            RequestedQtyTextBox = New MaskedNumericTextBox(Of Decimal)() With {.Name = "RequestedQtyTextBox", .MinValue = 0, .MaxValue = 100000000000, .MaxLength = 28, .FormatString = "n0", .Height = 23}
            RequestedQtyTextBox.ControlPermissions.SecurityGroup = "Sales"
            RequestedQtyTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
            RequestedQtyTextBox_Label = New Label() With {.Caption = "Requested Items:"}
            RequestedQtyTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

            ' Stock and pending quantity use MaskedNumericTextBox(Of Integer) rather than Of
            ' Decimal, so they hold whole numbers only. They use n0 with no range set.
            StockQtyTextBox = New MaskedNumericTextBox(Of Integer)() With {.Name = "StockQtyTextBox", .FormatString = "n0", .Height = 23}
            StockQtyTextBox.ControlPermissions.SecurityGroup = "Sales"
            StockQtyTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Filterable
            StockQtyTextBox_Label = New Label() With {.Caption = "Current Stock:"}
            StockQtyTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

            TotalOutstandingQtyTextBox = New MaskedNumericTextBox(Of Integer)() With {.Name = "TotalOutstandingQtyTextBox", .FormatString = "n0", .Height = 23}
            TotalOutstandingQtyTextBox.ControlPermissions.SecurityGroup = "Sales"
            TotalOutstandingQtyTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Filterable
            TotalOutstandingQtyTextBox_Label = New Label() With {.Caption = "Pending Sales Qty:"}
            TotalOutstandingQtyTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

            DispatchLocationNameTextBox = New NonMaskedTextBox() With {.Name = "DispatchLocationNameTextBox", .Height = 23}
            DispatchLocationNameTextBox.ControlPermissions.SecurityGroup = "Sales"
            DispatchLocationNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Filterable
            DispatchLocationNameTextBox_Label = New Label() With {.Caption = "Pickup Depot:"}
            DispatchLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

            ' A required product picker. No items or data source are assigned here.
            ProductIDComboBox = New ComboBox() With {.Name = "ProductIDComboBox", .IsRequired = True, .Height = 23}
            ProductIDComboBox.ControlPermissions.SecurityGroup = "Sales"
            ProductIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
            ProductIDComboBox_Label = New Label() With {.Caption = "Product: *"}
            ProductIDComboBox_Label.ControlPermissions.SecurityGroup = "Sales"

            SaleByUserDisplayNameTextBox = New NonMaskedTextBox() With {.Name = "SaleByUserDisplayNameTextBox", .Height = 23}
            SaleByUserDisplayNameTextBox.ControlPermissions.SecurityGroup = "Sales"
            SaleByUserDisplayNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Filterable
            SaleByUserDisplayNameTextBox_Label = New Label() With {.Caption = "Sale By:"}
            SaleByUserDisplayNameTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
        End Sub

        ''' <summary>
        ''' These are declared after New yet assigned inside it, which works because an
        ''' auto-property's backing field exists before the constructor body runs. Each control has
        ''' a matching _Label property that holds its caption label.
        ''' </summary>
        Public Property BatchQtyTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property BatchQtyTextBox_Label As Label
        Public Property DiscPercentTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property DiscPercentTextBox_Label As Label
        Public Property DispatchRotationNoTextBox As NonMaskedTextBox
        Public Property DispatchRotationNoTextBox_Label As Label
        Public Property ExtraQtyTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property ExtraQtyTextBox_Label As Label
        Public Property ItemListPriceTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property ItemListPriceTextBox_Label As Label
        Public Property ItemPriceTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property ItemPriceTextBox_Label As Label
        Public Property ItemQtyTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property ItemQtyTextBox_Label As Label
        Public Property LinePriceTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property LinePriceTextBox_Label As Label
        Public Property MagicNoTextBox As NonMaskedTextBox
        Public Property MagicNoTextBox_Label As Label
        Public Property NotesTextBox As NonMaskedTextBox
        Public Property NotesTextBox_Label As Label
        Public Property RequestedQtyTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property RequestedQtyTextBox_Label As Label
        Public Property StockQtyTextBox As MaskedNumericTextBox(Of Integer)
        Public Property StockQtyTextBox_Label As Label
        Public Property TotalOutstandingQtyTextBox As MaskedNumericTextBox(Of Integer)
        Public Property TotalOutstandingQtyTextBox_Label As Label
        Public Property DispatchLocationNameTextBox As NonMaskedTextBox
        Public Property DispatchLocationNameTextBox_Label As Label
        Public Property ProductIDComboBox As ComboBox
        Public Property ProductIDComboBox_Label As Label
        Public Property SaleByUserDisplayNameTextBox As NonMaskedTextBox
        Public Property SaleByUserDisplayNameTextBox_Label As Label
    End Class
End Namespace
