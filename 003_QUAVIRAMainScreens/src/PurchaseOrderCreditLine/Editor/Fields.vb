' Builds and holds every control and record value for the purchase order credit line editor
' screen. The constructor creates the header labels, the Close, Save and Delete buttons, and each
' input with its caption label. It tags each of them with the "Purchases" security group, except
' the Close button and the two header labels, and gives each input a design permission of Editable
' or Locked. Record values such as PurchaseOrderID and IsPending start as Nothing and are exposed,
' like the controls, as public properties for other code to lay out, fill and read.
Imports System.Linq.Expressions
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Business
Imports QUAVIRA.Models.PurchaseOrderCreditLine
Imports QUAVIRA.Models
Imports QUAVIRA.Code
Imports QUAVIRA.Main.Helpers


Namespace PurchaseOrderCreditLine.Editor
Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Configuration passed to the constructor; it is read-only, so it stays the same for the life
    ''' of this object.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Sub New(configuration As Configuration)
        _cfg = configuration

        ''This Screen Header Info
        HeaderPanelTitleLabel = New Label With {
            .Font = StyleHelper.GetFont(14, False, False),
            .ForeColor = Color.White,
            .Caption = "Credit Item"
        }

        ' No caption is set on the subtitle, so it is blank until something assigns one.
        HeaderPanelSubTitleLabel = New Label() With {
            .Font = StyleHelper.GetFont(12, False, False),
            .ForeColor = Color.Yellow
        }

        ' The Close button is named "CancelButton" and, unlike Save and Delete, is neither a data
        ' action nor tied to a security group.
        MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
        ' Save and Delete are data actions restricted to the Purchases group; all three buttons
        ' have DefaultTabStop turned off.
        MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        MainSaveButton.ControlPermissions.SecurityGroup = "Purchases"
        MainDeleteButton = New Button With {.IsDataAction = True, .Caption = "&Delete", .Height = 29, .DefaultTabStop = False}
        MainDeleteButton.ControlPermissions.SecurityGroup = "Purchases"

        ''add controls
        CreditTypeIDComboBox = New ComboBox() With {.Name = "CreditTypeIDComboBox", .IsRequired = True, .Height = 23}
        ' The combo box is required and Editable; its label's trailing asterisk follows the same
        ' pattern as the other required inputs.
        CreditTypeIDComboBox.ControlPermissions.SecurityGroup = "Purchases"
        CreditTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
        ' Exactly the four IsRequired inputs (Credit Type, Item Credit, Credit Qty, Line Credit)
        ' have captions ending in "*".
        CreditTypeIDComboBox_Label = New Label() With {.Caption = "Credit Type: *"}
        CreditTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Purchases"

        ' Notes allow up to 500 characters over several lines, yet start at the same 23-pixel
        ' height as the single-line boxes.
        NotesTextBox = New NonMaskedTextBox() With {.Name = "NotesTextBox", .MaxLength = 500, .IsMultiLine = True, .Height = 23}
        NotesTextBox.ControlPermissions.SecurityGroup = "Purchases"
        NotesTextBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
        NotesTextBox_Label = New Label() With {.Caption = "Notes:"}
        NotesTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"

        CurrencyCodeTextBox = New NonMaskedTextBox() With {.Name = "CurrencyCodeTextBox", .Height = 23}
        CurrencyCodeTextBox.ControlPermissions.SecurityGroup = "Purchases"
        ' Currency code, order date, supplier, order line selector and line summary all get
        ' PermissionType.Locked, while the credit inputs get Editable.
        CurrencyCodeTextBox.ControlPermissions.DesignPermissionType = PermissionType.Locked
        CurrencyCodeTextBox_Label = New Label() With {.Caption = "Currency Code:"}
        CurrencyCodeTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"

        ' Typed as Date? so the box can hold no date; the format gives a two-digit day,
        ' abbreviated month name and four-digit year.
        OrderDateTextBox = New MaskedDateTimeTextBox(Of Date?)() With {.Name = "OrderDateTextBox", .FormatString = "dd MMM yyyy", .Height = 23}
        OrderDateTextBox.ControlPermissions.SecurityGroup = "Purchases"
        OrderDateTextBox.ControlPermissions.DesignPermissionType = PermissionType.Locked
        OrderDateTextBox_Label = New Label() With {.Caption = "Order Date:"}
        OrderDateTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"

        SupplierNameTextBox = New NonMaskedTextBox() With {.Name = "SupplierNameTextBox", .Height = 23}
        SupplierNameTextBox.ControlPermissions.SecurityGroup = "Purchases"
        SupplierNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Locked
        SupplierNameTextBox_Label = New Label() With {.Caption = "Supplier:"}
        SupplierNameTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"

        ' The ">>" button is marked as a data action and sits beside a Locked selector text box;
        ' neither has a height set, unlike the other inputs.
        PurchaseOrderLineIDSelector_Button = New Button() With {.Caption = ">>", .IsDataAction = True}
        PurchaseOrderLineIDSelector_Button.ControlPermissions.SecurityGroup = "Purchases"
        PurchaseOrderLineIDSelector = New NonMaskedTextBox() With {.Name = "PurchaseOrderLineIDSelector"}
        PurchaseOrderLineIDSelector.ControlPermissions.SecurityGroup = "Purchases"
        PurchaseOrderLineIDSelector.ControlPermissions.DesignPermissionType = PermissionType.Locked
        PurchaseOrderLineIDSelector_Label = New Label() With {.Caption = "Related Order Line No:"}
        PurchaseOrderLineIDSelector_Label.ControlPermissions.SecurityGroup = "Purchases"

        ' Item credit accepts negatives down to -1,000,000,000,000 and up to the same positive
        ' value, shown with four decimals; for example 1234.5 displays as 1,234.5000 under a
        ' culture using comma grouping.
        CreditItemPriceTextBox = New MaskedNumericTextBox(Of Decimal)() With {.Name = "CreditItemPriceTextBox", .IsRequired = True, .MinValue = -1000000000000D, .MaxValue = 1000000000000D, .MaxLength = 13, .FormatString = "n4", .Height = 23}
        CreditItemPriceTextBox.ControlPermissions.SecurityGroup = "Purchases"
        CreditItemPriceTextBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
        CreditItemPriceTextBox_Label = New Label() With {.Caption = "Item Credit: *"}
        CreditItemPriceTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"

        ' Quantity cannot be negative (MinValue 0) and tops out at 100,000,000,000; the "n0"
        ' format shows whole numbers with grouping, so 2500 displays as 2,500.
        CreditItemQtyTextBox = New MaskedNumericTextBox(Of Decimal)() With {.Name = "CreditItemQtyTextBox", .IsRequired = True, .MinValue = 0D, .MaxValue = 100000000000D, .MaxLength = 28, .FormatString = "n0", .Height = 23}
        CreditItemQtyTextBox.ControlPermissions.SecurityGroup = "Purchases"
        CreditItemQtyTextBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
        CreditItemQtyTextBox_Label = New Label() With {.Caption = "Credit Qty (Items): *"}
        CreditItemQtyTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"

        ' Line credit uses the same signed range as item credit but shows two decimals, so 1234.5
        ' displays as 1,234.50.
        CreditLinePriceTextBox = New MaskedNumericTextBox(Of Decimal)() With {.Name = "CreditLinePriceTextBox", .IsRequired = True, .MinValue = -1000000000000D, .MaxValue = 1000000000000D, .MaxLength = 13, .FormatString = "n2", .Height = 23}
        CreditLinePriceTextBox.ControlPermissions.SecurityGroup = "Purchases"
        CreditLinePriceTextBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
        CreditLinePriceTextBox_Label = New Label() With {.Caption = "Line Credit: *"}
        CreditLinePriceTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"

        ' The line summary is Locked like the other order-derived display fields.
        OrderLineSummaryTextBox = New NonMaskedTextBox() With {.Name = "OrderLineSummaryTextBox", .Height = 23}
        OrderLineSummaryTextBox.ControlPermissions.SecurityGroup = "Purchases"
        OrderLineSummaryTextBox.ControlPermissions.DesignPermissionType = PermissionType.Locked
        OrderLineSummaryTextBox_Label = New Label() With {.Caption = "Line Summary:"}
        OrderLineSummaryTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"
    End Sub

    '' General to every Screen Components
    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    ''' <summary>
    ''' HeaderPanelUserInfoLabel is not created in the constructor, so it is Nothing until assigned;
    ''' the other two header labels are always built.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

    ''This Screen Header Info
    Public Property AppScreenID As Integer? = New Integer?(1015)
    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button
    Public Property MainDeleteButton As Button

    ''This Screen Record Info
    Public Property IsPending As Boolean? = Nothing
    Public Property PurchaseOrderCreditLineID As Integer? = Nothing
    Public Property PurchaseOrderID As Integer? = Nothing
    Public Property SubtitleText As String = Nothing
    Public Property IsConfirmed As Boolean? = Nothing
    Public Property StockTypeID As Integer? = Nothing
    Public Property SupplierID As Integer? = Nothing
    Public Property ProductID As Integer? = Nothing

    ''This Screen Controls
    Public Property CreditTypeIDComboBox_Label As Label
    Public Property CreditTypeIDComboBox As ComboBox
    Public Property NotesTextBox_Label As Label
    Public Property NotesTextBox As NonMaskedTextBox
    Public Property CurrencyCodeTextBox_Label As Label
    Public Property CurrencyCodeTextBox As NonMaskedTextBox
    Public Property OrderDateTextBox_Label As Label
    Public Property OrderDateTextBox As MaskedDateTimeTextBox(Of Date?)
    Public Property SupplierNameTextBox_Label As Label
    Public Property SupplierNameTextBox As NonMaskedTextBox
    Public Property PurchaseOrderLineIDSelector_Label As Label
    Public Property PurchaseOrderLineIDSelector As NonMaskedTextBox
    Public Property PurchaseOrderLineIDSelector_Button As Button
    ''' <summary>
    ''' Holds the selected order line's ID as a number, separate from the text shown in the
    ''' PurchaseOrderLineIDSelector box.
    ''' </summary>
    Public Property PurchaseOrderLineID As Integer?
    Public Property CreditItemPriceTextBox_Label As Label
    Public Property CreditItemPriceTextBox As MaskedNumericTextBox(Of Decimal)
    Public Property CreditItemQtyTextBox_Label As Label
    Public Property CreditItemQtyTextBox As MaskedNumericTextBox(Of Decimal)
    Public Property CreditLinePriceTextBox_Label As Label
    Public Property CreditLinePriceTextBox As MaskedNumericTextBox(Of Decimal)
    Public Property OrderLineSummaryTextBox_Label As Label
    Public Property OrderLineSummaryTextBox As NonMaskedTextBox
End Class
End Namespace
