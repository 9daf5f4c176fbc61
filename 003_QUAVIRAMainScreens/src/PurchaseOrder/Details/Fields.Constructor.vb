' Builds every control the purchase order details screen uses, all inside one constructor, so the
' rest of the partial Fields class finds them ready. The steps run in a fixed order: header
' labels, the seven tab objects, then the action and layout buttons and the status filter. Next
' come the bound editors with their labels, then for each of five grids its column set followed by
' the grid built from that set's type, and last the tab strip that gathers the tabs. Nearly every
' control gets a security group, mostly "Purchases". Bound editors also get a design permission
' type, editable or read-only. The column sets are filled through their type names, so they belong
' to those types rather than to one Fields instance.
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Security
Imports Telerik.WinControls.UI
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Common.DAL.Silos

Namespace PurchaseOrder.Details
Partial Public Class Fields
    Implements CloudStreet.WinForms.Interfaces.IFields

    ''' <summary>
    ''' Builds the whole control set eagerly, so every control named in this constructor is assigned
    ''' before it returns. The configuration is kept only to hand to the tab strip's key handling at
    ''' the very end. The header also reads the signed-in user from WFSV, so a current user must
    ''' already be set before a Fields is constructed; otherwise the DisplayName and UserRole
    ''' lookups have no object to read from.
    ''' </summary>
    Sub New(ByVal configuration As CloudStreet.WinForms.Base.Configuration)
        ' This is stored first because the last step passes Me._cfg to UseCustomKeyHandlers. If
        ' this assignment moved below that call, the tab strip would receive the field's default
        ' value, which is Nothing for a reference type, instead of the configuration.
        _cfg = configuration

        'General
        HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, , ), .ForeColor = Color.White, .Caption = "Purchase Details"}
        ' Uses the same font helper as the title, at 12 points instead of 14, in yellow so it
        ' stands apart from the white title. No caption is set here, so the subtitle starts with
        ' no text until something assigns its Caption.
        HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12, , ), .ForeColor = Color.Yellow}
        ' The caption is built once from WFSV.CurrentUser as display name, a spaced hyphen, then
        ' role; for example a name "Buyer" with role "Manager" gives "Buyer - Manager". The result
        ' is a plain string, so a later change of current user does not change it. AutoSize is off
        ' so the label keeps the size it is given, and TopRight alignment places the text at the
        ' top right of that area.
        HeaderPanelUserInfoLabel = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = CloudStreet.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & CloudStreet.WinForms.Settings.WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}
        ' The Name "Main" matches the "Main" string passed to the tab strip with the tab list at
        ' the end of this constructor, so renaming this tab means changing that string as well.
        ' The "(F1)" in the caption is display text; this constructor binds no key to it directly.
        MainTab = New CloudStreet.WinForms.Layout.Tabs.Tab With {.Name = "Main", .Caption = "Purchase Details (F1)"}
        ' Every tab in this file uses the same "Purchases" security group, while the buttons
        ' further down use several different groups. A new tab added to this screen would normally
        ' follow the same line unless it needs other permissions.
        MainTab.ControlPermissions.SecurityGroup = "Purchases"

        'Main Tab
        MainCancelButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop=False}
        ' The Save button is marked IsDataAction and, on the next line, tagged with "Purchases".
        ' The paired Cancel button gets neither, so only Save is tied to a security group here.
        ' Both share height 29 and DefaultTabStop False with the other full-height buttons on the
        ' tabs.
        MainSaveButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop=False}
        ' Only the Save button of the main tab is placed under a group; nothing here gives the
        ' main tab's Cancel button a SecurityGroup or a design permission type.
        MainSaveButton.ControlPermissions.SecurityGroup = "Purchases"

        'Purchase Order Line Tab
        PurchaseOrderLineTab = New CloudStreet.WinForms.Layout.Tabs.Tab With {.Name = "PurchaseOrderLine", .Caption = "Purchase Order Lines (F3)"}
        PurchaseOrderLineTab.ControlPermissions.SecurityGroup = "Purchases"
        ' This reuses the Name "CancelButton", the same Name as the main tab's cancel button. Code
        ' that looks up a control by Name alone cannot tell the two apart; they are kept separate
        ' only by the fields that hold them.
        PurchaseOrderLineCancelButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
        ' Mirrors the main tab's Save button exactly: IsDataAction, height 29, no Name and
        ' DefaultTabStop False. The next line then gives it the "Purchases" group, just as on the
        ' main tab, so both tabs' Save buttons follow the same permission rule.
        PurchaseOrderLineSaveButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        PurchaseOrderLineSaveButton.ControlPermissions.SecurityGroup = "Purchases"

        'Delivery Order Line Tab
        DeliveryOrderLineTab = New CloudStreet.WinForms.Layout.Tabs.Tab With {.Name = "DeliveryOrderLine", .Caption = "Delivery Order Lines"}
        DeliveryOrderLineTab.ControlPermissions.SecurityGroup = "Purchases"

        'Purchase Order Line - Delivery Tab
        PurchaseOrderLine_DeliveryTab = New CloudStreet.WinForms.Layout.Tabs.Tab With {.Name = "PurchaseOrderLine_Delivery", .Caption = "Deliveries"}
        ' The Name "PurchaseOrderLine_Delivery" is also the prefix of the status filter combo box
        ' and the name stem of the per-line delivery grid below. Tab, filter and grid are tied
        ' together only by this naming, so renaming one means renaming the others to keep the
        ' pattern.
        PurchaseOrderLine_DeliveryTab.ControlPermissions.SecurityGroup = "Purchases"

        'Purchase Order Credit Line Tab
        PurchaseOrderCreditLineTab = New CloudStreet.WinForms.Layout.Tabs.Tab With {.Name = "PurchaseOrderCreditLine", .Caption = "Credit Requests (F4)"}
        ' The credit tab is the third tab with a function-key hint, F4. Its grid further down
        ' reads its columns from PurchaseOrderCreditLine.Fields rather than from a "_List" type as
        ' the line grids do.
        PurchaseOrderCreditLineTab.ControlPermissions.SecurityGroup = "Purchases"

        'Supplier Invoice Reconciliation Tab
        SupplierInvoiceReconciliationTab = New CloudStreet.WinForms.Layout.Tabs.Tab With {.Name = "SupplierInvoiceReconciliation", .Caption = "Supplier Invoices"}
        ' The supplier invoices tab sits in the same "Purchases" group. Its grid further down is
        ' keyed on the invoice ID rather than on a purchase order field, and it is the only grid
        ' in this file given no button column.
        SupplierInvoiceReconciliationTab.ControlPermissions.SecurityGroup = "Purchases"

        'Purchase Order Report Tab
        PurchaseOrderReportTab = New CloudStreet.WinForms.Layout.Tabs.Tab With {.Name = "PurchaseOrderReport", .Caption = "Purchase Order"}
        ' The report tab is the seventh and last tab passed to the tab strip. This constructor
        ' gives it only its tab object and security group; no grid, buttons or bound controls are
        ' created for it here.
        PurchaseOrderReportTab.ControlPermissions.SecurityGroup = "Purchases"

        'Fields Defined against AppScreenActions
        AddPurchaseOrderButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = "Add P&urchase (F2)", .Name = "AddPurchaseOrder", .Height = 29, .IsDataAction = True}
        AddPurchaseOrderButton.ControlPermissions.SecurityGroup = "Purchases"
        ' The ampersand in each caption sits before the letter used as its Alt-key mnemonic, in
        ' the usual WinForms way. Add Purchase takes Alt+U and Cancel Purchase takes Alt+A, which
        ' leaves Alt+C to the tab-level Cancel buttons and Alt+S to Save.
        CancelPurchaseOrderButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = "C&ancel Purchase (F6)", .Name = "CancelPurchaseOrder", .Height = 29, .IsDataAction = True}
        CancelPurchaseOrderButton.ControlPermissions.SecurityGroup = "Purchases"
        ' Pending is the only action button in this block whose caption has neither an ampersand
        ' nor a function-key hint, so it offers no keyboard shortcut in its text.
        PendingPurchaseOrderButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = "Pending", .Name = "PendingPurchaseOrder", .Height = 29, .IsDataAction = True}
        PendingPurchaseOrderButton.ControlPermissions.SecurityGroup = "Purchases"
        ' The first three action buttons set IsDataAction True, and the last two, Process and Mark
        ' as Delivered, set it False. Apart from their captions, that flag and the security group
        ' are the only properties in which these five buttons differ.
        EditPurchaseOrder_ProcessButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = "Pr&ocess Purchase", .Name = "EditPurchaseOrder_Process", .Height = 29, .IsDataAction = False}
        EditPurchaseOrder_ProcessButton.ControlPermissions.SecurityGroup = "Purchases"
        ' Mark as Delivered uses Alt+E as its mnemonic. Its Name carries the same
        ' "EditPurchaseOrder_" prefix as its field, as the Process button's does.
        EditPurchaseOrder_DeliveryCheckInButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = "Mark as D&elivered", .Name = "EditPurchaseOrder_DeliveryCheckIn", .Height = 29, .IsDataAction = False}
        ' This is the only action button tagged "Deliveries" instead of "Purchases", so its
        ' permission is governed by a different group from every other button in this block.
        EditPurchaseOrder_DeliveryCheckInButton.ControlPermissions.SecurityGroup = "Deliveries"

        'Fields Used On Custom Screen Layout
        Main_EditSalesOrderButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = ">>", .Name = "EditSalesOrder", .Height = 23, .IsDataAction = False}
        ' The sales-order jump button is the only control on this screen in the "Sales" group.
        Main_EditSalesOrderButton.ControlPermissions.SecurityGroup = "Sales"
        Main_EditPurchaseOrderButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = ">>", .Name = "EditPurchaseOrder", .Height = 23, .IsDataAction = False}
        Main_EditPurchaseOrderButton.ControlPermissions.SecurityGroup = "Purchases"
        ' The three jump buttons use three different groups: "Sales", "Purchases" and "Investment
        ' Stock". Each one's permissions can therefore differ from the others even though all
        ' three sit on the main tab and look alike.
        Main_EditBondedPickListButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = ">>", .Name = "EditBondedPickList", .Height = 23, .IsDataAction = False}
        Main_EditBondedPickListButton.ControlPermissions.SecurityGroup = "Investment Stock"
        ' The add-row buttons on the grid tabs set IsDataAction True, unlike the ">>" jump buttons
        ' above. This one uses Alt+R as its mnemonic.
        PurchaseOrderLine_AddPurchaseOrderLineButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = "Add Pu&rchase Order Line", .Name = "AddPurchaseOrderLine", .Height = 23, .IsDataAction = True}
        PurchaseOrderLine_AddPurchaseOrderLineButton.ControlPermissions.SecurityGroup = "Purchases"
        ' The delivery-line add button takes Alt+D. It is grouped under "Purchases", like the
        ' Delivery Order Lines tab it belongs to, not under "Deliveries".
        DeliveryOrderLine_AddDeliveryOrderLineButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = "A&dd Delivery Order Line", .Name = "AddDeliveryOrderLine", .Height = 23, .IsDataAction = True}
        DeliveryOrderLine_AddDeliveryOrderLineButton.ControlPermissions.SecurityGroup = "Purchases"
        ' "Add C&redit Item" also uses R as its mnemonic letter, the same as Add Purchase Order
        ' Line. The two sit on different tabs, which matters if they are ever placed together.
        PurchaseOrderCreditLine_AddPurchaseOrderCreditLineButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = "Add C&redit Item", .Name = "AddPurchaseOrderCreditLine", .Height = 23, .IsDataAction = True}
        PurchaseOrderCreditLine_AddPurchaseOrderCreditLineButton.ControlPermissions.SecurityGroup = "Purchases"

        'Filter Fields Used On Custom Screen Layout
        PurchaseOrderLine_Delivery_DeliveryStatusIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "PurchaseOrderLine_Delivery_DeliveryStatusIDFilterComboBox", .IsFilter = True, .Height = 23}
        PurchaseOrderLine_Delivery_DeliveryStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Edit
        PurchaseOrderLine_Delivery_DeliveryStatusIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Status:"}
        ' The filter pair is the only place a label gets a design permission type. The bound
        ' editors' labels below each get a "Purchases" group and no permission type.
        PurchaseOrderLine_Delivery_DeliveryStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Edit

        'Fields Autobound To Database Fields
        AdminNoteTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "AdminNoteTextBox", .MaxLength = 500, .IsMultiLine = True, .Height = 23}
        AdminNoteTextBox.ControlPermissions.SecurityGroup = "Purchases"
        AdminNoteTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Edit
        AdminNoteTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Admin Note:"}
        AdminNoteTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"
        ' The format gives a two-digit day, the abbreviated month name, a four-digit year and
        ' 24-hour hours and minutes. The type Date? can hold no value, so an absent confirmation
        ' date can be shown instead of being forced to a default date.
        ConfirmedDateTimeTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedDateTimeTextBox(Of Date?) With {.Name = "ConfirmedDateTimeTextBox", .FormatString = "dd MMM yyyy HH:mm", .Height = 23}
        ConfirmedDateTimeTextBox.ControlPermissions.SecurityGroup = "Purchases"
        ConfirmedDateTimeTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
        ConfirmedDateTimeTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Confirmed Date:"}
        ConfirmedDateTimeTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"
        ' Money fields use "n2": group separators and exactly two decimals, so 1234.5 shows as
        ' "1,234.50" and 0 as "0.00". Right alignment lines the amounts up by their last digit.
        CreditExcVATTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "CreditExcVATTextBox", .FormatString = "n2", .TextAlignment = HorizontalAlignment.Right, .Height = 23}
        CreditExcVATTextBox.ControlPermissions.SecurityGroup = "Purchases"
        CreditExcVATTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
        CreditExcVATTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Credit:"}
        CreditExcVATTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"
        CurrencyCodeTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "CurrencyCodeTextBox", .Height = 23}
        CurrencyCodeTextBox.ControlPermissions.SecurityGroup = "Purchases"
        ' PermissionType here is the short form, resolved through the
        ' CloudStreet.WinForms.Security import. It is the same enum that the neighbouring lines
        ' spell out in full.
        CurrencyCodeTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        CurrencyCodeTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Currency:"}
        CurrencyCodeTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"
        ' Delivery, Goods, Credit, Reds and the two exc-VAT totals all share the same Decimal
        ' type, "n2" format, right alignment and ReadOnly permission, so changing one money
        ' field's display usually means changing all six to stay consistent.
        DeliveryExcVATTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "DeliveryExcVATTextBox", .FormatString = "n2", .TextAlignment = HorizontalAlignment.Right, .Height = 23}
        DeliveryExcVATTextBox.ControlPermissions.SecurityGroup = "Purchases"
        DeliveryExcVATTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
        DeliveryExcVATTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Delivery:"}
        DeliveryExcVATTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"
        DeliveryLocationNameTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "DeliveryLocationNameTextBox", .Height = 23}
        DeliveryLocationNameTextBox.ControlPermissions.SecurityGroup = "Purchases"
        DeliveryLocationNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
        DeliveryLocationNameTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Delivery Depot:"}
        DeliveryLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"
        ' These are Integer boxes with "d0", which prints plain digits without separators: 12345
        ' shows as "12345", whereas "n0" would give "12,345". The related sales order number below
        ' uses the same type and format.
        DutyOnlyPurchaseOrderNoTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer) With {.Name = "DutyOnlyPurchaseOrderNoTextBox", .FormatString = "d0", .Height = 23}
        DutyOnlyPurchaseOrderNoTextBox.ControlPermissions.SecurityGroup = "Purchases"
        DutyOnlyPurchaseOrderNoTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
        DutyOnlyPurchaseOrderNoTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Related Duty Only PO No:"}
        DutyOnlyPurchaseOrderNoTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"
        ' This is the only ReadOnly bound control that is also IsRequired. The "g3" format keeps
        ' three significant digits, so a rate of 1.23456 displays as "1.23" and 0.87654 as
        ' "0.877"; the text shown is rounded, not the full rate.
        ExchangeRateTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "ExchangeRateTextBox", .IsRequired = True, .FormatString = "g3", .Height = 23}
        ExchangeRateTextBox.ControlPermissions.SecurityGroup = "Purchases"
        ExchangeRateTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
        ' The " *" in this caption marks the required field. Exactly two bound controls set
        ' IsRequired, this one and the scheduled delivery picker, and both captions end with the
        ' asterisk, so any change to IsRequired should be matched in the label.
        ExchangeRateTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Exchange Rate: *"}
        ExchangeRateTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"
        GoodsExcVATTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "GoodsExcVATTextBox", .FormatString = "n2", .TextAlignment = HorizontalAlignment.Right, .Height = 23}
        GoodsExcVATTextBox.ControlPermissions.SecurityGroup = "Purchases"
        GoodsExcVATTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
        GoodsExcVATTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Goods:"}
        GoodsExcVATTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"
        ' Uses the same nullable date type and day-month-year-time format as the confirmed and
        ' order dates, although its caption reads "Actual Delivery Date" rather than echoing the
        ' field name.
        LastDeliveryDateTimeTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedDateTimeTextBox(Of Date?) With {.Name = "LastDeliveryDateTimeTextBox", .FormatString = "dd MMM yyyy HH:mm", .Height = 23}
        LastDeliveryDateTimeTextBox.ControlPermissions.SecurityGroup = "Purchases"
        LastDeliveryDateTimeTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
        LastDeliveryDateTimeTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Actual Delivery Date:"}
        LastDeliveryDateTimeTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"
        ' Third of the three Date? boxes with time shown. All three are ReadOnly, so only the
        ' scheduled delivery picker lets a user enter a date on this screen.
        OrderDateTimeTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedDateTimeTextBox(Of Date?) With {.Name = "OrderDateTimeTextBox", .FormatString = "dd MMM yyyy HH:mm", .Height = 23}
        OrderDateTimeTextBox.ControlPermissions.SecurityGroup = "Purchases"
        OrderDateTimeTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
        OrderDateTimeTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Purchase Order Date:"}
        OrderDateTimeTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"
        ' Only the status name is bound here as read-only text. No status ID control exists on the
        ' main tab, unlike the per-line delivery grid, which carries both an ID and a name.
        OrderStatusNameTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "OrderStatusNameTextBox", .Height = 23}
        OrderStatusNameTextBox.ControlPermissions.SecurityGroup = "Purchases"
        OrderStatusNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
        OrderStatusNameTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Order Status:"}
        OrderStatusNameTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"
        PurchaseByUserInitialsTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "PurchaseByUserInitialsTextBox", .Height = 23}
        PurchaseByUserInitialsTextBox.ControlPermissions.SecurityGroup = "Purchases"
        PurchaseByUserInitialsTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
        PurchaseByUserInitialsTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Purchase By:"}
        PurchaseByUserInitialsTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"
        ' The purchase order number is a plain text box, unlike the duty-only and related sales
        ' order numbers, which are Integer boxes. It is shown as whatever text it holds, with no
        ' numeric formatting applied.
        PurchaseOrderNoTextTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "PurchaseOrderNoTextTextBox", .Height = 23}
        PurchaseOrderNoTextTextBox.ControlPermissions.SecurityGroup = "Purchases"
        PurchaseOrderNoTextTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
        PurchaseOrderNoTextTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Purchase Order No:"}
        PurchaseOrderNoTextTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"
        RedsExcVATTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "RedsExcVATTextBox", .FormatString = "n2", .TextAlignment = HorizontalAlignment.Right, .Height = 23}
        RedsExcVATTextBox.ControlPermissions.SecurityGroup = "Purchases"
        RedsExcVATTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
        RedsExcVATTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Reds:"}
        RedsExcVATTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"
        ' This pick list reference is plain read-only text, and its ">>" jump button was created
        ' earlier under the "Investment Stock" group, while this text box and its label sit under
        ' "Purchases".
        RelatedBondedPickListRefTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "RelatedBondedPickListRefTextBox", .Height = 23}
        RelatedBondedPickListRefTextBox.ControlPermissions.SecurityGroup = "Purchases"
        RelatedBondedPickListRefTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
        RelatedBondedPickListRefTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Related Pick List Ref:"}
        RelatedBondedPickListRefTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"
        ' Pairs with the ">>" sales-order jump button. The number is shown under "Purchases" here,
        ' even though that button is in the "Sales" group.
        RelatedSalesOrderNoTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer) With {.Name = "RelatedSalesOrderNoTextBox", .FormatString = "d0", .Height = 23}
        RelatedSalesOrderNoTextBox.ControlPermissions.SecurityGroup = "Purchases"
        RelatedSalesOrderNoTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
        RelatedSalesOrderNoTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Related Sales Order No:"}
        RelatedSalesOrderNoTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"
        ' This is the only bound DatePicker and one of the three editable bound controls. It is a
        ' required date-only value shown as "dd/MM/yyyy", without the time that the other date
        ' boxes display. Its MinValue and MaxValue strings both use "01" for day and month, so
        ' they read the same whether parsed day-first or month-first.
        ScheduledDeliveryDateDatePicker = New CloudStreet.WinForms.Controls.DateTimePickers.DatePicker() With {.Name = "ScheduledDeliveryDateDatePicker", .IsRequired = True, .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .FormatString = "dd/MM/yyyy", .Height = 23}
        ScheduledDeliveryDateDatePicker.ControlPermissions.SecurityGroup = "Purchases"
        ScheduledDeliveryDateDatePicker.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Edit
        ScheduledDeliveryDateDatePicker_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Scheduled Delivery: *"}
        ScheduledDeliveryDateDatePicker_Label.ControlPermissions.SecurityGroup = "Purchases"
        ' Stock type, supplier name, delivery depot, currency and purchaser initials are all plain
        ' read-only text boxes with no length or format settings, since they only display text.
        StockTypeNameTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "StockTypeNameTextBox", .Height = 23}
        StockTypeNameTextBox.ControlPermissions.SecurityGroup = "Purchases"
        StockTypeNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
        StockTypeNameTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Stock Type:"}
        StockTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"
        SupplierNameTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "SupplierNameTextBox", .Height = 23}
        SupplierNameTextBox.ControlPermissions.SecurityGroup = "Purchases"
        SupplierNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
        SupplierNameTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Supplier:"}
        SupplierNameTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"
        ' Same 500-character limit and multi-line flag as the admin note. Together they are the
        ' only free-text inputs on the main tab, and both are Edit.
        SupplierNoteTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "SupplierNoteTextBox", .MaxLength = 500, .IsMultiLine = True, .Height = 23}
        SupplierNoteTextBox.ControlPermissions.SecurityGroup = "Purchases"
        SupplierNoteTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Edit
        SupplierNoteTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Supplier Note:"}
        SupplierNoteTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"
        ' The case totals use "n0" and the volume and weight totals "n2", as on the sales order.
        TotalCaseEquivalentsTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "TotalCaseEquivalentsTextBox", .FormatString = "n0", .TextAlignment = HorizontalAlignment.Right, .Height = 23}
        TotalCaseEquivalentsTextBox.ControlPermissions.SecurityGroup = "Purchases"
        TotalCaseEquivalentsTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
        ' The caption reads "Equivalent 9L Cases".
        TotalCaseEquivalentsTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Equivalent 9L Cases:"}
        TotalCaseEquivalentsTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"
        ' With "n0" a Decimal count is rounded to a whole number with separators, so 1234.4 shows
        ' as "1,234". Any fractional cases are therefore hidden in this box.
        TotalCasesTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "TotalCasesTextBox", .FormatString = "n0", .TextAlignment = HorizontalAlignment.Right, .Height = 23}
        TotalCasesTextBox.ControlPermissions.SecurityGroup = "Purchases"
        TotalCasesTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
        TotalCasesTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "No of Cases:"}
        TotalCasesTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"
        ' Total and Total Inc Credit are separate read-only boxes, both "n2". This constructor
        ' does not compute either value; each only shows what is bound to it.
        TotalExcVATTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "TotalExcVATTextBox", .FormatString = "n2", .TextAlignment = HorizontalAlignment.Right, .Height = 23}
        TotalExcVATTextBox.ControlPermissions.SecurityGroup = "Purchases"
        TotalExcVATTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
        TotalExcVATTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Total:"}
        TotalExcVATTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"
        TotalIncCreditExcVATTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "TotalIncCreditExcVATTextBox", .FormatString = "n2", .TextAlignment = HorizontalAlignment.Right, .Height = 23}
        TotalIncCreditExcVATTextBox.ControlPermissions.SecurityGroup = "Purchases"
        TotalIncCreditExcVATTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
        TotalIncCreditExcVATTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Total Inc Credit:"}
        TotalIncCreditExcVATTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"
        TotalVolumeTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "TotalVolumeTextBox", .FormatString = "n2", .TextAlignment = HorizontalAlignment.Right, .Height = 23}
        TotalVolumeTextBox.ControlPermissions.SecurityGroup = "Purchases"
        TotalVolumeTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
        ' The volume in litres uses "n2", so 1500 shows as "1,500.00".
        TotalVolumeTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Volume (L):"}
        TotalVolumeTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"
        TotalWeightTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "TotalWeightTextBox", .FormatString = "n2", .TextAlignment = HorizontalAlignment.Right, .Height = 23}
        TotalWeightTextBox.ControlPermissions.SecurityGroup = "Purchases"
        TotalWeightTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
        ' "n2" shows the weight to two decimals. For example, 1234 kg shows as "1,234.00".
        TotalWeightTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Approx Weight (KG):"}
        TotalWeightTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"

        ' Each of the five grids begins with the same six bookkeeping columns in the same order,
        ' all text and all Hide. Only the error-button column differs, passing 21 and pinning
        ' Left. Their names are literal strings rather than field constants, so the same names
        ' recur in every grid. Because they are set through the type name, they belong to the
        ' column-set type, and a second Fields construction replaces them.
        PurchaseOrderLineGrid_Columns.COLUMN_ISVALID = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", CloudStreet.WinForms.Controls.Grids.ColumnType.text, , , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hide)
        PurchaseOrderLineGrid_Columns.COLUMN_HASCHANGED = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", CloudStreet.WinForms.Controls.Grids.ColumnType.text, , , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hide)
        PurchaseOrderLineGrid_Columns.COLUMN_ISDELETED = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", CloudStreet.WinForms.Controls.Grids.ColumnType.text, , , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hide)
        PurchaseOrderLineGrid_Columns.COLUMN_ERRORFLAG = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", CloudStreet.WinForms.Controls.Grids.ColumnType.text, , , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hide)
        PurchaseOrderLineGrid_Columns.COLUMN_ERRORBUTTON = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", CloudStreet.WinForms.Controls.Grids.ColumnType.text, , 21, PinnedColumnPosition.Left, CloudStreet.WinForms.Security.PermissionType.Hide)
        PurchaseOrderLineGrid_Columns.COLUMN_ERRORTEXT = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", CloudStreet.WinForms.Controls.Grids.ColumnType.text, , , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hide)

        ' Data columns take their names from PurchaseOrderLine_List.Fields constants, so a renamed
        ' data field changes here automatically. The three ID columns are numeric and hidden:
        ' present in the column set, but not displayed.
        PurchaseOrderLineGrid_Columns.PurchaseOrderID = New CloudStreet.WinForms.Controls.Grids.GridColumn(PurchaseOrderLine_List.Fields.PURCHASEORDERID, CloudStreet.WinForms.Controls.Grids.ColumnType.numeric, , , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hide)
        PurchaseOrderLineGrid_Columns.PurchaseOrderLineID = New CloudStreet.WinForms.Controls.Grids.GridColumn(PurchaseOrderLine_List.Fields.PURCHASEORDERLINEID, CloudStreet.WinForms.Controls.Grids.ColumnType.numeric, , , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hide)
        PurchaseOrderLineGrid_Columns.TrafficLightID = New CloudStreet.WinForms.Controls.Grids.GridColumn(PurchaseOrderLine_List.Fields.TRAFFICLIGHTID, CloudStreet.WinForms.Controls.Grids.ColumnType.numeric, , , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hide)
        ' Visible text columns share one argument shape: a caption, ReadOnly permission, a number
        ' further along (21 here, 156 for the product) and the "Purchases" group. Copy that shape
        ' when adding a text column so the arguments stay in their positions.
        PurchaseOrderLineGrid_Columns.PurchaseOrderLineNoText = New CloudStreet.WinForms.Controls.Grids.GridColumn(PurchaseOrderLine_List.Fields.PURCHASEORDERLINENOTEXT, CloudStreet.WinForms.Controls.Grids.ColumnType.text, "Line No", , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, , , , , 21, , , "Purchases")
        PurchaseOrderLineGrid_Columns.StockTypeName = New CloudStreet.WinForms.Controls.Grids.GridColumn(PurchaseOrderLine_List.Fields.STOCKTYPENAME, CloudStreet.WinForms.Controls.Grids.ColumnType.text, "Stock Type", , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, , , , , 25, , , "Purchases")
        PurchaseOrderLineGrid_Columns.DeliveryLocationName = New CloudStreet.WinForms.Controls.Grids.GridColumn(PurchaseOrderLine_List.Fields.DELIVERYLOCATIONNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.text, "Delivery Depot", , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, , , , , 50, , , "Purchases")
        PurchaseOrderLineGrid_Columns.ProductFullName = New CloudStreet.WinForms.Controls.Grids.GridColumn(PurchaseOrderLine_List.Fields.PRODUCTFULLNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.text, "Product", , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, , , , , 156, , , "Purchases")
        PurchaseOrderLineGrid_Columns.SupplierQuoteName = New CloudStreet.WinForms.Controls.Grids.GridColumn(PurchaseOrderLine_List.Fields.SUPPLIERQUOTENAME, CloudStreet.WinForms.Controls.Grids.ColumnType.text, "Supplier Quote", , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, , , , , 25, , , "Purchases")
        ' Case Size is numeric with "n0" in both format positions, so 1200 shows as "1,200". It
        ' has no summary type, since adding case sizes across lines gives no order total.
        PurchaseOrderLineGrid_Columns.BatchSize = New CloudStreet.WinForms.Controls.Grids.GridColumn(PurchaseOrderLine_List.Fields.BATCHSIZE, CloudStreet.WinForms.Controls.Grids.ColumnType.numeric, "Case Size", 60, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, , , , , , , , "Purchases", , , , , ContentAlignment.MiddleRight, , , , "n0", "n0")
        ' Currency code has an empty caption and right alignment. Unlike the other grids, which
        ' caption their currency columns "Currency", this grid's header cell for it is blank.
        PurchaseOrderLineGrid_Columns.CurrencyCode = New CloudStreet.WinForms.Controls.Grids.GridColumn(PurchaseOrderLine_List.Fields.CURRENCYCODE, CloudStreet.WinForms.Controls.Grids.ColumnType.text, "", , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, , , , , 3, , , "Purchases", , , , , ContentAlignment.MiddleRight)
        ' The custom format always shows four decimals with group separators, so 12.5 shows as
        ' "12.5000" and 1234.56789 as "1,234.5679". The second format is "n4", which gives the
        ' same digits. No sum is set, because per-case prices do not add up to anything
        ' meaningful.
        PurchaseOrderLineGrid_Columns.BatchPrice = New CloudStreet.WinForms.Controls.Grids.GridColumn(PurchaseOrderLine_List.Fields.BATCHPRICE, CloudStreet.WinForms.Controls.Grids.ColumnType.numeric, "Case Price", 90, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, , , , , , , , "Purchases", , , , , ContentAlignment.MiddleRight, , , , "#####,###,###,###,##0.0000", "n4")
        ' Case Qty is summed, and the summary gets its own format ending "0.###": up to three
        ' decimals, with trailing zeros dropped. A total of 24 shows as "24", 2.5 as "2.5" and
        ' 1.23456 as "1.235". The "0" before the point keeps 0.5 from showing as ".5".
        PurchaseOrderLineGrid_Columns.BatchQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(PurchaseOrderLine_List.Fields.BATCHQTY, CloudStreet.WinForms.Controls.Grids.ColumnType.numeric, "Case Qty", 90, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, , , , , , , , "Purchases", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.sum, "#####,###,###,###,##0.###", , , ContentAlignment.MiddleRight, , , , "#####,###,###,###,##0.###", "g3")
        ' Extra Qty follows Case Qty exactly: summed, with the same three-decimal formats and
        ' "g3". These two quantity columns are the only ones in this grid given a footer total
        ' besides the line price.
        PurchaseOrderLineGrid_Columns.ExtraQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(PurchaseOrderLine_List.Fields.EXTRAQTY, CloudStreet.WinForms.Controls.Grids.ColumnType.numeric, "Extra Qty", 90, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, , , , , , , , "Purchases", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.sum, "#####,###,###,###,##0.###", , , ContentAlignment.MiddleRight, , , , "#####,###,###,###,##0.###", "g3")
        ' Line Price is summed with a fixed two-decimal format, so a footer total of 1234.5 shows
        ' as "1,234.50". The zero placeholders make an empty or zero total show as "0.00" rather
        ' than blank.
        PurchaseOrderLineGrid_Columns.LinePrice = New CloudStreet.WinForms.Controls.Grids.GridColumn(PurchaseOrderLine_List.Fields.LINEPRICE, CloudStreet.WinForms.Controls.Grids.ColumnType.numeric, "Line Price", 90, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, , , , , , , , "Purchases", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.sum, "#####,###,###,###,##0.00", , , ContentAlignment.MiddleRight, , , , "#####,###,###,###,##0.00", "n2")
        PurchaseOrderLineGrid_Columns.ShortNotes = New CloudStreet.WinForms.Controls.Grids.GridColumn(PurchaseOrderLine_List.Fields.SHORTNOTES, CloudStreet.WinForms.Controls.Grids.ColumnType.text, "Notes", , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, , , , , 103, , , "Purchases")

        ' Row buttons are button-type columns pinned Right with Edit permission. The edit column
        ' passes True, False, False, False and the delete column passes False, True, False, False,
        ' so the first two flags are swapped between them. This is the only grid in the file that
        ' gets a delete column.
        PurchaseOrderLineGrid_Columns.EditPurchaseOrderLineButton = New CloudStreet.WinForms.Controls.Grids.GridColumn("PURCHASEORDERLINEGRID_EDITPURCHASEORDERLINEBUTTON", CloudStreet.WinForms.Controls.Grids.ColumnType.button, ">>", 29, PinnedColumnPosition.Right, CloudStreet.WinForms.Security.PermissionType.Edit, True, False, False, False, , , , "Purchases")
        PurchaseOrderLineGrid_Columns.DeleteButton = New CloudStreet.WinForms.Controls.Grids.GridColumn("PURCHASEORDERLINEGRID_DELETEBUTTON", CloudStreet.WinForms.Controls.Grids.ColumnType.button, "X", 22, PinnedColumnPosition.Right, CloudStreet.WinForms.Security.PermissionType.Edit, False, True, False, False, , , , "Purchases")

        ' The grid receives the column set as a Type, plus the PURCHASEORDERLINEID constant, the
        ' same field as the hidden ID column above. Every column field is assigned before this
        ' line; a column assigned after it would not yet exist when the grid is constructed. The
        ' four flags here are False, False, True, False.
        PurchaseOrderLineGrid = New CloudStreet.WinForms.Controls.Grids.Grid("PurchaseOrderLineGrid", GetType(PurchaseOrderLineGrid_Columns), PurchaseOrderLine_List.Fields.PURCHASEORDERLINEID, CloudStreet.WinForms.Security.PermissionType.Edit, False, False, True, False, , , "Purchases")

        ' The delivery order line grid repeats the same six hidden bookkeeping columns in the same
        ' order and with the same settings as the other grids.
        DeliveryOrderLineGrid_Columns.COLUMN_ISVALID = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", CloudStreet.WinForms.Controls.Grids.ColumnType.text, , , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hide)
        DeliveryOrderLineGrid_Columns.COLUMN_HASCHANGED = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", CloudStreet.WinForms.Controls.Grids.ColumnType.text, , , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hide)
        DeliveryOrderLineGrid_Columns.COLUMN_ISDELETED = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", CloudStreet.WinForms.Controls.Grids.ColumnType.text, , , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hide)
        DeliveryOrderLineGrid_Columns.COLUMN_ERRORFLAG = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", CloudStreet.WinForms.Controls.Grids.ColumnType.text, , , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hide)
        DeliveryOrderLineGrid_Columns.COLUMN_ERRORBUTTON = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", CloudStreet.WinForms.Controls.Grids.ColumnType.text, , 21, PinnedColumnPosition.Left, CloudStreet.WinForms.Security.PermissionType.Hide)
        DeliveryOrderLineGrid_Columns.COLUMN_ERRORTEXT = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", CloudStreet.WinForms.Controls.Grids.ColumnType.text, , , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hide)

        ' These constants are fully qualified with QUAVIRA.Common.DAL.Silos even though that
        ' namespace is imported at the top, so both spellings resolve to the same
        ' DeliveryOrderLine_List.Fields members.
        DeliveryOrderLineGrid_Columns.DeliveryOrderLineID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.DeliveryOrderLine_List.Fields.DELIVERYORDERLINEID, CloudStreet.WinForms.Controls.Grids.ColumnType.numeric, , , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hide)
        DeliveryOrderLineGrid_Columns.PurchaseOrderID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.DeliveryOrderLine_List.Fields.PURCHASEORDERID, CloudStreet.WinForms.Controls.Grids.ColumnType.numeric, , , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hide)
        ' Collection Date uses "dd MMM yyyy" in both format positions: day, abbreviated month and
        ' year with no time, centred. The column type is text, not numeric, like the supplier
        ' invoice date.
        DeliveryOrderLineGrid_Columns.CollectionDate = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.DeliveryOrderLine_List.Fields.COLLECTIONDATE, CloudStreet.WinForms.Controls.Grids.ColumnType.text, "Collection Date", 90, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, , , , , , , , "Purchases", , , , , ContentAlignment.MiddleCenter, , , , "dd MMM yyyy", "dd MMM yyyy")
        DeliveryOrderLineGrid_Columns.DeliveryServiceLevelName = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.DeliveryOrderLine_List.Fields.DELIVERYSERVICELEVELNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.text, "Service Level", , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, , , , , 25, , , "Purchases")
        DeliveryOrderLineGrid_Columns.ShortCollectionLocation = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.DeliveryOrderLine_List.Fields.SHORTCOLLECTIONLOCATION, CloudStreet.WinForms.Controls.Grids.ColumnType.text, "Collection Location", , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, , , , , 200, , , "Purchases")
        DeliveryOrderLineGrid_Columns.ShortDeliveryLocation = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.DeliveryOrderLine_List.Fields.SHORTDELIVERYLOCATION, CloudStreet.WinForms.Controls.Grids.ColumnType.text, "Delivery Location", , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, , , , , 200, , , "Purchases")
        DeliveryOrderLineGrid_Columns.PurchaseOrderNoText = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.DeliveryOrderLine_List.Fields.PURCHASEORDERNOTEXT, CloudStreet.WinForms.Controls.Grids.ColumnType.text, "Related PO No", , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, , , , , 5, , , "Purchases")
        ' The related purchase quantity uses the three-decimal quantity format but carries no sum,
        ' unlike the cost columns next to it.
        DeliveryOrderLineGrid_Columns.TotalItemQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.DeliveryOrderLine_List.Fields.TOTALITEMQTY, CloudStreet.WinForms.Controls.Grids.ColumnType.numeric, "Related Purchase Qty", 90, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, , , , , , , , "Purchases", , , , , ContentAlignment.MiddleRight, , , , "#####,###,###,###,##0.###", "g3")
        DeliveryOrderLineGrid_Columns.CurrencyCode = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.DeliveryOrderLine_List.Fields.CURRENCYCODE, CloudStreet.WinForms.Controls.Grids.ColumnType.text, "Currency", , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, , , , , 3, , , "Purchases")
        ' Delivery Cost and Reds Cost are the two summed columns in this grid, both with fixed two
        ' decimals, so their footers give totals of delivery and reds charges across the listed
        ' lines.
        DeliveryOrderLineGrid_Columns.LinePrice = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.DeliveryOrderLine_List.Fields.LINEPRICE, CloudStreet.WinForms.Controls.Grids.ColumnType.numeric, "Delivery Cost", 90, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, , , , , , , , "Purchases", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.sum, "#####,###,###,###,##0.00", , , ContentAlignment.MiddleRight, , , , "#####,###,###,###,##0.00", "n2")
        DeliveryOrderLineGrid_Columns.RedsExcVAT = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.DeliveryOrderLine_List.Fields.REDSEXCVAT, CloudStreet.WinForms.Controls.Grids.ColumnType.numeric, "Reds Cost", 90, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, , , , , , , , "Purchases", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.sum, "#####,###,###,###,##0.00", , , ContentAlignment.MiddleRight, , , , "#####,###,###,###,##0.00", "n2")
        ' Per-item costs show four decimals, such as "0.1250", and are not summed. The vbCrLf in
        ' each caption splits the header over two lines, "Item" above the cost name.
        DeliveryOrderLineGrid_Columns.ItemDeliveryCost = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.DeliveryOrderLine_List.Fields.ITEMDELIVERYCOST, CloudStreet.WinForms.Controls.Grids.ColumnType.numeric, "Item" & vbCrLf & "Delivery Cost", 90, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, , , , , , , , "Purchases", , , , , ContentAlignment.MiddleRight, , , , "#####,###,###,###,##0.0000", "n4")
        DeliveryOrderLineGrid_Columns.ItemRedsCost = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.DeliveryOrderLine_List.Fields.ITEMREDSCOST, CloudStreet.WinForms.Controls.Grids.ColumnType.numeric, "Item" & vbCrLf & "Reds Cost", 90, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, , , , , , , , "Purchases", , , , , ContentAlignment.MiddleRight, , , , "#####,###,###,###,##0.0000", "n4")

        ' Only the first flag, True, is passed here; the rest are left to the GridColumn's
        ' optional parameter defaults. The same short form is used for the credit-line edit
        ' button.
        DeliveryOrderLineGrid_Columns.EditDeliveryOrderLineButton = New CloudStreet.WinForms.Controls.Grids.GridColumn("DELIVERYORDERLINEGRID_EDITDELIVERYORDERLINEBUTTON", CloudStreet.WinForms.Controls.Grids.ColumnType.button, ">>", 29, PinnedColumnPosition.Right, CloudStreet.WinForms.Security.PermissionType.Edit, True, , , , , , , "Purchases")

        ' All the grid's boolean arguments are omitted, so this grid takes the Grid constructor's
        ' defaults, as do the credit and supplier invoice grids.
        DeliveryOrderLineGrid = New CloudStreet.WinForms.Controls.Grids.Grid("DeliveryOrderLineGrid", GetType(DeliveryOrderLineGrid_Columns), QUAVIRA.Common.DAL.Silos.DeliveryOrderLine_List.Fields.DELIVERYORDERLINEID, CloudStreet.WinForms.Security.PermissionType.Edit, , , , , , , "Purchases")

        ' The per-line deliveries grid starts with the same six hidden bookkeeping columns in the
        ' same order as the other grids.
        PurchaseOrderLine_DeliveryGrid_Columns.COLUMN_ISVALID = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", CloudStreet.WinForms.Controls.Grids.ColumnType.text, , , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hide)
        PurchaseOrderLine_DeliveryGrid_Columns.COLUMN_HASCHANGED = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", CloudStreet.WinForms.Controls.Grids.ColumnType.text, , , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hide)
        PurchaseOrderLine_DeliveryGrid_Columns.COLUMN_ISDELETED = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", CloudStreet.WinForms.Controls.Grids.ColumnType.text, , , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hide)
        PurchaseOrderLine_DeliveryGrid_Columns.COLUMN_ERRORFLAG = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", CloudStreet.WinForms.Controls.Grids.ColumnType.text, , , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hide)
        PurchaseOrderLine_DeliveryGrid_Columns.COLUMN_ERRORBUTTON = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", CloudStreet.WinForms.Controls.Grids.ColumnType.text, , 21, PinnedColumnPosition.Left, CloudStreet.WinForms.Security.PermissionType.Hide)
        PurchaseOrderLine_DeliveryGrid_Columns.COLUMN_ERRORTEXT = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", CloudStreet.WinForms.Controls.Grids.ColumnType.text, , , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hide)

        ' DeliveryStatusID is hidden, and DeliveryStatusName is the visible status. The status
        ' filter combo box created earlier is named after this ID column.
        PurchaseOrderLine_DeliveryGrid_Columns.DeliveryStatusID = New CloudStreet.WinForms.Controls.Grids.GridColumn(PurchaseOrderLine_DeliveryList.Fields.DELIVERYSTATUSID, CloudStreet.WinForms.Controls.Grids.ColumnType.numeric, , , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hide)
        PurchaseOrderLine_DeliveryGrid_Columns.PurchaseOrderID = New CloudStreet.WinForms.Controls.Grids.GridColumn(PurchaseOrderLine_DeliveryList.Fields.PURCHASEORDERID, CloudStreet.WinForms.Controls.Grids.ColumnType.numeric, , , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hide)
        PurchaseOrderLine_DeliveryGrid_Columns.PurchaseOrderLineID = New CloudStreet.WinForms.Controls.Grids.GridColumn(PurchaseOrderLine_DeliveryList.Fields.PURCHASEORDERLINEID, CloudStreet.WinForms.Controls.Grids.ColumnType.numeric, , , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hide)
        PurchaseOrderLine_DeliveryGrid_Columns.TrafficLightID = New CloudStreet.WinForms.Controls.Grids.GridColumn(PurchaseOrderLine_DeliveryList.Fields.TRAFFICLIGHTID, CloudStreet.WinForms.Controls.Grids.ColumnType.numeric, , , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hide)
        PurchaseOrderLine_DeliveryGrid_Columns.PurchaseOrderLineNoText = New CloudStreet.WinForms.Controls.Grids.GridColumn(PurchaseOrderLine_DeliveryList.Fields.PURCHASEORDERLINENOTEXT, CloudStreet.WinForms.Controls.Grids.ColumnType.text, "Line No", , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, , , , , 21, , , "Purchases")
        PurchaseOrderLine_DeliveryGrid_Columns.ProductFullName = New CloudStreet.WinForms.Controls.Grids.GridColumn(PurchaseOrderLine_DeliveryList.Fields.PRODUCTFULLNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.text, "Product", , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, , , , , 156, , , "Purchases")
        PurchaseOrderLine_DeliveryGrid_Columns.ProductCode = New CloudStreet.WinForms.Controls.Grids.GridColumn(PurchaseOrderLine_DeliveryList.Fields.PRODUCTCODE, CloudStreet.WinForms.Controls.Grids.ColumnType.text, "Product Code", , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, , , , , 20, , , "Purchases")
        ' Item Qty opens a run of seven quantity columns, all summed and all using the
        ' three-decimal format with trailing zeros dropped. Item Qty has a one-line header, while
        ' the next six split theirs over two lines with vbCrLf.
        PurchaseOrderLine_DeliveryGrid_Columns.ItemQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(PurchaseOrderLine_DeliveryList.Fields.ITEMQTY, CloudStreet.WinForms.Controls.Grids.ColumnType.numeric, "Item Qty", 90, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, , , , , , , , "Purchases", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.sum, "#####,###,###,###,##0.###", , , ContentAlignment.MiddleRight, , , , "#####,###,###,###,##0.###", "g3")
        PurchaseOrderLine_DeliveryGrid_Columns.DeliveryQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(PurchaseOrderLine_DeliveryList.Fields.DELIVERYQTY, CloudStreet.WinForms.Controls.Grids.ColumnType.numeric, "Delivered" & vbCrLf & "Item Qty", 90, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, , , , , , , , "Purchases", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.sum, "#####,###,###,###,##0.###", , , ContentAlignment.MiddleRight, , , , "#####,###,###,###,##0.###", "g3")
        PurchaseOrderLine_DeliveryGrid_Columns.FaultyQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(PurchaseOrderLine_DeliveryList.Fields.FAULTYQTY, CloudStreet.WinForms.Controls.Grids.ColumnType.numeric, "Faulty" & vbCrLf & "Item Qty", 90, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, , , , , , , , "Purchases", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.sum, "#####,###,###,###,##0.###", , , ContentAlignment.MiddleRight, , , , "#####,###,###,###,##0.###", "g3")
        PurchaseOrderLine_DeliveryGrid_Columns.RejectQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(PurchaseOrderLine_DeliveryList.Fields.REJECTQTY, CloudStreet.WinForms.Controls.Grids.ColumnType.numeric, "Rejected" & vbCrLf & "Item Qty", 90, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, , , , , , , , "Purchases", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.sum, "#####,###,###,###,##0.###", , , ContentAlignment.MiddleRight, , , , "#####,###,###,###,##0.###", "g3")
        PurchaseOrderLine_DeliveryGrid_Columns.NonDeliveryQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(PurchaseOrderLine_DeliveryList.Fields.NONDELIVERYQTY, CloudStreet.WinForms.Controls.Grids.ColumnType.numeric, "Non Delivered" & vbCrLf & "Item Qty", 90, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, , , , , , , , "Purchases", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.sum, "#####,###,###,###,##0.###", , , ContentAlignment.MiddleRight, , , , "#####,###,###,###,##0.###", "g3")
        PurchaseOrderLine_DeliveryGrid_Columns.ReturnQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(PurchaseOrderLine_DeliveryList.Fields.RETURNQTY, CloudStreet.WinForms.Controls.Grids.ColumnType.numeric, "Returned" & vbCrLf & "Item Qty", 90, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, , , , , , , , "Purchases", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.sum, "#####,###,###,###,##0.###", , , ContentAlignment.MiddleRight, , , , "#####,###,###,###,##0.###", "g3")
        ' Outstanding Qty is displayed as bound; this constructor does not derive it from the
        ' other six quantity columns.
        PurchaseOrderLine_DeliveryGrid_Columns.OutstandingQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(PurchaseOrderLine_DeliveryList.Fields.OUTSTANDINGQTY, CloudStreet.WinForms.Controls.Grids.ColumnType.numeric, "Outstanding" & vbCrLf & "Item Qty", 90, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, , , , , , , , "Purchases", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.sum, "#####,###,###,###,##0.###", , , ContentAlignment.MiddleRight, , , , "#####,###,###,###,##0.###", "g3")
        PurchaseOrderLine_DeliveryGrid_Columns.DeliveryStatusName = New CloudStreet.WinForms.Controls.Grids.GridColumn(PurchaseOrderLine_DeliveryList.Fields.DELIVERYSTATUSNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.text, "Status", , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, , , , , 20, , , "Purchases")

        ' This grid passes PURCHASEORDERLINEID, the same field the purchase order line grid uses,
        ' rather than an ID of its own. Its flags are False, omitted, True. Like the line grid, it
        ' passes True in the third flag position.
        PurchaseOrderLine_DeliveryGrid = New CloudStreet.WinForms.Controls.Grids.Grid("PurchaseOrderLine_DeliveryGrid", GetType(PurchaseOrderLine_DeliveryGrid_Columns), PurchaseOrderLine_DeliveryList.Fields.PURCHASEORDERLINEID, CloudStreet.WinForms.Security.PermissionType.Edit, False, , True, , , , "Purchases")

        ' The credit line grid starts with the same six hidden bookkeeping columns as the other
        ' grids.
        PurchaseOrderCreditLineGrid_Columns.COLUMN_ISVALID = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", CloudStreet.WinForms.Controls.Grids.ColumnType.text, , , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hide)
        PurchaseOrderCreditLineGrid_Columns.COLUMN_HASCHANGED = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", CloudStreet.WinForms.Controls.Grids.ColumnType.text, , , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hide)
        PurchaseOrderCreditLineGrid_Columns.COLUMN_ISDELETED = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", CloudStreet.WinForms.Controls.Grids.ColumnType.text, , , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hide)
        PurchaseOrderCreditLineGrid_Columns.COLUMN_ERRORFLAG = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", CloudStreet.WinForms.Controls.Grids.ColumnType.text, , , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hide)
        PurchaseOrderCreditLineGrid_Columns.COLUMN_ERRORBUTTON = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", CloudStreet.WinForms.Controls.Grids.ColumnType.text, , 21, PinnedColumnPosition.Left, CloudStreet.WinForms.Security.PermissionType.Hide)
        PurchaseOrderCreditLineGrid_Columns.COLUMN_ERRORTEXT = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", CloudStreet.WinForms.Controls.Grids.ColumnType.text, , , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hide)

        ' Credit columns take their names from PurchaseOrderCreditLine.Fields, not from a "_List"
        ' type. The credit line ID is hidden, as are the IDs in the other grids.
        PurchaseOrderCreditLineGrid_Columns.PurchaseOrderCreditLineID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.PurchaseOrderCreditLine.Fields.PURCHASEORDERCREDITLINEID, CloudStreet.WinForms.Controls.Grids.ColumnType.numeric, , , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hide)
        PurchaseOrderCreditLineGrid_Columns.PurchaseOrderID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.PurchaseOrderCreditLine.Fields.PURCHASEORDERID, CloudStreet.WinForms.Controls.Grids.ColumnType.numeric, , , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hide)
        PurchaseOrderCreditLineGrid_Columns.CreditTypeName = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.PurchaseOrderCreditLine.Fields.CREDITTYPENAME, CloudStreet.WinForms.Controls.Grids.ColumnType.text, "Credit Type", , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, , , , , 25, , , "Purchases")
        PurchaseOrderCreditLineGrid_Columns.PurchaseOrderLineNoText = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.PurchaseOrderCreditLine.Fields.PURCHASEORDERLINENOTEXT, CloudStreet.WinForms.Controls.Grids.ColumnType.text, "Purchase Line", , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, , , , , 21, , , "Purchases")
        PurchaseOrderCreditLineGrid_Columns.OrderLineSummary = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.PurchaseOrderCreditLine.Fields.ORDERLINESUMMARY, CloudStreet.WinForms.Controls.Grids.ColumnType.text, "Line Summary", , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, , , , , 210, , , "Purchases")
        ' The all-"#" format prints no separators and no decimals, so 1234 shows as "1234" and 2.6
        ' as "3". A zero value prints nothing, because "#" emits no digit for an insignificant
        ' zero. The second format is "d0".
        PurchaseOrderCreditLineGrid_Columns.CreditItemQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.PurchaseOrderCreditLine.Fields.CREDITITEMQTY, CloudStreet.WinForms.Controls.Grids.ColumnType.numeric, "Credit" & vbCrLf & "Item Qty", 60, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, , , , , , , , "Purchases", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.sum, "#################", , , ContentAlignment.MiddleRight, , , , "#################", "d0")
        PurchaseOrderCreditLineGrid_Columns.CurrencyCode = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.PurchaseOrderCreditLine.Fields.CURRENCYCODE, CloudStreet.WinForms.Controls.Grids.ColumnType.text, "Currency", , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, , , , , 3, , , "Purchases")
        ' Line Credit is the only summed money column in the credit grid, with fixed two decimals.
        ' It is the grid-level counterpart of the Credit box on the main tab.
        PurchaseOrderCreditLineGrid_Columns.CreditLinePrice = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.PurchaseOrderCreditLine.Fields.CREDITLINEPRICE, CloudStreet.WinForms.Controls.Grids.ColumnType.numeric, "Line Credit", 90, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, , , , , , , , "Purchases", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.sum, "#####,###,###,###,##0.00", , , ContentAlignment.MiddleRight, , , , "#####,###,###,###,##0.00", "n2")
        PurchaseOrderCreditLineGrid_Columns.ShortNotes = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.PurchaseOrderCreditLine.Fields.SHORTNOTES, CloudStreet.WinForms.Controls.Grids.ColumnType.text, "Comment", , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, , , , , 103, , , "Purchases")
        PurchaseOrderCreditLineGrid_Columns.EditPurchaseOrderCreditLineButton = New CloudStreet.WinForms.Controls.Grids.GridColumn("PURCHASEORDERCREDITLINEGRID_EDITPURCHASEORDERCREDITLINEBUTTON", CloudStreet.WinForms.Controls.Grids.ColumnType.button, ">>", 29, PinnedColumnPosition.Right, CloudStreet.WinForms.Security.PermissionType.Edit, True, , , , , , , "Purchases")

        ' The credit grid passes the credit line ID constant, the same field as its hidden ID
        ' column, and otherwise uses the Grid defaults under "Purchases".
        PurchaseOrderCreditLineGrid = New CloudStreet.WinForms.Controls.Grids.Grid("PurchaseOrderCreditLineGrid", GetType(PurchaseOrderCreditLineGrid_Columns), QUAVIRA.Common.DAL.Silos.PurchaseOrderCreditLine.Fields.PURCHASEORDERCREDITLINEID, CloudStreet.WinForms.Security.PermissionType.Edit, , , , , , , "Purchases")

        ' The supplier invoice grid starts with the same six hidden bookkeeping columns as the
        ' other four grids.
        SupplierInvoiceReconciliationGrid_Columns.COLUMN_ISVALID = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", CloudStreet.WinForms.Controls.Grids.ColumnType.text, , , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hide)
        SupplierInvoiceReconciliationGrid_Columns.COLUMN_HASCHANGED = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", CloudStreet.WinForms.Controls.Grids.ColumnType.text, , , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hide)
        SupplierInvoiceReconciliationGrid_Columns.COLUMN_ISDELETED = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", CloudStreet.WinForms.Controls.Grids.ColumnType.text, , , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hide)
        SupplierInvoiceReconciliationGrid_Columns.COLUMN_ERRORFLAG = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", CloudStreet.WinForms.Controls.Grids.ColumnType.text, , , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hide)
        SupplierInvoiceReconciliationGrid_Columns.COLUMN_ERRORBUTTON = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", CloudStreet.WinForms.Controls.Grids.ColumnType.text, , 21, PinnedColumnPosition.Left, CloudStreet.WinForms.Security.PermissionType.Hide)
        SupplierInvoiceReconciliationGrid_Columns.COLUMN_ERRORTEXT = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", CloudStreet.WinForms.Controls.Grids.ColumnType.text, , , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hide)

        SupplierInvoiceReconciliationGrid_Columns.InvoiceID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.SupplierInvoiceReconciliation.Fields.INVOICEID, CloudStreet.WinForms.Controls.Grids.ColumnType.numeric, , , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hide)
        SupplierInvoiceReconciliationGrid_Columns.PurchaseOrderID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.SupplierInvoiceReconciliation.Fields.PURCHASEORDERID, CloudStreet.WinForms.Controls.Grids.ColumnType.numeric, , , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hide)
        ' Invoice Date shows day, abbreviated month and year, centred, with no time. It uses the
        ' same format pair as the delivery grid's collection date.
        SupplierInvoiceReconciliationGrid_Columns.InvoiceDate = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.SupplierInvoiceReconciliation.Fields.INVOICEDATE, CloudStreet.WinForms.Controls.Grids.ColumnType.text, "Invoice Date", 90, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, , , , , , , , "Purchases", , , , , ContentAlignment.MiddleCenter, , , , "dd MMM yyyy", "dd MMM yyyy")
        SupplierInvoiceReconciliationGrid_Columns.InvoiceNo = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.SupplierInvoiceReconciliation.Fields.INVOICENO, CloudStreet.WinForms.Controls.Grids.ColumnType.text, "Invoice No", , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, , , , , 25, , , "Purchases")
        SupplierInvoiceReconciliationGrid_Columns.CurrencyCode = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.SupplierInvoiceReconciliation.Fields.CURRENCYCODE, CloudStreet.WinForms.Controls.Grids.ColumnType.text, "Currency", , PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, , , , , 3, , , "Purchases")
        ' All four amount columns in this grid are summed with fixed two decimals. The exc-VAT and
        ' inc-VAT headers split over two lines, while the VAT column's header stays on one.
        SupplierInvoiceReconciliationGrid_Columns.TotalExcVAT = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.SupplierInvoiceReconciliation.Fields.TOTALEXCVAT, CloudStreet.WinForms.Controls.Grids.ColumnType.numeric, "Invoiced Amount" & vbCrLf & "Exc. VAT", 90, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, , , , , , , , "Purchases", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.sum, "#####,###,###,###,##0.00", , , ContentAlignment.MiddleRight, , , , "#####,###,###,###,##0.00", "n2")
        SupplierInvoiceReconciliationGrid_Columns.TotalVAT = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.SupplierInvoiceReconciliation.Fields.TOTALVAT, CloudStreet.WinForms.Controls.Grids.ColumnType.numeric, "Invoice Amount VAT", 90, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, , , , , , , , "Purchases", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.sum, "#####,###,###,###,##0.00", , , ContentAlignment.MiddleRight, , , , "#####,###,###,###,##0.00", "n2")
        SupplierInvoiceReconciliationGrid_Columns.TotalIncVAT = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.SupplierInvoiceReconciliation.Fields.TOTALINCVAT, CloudStreet.WinForms.Controls.Grids.ColumnType.numeric, "Invoiced Amount" & vbCrLf & "Inc. VAT", 90, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, , , , , , , , "Purchases", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.sum, "#####,###,###,###,##0.00", , , ContentAlignment.MiddleRight, , , , "#####,###,###,###,##0.00", "n2")
        ' Allocated Amt is summed like the invoice amounts. This constructor does not compare it
        ' with the invoice totals; each column only shows the bound value.
        SupplierInvoiceReconciliationGrid_Columns.AllocatedAmt = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.SupplierInvoiceReconciliation.Fields.ALLOCATEDAMT, CloudStreet.WinForms.Controls.Grids.ColumnType.numeric, "Allocated Amt", 90, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, , , , , , , , "Purchases", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.sum, "#####,###,###,###,##0.00", , , ContentAlignment.MiddleRight, , , , "#####,###,###,###,##0.00", "n2")

        ' This grid passes INVOICEID, matching its hidden invoice column. It is built with no
        ' button column, so unlike the other four grids it offers no per-row edit or delete
        ' button.
        SupplierInvoiceReconciliationGrid = New CloudStreet.WinForms.Controls.Grids.Grid("SupplierInvoiceReconciliationGrid", GetType(SupplierInvoiceReconciliationGrid_Columns), QUAVIRA.Common.DAL.Silos.SupplierInvoiceReconciliation.Fields.INVOICEID, CloudStreet.WinForms.Security.PermissionType.Edit, , , , , , , "Purchases")

        'Tabs Defined
        Tabs = New CloudStreet.WinForms.Layout.Tabs.TabStrip(New List(Of CloudStreet.WinForms.Layout.Tabs.Tab)(New CloudStreet.WinForms.Layout.Tabs.Tab() {MainTab, PurchaseOrderLineTab, DeliveryOrderLineTab, PurchaseOrderLine_DeliveryTab, PurchaseOrderCreditLineTab, SupplierInvoiceReconciliationTab, PurchaseOrderReportTab}), "Main")
        ' ShowTabNav and UseCustomKeyHandlers both use Tabs, so they must stay after the strip is
        ' assigned.
        Me.Tabs.ShowTabNav()

        ' This is the one place the stored configuration is used in this constructor.
        Me.Tabs.UseCustomKeyHandlers(Me._cfg)
    End Sub

End Class
End Namespace
