' Builds the controls and holds the state values for an editor screen for a bonded sales order
' line. The constructor creates the header labels, the action buttons and each input control with
' its caption label. It sets display formats, numeric ranges, required flags and lengths, and puts
' most controls and labels in the "Sales" security group as read-write or read-only. The
' properties expose these controls and a set of nullable IDs and amounts for other code to lay
' out, fill and read. Apart from building the controls and storing the configuration, the class
' runs no logic of its own.
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Security

Namespace SalesOrderLine_Bonded.Editor
Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Set once by the constructor and read-only afterwards, so this instance keeps the same
    ''' configuration for its whole lifetime.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' The control properties have no initializers, so each is Nothing until the matching step
    ''' below runs. HeaderPanelUserInfoLabel is not assigned here and stays Nothing until other code
    ''' sets it.
    ''' </summary>
    Sub New(configuration As Configuration)
        _cfg = configuration

        ' The title has a fixed caption and gets GetFont(14, ...), while the subtitle below gets
        ' GetFont(12, ...), so the two header lines differ in size.
        HeaderPanelTitleLabel = New Label With {
            .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
            .ForeColor = Color.White,
            .Caption = "Sales Order Line (Bonded)"
        }

        ' The subtitle is created without a caption, so it stays blank until a caller sets one;
        ' nothing here copies SubtitleText into it.
        HeaderPanelSubTitleLabel = New Label With {
            .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
            .ForeColor = Color.Yellow
        }

        ' Close is the only main button without a security group, so the Sales permission settings
        ' never touch it. Save and Delete are both flagged IsDataAction and placed in Sales.
        MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close",
            .Height = 29, .DefaultTabStop = False
            }

        MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save",
            .Height = 29, .DefaultTabStop = False
            }
        MainSaveButton.ControlPermissions.SecurityGroup = "Sales"

        MainDeleteButton = New Button With {.IsDataAction = True, .Caption = "&Delete",
            .Height = 29, .DefaultTabStop = False
            }
        MainDeleteButton.ControlPermissions.SecurityGroup = "Sales"

        ' This button is 23 high to line up with the 23-high text boxes, while the main buttons
        ' are 29 high.
        Main_EditPurchaseOrderLine_RotationNoButton = New Button With {.Caption = ">>", .Name = "EditPurchaseOrderLine_RotationNo",
            .Height = 23, .IsDataAction = True
            }
        Main_EditPurchaseOrderLine_RotationNoButton.ControlPermissions.SecurityGroup = "Sales"

        ' Values run from 0 to 100,000,000,000 in a Decimal box, but "n0" shows no decimal places,
        ' so 12.5 would display as 13 under standard rounding.
        BatchQtyTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "BatchQtyTextBox", .MinValue = 0, .MaxValue = 100000000000,
            .MaxLength = 28, .FormatString = "n0", .Height = 23
            }
        BatchQtyTextBox.ControlPermissions.SecurityGroup = "Sales"
        BatchQtyTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
        BatchQtyTextBox_Label = New Label With {.Caption = "Quantity (Cases):"}
        BatchQtyTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

        ' This is the only Integer box. Its maximum of 2,000,000,000 stays under Int32.MaxValue
        ' (2,147,483,647), and its MaxLength of 10 matches the ten digits of that maximum. The "
        ' *" in the label matches IsRequired here, and the same pairing holds for item price, item
        ' quantity and product.
        BatchSizeTextBox = New MaskedNumericTextBox(Of Integer) With {.Name = "BatchSizeTextBox",
            .IsRequired = True, .MinValue = 0, .MaxValue = 2000000000, .MaxLength = 10, .FormatString = "n0", .Height = 23
            }
        BatchSizeTextBox.ControlPermissions.SecurityGroup = "Sales"
        BatchSizeTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
        BatchSizeTextBox_Label = New Label With {.Caption = "Case Size: *"}
        BatchSizeTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

        ' The delivery rotation box is editable and capped at 25 characters. The dispatch box
        ' below is read-only with no MaxLength. Both labels read "Rotation/Order No:", so only
        ' their placement tells them apart.
        DeliveryRotationNoTextBox = New NonMaskedTextBox With {.Name = "DeliveryRotationNoTextBox", .MaxLength = 25,
            .Height = 23
            }
        DeliveryRotationNoTextBox.ControlPermissions.SecurityGroup = "Sales"
        DeliveryRotationNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
        DeliveryRotationNoTextBox_Label = New Label With {.Caption = "Rotation/Order No:"}
        DeliveryRotationNoTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

        DispatchRotationNoTextBox = New NonMaskedTextBox With {.Name = "DispatchRotationNoTextBox",
            .Height = 23
            }
        DispatchRotationNoTextBox.ControlPermissions.SecurityGroup = "Sales"
        DispatchRotationNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        DispatchRotationNoTextBox_Label = New Label With {.Caption = "Rotation/Order No:"}
        DispatchRotationNoTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

        ' Same range, length and format as the batch quantity box, but not required.
        ExtraQtyTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "ExtraQtyTextBox", .MinValue = 0, .MaxValue = 100000000000,
            .MaxLength = 28, .FormatString = "n0", .Height = 23
            }
        ExtraQtyTextBox.ControlPermissions.SecurityGroup = "Sales"
        ExtraQtyTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
        ExtraQtyTextBox_Label = New Label With {.Caption = "Extra Items:"}
        ExtraQtyTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

        ' List price is read-only and sets no MinValue or MaxValue. "c2" shows it as currency with
        ' two decimals.
        ItemListPriceTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "ItemListPriceTextBox", .FormatString = "c2",
            .Height = 23
            }
        ItemListPriceTextBox.ControlPermissions.SecurityGroup = "Sales"
        ItemListPriceTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        ItemListPriceTextBox_Label = New Label With {.Caption = "List Price Exc VAT:"}
        ItemListPriceTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

        ' Item price uses "c4", so it shows four decimals where list and line price show two.
        ' MaxLength 13 equals the digit count of the 1,000,000,000,000 maximum.
        ItemPriceTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "ItemPriceTextBox",
            .IsRequired = True, .MinValue = 0, .MaxValue = 1000000000000, .MaxLength = 13, .FormatString = "c4", .Height = 23
            }
        ItemPriceTextBox.ControlPermissions.SecurityGroup = "Sales"
        ItemPriceTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
        ItemPriceTextBox_Label = New Label With {.Caption = "Item Price Exc VAT: *"}
        ItemPriceTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

        ' Item quantity is required, unlike the batch, extra and requested quantity boxes, which
        ' share its range and format.
        ItemQtyTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "ItemQtyTextBox",
            .IsRequired = True, .MinValue = 0, .MaxValue = 100000000000, .MaxLength = 28, .FormatString = "n0", .Height = 23
            }
        ItemQtyTextBox.ControlPermissions.SecurityGroup = "Sales"
        ItemQtyTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
        ItemQtyTextBox_Label = New Label With {.Caption = "Or Quantity (Items): *"}
        ItemQtyTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

        ' Line price is read-only and shown as two-decimal currency, like list price.
        LinePriceTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "LinePriceTextBox", .FormatString = "c2",
            .Height = 23
            }
        LinePriceTextBox.ControlPermissions.SecurityGroup = "Sales"
        LinePriceTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        LinePriceTextBox_Label = New Label With {.Caption = "Line Price Exc VAT:"}
        LinePriceTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

        ' The notes box is multi-line and limited to 250 characters, but it keeps the same
        ' 23-pixel height as the single-line boxes.
        NotesTextBox = New NonMaskedTextBox With {.Name = "NotesTextBox", .MaxLength = 250, .IsMultiLine = True,
            .Height = 23
            }
        NotesTextBox.ControlPermissions.SecurityGroup = "Sales"
        NotesTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
        NotesTextBox_Label = New Label With {.Caption = "Admin Note:"}
        NotesTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

        ' "n0" like the other quantity boxes, so 1234 shows as 1,234.
        RequestedQtyTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "RequestedQtyTextBox", .MinValue = 0, .MaxValue = 100000000000,
            .MaxLength = 28, .FormatString = "n0", .Height = 23
            }
        RequestedQtyTextBox.ControlPermissions.SecurityGroup = "Sales"
        RequestedQtyTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
        RequestedQtyTextBox_Label = New Label With {.Caption = "Requested Items:"}
        RequestedQtyTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

        DeliveryLocationNameTextBox = New NonMaskedTextBox With {.Name = "DeliveryLocationNameTextBox",
            .Height = 23
            }
        DeliveryLocationNameTextBox.ControlPermissions.SecurityGroup = "Sales"
        DeliveryLocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        DeliveryLocationNameTextBox_Label = New Label With {.Caption = "Delivery Depot:"}
        DeliveryLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

        ' This is the only numeric box that accepts negatives, from -100,000,000,000 up. Under the
        ' standard "p" format the value is multiplied by 100, so 0.05 displays as 5.0000 %.
        DiscPercentTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "DiscPercentTextBox", .MinValue = -100000000000, .MaxValue = 100000000000,
            .MaxLength = 28, .FormatString = "p4", .Height = 23
            }
        DiscPercentTextBox.ControlPermissions.SecurityGroup = "Sales"
        DiscPercentTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
        DiscPercentTextBox_Label = New Label With {.Caption = "Discount:"}
        DiscPercentTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

        DispatchLocationNameTextBox = New NonMaskedTextBox With {.Name = "DispatchLocationNameTextBox",
            .Height = 23
            }
        DispatchLocationNameTextBox.ControlPermissions.SecurityGroup = "Sales"
        DispatchLocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        DispatchLocationNameTextBox_Label = New Label With {.Caption = "Pickup Depot:"}
        DispatchLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

        ' The combo box is named by its full namespace because ComboBoxes is not among the
        ' imports.
        ProductIDComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "ProductIDComboBox",
            .IsRequired = True, .Height = 23}
        ProductIDComboBox.ControlPermissions.SecurityGroup = "Sales"
        ProductIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
        ProductIDComboBox_Label = New Label With {.Caption = "Product: *"}
        ProductIDComboBox_Label.ControlPermissions.SecurityGroup = "Sales"

        ' Sale-by is a read-only display box and sets no MaxLength.
        SaleByUserDisplayNameTextBox = New NonMaskedTextBox With {.Name = "SaleByUserDisplayNameTextBox",
            .Height = 23}
        SaleByUserDisplayNameTextBox.ControlPermissions.SecurityGroup = "Sales"
        SaleByUserDisplayNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        SaleByUserDisplayNameTextBox_Label = New Label With {.Caption = "Sale By:"}
        SaleByUserDisplayNameTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
    End Sub

    ''' <summary>
    ''' Only the three header labels implement IFields members. Every other property belongs to this
    ''' class alone.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel

    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
    ''' <summary>
    ''' The screen ID starts at 725 and is the only nullable value here that does not start as
    ''' Nothing.
    ''' </summary>
    Public Property AppScreenID As Integer? = 725

    Public Property MainSaveButton As Button

    Public Property MainCancelButton As Button


    Public Property MainDeleteButton As Button


    Public Property Main_EditPurchaseOrderLine_RotationNoButton As Button

    ''' <summary>
    ''' Nullable flags have three states: Nothing means no value has been assigned yet, which is
    ''' different from False.
    ''' </summary>
    Public Property IsCancelled As Boolean? = Nothing

    Public Property IsConfirmed As Boolean? = Nothing


    ''' <summary>
    ''' Margin, margin floor and cost price are held here but never calculated or checked against
    ''' the price boxes in this class.
    ''' </summary>
    Public Property MarginPercent As Decimal? = Nothing


    ''' <summary>
    ''' The related-record IDs stay Nothing until a caller assigns them, so reading code must allow
    ''' for a missing value.
    ''' </summary>
    Public Property RelatedPurchaseOrderLineID As Integer? = Nothing


    Public Property SalesOrderID As Integer? = Nothing


    Public Property SalesOrderLineID As Integer? = Nothing


    ''' <summary>
    ''' Holds text apart from HeaderPanelSubTitleLabel. Assigning it does not change that label's
    ''' caption.
    ''' </summary>
    Public Property SubtitleText As String = Nothing


    Public Property WooCommerceID As Integer? = Nothing


    ''' <summary>
    ''' Holds a dispatch location ID. The class itself does not fill DispatchLocationNameTextBox
    ''' from it.
    ''' </summary>
    Public Property DispatchLocationID As Integer? = Nothing

    Public Property MarginFloorPercent As Decimal? = Nothing

    Public Property ItemCostPrice As Decimal? = Nothing

    Public Property BatchQtyTextBox_Label As Label

    Public Property BatchQtyTextBox As MaskedNumericTextBox(Of Decimal)

    Public Property BatchSizeTextBox_Label As Label

    ''' <summary>
    ''' Typed as Integer, unlike the Decimal quantity boxes, which matches the whole-number case
    ''' size limit set in the constructor.
    ''' </summary>
    Public Property BatchSizeTextBox As MaskedNumericTextBox(Of Integer)

    Public Property DeliveryRotationNoTextBox_Label As Label

    Public Property DeliveryRotationNoTextBox As NonMaskedTextBox

    Public Property DispatchRotationNoTextBox_Label As Label

    Public Property DispatchRotationNoTextBox As NonMaskedTextBox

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

    Public Property RequestedQtyTextBox_Label As Label

    ''' <summary>
    ''' Shares its range, length and "n0" format with the other quantity boxes.
    ''' </summary>
    Public Property RequestedQtyTextBox As MaskedNumericTextBox(Of Decimal)

    Public Property DeliveryLocationNameTextBox_Label As Label

    Public Property DeliveryLocationNameTextBox As NonMaskedTextBox

    Public Property DiscPercentTextBox_Label As Label

    ''' <summary>
    ''' Read-write and allows negative values, unlike the other editable numeric boxes.
    ''' </summary>
    Public Property DiscPercentTextBox As MaskedNumericTextBox(Of Decimal)

    Public Property DispatchLocationNameTextBox_Label As Label

    Public Property DispatchLocationNameTextBox As NonMaskedTextBox

    Public Property ProductIDComboBox_Label As Label

    Public Property ProductIDComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox

    Public Property SaleByUserDisplayNameTextBox_Label As Label

    ''' <summary>
    ''' Read-only, like the two location name boxes and the dispatch rotation box.
    ''' </summary>
    Public Property SaleByUserDisplayNameTextBox As NonMaskedTextBox

End Class
End Namespace
