' Creates and holds the controls and state values for an editor screen for one broking sales order
' line. The constructor builds the header labels, the footer buttons, and each data control with
' its caption label. It sets display formats, value ranges and required flags on each one. It also
' tags the Save and Delete buttons, every data control and every caption label with the "Sales"
' security group, and gives each data control a design permission of ReadOnly or Hidden. The
' nullable state properties start as Nothing and are only declared here. The constructor creates
' and configures controls but does not lay them out or bind data.
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security

Namespace SalesOrderLine_Broking.Editor
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Set once from the constructor argument and never reassigned, because the field is
        ''' ReadOnly.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
        ''' <summary>
        ''' Unlike the state properties below, this one starts with a fixed non-null value, but it
        ''' can still be set because it is a normal property.
        ''' </summary>
        Public Property AppScreenID As Integer? = 726
        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button
        Public Property MainDeleteButton As Button

        ''' <summary>
        ''' These start as Nothing rather than 0, False or an empty string, so code that reads them
        ''' can tell "never set" apart from a real zero or False value.
        ''' </summary>
        Public Property BatchSize As Integer? = Nothing
        Public Property IsCancelled As Boolean? = Nothing
        Public Property IsConfirmed As Boolean? = Nothing
        Public Property SalesOrderID As Integer? = Nothing
        Public Property SalesOrderLineID As Integer? = Nothing
        Public Property SubtitleText As String = Nothing
        Public Property StockQtyTrafficLightID As Integer? = Nothing
        Public Property PriceHasVAT As Boolean? = Nothing

        ''' <summary>
        ''' Each data control has a matching caption property named with the "_Label" suffix, and
        ''' the constructor always creates the two as a pair.
        ''' </summary>
        Public Property BatchQtyTextBox_Label As Label
        Public Property BatchQtyTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property BrokingItemPriceTextBox_Label As Label
        Public Property BrokingItemPriceTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property BrokingLinePriceTextBox_Label As Label
        Public Property BrokingLinePriceTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property ExtraQtyTextBox_Label As Label
        Public Property ExtraQtyTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property ItemListPriceTextBox_Label As Label
        Public Property ItemListPriceTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property ItemPriceTextBox_Label As Label
        Public Property ItemPriceTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property ItemQtyTextBox_Label As Label
        Public Property ItemQtyTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property LinePriceTextBox_Label As Label
        Public Property LinePriceTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property NotesTextBox_Label As Label
        Public Property NotesTextBox As NonMaskedTextBox
        Public Property StockQtyTextBox_Label As Label
        Public Property StockQtyTextBox As MaskedNumericTextBox(Of Integer)
        Public Property TotalOutstandingQtyTextBox_Label As Label
        Public Property TotalOutstandingQtyTextBox As MaskedNumericTextBox(Of Integer)
        Public Property DispatchLocationNameTextBox_Label As Label
        Public Property DispatchLocationNameTextBox As NonMaskedTextBox
        Public Property ProductIDComboBox_Label As Label
        Public Property ProductIDComboBox As ComboBox
        Public Property SaleByUserDisplayNameTextBox_Label As Label
        Public Property SaleByUserDisplayNameTextBox As NonMaskedTextBox

        ''' <summary>
        ''' Only creates and configures objects. Every property assigned here is overwritten each
        ''' time a new instance is built, so nothing is shared between instances.
        ''' </summary>
        Public Sub New(configuration As Configuration)

            _cfg = configuration

            ' Header

            HeaderPanelTitleLabel = New Label() With {
                .Font = StyleHelper.GetFont(14),
                .ForeColor = Color.White,
                .Caption = "Sales Order Line (Broking)"
            }

            HeaderPanelSubTitleLabel = New Label() With {
                .Font = StyleHelper.GetFont(12),
                .ForeColor = Color.Yellow
            }

            ' Footer

            MainCancelButton = New Button() With {
                .Name = "CancelButton",
                .Caption = "&Close",
                .Height = 29,
                .DefaultTabStop = False
            }

            ' IsDataAction and the "Sales" group are set together on Save and Delete. Assigning
            ' SecurityGroup after the initializer needs ControlPermissions to exist once the
            ' button is constructed.
            MainSaveButton = New Button() With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
            }
            MainSaveButton.ControlPermissions.SecurityGroup = "Sales"

            MainDeleteButton = New Button() With {
                .IsDataAction = True,
                .Caption = "&Delete",
                .Height = 29,
                .DefaultTabStop = False
            }
            MainDeleteButton.ControlPermissions.SecurityGroup = "Sales"

            ' TextBoxes

            BatchQtyTextBox = New MaskedNumericTextBox(Of Decimal) With {
                .Name = "BatchQtyTextBox",
                .MinValue = 0,
                .MaxValue = 100000000000D,
                .MaxLength = 28,
                .FormatString = "n0",
                .Height = 23
            }
            BatchQtyTextBox.ControlPermissions.SecurityGroup = "Sales"
            ' Every data control gets a DesignPermissionType, either ReadOnly or Hidden. This one
            ' is ReadOnly, like the other quantity and price inputs that have ranges.
            BatchQtyTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            BatchQtyTextBox_Label = New Label() With {
                .Caption = "Quantity (Cases):"
            }
            BatchQtyTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

            ' "c4" is the standard .NET currency format with four decimals, so 1.5 shows as
            ' "£1.5000" under en-GB. IsRequired matches the trailing asterisk in the caption.
            BrokingItemPriceTextBox = New MaskedNumericTextBox(Of Decimal) With {
                .Name = "BrokingItemPriceTextBox",
                .IsRequired = True,
                .MinValue = 0,
                .MaxValue = 1000000000000D,
                .MaxLength = 13,
                .FormatString = "c4",
                .Height = 23
            }
            BrokingItemPriceTextBox.ControlPermissions.SecurityGroup = "Sales"
            BrokingItemPriceTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            BrokingItemPriceTextBox_Label = New Label() With {
                .Caption = "Broking Item Price: *"
            }
            BrokingItemPriceTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

            ' No range, length limit or required flag is set. The value is shown as currency with
            ' two decimals, and the control is tagged Hidden.
            BrokingLinePriceTextBox = New MaskedNumericTextBox(Of Decimal) With {
                .Name = "BrokingLinePriceTextBox",
                .FormatString = "c2",
                .Height = 23
            }
            BrokingLinePriceTextBox.ControlPermissions.SecurityGroup = "Sales"
            BrokingLinePriceTextBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            BrokingLinePriceTextBox_Label = New Label() With {
                .Caption = "Broking Line Price:"
            }
            BrokingLinePriceTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

            ' Same range, length and "n0" format as the case quantity box, but without the
            ' required flag.
            ExtraQtyTextBox = New MaskedNumericTextBox(Of Decimal) With {
                .Name = "ExtraQtyTextBox",
                .MinValue = 0,
                .MaxValue = 100000000000D,
                .MaxLength = 28,
                .FormatString = "n0",
                .Height = 23
            }
            ExtraQtyTextBox.ControlPermissions.SecurityGroup = "Sales"
            ExtraQtyTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            ExtraQtyTextBox_Label = New Label() With {
                .Caption = "Extra Items:"
            }
            ExtraQtyTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

            ' Configured the same way as the broking line price box: two-decimal currency, no
            ' range, and tagged Hidden.
            ItemListPriceTextBox = New MaskedNumericTextBox(Of Decimal) With {
                .Name = "ItemListPriceTextBox",
                .FormatString = "c2",
                .Height = 23
            }
            ItemListPriceTextBox.ControlPermissions.SecurityGroup = "Sales"
            ItemListPriceTextBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            ItemListPriceTextBox_Label = New Label() With {
                .Caption = "List Price:"
            }
            ItemListPriceTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

            ' The caption describes commission excluding VAT, while the control name says item
            ' price; the code links the two only by this pairing. It shares the four-decimal
            ' currency format and range of the broking item price box.
            ItemPriceTextBox = New MaskedNumericTextBox(Of Decimal) With {
                .Name = "ItemPriceTextBox",
                .IsRequired = True,
                .MinValue = 0,
                .MaxValue = 1000000000000D,
                .MaxLength = 13,
                .FormatString = "c4",
                .Height = 23
            }
            ItemPriceTextBox.ControlPermissions.SecurityGroup = "Sales"
            ItemPriceTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            ItemPriceTextBox_Label = New Label() With {
                .Caption = "Commission Exc VAT: *"
            }
            ItemPriceTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

            ' Required, while the case quantity box is not. The captions "Quantity (Cases):" and
            ' "Or Quantity (Items): *" present the two as alternative ways to enter a quantity.
            ItemQtyTextBox = New MaskedNumericTextBox(Of Decimal) With {
                .Name = "ItemQtyTextBox",
                .IsRequired = True,
                .MinValue = 0,
                .MaxValue = 100000000000D,
                .MaxLength = 28,
                .FormatString = "n0",
                .Height = 23
            }
            ItemQtyTextBox.ControlPermissions.SecurityGroup = "Sales"
            ItemQtyTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            ItemQtyTextBox_Label = New Label() With {
                .Caption = "Or Quantity (Items): *"
            }
            ItemQtyTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

            ' Two-decimal currency with no range, tagged Hidden, matching the other line-price
            ' box.
            LinePriceTextBox = New MaskedNumericTextBox(Of Decimal) With {
                .Name = "LinePriceTextBox",
                .FormatString = "c2",
                .Height = 23
            }
            LinePriceTextBox.ControlPermissions.SecurityGroup = "Sales"
            LinePriceTextBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            LinePriceTextBox_Label = New Label() With {
                .Caption = "Commission Line Price Exc VAT:"
            }
            LinePriceTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

            ' Multi-line with a 250-character limit, but created with the same 23-pixel height as
            ' the single-line boxes.
            NotesTextBox = New NonMaskedTextBox() With {
                .Name = "NotesTextBox",
                .MaxLength = 250,
                .IsMultiLine = True,
                .Height = 23
            }
            NotesTextBox.ControlPermissions.SecurityGroup = "Sales"
            NotesTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            NotesTextBox_Label = New Label() With {
                .Caption = "Admin Note:"
            }
            NotesTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

            ' Uses Integer rather than Decimal, unlike the quantity inputs above, and has no range
            ' or length limit.
            StockQtyTextBox = New MaskedNumericTextBox(Of Integer) With {
                .Name = "StockQtyTextBox",
                .FormatString = "n0",
                .Height = 23
            }
            StockQtyTextBox.ControlPermissions.SecurityGroup = "Sales"
            StockQtyTextBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            StockQtyTextBox_Label = New Label() With {
                .Caption = "Current Stock:"
            }
            StockQtyTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

            ' Integer-typed like the stock box, with "n0" formatting, and tagged Hidden.
            TotalOutstandingQtyTextBox = New MaskedNumericTextBox(Of Integer) With {
                .Name = "TotalOutstandingQtyTextBox",
                .FormatString = "n0",
                .Height = 23
            }
            TotalOutstandingQtyTextBox.ControlPermissions.SecurityGroup = "Sales"
            TotalOutstandingQtyTextBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            TotalOutstandingQtyTextBox_Label = New Label() With {
                .Caption = "Pending Sales Qty:"
            }
            TotalOutstandingQtyTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

            ' A plain text box with no length limit or required flag, tagged Hidden.
            DispatchLocationNameTextBox = New NonMaskedTextBox() With {
                .Name = "DispatchLocationNameTextBox",
                .Height = 23
            }
            DispatchLocationNameTextBox.ControlPermissions.SecurityGroup = "Sales"
            DispatchLocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            DispatchLocationNameTextBox_Label = New Label() With {
                .Caption = "Pickup Depot:"
            }
            DispatchLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

            ' ComboBoxes

            ProductIDComboBox = New ComboBox() With {
                .Name = "ProductIDComboBox",
                .IsRequired = True,
                .Height = 23
            }
            ProductIDComboBox.ControlPermissions.SecurityGroup = "Sales"
            ProductIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            ProductIDComboBox_Label = New Label() With {
                .Caption = "Product: *"
            }
            ProductIDComboBox_Label.ControlPermissions.SecurityGroup = "Sales"

            ' Plain text with no length limit, tagged Hidden. Its caption label is the last
            ' control the constructor creates.
            SaleByUserDisplayNameTextBox = New NonMaskedTextBox() With {
                .Name = "SaleByUserDisplayNameTextBox",
                .Height = 23
            }
            SaleByUserDisplayNameTextBox.ControlPermissions.SecurityGroup = "Sales"
            SaleByUserDisplayNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            SaleByUserDisplayNameTextBox_Label = New Label() With {
                .Caption = "Sale By:"
            }
            SaleByUserDisplayNameTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
        End Sub

    End Class
End Namespace
