Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Layout.Tabs
Imports QUAVIRA.Common.DAL.Silos
Imports Telerik.WinControls.UI

Namespace SalesOrder.Details
  Partial Public Class Fields

    ''' <summary>
    ''' Holds the configuration passed to the constructor. In this file it is read only once, at the
    ''' end of the constructor, where it is handed to the tab strip's key-handler setup. Because it
    ''' is ReadOnly, it can only be assigned here in the constructor. Every Fields instance keeps
    ''' the configuration it was built with, and nothing in this file replaces it later.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Builds every control, grid column and grid of the sales order screen.
    ''' </summary>
    Public Sub New(configuration As Configuration)
      ' Store the configuration before anything else so that it is already set when the tab strip
      ' is wired up at the end. If this assignment were moved below that call,
      ' UseCustomKeyHandlers would receive the field's default value (Nothing) instead of the
      ' caller's configuration. No null check is made here, so a Nothing argument is stored as is
      ' and passed on unchanged.
      Me._cfg = configuration

      ' The three header labels are built first and use white or yellow text at decreasing font
      ' sizes: 14 for the title, 12 for the subtitle and 8.25 for the user line. The title is the
      ' only label in the header that gets a fixed caption here. The two False arguments to
      ' StyleHelper.GetFont are the same for all three labels, so only the size differs between
      ' them.
      Me.HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Sales Order Details"}
      ' The subtitle label is created with a font and colour but no caption. It therefore starts
      ' empty, and anything it shows has to be assigned to Caption after construction. Its yellow
      ' fore colour is the only thing that sets it apart visually from the white title and user
      ' labels.
      Me.HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
      ' The user caption is built once, at construction, by joining the current user's display
      ' name and role with " - ". For example, a display name X and a role Y give "X - Y". Because
      ' the string is evaluated here, later changes to the current user are not reflected unless
      ' Caption is set again. AutoSize is off and the text is aligned top-right, so the label's
      ' own bounds, not the text length, decide where the line sits.
      Me.HeaderPanelUserInfoLabel = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25F, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}


      ' Every tab gets both a Name and a Caption. The Name is the key-like identifier, and "Main"
      ' is the value passed again when the tab strip is created at the end of the constructor. The
      ' Caption is what the user reads, so renaming a caption is cosmetic. Renaming a Name,
      ' however, must be matched wherever that name is used as a string, such as the "Main"
      ' argument to the TabStrip.
      Me.MainTab = New Tab() With {.Name = "Main", .Caption = "Main Details"}
      ' Each control built in this constructor, every tab included, is placed in the "Sales"
      ' security group right after it is created. The permission settings are applied per control
      ' rather than inherited from a parent. A new control added to this screen therefore needs
      ' its own SecurityGroup line, or it will keep whatever default ControlPermissions gives it.
      Me.MainTab.ControlPermissions.SecurityGroup = "Sales"
      ' The WooCommerce error tab sits second in the tab order built at the end of this
      ' constructor, directly after Main. Its only content defined in this file is the multi-line,
      ' read-only-ex error message text box and its label, created further down.
      Me.WooCommerceErrorTab = New Tab() With {.Name = "WooCommerceError", .Caption = "WooCommerce Error"}
      Me.WooCommerceErrorTab.ControlPermissions.SecurityGroup = "Sales"
      ' Order Lines is the tab whose grid is the only editable grid created in this constructor.
      ' That grid is built with ReadWrite permission and four True flags. The other grids are
      ' built with Read permission and all six flags set to False, which is why the line save and
      ' cancel buttons exist for this tab only.
      Me.SalesOrderLineTab = New Tab() With {.Name = "SalesOrderLine", .Caption = "Order Lines"}
      Me.SalesOrderLineTab.ControlPermissions.SecurityGroup = "Sales"
      Me.SalesOrderCreditLineTab = New Tab() With {.Name = "SalesOrderCreditLine", .Caption = "Credit Lines"}
      Me.SalesOrderCreditLineTab.ControlPermissions.SecurityGroup = "Sales"
      Me.DeliveryDetailsTab = New Tab() With {.Name = "DeliveryDetails", .Caption = "Delivery Details"}
      Me.DeliveryDetailsTab.ControlPermissions.SecurityGroup = "Sales"
      ' The VCIS, receipts and dispatch tabs each pair with a read-only grid created later in this
      ' constructor. The tab Names here repeat the grid name prefixes: SalesOrderLine_VCIS,
      ' ClientReceiptReconciliation and SalesOrderLine_Dispatch. Keeping these names in step makes
      ' it easy to match a tab to its grid when reading the layout code.
      Me.SalesOrderLine_VCISTab = New Tab() With {.Name = "SalesOrderLine_VCIS", .Caption = "VCIS Lines"}
      Me.SalesOrderLine_VCISTab.ControlPermissions.SecurityGroup = "Sales"
      Me.ClientReceiptReconciliationTab = New Tab() With {.Name = "ClientReceiptReconciliation", .Caption = "Receipts"}
      Me.ClientReceiptReconciliationTab.ControlPermissions.SecurityGroup = "Sales"
      Me.SalesOrderLine_DispatchTab = New Tab() With {.Name = "SalesOrderLine_Dispatch", .Caption = "Dispatches"}
      Me.SalesOrderLine_DispatchTab.ControlPermissions.SecurityGroup = "Sales"
      ' The report tabs run from Dispatch Note to Broking Invoice. No other control is created for
      ' any of them in this constructor; each one is just a named Tab with a caption and a
      ' security group. Their order in the final TabStrip list is the order they are declared
      ' here.
      Me.SalesOrder_DispatchReportTab = New Tab() With {.Name = "SalesOrder_DispatchReport", .Caption = "Dispatch Note"}
      Me.SalesOrder_DispatchReportTab.ControlPermissions.SecurityGroup = "Sales"
      Me.SalesOrder_PickListReportTab = New Tab() With {.Name = "SalesOrder_PickListReport", .Caption = "Pick List"}
      Me.SalesOrder_PickListReportTab.ControlPermissions.SecurityGroup = "Sales"
      Me.SalesOrder_VCISOrderReportTab = New Tab() With {.Name = "SalesOrder_VCISOrderReport", .Caption = "VCIS Order"}
      Me.SalesOrder_VCISOrderReportTab.ControlPermissions.SecurityGroup = "Sales"
      Me.SalesOrder_TastingNotesGiftReportTab = New Tab() With {.Name = "SalesOrder_TastingNotesGiftReport", .Caption = "Tasting Notes (Gift)"}
      Me.SalesOrder_TastingNotesGiftReportTab.ControlPermissions.SecurityGroup = "Sales"
      Me.SalesOrder_TastingNotesReportTab = New Tab() With {.Name = "SalesOrder_TastingNotesReport", .Caption = "Tasting Notes"}
      Me.SalesOrder_TastingNotesReportTab.ControlPermissions.SecurityGroup = "Sales"
      Me.SalesOrderReportTab = New Tab() With {.Name = "SalesOrderReport", .Caption = "Invoice"}
      Me.SalesOrderReportTab.ControlPermissions.SecurityGroup = "Sales"
      Me.SalesOrder_BrokingReportTab = New Tab() With {.Name = "SalesOrder_BrokingReport", .Caption = "Broking Invoice"}
      Me.SalesOrder_BrokingReportTab.ControlPermissions.SecurityGroup = "Sales"
      ' History is the last tab created, and it is also the last entry in the TabStrip list. Like
      ' the report tabs, it has no controls of its own built in this constructor.
      Me.HistoryTab = New Tab() With {.Name = "History", .Caption = "History"}
      Me.HistoryTab.ControlPermissions.SecurityGroup = "Sales"

      ' Buttons are all 29 pixels high, while the single-line inputs below are 23. The ampersand
      ' in a caption marks the access-key letter, so "&Save" is reached with Alt+S. IsDataAction
      ' is set to True on the buttons that act on order data, such as save, add, confirm, cancel
      ' order and process. It is left unset on the plain cancel buttons and on most of the Main_
      ' navigation buttons.
      Me.MainSaveButton = New Button With {.Name = "MainSave", .Caption = "&Save", .Height = 29, .IsDataAction = True}
      Me.MainSaveButton.ControlPermissions.SecurityGroup = "Sales"
      ' This button's Name is "CancelButton", not "MainCancel" as the naming pattern of its
      ' neighbours would suggest. Any code that finds this button by Name has to use that exact
      ' string. Its caption "&Cancel" takes Alt+C, which is why the confirm button further down
      ' uses a different letter for its access key.
      Me.MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29}
      Me.MainCancelButton.ControlPermissions.SecurityGroup = "Sales"
      ' The line and delivery save buttons both use "&S" in their captions, the same access letter
      ' as the main save button. Their cancel buttons have no ampersand at all. Only the save
      ' buttons among these four are marked as data actions.
      Me.SalesOrderLineSaveButton = New Button With {.Name = "SalesOrderLineSave", .Caption = "&Save Lines", .Height = 29, .IsDataAction = True}
      Me.SalesOrderLineSaveButton.ControlPermissions.SecurityGroup = "Sales"
      Me.SalesOrderLineCancelButton = New Button With {.Name = "SalesOrderLineCancel", .Caption = "Cancel", .Height = 29}
      Me.SalesOrderLineCancelButton.ControlPermissions.SecurityGroup = "Sales"
      Me.DeliveryDetailsSaveButton = New Button With {.Name = "DeliveryDetailsSave", .Caption = "&Save Delivery", .Height = 29, .IsDataAction = True}
      Me.DeliveryDetailsSaveButton.ControlPermissions.SecurityGroup = "Sales"
      Me.DeliveryDetailsCancelButton = New Button With {.Name = "DeliveryDetailsCancel", .Caption = "Cancel", .Height = 29}
      Me.DeliveryDetailsCancelButton.ControlPermissions.SecurityGroup = "Sales"
      ' The order-level actions (new, cancel, confirm, process and bonded pick list) are all
      ' marked as data actions. "Cancel Order" has no access key. Of the captions in this group,
      ' only "&New Order" and "&Process Order" claim a letter directly.
      Me.AddSalesOrderButton = New Button With {.Name = "AddSalesOrder", .Caption = "&New Order", .Height = 29, .IsDataAction = True}
      Me.AddSalesOrderButton.ControlPermissions.SecurityGroup = "Sales"
      Me.CancelSalesOrderButton = New Button With {.Name = "CancelSalesOrder", .Caption = "Cancel Order", .Height = 29, .IsDataAction = True}
      Me.CancelSalesOrderButton.ControlPermissions.SecurityGroup = "Sales"
      ' "C&onfirm Order" takes Alt+O because C is already used by the main "&Cancel" button. If
      ' that caption changes, check the other captions in this constructor for clashing access
      ' letters before choosing a new one.
      Me.ConfirmSalesOrderButton = New Button With {.Name = "ConfirmSalesOrder", .Caption = "C&onfirm Order", .Height = 29, .IsDataAction = True}
      Me.ConfirmSalesOrderButton.ControlPermissions.SecurityGroup = "Sales"
      Me.EditSalesOrder_ProcessButton = New Button With {.Name = "EditSalesOrder_Process", .Caption = "&Process Order", .Height = 29, .IsDataAction = True}
      Me.EditSalesOrder_ProcessButton.ControlPermissions.SecurityGroup = "Sales"
      Me.AddBondedPickListButton = New Button With {.Name = "AddBondedPickList", .Caption = "Bonded Pick List", .Height = 29, .IsDataAction = True}
      Me.AddBondedPickListButton.ControlPermissions.SecurityGroup = "Sales"
      ' The Main_ navigation buttons, whose captions end in ">>", and the "Invoice Summary >>"
      ' button are created without IsDataAction. The ">>" caption is shared by several buttons, so
      ' the Name is the only thing that tells them apart in code.
      Me.Main_ViewClientInvoiceSummaryButton = New Button With {.Name = "Main_ViewClientInvoiceSummary", .Caption = "Invoice Summary >>", .Height = 29}
      Me.Main_ViewClientInvoiceSummaryButton.ControlPermissions.SecurityGroup = "Sales"
      Me.Main_EditSellingClientButton = New Button With {.Name = "Main_EditSellingClient", .Caption = ">>", .Height = 29}
      Me.Main_EditSellingClientButton.ControlPermissions.SecurityGroup = "Sales"
      Me.Main_EditClientButton = New Button With {.Name = "Main_EditClient", .Caption = ">>", .Height = 29}
      Me.Main_EditClientButton.ControlPermissions.SecurityGroup = "Sales"
      Me.Main_EditContactButton = New Button With {.Name = "Main_EditContact", .Caption = ">>", .Height = 29}
      Me.Main_EditContactButton.ControlPermissions.SecurityGroup = "Sales"
      Me.Main_EditAddressButton = New Button With {.Name = "Main_EditAddress", .Caption = ">>", .Height = 29}
      Me.Main_EditAddressButton.ControlPermissions.SecurityGroup = "Sales"
      Me.Main_EditClientReceipt_BalanceButton = New Button With {.Name = "Main_EditClientReceipt_Balance", .Caption = "Receipts >>", .Height = 29}
      Me.Main_EditClientReceipt_BalanceButton.ControlPermissions.SecurityGroup = "Sales"
      Me.Main_EditBondedPickListButton = New Button With {.Name = "Main_EditBondedPickList", .Caption = ">>", .Height = 29}
      Me.Main_EditBondedPickListButton.ControlPermissions.SecurityGroup = "Sales"
      ' Main_AddAddress uses "+" as its caption. Its DeliveryDetails counterpart further down uses
      ' the same caption but is also marked IsDataAction, which this one is not.
      Me.Main_AddAddressButton = New Button With {.Name = "Main_AddAddress", .Caption = "+", .Height = 29}
      Me.Main_AddAddressButton.ControlPermissions.SecurityGroup = "Sales"
      ' Both add-line buttons on the order lines tab are data actions. "&Add Line" takes Alt+A,
      ' and the gift voucher button takes Alt+G via "Add &Gift Voucher". The credit-line button on
      ' the next tab also uses "&Add", the same access letter as "&Add Line".
      Me.SalesOrderLine_AddSalesOrderLine_DutyPaidButton = New Button With {.Name = "SalesOrderLine_AddSalesOrderLine_DutyPaid", .Caption = "&Add Line", .Height = 29, .IsDataAction = True}
      Me.SalesOrderLine_AddSalesOrderLine_DutyPaidButton.ControlPermissions.SecurityGroup = "Sales"
      Me.SalesOrderLine_AddSalesOrderLine_GiftVoucherButton = New Button With {.Name = "SalesOrderLine_AddSalesOrderLine_GiftVoucher", .Caption = "Add &Gift Voucher", .Height = 29, .IsDataAction = True}
      Me.SalesOrderLine_AddSalesOrderLine_GiftVoucherButton.ControlPermissions.SecurityGroup = "Sales"
      Me.SalesOrderCreditLine_AddSalesOrderCreditLineButton = New Button With {.Name = "SalesOrderCreditLine_AddSalesOrderCreditLine", .Caption = "&Add Credit Line", .Height = 29, .IsDataAction = True}
      Me.SalesOrderCreditLine_AddSalesOrderCreditLineButton.ControlPermissions.SecurityGroup = "Sales"
      ' Unlike the Main_ edit and add buttons, each of the four DeliveryDetails "+" and ">>"
      ' buttons is marked IsDataAction = True. A change to how data-action buttons are treated
      ' will therefore affect these delivery buttons but not their Main_ look-alikes.
      Me.DeliveryDetails_AddContactButton = New Button With {.Name = "DeliveryDetails_AddContact", .Caption = "+", .Height = 29, .IsDataAction = True}
      Me.DeliveryDetails_AddContactButton.ControlPermissions.SecurityGroup = "Sales"
      Me.DeliveryDetails_EditAddressButton = New Button With {.Name = "DeliveryDetails_EditAddress", .Caption = ">>", .Height = 29, .IsDataAction = True}
      Me.DeliveryDetails_EditAddressButton.ControlPermissions.SecurityGroup = "Sales"
      Me.DeliveryDetails_EditContactButton = New Button With {.Name = "DeliveryDetails_EditContact", .Caption = ">>", .Height = 29, .IsDataAction = True}
      Me.DeliveryDetails_EditContactButton.ControlPermissions.SecurityGroup = "Sales"
      Me.DeliveryDetails_AddAddressButton = New Button With {.Name = "DeliveryDetails_AddAddress", .Caption = "+", .Height = 29, .IsDataAction = True}
      Me.DeliveryDetails_AddAddressButton.ControlPermissions.SecurityGroup = "Sales"
      ' The receipt and payment buttons use Alt+R and Alt+P. Alt+P is the same letter used by
      ' "&Process Order", so both captions claim P.
      Me.ClientReceiptReconciliation_AddClientReceiptButton = New Button With {.Name = "ClientReceiptReconciliation_AddClientReceipt", .Caption = "Add &Receipt", .Height = 29, .IsDataAction = True}
      Me.ClientReceiptReconciliation_AddClientReceiptButton.ControlPermissions.SecurityGroup = "Sales"
      Me.ClientReceiptReconciliation_AddClientPaymentButton = New Button With {.Name = "ClientReceiptReconciliation_AddClientPayment", .Caption = "Add &Payment", .Height = 29, .IsDataAction = True}
      Me.ClientReceiptReconciliation_AddClientPaymentButton.ControlPermissions.SecurityGroup = "Sales"
      ' The two selector buttons are named with a trailing underscore, "SellingClientIDSelector_"
      ' and "ClientIDSelector_". Their text boxes, created further down, carry the same names
      ' without the underscore. The button Names are therefore the text box names plus "_", which
      ' keeps the pair linked by name only.
      Me.SellingClientIDSelector_Button = New Button With {.Name = "SellingClientIDSelector_", .Caption = ">>", .Height = 29, .IsDataAction = True}
      Me.SellingClientIDSelector_Button.ControlPermissions.SecurityGroup = "Sales"
      Me.ClientIDSelector_Button = New Button With {.Name = "ClientIDSelector_", .Caption = ">>", .Height = 29, .IsDataAction = True}
      Me.ClientIDSelector_Button.ControlPermissions.SecurityGroup = "Sales"

      ' From here on, each input is built with its Name equal to its field name, then given the
      ' "Sales" group and a DesignPermissionType, and then followed by its label. The "c2" string
      ' is the .NET standard currency format with two decimals, so 1234.5 displays as 1,234.50
      ' preceded by the current culture's currency symbol.
      Me.CalcDeliveryCostTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "CalcDeliveryCostTextBox", .FormatString = "c2", .Height = 23}
      Me.CalcDeliveryCostTextBox.ControlPermissions.SecurityGroup = "Sales"
      ' Two design permission types are used for the inputs: ReadWrite for fields the user edits
      ' and ReadOnlyEx for fields that are shown but not typed into. The calculated delivery cost
      ' is ReadOnlyEx, while the override cost further down is ReadWrite, so the two sit side by
      ' side with different edit rights.
      Me.CalcDeliveryCostTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
      Me.CalcDeliveryCostTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Calc Delivery Cost:"}
      Me.CalcDeliveryCostTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      ' NonMaskedTextBox is used for free text such as names and references, while
      ' MaskedNumericTextBox and MaskedDateTimeTextBox are used where a typed value and a format
      ' string apply. The delivery first and last names are editable here, whereas the delivery
      ' contact name further down is read-only-ex.
      Me.DeliveryFirstNameTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "DeliveryFirstNameTextBox", .Height = 23}
      Me.DeliveryFirstNameTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.DeliveryFirstNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
      Me.DeliveryFirstNameTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Delivery First Name:"}
      Me.DeliveryFirstNameTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      Me.DeliveryLastNameTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "DeliveryLastNameTextBox", .Height = 23}
      Me.DeliveryLastNameTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.DeliveryLastNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
      Me.DeliveryLastNameTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Delivery Last Name:"}
      Me.DeliveryLastNameTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      ' Combo boxes are created empty. No data source or items are set in this constructor, so
      ' they show nothing until they are filled after construction. All six combo boxes on this
      ' screen are ReadWrite.
      Me.DeliveryMethodIDComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "DeliveryMethodIDComboBox", .Height = 23}
      Me.DeliveryMethodIDComboBox.ControlPermissions.SecurityGroup = "Sales"
      Me.DeliveryMethodIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
      Me.DeliveryMethodIDComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Delivery Method:"}
      Me.DeliveryMethodIDComboBox_Label.ControlPermissions.SecurityGroup = "Sales"
      ' The message text boxes are multi-line but are still given the 23-pixel single-line height.
      ' Any taller layout must therefore come from whatever positions these controls, not from
      ' these settings.
      Me.GiftMsgTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "GiftMsgTextBox", .IsMultiLine = True, .Height = 23}
      Me.GiftMsgTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.GiftMsgTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
      Me.GiftMsgTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Gift Msg:"}
      Me.GiftMsgTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      ' The value type is Nullable(Of Date), so the box can hold "no date" as well as a date. The
      ' format "dd MMM yyyy HH:mm" shows a two-digit day, the abbreviated month name of the
      ' current culture, a four-digit year and a 24-hour time.
      Me.LastDispatchDateTimeTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedDateTimeTextBox(Of Nullable(Of Date)) With {.Name = "LastDispatchDateTimeTextBox", .FormatString = "dd MMM yyyy HH:mm", .Height = 23}
      Me.LastDispatchDateTimeTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.LastDispatchDateTimeTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
      Me.LastDispatchDateTimeTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Last Dispatch Date Time:"}
      Me.LastDispatchDateTimeTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      ' The override delivery cost is the writable partner of the read-only calculated cost above.
      ' Both use "c2". Which of the two takes effect is not decided in this file.
      Me.OverrideDeliveryCostTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "OverrideDeliveryCostTextBox", .FormatString = "c2", .Height = 23}
      Me.OverrideDeliveryCostTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.OverrideDeliveryCostTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
      Me.OverrideDeliveryCostTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Override Delivery Cost:"}
      Me.OverrideDeliveryCostTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      Me.PersonalMsgTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "PersonalMsgTextBox", .IsMultiLine = True, .Height = 23}
      Me.PersonalMsgTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.PersonalMsgTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
      Me.PersonalMsgTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Personal Msg:"}
      Me.PersonalMsgTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      Me.PickListMsgTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "PickListMsgTextBox", .IsMultiLine = True, .Height = 23}
      Me.PickListMsgTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.PickListMsgTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
      Me.PickListMsgTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Pick List Msg:"}
      Me.PickListMsgTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      ' The preferred delivery day is held as plain text and is read-only-ex, unlike the scheduled
      ' dispatch date next to it, which is an editable date picker.
      Me.PreferredDeliveryDayTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "PreferredDeliveryDayTextBox", .Height = 23}
      Me.PreferredDeliveryDayTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.PreferredDeliveryDayTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
      Me.PreferredDeliveryDayTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Preferred Delivery Day:"}
      Me.PreferredDeliveryDayTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      ' The date picker uses "dd/MM/yyyy" and has lower and upper bounds built with CDate. CDate
      ' parses strings by the current culture. The day and month numbers in both bound strings are
      ' equal, so the result does not depend on whether the culture reads day or month first.
      Me.ScheduledDispatchDateDatePicker = New CloudStreet.WinForms.Controls.DateTimePickers.DatePicker() With {.Name = "ScheduledDispatchDateDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .Height = 23}
      Me.ScheduledDispatchDateDatePicker.ControlPermissions.SecurityGroup = "Sales"
      Me.ScheduledDispatchDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
      Me.ScheduledDispatchDateDatePicker_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Scheduled Dispatch Date:"}
      Me.ScheduledDispatchDateDatePicker_Label.ControlPermissions.SecurityGroup = "Sales"
      ' The delivery address and contact combo boxes are the editable choosers. The text boxes for
      ' address text, contact name and phone further down are read-only-ex and carry the same kind
      ' of data as text.
      Me.DeliveryAddressIDComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "DeliveryAddressIDComboBox", .Height = 23}
      Me.DeliveryAddressIDComboBox.ControlPermissions.SecurityGroup = "Sales"
      Me.DeliveryAddressIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
      Me.DeliveryAddressIDComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Delivery Address:"}
      Me.DeliveryAddressIDComboBox_Label.ControlPermissions.SecurityGroup = "Sales"
      Me.DeliveryContactIDComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "DeliveryContactIDComboBox", .Height = 23}
      Me.DeliveryContactIDComboBox.ControlPermissions.SecurityGroup = "Sales"
      Me.DeliveryContactIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
      Me.DeliveryContactIDComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Delivery Contact:"}
      Me.DeliveryContactIDComboBox_Label.ControlPermissions.SecurityGroup = "Sales"
      Me.CustomerPurchaseRefTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "CustomerPurchaseRefTextBox", .Height = 23}
      Me.CustomerPurchaseRefTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.CustomerPurchaseRefTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
      Me.CustomerPurchaseRefTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Customer Purchase Ref:"}
      Me.CustomerPurchaseRefTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      ' This label's caption, "Delivery Address:", is the same as the caption of the delivery
      ' address combo box label above it. On screen the two fields can only be told apart by their
      ' position. In code they are told apart by their distinct Names.
      Me.DeliveryAddressTextTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "DeliveryAddressTextTextBox", .IsMultiLine = True, .Height = 23}
      Me.DeliveryAddressTextTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.DeliveryAddressTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
      Me.DeliveryAddressTextTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Delivery Address:"}
      Me.DeliveryAddressTextTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      Me.DeliveryContactNameTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "DeliveryContactNameTextBox", .Height = 23}
      Me.DeliveryContactNameTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.DeliveryContactNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
      Me.DeliveryContactNameTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Delivery Contact Name:"}
      Me.DeliveryContactNameTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      Me.DeliveryContactPhoneTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "DeliveryContactPhoneTextBox", .Height = 23}
      Me.DeliveryContactPhoneTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.DeliveryContactPhoneTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
      Me.DeliveryContactPhoneTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Delivery Contact Phone:"}
      Me.DeliveryContactPhoneTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      Me.DeliveryInstructionsTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "DeliveryInstructionsTextBox", .IsMultiLine = True, .Height = 23}
      Me.DeliveryInstructionsTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.DeliveryInstructionsTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
      Me.DeliveryInstructionsTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Delivery Instructions:"}
      Me.DeliveryInstructionsTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      ' The label here repeats the "Delivery Method:" caption already used for the delivery method
      ' combo box label. The text box itself is read-only-ex, while the combo box is ReadWrite.
      Me.DeliveryMethodTextTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "DeliveryMethodTextTextBox", .Height = 23}
      Me.DeliveryMethodTextTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.DeliveryMethodTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
      Me.DeliveryMethodTextTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Delivery Method:"}
      Me.DeliveryMethodTextTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      Me.DeliveryPointNameTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "DeliveryPointNameTextBox", .Height = 23}
      Me.DeliveryPointNameTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.DeliveryPointNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
      Me.DeliveryPointNameTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Delivery Point Name:"}
      Me.DeliveryPointNameTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      ' The Added, Cancelled, Confirmed and Last Updated fields are plain text boxes rather than
      ' date boxes, so whatever value they receive is shown as text with no format string applied.
      ' All four are read-only-ex.
      Me.AddedTextTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "AddedTextTextBox", .Height = 23}
      Me.AddedTextTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.AddedTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
      Me.AddedTextTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Added:"}
      Me.AddedTextTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      Me.CancelledTextTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "CancelledTextTextBox", .Height = 23}
      Me.CancelledTextTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.CancelledTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
      Me.CancelledTextTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Cancelled:"}
      Me.CancelledTextTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      Me.ConfirmedTextTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "ConfirmedTextTextBox", .Height = 23}
      Me.ConfirmedTextTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.ConfirmedTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
      Me.ConfirmedTextTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Confirmed:"}
      Me.ConfirmedTextTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      Me.LastUpdatedTextTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "LastUpdatedTextTextBox", .Height = 23}
      Me.LastUpdatedTextTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.LastUpdatedTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
      Me.LastUpdatedTextTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Last Updated:"}
      Me.LastUpdatedTextTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      Me.BondedPickListRefTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "BondedPickListRefTextBox", .Height = 23}
      Me.BondedPickListRefTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.BondedPickListRefTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
      Me.BondedPickListRefTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Bonded Pick List Ref:"}
      Me.BondedPickListRefTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      ' The client balance is a read-only-ex currency box ("c2"). It sits beside the "Receipts >>"
      ' button created earlier, whose Name also contains "Balance".
      Me.ClientBalanceTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "ClientBalanceTextBox", .FormatString = "c2", .Height = 23}
      Me.ClientBalanceTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.ClientBalanceTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
      Me.ClientBalanceTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Client Balance:"}
      Me.ClientBalanceTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      ' The client PO reference is ReadWrite. The customer purchase reference above it is
      ' read-only-ex, so only this one of the two references can be typed into here.
      Me.ClientPORefTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "ClientPORefTextBox", .Height = 23}
      Me.ClientPORefTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.ClientPORefTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
      Me.ClientPORefTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Client PO Ref:"}
      Me.ClientPORefTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      Me.ClientTypeNameTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "ClientTypeNameTextBox", .Height = 23}
      Me.ClientTypeNameTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.ClientTypeNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
      Me.ClientTypeNameTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Client Type Name:"}
      Me.ClientTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      ' The credit amounts come as three boxes: excluding VAT, including VAT and VAT. Only the
      ' first gets a label. CreditIncVATTextBox and CreditVATTextBox are created without any
      ' companion label in this constructor. All three are read-only-ex currency boxes.
      Me.CreditExcVATTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "CreditExcVATTextBox", .FormatString = "c2", .Height = 23}
      Me.CreditExcVATTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.CreditExcVATTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
      Me.CreditExcVATTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Credit Exc VAT:"}
      Me.CreditExcVATTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      Me.CreditIncVATTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "CreditIncVATTextBox", .FormatString = "c2", .Height = 23}
      Me.CreditIncVATTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.CreditIncVATTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
      Me.CreditVATTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "CreditVATTextBox", .FormatString = "c2", .Height = 23}
      Me.CreditVATTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.CreditVATTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
      ' Percentages use "n2", two decimals with group separators and no currency symbol, so 12.5
      ' displays as 12.50. The default discount percent is editable, whereas the total discount
      ' percent further down is read-only-ex.
      Me.DefaultDiscPercentTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "DefaultDiscPercentTextBox", .FormatString = "n2", .Height = 23}
      Me.DefaultDiscPercentTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.DefaultDiscPercentTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
      Me.DefaultDiscPercentTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Default Disc Percent:"}
      Me.DefaultDiscPercentTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      ' In the delivery group, the excluding-VAT and including-VAT amounts are both ReadWrite,
      ' while the delivery VAT amount is read-only-ex. The label attached to the including-VAT box
      ' has the caption "VAT", and the VAT box itself gets no label.
      Me.DeliveryExcVatTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "DeliveryExcVatTextBox", .FormatString = "c2", .Height = 23}
      Me.DeliveryExcVatTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.DeliveryExcVatTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
      Me.DeliveryExcVatTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Delivery Exc Vat:"}
      Me.DeliveryExcVatTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      Me.DeliveryIncVATTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "DeliveryIncVATTextBox", .FormatString = "c2", .Height = 23}
      Me.DeliveryIncVATTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.DeliveryIncVATTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
      Me.DeliveryIncVATTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "VAT"}
      Me.DeliveryIncVATTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      Me.DeliveryLocationNameTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "DeliveryLocationNameTextBox", .Height = 23}
      Me.DeliveryLocationNameTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.DeliveryLocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
      Me.DeliveryLocationNameTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Delivery Location Name:"}
      Me.DeliveryLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      Me.DeliveryVATTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "DeliveryVATTextBox", .FormatString = "c2", .Height = 23}
      Me.DeliveryVATTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.DeliveryVATTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
      ' In the goods group, all three amounts are read-only-ex. The including-VAT box has no
      ' label, and the label attached to the VAT box has the caption "Exc VAT".
      Me.GoodsExcVATTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "GoodsExcVATTextBox", .FormatString = "c2", .Height = 23}
      Me.GoodsExcVATTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.GoodsExcVATTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
      Me.GoodsExcVATTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Goods Exc VAT:"}
      Me.GoodsExcVATTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      Me.GoodsIncVATTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "GoodsIncVATTextBox", .FormatString = "c2", .Height = 23}
      Me.GoodsIncVATTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.GoodsIncVATTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
      Me.GoodsVATTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "GoodsVATTextBox", .FormatString = "c2", .Height = 23}
      Me.GoodsVATTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.GoodsVATTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
      Me.GoodsVATTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Exc VAT"}
      Me.GoodsVATTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      ' The invoice date uses "dd MMM yyyy" with no time part and is read-only-ex. The invoice due
      ' date right after it is an editable date picker with "dd/MM/yyyy" and the same CDate bounds
      ' as the scheduled dispatch date.
      Me.InvoiceDateTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedDateTimeTextBox(Of Nullable(Of Date)) With {.Name = "InvoiceDateTextBox", .FormatString = "dd MMM yyyy", .Height = 23}
      Me.InvoiceDateTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.InvoiceDateTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
      Me.InvoiceDateTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Invoice Date:"}
      Me.InvoiceDateTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      Me.InvoiceDueDateDatePicker = New CloudStreet.WinForms.Controls.DateTimePickers.DatePicker() With {.Name = "InvoiceDueDateDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .Height = 23}
      Me.InvoiceDueDateDatePicker.ControlPermissions.SecurityGroup = "Sales"
      Me.InvoiceDueDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
      Me.InvoiceDueDateDatePicker_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Invoice Due Date:"}
      Me.InvoiceDueDateDatePicker_Label.ControlPermissions.SecurityGroup = "Sales"
      ' The magic number is held as text and is read-only-ex. The order line grid further down
      ' carries a hidden text column for the same value, so it can also be read per line from the
      ' grid data.
      Me.MagicNoTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "MagicNoTextBox", .Height = 23}
      Me.MagicNoTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.MagicNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
      Me.MagicNoTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Magic No:"}
      Me.MagicNoTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      ' The net total group again has three currency boxes, all read-only-ex. Only the
      ' excluding-VAT box gets a label in this constructor.
      Me.NetTotalExcVATTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "NetTotalExcVATTextBox", .FormatString = "c2", .Height = 23}
      Me.NetTotalExcVATTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.NetTotalExcVATTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
      Me.NetTotalExcVATTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Net Total Exc VAT:"}
      Me.NetTotalExcVATTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      Me.NetTotalIncVATTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "NetTotalIncVATTextBox", .FormatString = "c2", .Height = 23}
      Me.NetTotalIncVATTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.NetTotalIncVATTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
      Me.NetTotalVATTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "NetTotalVATTextBox", .FormatString = "c2", .Height = 23}
      Me.NetTotalVATTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.NetTotalVATTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
      ' The order date and time share the "dd MMM yyyy HH:mm" format and the Nullable(Of Date)
      ' value type with the last dispatch date time. Both are read-only-ex.
      Me.OrderDateTimeTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedDateTimeTextBox(Of Nullable(Of Date)) With {.Name = "OrderDateTimeTextBox", .FormatString = "dd MMM yyyy HH:mm", .Height = 23}
      Me.OrderDateTimeTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.OrderDateTimeTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
      Me.OrderDateTimeTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Order Date Time:"}
      Me.OrderDateTimeTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      Me.OrderStatusNameTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "OrderStatusNameTextBox", .Height = 23}
      Me.OrderStatusNameTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.OrderStatusNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
      Me.OrderStatusNameTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Order Status Name:"}
      Me.OrderStatusNameTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      Me.PaymentMethodNameTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "PaymentMethodNameTextBox", .Height = 23}
      Me.PaymentMethodNameTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.PaymentMethodNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
      Me.PaymentMethodNameTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Payment Method Name:"}
      Me.PaymentMethodNameTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      Me.SaleByUserInitialsTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "SaleByUserInitialsTextBox", .Height = 23}
      Me.SaleByUserInitialsTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.SaleByUserInitialsTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
      Me.SaleByUserInitialsTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Sale By User Initials:"}
      Me.SaleByUserInitialsTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      Me.SaleLocationNameTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "SaleLocationNameTextBox", .Height = 23}
      Me.SaleLocationNameTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.SaleLocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
      Me.SaleLocationNameTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Sale Location Name:"}
      Me.SaleLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      Me.SalesOrderNoTextTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "SalesOrderNoTextTextBox", .Height = 23}
      Me.SalesOrderNoTextTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.SalesOrderNoTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
      Me.SalesOrderNoTextTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Sales Order No:"}
      Me.SalesOrderNoTextTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      ' The selling client selector is an editable plain text box rather than a combo box. It
      ' pairs by name with the "SellingClientIDSelector_" button created earlier. The client
      ' selector further down follows the same pattern with its own button.
      Me.SellingClientIDSelector = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "SellingClientIDSelector", .Height = 23}
      Me.SellingClientIDSelector.ControlPermissions.SecurityGroup = "Sales"
      Me.SellingClientIDSelector.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
      Me.SellingClientIDSelector_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Selling Client:"}
      Me.SellingClientIDSelector_Label.ControlPermissions.SecurityGroup = "Sales"
      Me.StockTypeNameTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "StockTypeNameTextBox", .Height = 23}
      Me.StockTypeNameTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.StockTypeNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
      Me.StockTypeNameTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Stock Type Name:"}
      Me.StockTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      ' Quantities use "n0", a whole number with group separators, even though the value type is
      ' Decimal. A value of 1234.6 therefore displays as 1,235 under .NET rounding, while the
      ' stored Decimal keeps its fraction.
      Me.TotalBatchQtyTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "TotalBatchQtyTextBox", .FormatString = "n0", .Height = 23}
      Me.TotalBatchQtyTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.TotalBatchQtyTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
      Me.TotalBatchQtyTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Total Batch Qty:"}
      Me.TotalBatchQtyTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      Me.TotalCaseEquivalentsTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "TotalCaseEquivalentsTextBox", .FormatString = "n0", .Height = 23}
      Me.TotalCaseEquivalentsTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.TotalCaseEquivalentsTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
      Me.TotalCaseEquivalentsTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Total Case Equivalents:"}
      Me.TotalCaseEquivalentsTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      ' The total discount amount ("c2") and total discount percent ("n2") are both read-only-ex.
      ' Only the default percent above can be typed into.
      Me.TotalDiscAmtTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "TotalDiscAmtTextBox", .FormatString = "c2", .Height = 23}
      Me.TotalDiscAmtTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.TotalDiscAmtTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
      Me.TotalDiscAmtTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Total Disc Amt:"}
      Me.TotalDiscAmtTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      Me.TotalDiscPercentTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "TotalDiscPercentTextBox", .FormatString = "n2", .Height = 23}
      Me.TotalDiscPercentTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.TotalDiscPercentTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
      Me.TotalDiscPercentTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Total Disc Percent:"}
      Me.TotalDiscPercentTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      ' The grand total group is the last of the three-box VAT groups. The VAT box has no label,
      ' and the label on the including-VAT box reads "Inc VAT".
      Me.TotalExcVATTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "TotalExcVATTextBox", .FormatString = "c2", .Height = 23}
      Me.TotalExcVATTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.TotalExcVATTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
      Me.TotalExcVATTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Total Exc VAT:"}
      Me.TotalExcVATTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      Me.TotalIncVATTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "TotalIncVATTextBox", .FormatString = "c2", .Height = 23}
      Me.TotalIncVATTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.TotalIncVATTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
      Me.TotalIncVATTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Inc VAT"}
      Me.TotalIncVATTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      Me.TotalItemQtyTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "TotalItemQtyTextBox", .FormatString = "n0", .Height = 23}
      Me.TotalItemQtyTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.TotalItemQtyTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
      Me.TotalItemQtyTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Total Item Qty:"}
      Me.TotalItemQtyTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      Me.TotalReceiptAmtTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "TotalReceiptAmtTextBox", .FormatString = "c2", .Height = 23}
      Me.TotalReceiptAmtTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.TotalReceiptAmtTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
      Me.TotalReceiptAmtTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Total Receipt Amt:"}
      Me.TotalReceiptAmtTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      Me.TotalVATTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "TotalVATTextBox", .FormatString = "c2", .Height = 23}
      Me.TotalVATTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.TotalVATTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
      ' Volume and weight use "n2", two decimals, and are both read-only-ex.
      Me.TotalVolumeTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "TotalVolumeTextBox", .FormatString = "n2", .Height = 23}
      Me.TotalVolumeTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.TotalVolumeTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
      Me.TotalVolumeTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Total Volume:"}
      Me.TotalVolumeTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      Me.TotalWeightTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "TotalWeightTextBox", .FormatString = "n2", .Height = 23}
      Me.TotalWeightTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.TotalWeightTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
      Me.TotalWeightTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Total Weight:"}
      Me.TotalWeightTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      ' This is the only numeric box with Integer as its value type. The "d0" format it uses is a
      ' .NET standard format that only applies to integral types, so the Integer type and the
      ' format have to change together. Under "d0", 42 displays as 42.
      Me.WooCommerceNoTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer) With {.Name = "WooCommerceNoTextBox", .FormatString = "d0", .Height = 23}
      Me.WooCommerceNoTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.WooCommerceNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
      Me.WooCommerceNoTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Woo Commerce No:"}
      Me.WooCommerceNoTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      ' The client selector is an editable text box that pairs by name with the
      ' "ClientIDSelector_" button created earlier. Its label reads "Client:".
      Me.ClientIDSelector = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "ClientIDSelector", .Height = 23}
      Me.ClientIDSelector.ControlPermissions.SecurityGroup = "Sales"
      Me.ClientIDSelector.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
      Me.ClientIDSelector_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Client:"}
      Me.ClientIDSelector_Label.ControlPermissions.SecurityGroup = "Sales"
      ' The dispatch location, invoice address and order contact combo boxes are all ReadWrite
      ' and, like the other combo boxes, get no items in this constructor.
      Me.DispatchLocationIDComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "DispatchLocationIDComboBox", .Height = 23}
      Me.DispatchLocationIDComboBox.ControlPermissions.SecurityGroup = "Sales"
      Me.DispatchLocationIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
      Me.DispatchLocationIDComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Dispatch Location:"}
      Me.DispatchLocationIDComboBox_Label.ControlPermissions.SecurityGroup = "Sales"
      Me.InvoiceAddressIDComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "InvoiceAddressIDComboBox", .Height = 23}
      Me.InvoiceAddressIDComboBox.ControlPermissions.SecurityGroup = "Sales"
      Me.InvoiceAddressIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
      Me.InvoiceAddressIDComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Invoice Address:"}
      Me.InvoiceAddressIDComboBox_Label.ControlPermissions.SecurityGroup = "Sales"
      Me.OrderContactIDComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "OrderContactIDComboBox", .Height = 23}
      Me.OrderContactIDComboBox.ControlPermissions.SecurityGroup = "Sales"
      Me.OrderContactIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
      Me.OrderContactIDComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Order Contact:"}
      Me.OrderContactIDComboBox_Label.ControlPermissions.SecurityGroup = "Sales"
      ' The WooCommerce error message is multi-line and read-only-ex. It is the one field built
      ' here that belongs with the WooCommerce error tab.
      Me.WooCommerceErrorMessageTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "WooCommerceErrorMessageTextBox", .IsMultiLine = True, .Height = 23}
      Me.WooCommerceErrorMessageTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.WooCommerceErrorMessageTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
      Me.WooCommerceErrorMessageTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Woo Commerce Error Message:"}
      Me.WooCommerceErrorMessageTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      ' The account manager display name is the last scalar field created before the grids. It is
      ' read-only-ex.
      Me.AccountManagerUserDisplayNameTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "AccountManagerUserDisplayNameTextBox", .Height = 23}
      Me.AccountManagerUserDisplayNameTextBox.ControlPermissions.SecurityGroup = "Sales"
      Me.AccountManagerUserDisplayNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
      Me.AccountManagerUserDisplayNameTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Account Manager User Display Name:"}
      Me.AccountManagerUserDisplayNameTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

      ' Grid columns are assigned to fields reached through the nested column class's type name,
      ' so they are Shared. Each construction of a Fields object therefore replaces them for every
      ' instance. The first six columns (validity, changed, deleted, error flag, error button and
      ' error text) are hidden text columns. The same six are repeated at the top of every grid in
      ' this constructor.
      Fields.SalesOrderLineGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
      Fields.SalesOrderLineGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
      Fields.SalesOrderLineGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
      Fields.SalesOrderLineGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
      ' The error button column is the only one of the six housekeeping columns given a width, 21,
      ' and a pinned position, left. It is still created Hidden, like the other five.
      Fields.SalesOrderLineGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden)
      Fields.SalesOrderLineGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
      ' Data columns use the long constructor form. It takes the field name from the data list's
      ' Fields constants, the column type, header text, width, pin position and permission, then a
      ' run of flags, and "Sales" as the security group. These hidden columns carry keys, flags
      ' and prices that the grid rows hold but do not display.
      Fields.SalesOrderLineGrid_Columns.BatchSize = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_GridList.Fields.BATCHSIZE, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Fields.SalesOrderLineGrid_Columns.HasGiftVoucher = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_GridList.Fields.HASGIFTVOUCHER, ColumnType.Flag, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Fields.SalesOrderLineGrid_Columns.IsBonded = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_GridList.Fields.ISBONDED, ColumnType.Flag, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Fields.SalesOrderLineGrid_Columns.IsBroking = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_GridList.Fields.ISBROKING, ColumnType.Flag, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Fields.SalesOrderLineGrid_Columns.IsDutyPaidAndHasNoGiftVoucher = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_GridList.Fields.ISDUTYPAIDANDHASNOGIFTVOUCHER, ColumnType.Flag, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Fields.SalesOrderLineGrid_Columns.ItemListPrice = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_GridList.Fields.ITEMLISTPRICE, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Fields.SalesOrderLineGrid_Columns.Notes = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_GridList.Fields.NOTES, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Fields.SalesOrderLineGrid_Columns.RelatedPurchaseOrderLineID = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_GridList.Fields.RELATEDPURCHASEORDERLINEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Fields.SalesOrderLineGrid_Columns.RequestedQty = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_GridList.Fields.REQUESTEDQTY, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Fields.SalesOrderLineGrid_Columns.SalesOrderID = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_GridList.Fields.SALESORDERID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Fields.SalesOrderLineGrid_Columns.SalesOrderLineID = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_GridList.Fields.SALESORDERLINEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Fields.SalesOrderLineGrid_Columns.TrafficLightID = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_GridList.Fields.TRAFFICLIGHTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Fields.SalesOrderLineGrid_Columns.WooCommerceID = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_GridList.Fields.WOOCOMMERCEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The line number is the first visible column. It has the header "Line No", width 80, right
      ' alignment and "d0" formats, and it is read-only.
      Fields.SalesOrderLineGrid_Columns.SalesOrderLineNo = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_GridList.Fields.SALESORDERLINENO, ColumnType.Numeric, "Line No", 80, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "d0", "d0", Nothing)
      Fields.SalesOrderLineGrid_Columns.VoucherNoText = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_GridList.Fields.VOUCHERNOTEXT, ColumnType.Text, "Voucher No", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The product column is the only combo-box column in these grids and is ReadWrite at width
      ' 300. It passes "PRODUCTID" and "PRODUCTFULLNAME" in two argument slots that the other
      ' columns leave as Nothing.
      Fields.SalesOrderLineGrid_Columns.ProductID = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_GridList.Fields.PRODUCTID, ColumnType.ComboBox, "Product", 300, PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, "PRODUCTID", "PRODUCTFULLNAME", Nothing, Nothing, Nothing, Nothing)
      Fields.SalesOrderLineGrid_Columns.DispatchRotationNo = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_GridList.Fields.DISPATCHROTATIONNO, ColumnType.Text, "Rotation No", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Item price and item quantity are the ReadWrite numeric columns of the line grid, using
      ' "c2" and "n0" respectively. Line price, short quantity and the broking prices that follow
      ' are ReadOnly.
      Fields.SalesOrderLineGrid_Columns.ItemPrice = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_GridList.Fields.ITEMPRICE, ColumnType.Numeric, "Item Price", 80, PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
      Fields.SalesOrderLineGrid_Columns.ItemQty = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_GridList.Fields.ITEMQTY, ColumnType.Numeric, "Item Qty", 80, PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
      Fields.SalesOrderLineGrid_Columns.ShortQty = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_GridList.Fields.SHORTQTY, ColumnType.Numeric, "Short Qty", 80, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
      ' Line price is created with ColumnSummaryType.Sum and a "c2" summary format. It is one of
      ' two summed columns in the line grid; the other is the broking line price.
      Fields.SalesOrderLineGrid_Columns.LinePrice = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_GridList.Fields.LINEPRICE, ColumnType.Numeric, "Line Price", 80, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.Sum, "c2", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
      ' The header text embeds vbCrLf, so "Broking" and "Item Price" appear on two lines while the
      ' column stays at width 80. The web shop reference header further down is split the same
      ' way.
      Fields.SalesOrderLineGrid_Columns.BrokingItemPrice = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_GridList.Fields.BROKINGITEMPRICE, ColumnType.Numeric, "Broking" & vbCrLf & "Item Price", 80, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
      Fields.SalesOrderLineGrid_Columns.BrokingLinePrice = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_GridList.Fields.BROKINGLINEPRICE, ColumnType.Numeric, "Broking" & vbCrLf & "Line Price", 80, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.Sum, "c2", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
      Fields.SalesOrderLineGrid_Columns.MagicNo = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_GridList.Fields.MAGICNO, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Fields.SalesOrderLineGrid_Columns.WooCommerceVoucherNo = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_GridList.Fields.WOOCOMMERCEVOUCHERNO, ColumnType.Text, "Web Shop" & vbCrLf & "Reference", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Fields.SalesOrderLineGrid_Columns.ShortNotes = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_GridList.Fields.SHORTNOTES, ColumnType.Text, "Short Notes", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The edit and delete buttons use the short GridColumn form, with an uppercase name prefixed
      ' by the grid name, the Button column type, width 70, and pinning on the right. Both are
      ' ReadWrite.
      Fields.SalesOrderLineGrid_Columns.EditSalesOrderLineButton = New GridColumn("SALESORDERLINEGRID_EDITSALESORDERLINEBUTTON", ColumnType.Button, "Edit >>", 70, PinnedColumnPosition.Right, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Sales")
      ' The delete button differs from the edit button only in the second flag after the
      ' permission, which is True here and False on every other column in this file.
      Fields.SalesOrderLineGrid_Columns.DeleteButton = New GridColumn("SALESORDERLINEGRID_DELETEBUTTON", ColumnType.Button, "Delete", 70, PinnedColumnPosition.Right, PermissionType.ReadWrite, False, True, False, False, Nothing, Nothing, Nothing, "Sales")
      ' The line grid is created after all its column fields are assigned. It receives the column
      ' class's Type, the SALESORDERLINEID field as its key, ReadWrite permission and four True
      ' flags. It is the only grid in this constructor given ReadWrite and any True flags.
      Me.SalesOrderLineGrid = New CloudStreet.WinForms.Controls.Grids.Grid("SalesOrderLineGrid", GetType(Fields.SalesOrderLineGrid_Columns), QUAVIRA.Common.DAL.Silos.SalesOrderLine_GridList.Fields.SALESORDERLINEID, PermissionType.ReadWrite, True, True, True, True, False, False, "Sales")

      ' The credit line grid repeats the six hidden housekeeping columns. Its data list type is
      ' referenced as SalesOrderCreditLine_GridLIst, with the casing kept as it stands; since
      ' Visual Basic names are case-insensitive, that spelling still resolves.
      Fields.SalesOrderCreditLineGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
      Fields.SalesOrderCreditLineGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
      Fields.SalesOrderCreditLineGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
      Fields.SalesOrderCreditLineGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
      Fields.SalesOrderCreditLineGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden)
      Fields.SalesOrderCreditLineGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
      ' The credit line ID is hidden and is also the key passed to this grid's constructor below.
      Fields.SalesOrderCreditLineGrid_Columns.SalesOrderCreditLineID = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderCreditLine_GridLIst.Fields.SALESORDERCREDITLINEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Fields.SalesOrderCreditLineGrid_Columns.SalesOrderID = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderCreditLine_GridLIst.Fields.SALESORDERID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Fields.SalesOrderCreditLineGrid_Columns.CreditTypeName = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderCreditLine_GridLIst.Fields.CREDITTYPENAME, ColumnType.Text, "Credit Type Name", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Fields.SalesOrderCreditLineGrid_Columns.SalesOrderLineNoText = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderCreditLine_GridLIst.Fields.SALESORDERLINENOTEXT, ColumnType.Text, "Sales Order Line No Text", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Fields.SalesOrderCreditLineGrid_Columns.ProductFullName = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderCreditLine_GridLIst.Fields.PRODUCTFULLNAME, ColumnType.Text, "Product Full Name", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Fields.SalesOrderCreditLineGrid_Columns.CreditItemPrice = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderCreditLine_GridLIst.Fields.CREDITITEMPRICE, ColumnType.Numeric, "Credit Item Price", 80, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
      Fields.SalesOrderCreditLineGrid_Columns.CreditItemQty = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderCreditLine_GridLIst.Fields.CREDITITEMQTY, ColumnType.Numeric, "Credit Item Qty", 80, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
      ' The three credit line price columns (excluding VAT, VAT and including VAT) are each summed
      ' with a "c2" summary. They are the only summed columns in this grid.
      Fields.SalesOrderCreditLineGrid_Columns.CreditLinePriceExcVAT = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderCreditLine_GridLIst.Fields.CREDITLINEPRICEEXCVAT, ColumnType.Numeric, "Credit Line Price Exc VAT", 80, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.Sum, "c2", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
      Fields.SalesOrderCreditLineGrid_Columns.CreditLinePriceVAT = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderCreditLine_GridLIst.Fields.CREDITLINEPRICEVAT, ColumnType.Numeric, "Credit Line Price VAT", 80, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.Sum, "c2", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
      Fields.SalesOrderCreditLineGrid_Columns.CreditLinePriceIncVAT = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderCreditLine_GridLIst.Fields.CREDITLINEPRICEINCVAT, ColumnType.Numeric, "Credit Line Price Inc VAT", 80, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.Sum, "c2", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
      Fields.SalesOrderCreditLineGrid_Columns.ShortNotes = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderCreditLine_GridLIst.Fields.SHORTNOTES, ColumnType.Text, "Short Notes", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' This grid gets an edit button but no delete button, unlike the line grid.
      Fields.SalesOrderCreditLineGrid_Columns.EditSalesOrderCreditLineButton = New GridColumn("SALESORDERCREDITLINEGRID_EDITSALESORDERCREDITLINEBUTTON", ColumnType.Button, "Edit >>", 70, PinnedColumnPosition.Right, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Sales")
      ' The credit line grid is built with Read permission and all six flags False, so it is a
      ' read-only listing reached through its edit button.
      Me.SalesOrderCreditLineGrid = New CloudStreet.WinForms.Controls.Grids.Grid("SalesOrderCreditLineGrid", GetType(Fields.SalesOrderCreditLineGrid_Columns), QUAVIRA.Common.DAL.Silos.SalesOrderCreditLine_GridLIst.Fields.SALESORDERCREDITLINEID, PermissionType.Read, False, False, False, False, False, False, "Sales")

      ' The VCIS grid has the fewest data columns of the grids here: two hidden keys, product
      ' name, rotation number, quantity and a summed case price.
      Fields.SalesOrderLine_VCISGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
      Fields.SalesOrderLine_VCISGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
      Fields.SalesOrderLine_VCISGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
      Fields.SalesOrderLine_VCISGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
      Fields.SalesOrderLine_VCISGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden)
      Fields.SalesOrderLine_VCISGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
      Fields.SalesOrderLine_VCISGrid_Columns.SalesOrderID = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_VCISList.Fields.SALESORDERID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Fields.SalesOrderLine_VCISGrid_Columns.SalesOrderLineID = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_VCISList.Fields.SALESORDERLINEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Fields.SalesOrderLine_VCISGrid_Columns.ProductFullName = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_VCISList.Fields.PRODUCTFULLNAME, ColumnType.Text, "Product Full Name", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Fields.SalesOrderLine_VCISGrid_Columns.DispatchRotationNo = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_VCISList.Fields.DISPATCHROTATIONNO, ColumnType.Text, "Dispatch Rotation No", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Fields.SalesOrderLine_VCISGrid_Columns.ItemQty = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_VCISList.Fields.ITEMQTY, ColumnType.Numeric, "Item Qty", 80, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
      ' The case price excluding VAT is this grid's only summed column.
      Fields.SalesOrderLine_VCISGrid_Columns.CasePriceExcVAT = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_VCISList.Fields.CASEPRICEEXCVAT, ColumnType.Numeric, "Case Price Exc VAT", 80, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.Sum, "c2", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
      ' The VCIS grid is keyed on SALESORDERLINEID, like the line grid, and is read-only with all
      ' flags False.
      Me.SalesOrderLine_VCISGrid = New CloudStreet.WinForms.Controls.Grids.Grid("SalesOrderLine_VCISGrid", GetType(Fields.SalesOrderLine_VCISGrid_Columns), QUAVIRA.Common.DAL.Silos.SalesOrderLine_VCISList.Fields.SALESORDERLINEID, PermissionType.Read, False, False, False, False, False, False, "Sales")

      ' The receipts grid uses the ClientReceiptReconciliation list's field constants and repeats
      ' the standard six hidden columns.
      Fields.ClientReceiptReconciliationGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
      Fields.ClientReceiptReconciliationGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
      Fields.ClientReceiptReconciliationGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
      Fields.ClientReceiptReconciliationGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
      Fields.ClientReceiptReconciliationGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden)
      Fields.ClientReceiptReconciliationGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
      Fields.ClientReceiptReconciliationGrid_Columns.ClientReceiptID = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientReceiptReconciliation.Fields.CLIENTRECEIPTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The IsPayment and IsReceipt flag columns must be assigned before the dropdown button
      ' column below. That column passes these two fields into its menu items at the moment it is
      ' constructed, so assigning them later would hand the menu items Nothing or a previous
      ' instance's columns.
      Fields.ClientReceiptReconciliationGrid_Columns.IsPayment = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientReceiptReconciliation.Fields.ISPAYMENT, ColumnType.Flag, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Fields.ClientReceiptReconciliationGrid_Columns.IsReceipt = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientReceiptReconciliation.Fields.ISRECEIPT, ColumnType.Flag, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Fields.ClientReceiptReconciliationGrid_Columns.SalesOrderID = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientReceiptReconciliation.Fields.SALESORDERID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Fields.ClientReceiptReconciliationGrid_Columns.ClientName = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientReceiptReconciliation.Fields.CLIENTNAME, ColumnType.Text, "Client Name", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The receipt date time is a Text column, not a date type, yet it carries "dd/MM/yyyy"
      ' formats and centre alignment. It is the only centred column in these grids.
      Fields.ClientReceiptReconciliationGrid_Columns.ReceiptDateTime = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientReceiptReconciliation.Fields.RECEIPTDATETIME, ColumnType.Text, "Receipt Date Time", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd/MM/yyyy", "dd/MM/yyyy", Nothing)
      Fields.ClientReceiptReconciliationGrid_Columns.PaymentMethodName = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientReceiptReconciliation.Fields.PAYMENTMETHODNAME, ColumnType.Text, "Payment Method Name", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The voucher number here is numeric with "d0", while the line grid shows voucher numbers as
      ' text.
      Fields.ClientReceiptReconciliationGrid_Columns.VoucherNo = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientReceiptReconciliation.Fields.VOUCHERNO, ColumnType.Numeric, "Voucher No", 80, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "d0", "d0", Nothing)
      ' The receipt amount and allocated amount are both summed with "c2", so the footer shows
      ' both totals side by side.
      Fields.ClientReceiptReconciliationGrid_Columns.ReceiptAmt = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientReceiptReconciliation.Fields.RECEIPTAMT, ColumnType.Numeric, "Receipt Amt", 80, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.Sum, "c2", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
      Fields.ClientReceiptReconciliationGrid_Columns.AllocatedAmt = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientReceiptReconciliation.Fields.ALLOCATEDAMT, ColumnType.Numeric, "Allocated Amt", 80, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.Sum, "c2", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
      ' The dropdown button column offers two menu items, "Receipt >>" and "Payment >>". Each item
      ' is tied to one of the hidden flag columns (IsReceipt or IsPayment) as its last argument.
      ' The column itself has Read permission, while each menu item names "GridDropdownButton" as
      ' its parent and "Sales" as its group.
      Fields.ClientReceiptReconciliationGrid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.DropdownButton, "View Related >>", 100, PinnedColumnPosition.Right, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, New List(Of DropDownButtonMenuItem) From {New DropDownButtonMenuItem("CLIENTRECEIPTRECONCILIATIONGRID_EDITCLIENTRECEIPTBUTTON", "Receipt >>", Nothing, "GridDropdownButton", "Sales", False, False, DropDownButtonMenuItemType.Standard, Nothing, Fields.ClientReceiptReconciliationGrid_Columns.IsReceipt), New DropDownButtonMenuItem("CLIENTRECEIPTRECONCILIATIONGRID_EDITCLIENTPAYMENTBUTTON", "Payment >>", Nothing, "GridDropdownButton", "Sales", False, False, DropDownButtonMenuItemType.Standard, Nothing, Fields.ClientReceiptReconciliationGrid_Columns.IsPayment)})
      ' The receipts grid is keyed on CLIENTRECEIPTID and is read-only with all flags False.
      Me.ClientReceiptReconciliationGrid = New CloudStreet.WinForms.Controls.Grids.Grid("ClientReceiptReconciliationGrid", GetType(Fields.ClientReceiptReconciliationGrid_Columns), QUAVIRA.Common.DAL.Silos.ClientReceiptReconciliation.Fields.CLIENTRECEIPTID, PermissionType.Read, False, False, False, False, False, False, "Sales")

      ' The dispatch grid repeats the six hidden housekeeping columns and uses the
      ' SalesOrderLine_DispatchList field constants.
      Fields.SalesOrderLine_DispatchGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
      Fields.SalesOrderLine_DispatchGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
      Fields.SalesOrderLine_DispatchGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
      Fields.SalesOrderLine_DispatchGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
      Fields.SalesOrderLine_DispatchGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden)
      Fields.SalesOrderLine_DispatchGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
      Fields.SalesOrderLine_DispatchGrid_Columns.SalesOrderID = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_DispatchList.Fields.SALESORDERID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Fields.SalesOrderLine_DispatchGrid_Columns.SalesOrderLineID = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_DispatchList.Fields.SALESORDERLINEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' TrafficLightID is hidden here, as it is in the line grid, so the value is carried in both
      ' grids' rows without being shown.
      Fields.SalesOrderLine_DispatchGrid_Columns.TrafficLightID = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_DispatchList.Fields.TRAFFICLIGHTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Fields.SalesOrderLine_DispatchGrid_Columns.SalesOrderLineNoText = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_DispatchList.Fields.SALESORDERLINENOTEXT, ColumnType.Text, "Sales Order Line No Text", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Fields.SalesOrderLine_DispatchGrid_Columns.ProductFullName = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_DispatchList.Fields.PRODUCTFULLNAME, ColumnType.Text, "Product Full Name", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Fields.SalesOrderLine_DispatchGrid_Columns.ProductCode = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_DispatchList.Fields.PRODUCTCODE, ColumnType.Text, "Product Code", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Fields.SalesOrderLine_DispatchGrid_Columns.ItemQty = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_DispatchList.Fields.ITEMQTY, ColumnType.Numeric, "Item Qty", 80, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
      ' The item, dispatch, outstanding and return quantities are all read-only "n0" columns. None
      ' of them is summed.
      Fields.SalesOrderLine_DispatchGrid_Columns.DispatchQty = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_DispatchList.Fields.DISPATCHQTY, ColumnType.Numeric, "Dispatch Qty", 80, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
      Fields.SalesOrderLine_DispatchGrid_Columns.OutstandingQty = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_DispatchList.Fields.OUTSTANDINGQTY, ColumnType.Numeric, "Outstanding Qty", 80, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
      Fields.SalesOrderLine_DispatchGrid_Columns.ReturnQty = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_DispatchList.Fields.RETURNQTY, ColumnType.Numeric, "Return Qty", 80, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
      Fields.SalesOrderLine_DispatchGrid_Columns.DeliveryStatusName = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_DispatchList.Fields.DELIVERYSTATUSNAME, ColumnType.Text, "Delivery Status Name", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The dispatch grid is keyed on SALESORDERLINEID and read-only, with all flags False.
      Me.SalesOrderLine_DispatchGrid = New CloudStreet.WinForms.Controls.Grids.Grid("SalesOrderLine_DispatchGrid", GetType(Fields.SalesOrderLine_DispatchGrid_Columns), QUAVIRA.Common.DAL.Silos.SalesOrderLine_DispatchList.Fields.SALESORDERLINEID, PermissionType.Read, False, False, False, False, False, False, "Sales")

      ' The tab strip takes the tabs in this list order, which sets their order on screen. All
      ' sixteen tabs created above are included. The second argument "Main" equals MainTab's Name,
      ' so renaming that tab's Name requires changing this string as well.
      Me.Tabs = New TabStrip(New List(Of Tab)({Me.MainTab, Me.WooCommerceErrorTab, Me.SalesOrderLineTab, Me.SalesOrderCreditLineTab, Me.DeliveryDetailsTab, Me.SalesOrderLine_VCISTab, Me.ClientReceiptReconciliationTab, Me.SalesOrderLine_DispatchTab, Me.SalesOrder_DispatchReportTab, Me.SalesOrder_PickListReportTab, Me.SalesOrder_VCISOrderReportTab, Me.SalesOrder_TastingNotesGiftReportTab, Me.SalesOrder_TastingNotesReportTab, Me.SalesOrderReportTab, Me.SalesOrder_BrokingReportTab, Me.HistoryTab}), "Main")
      ' Key handlers are wired up last, after the tab strip holds every tab. This is the only
      ' place the stored configuration is used in this file.
      Me.Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

  End Class
End Namespace
