' Builds, in one constructor, every control that a client receipts and refunds list screen needs.
' These are the header labels, a collapsible filter panel with its buttons and validation label,
' the add and export buttons, one filter control with a caption label per filter, and a single tab
' holding a grid. Grid columns are stored in the shared properties of the nested Grid_Columns
' structure, and the grid is given that structure's type rather than a list of columns. The order
' of construction matters: the configuration is stored first because the tab strip uses it at the
' very end, and the hidden flag columns are created before the dropdown column whose menu items
' point at them. Nothing here loads or filters data; the properties only expose the configured
' controls.
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Main.Screens.ClientReceipt.List
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Base
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Security
Imports Telerik.WinControls.UI
Imports CloudStreet.WinForms.Settings

Namespace ClientReceipt.List

  ''' <summary>
  ''' Holds the screen's controls as auto-properties that the constructor fills. Only the three
  ''' header labels are declared as IFields members; every other control is reached through the
  ''' class itself.
  ''' </summary>
  Public Class Fields
    Implements IFields

#Region " Member Variables "
    ''' <summary>
    ''' Read only once, by the tab strip's key handlers at the end of the constructor; being
    ''' ReadOnly, it stays the configuration that was passed in.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
#End Region

    ''' <summary>
    ''' Creates each control and applies its permission settings right after creating it. Because
    ''' the Grid_Columns properties are Shared, every call to this constructor reassigns the same
    ''' column set rather than building one per instance.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)
      _cfg = configuration

      HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Client Receipts/Refunds"}
      HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
      ' The caption is concatenated once, here, from the current user's display name and role, so
      ' it does not follow later changes to the current user. AutoSize is off and alignment is
      ' top-right, so the text sits against the right edge of whatever width the layout gives the
      ' label.
      HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25F, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

      ' There are two "Filters" captions because the panel has expanded and collapsed states. The
      ' collapsed one below is drawn vertically so it fits a narrow strip, and the << and >>
      ' buttons switch between the two states.
      FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
      FilterPanelCollapsedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = System.Windows.Forms.Orientation.Vertical}
      FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
      FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}
      FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
      FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}
      ' Starts with an empty caption; validation text is expected to be set on it later. It is one
      ' of the three caption-only labels marked Unsecured just below.
      Filter_ValidationLabel = New Label With {.Caption = "", .Font = StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}

      ' The panel captions and the validation label are given Unsecured design permissions, while
      ' the collapse, expand, filter and clear buttons get no permission settings here.
      FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Unsecured
      FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Unsecured
      Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Unsecured

      ' The Name "Grid" is the same string passed to the TabStrip below as its starting tab, so
      ' the two must be changed together.
      GridTab = New Tab With {.Name = "Grid", .Caption = "Client Receipts/Refunds"}
      GridTab.ControlPermissions.SecurityGroup = "Sales"

      ' Both add buttons are flagged as data actions while the export button is not. All three
      ' buttons, like the tab, belong to the Sales security group.
      AddClientReceiptButton = New Button With {.Caption = "&Add Receipt", .Name = "AddClientReceipt", .Height = 29, .IsDataAction = True}
      AddClientReceiptButton.ControlPermissions.SecurityGroup = "Sales"

      AddClientPaymentButton = New Button With {.Caption = "Add &Refund", .Name = "AddClientPayment", .Height = 29, .IsDataAction = True}
      AddClientPaymentButton.ControlPermissions.SecurityGroup = "Sales"

      ExportReportButton = New Button With {.Caption = "E&xport to Excel", .Name = "ExportReport", .Height = 29, .IsDataAction = False}
      ExportReportButton.ControlPermissions.SecurityGroup = "Sales"

      ' The client filter is a free text box with a ">>" selector button rather than a combo box.
      ' It and its label are the only filter controls marked Secured; the selector button gets no
      ' permission settings at all.
      ClientIDFilterSelector = New NonMaskedTextBox With {.Name = "ClientIDFilterSelector", .IsFilter = True, .Height = 23}
      ClientIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.Secured
      ClientIDFilterSelector_Label = New Label With {.ForeColor = Color.White, .Caption = "Client:"}
      ClientIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.Secured
      ClientIDFilterSelector_Button = New Button With {.Caption = ">>"}

      ' Created without items; nothing in this class fills the payment method or depot lists.
      PaymentMethodIDFilterComboBox = New ComboBox With {.Name = "PaymentMethodIDFilterComboBox", .IsFilter = True, .Height = 23}
      PaymentMethodIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Unsecured
      PaymentMethodIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Type:"}
      PaymentMethodIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Unsecured

      ' Integer-typed, and limited to plus or minus two billion, just inside Integer's range. The
      ' "d0" format gives whole numbers without group separators, so 1234 shows as "1234".
      VoucherNoFilterTextBox = New MaskedNumericTextBox(Of Integer) With {.Name = "VoucherNoFilterTextBox", .FormatString = "d0", .MinValue = -2000000000, .MaxValue = 2000000000, .PlaceholderText = "Super Filter", .IsFilter = True, .Height = 23}
      VoucherNoFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Unsecured
      VoucherNoFilterTextBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Gift Voucher No:"}
      VoucherNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Unsecured

      LocationIDFilterComboBox = New ComboBox With {.Name = "LocationIDFilterComboBox", .IsFilter = True, .Height = 23}
      LocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Unsecured
      LocationIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Depot:"}
      LocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Unsecured

      ' Both bounds use 01 for day and month, so CDate reads them the same under any culture's
      ' day/month order. The display format puts the day first, and the To picker below repeats
      ' the same range and format.
      DateFromFilterDatePicker = New DatePicker With {.Name = "DateFromFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
      DateFromFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Unsecured
      DateFromFilterDatePicker_Label = New Label With {.ForeColor = Color.White, .Caption = "From Date:"}
      DateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Unsecured

      DateToFilterDatePicker = New DatePicker With {.Name = "DateToFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
      DateToFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Unsecured
      DateToFilterDatePicker_Label = New Label With {.ForeColor = Color.White, .Caption = "To Date:"}
      DateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Unsecured

      ' Separate check boxes are used for including and for excluding the agency flag; each one
      ' corresponds to a hidden check-box column, IsWWAgency or IsNotWWAgency, in the grid.
      IsWWAgencyFilterCheckBox = New CheckBox With {.Name = "IsWWAgencyFilterCheckBox", .IsFilter = True, .Height = 23}
      IsWWAgencyFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Unsecured
      IsWWAgencyFilterCheckBox_Label = New Label With {.ForeColor = Color.White, .Caption = "QUAVIRA Agencies?:"}
      IsWWAgencyFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Unsecured

      IsNotWWAgencyFilterCheckBox = New CheckBox With {.Name = "IsNotWWAgencyFilterCheckBox", .IsFilter = True, .Height = 23}
      IsNotWWAgencyFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Unsecured
      IsNotWWAgencyFilterCheckBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Non QUAVIRA Agencies?:"}
      IsNotWWAgencyFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Unsecured

      ' The six COLUMN_ entries are hidden text columns named by string literals, not by silo
      ' field constants. They all share one argument pattern except COLUMN_ERRORBUTTON, which has
      ' 21 in the fourth argument and is pinned to the left.
      Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' These hidden columns carry IDs and flags taken from the silo's field constants.
      ' HasSalesOrder, IsAdjustment, IsNonAdjustmentPayment and IsNonAdjustmentReceipt are
      ' check-box columns that must be assigned before the dropdown column below, because its menu
      ' items store references to them.
      Grid_Columns.ClientID = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientReceipt.Fields.CLIENTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.ClientReceiptID = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientReceipt.Fields.CLIENTRECEIPTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.HasSalesOrder = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientReceipt.Fields.HASSALESORDER, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.IsAdjustment = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientReceipt.Fields.ISADJUSTMENT, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.IsNonAdjustmentPayment = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientReceipt.Fields.ISNONADJUSTMENTPAYMENT, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.IsNonAdjustmentReceipt = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientReceipt.Fields.ISNONADJUSTMENTRECEIPT, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.IsNotWWAgency = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientReceipt.Fields.ISNOTWWAGENCY, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.IsWWAgency = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientReceipt.Fields.ISWWAGENCY, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.LocationID = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientReceipt.Fields.LOCATIONID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.PaymentMethodID = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientReceipt.Fields.PAYMENTMETHODID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.SalesOrderID = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientReceipt.Fields.SALESORDERID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' The visible data columns are Secured and in the Sales group, with the third argument as
      ' header text. This one is ColumnType.Text yet carries "dd MMM yyyy HH:mm" in both format
      ' slots, which gives an abbreviated month name and a 24-hour clock. It is also the only
      ' visible column that is centred.
      Grid_Columns.ReceiptDateTime = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientReceipt.Fields.RECEIPTDATETIME, ColumnType.Text, "Receipt Date", 140, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
      Grid_Columns.LocationName = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientReceipt.Fields.LOCATIONNAME, ColumnType.Text, "Depot", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 50, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.AddedByUserInitials = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientReceipt.Fields.ADDEDBYUSERINITIALS, ColumnType.Text, "Added By", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 4, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' vbCrLf splits the header over two lines, with "Related" above "Sale By". The sales order
      ' number column below does the same.
      Grid_Columns.SaleByUserInitials = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientReceipt.Fields.SALEBYUSERINITIALS, ColumnType.Text, "Related" & vbCrLf & "Sale By", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 4, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.SalesOrderNoText = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientReceipt.Fields.SALESORDERNOTEXT, ColumnType.Text, "Related" & vbCrLf & "Sales Order No", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 6, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.PaymentMethodName = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientReceipt.Fields.PAYMENTMETHODNAME, ColumnType.Text, "Payment Type", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 25, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Right-aligned like the amount column. In the first format slot, the "#" placeholders print
      ' no leading zeros, and .NET custom formatting turns 0 into an empty string, so a zero
      ' voucher number shows blank. The second slot uses "d0", like the filter box.
      Grid_Columns.VoucherNo = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientReceipt.Fields.VOUCHERNO, ColumnType.Numeric, "Voucher No", 60, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#################", "d0", Nothing)
      Grid_Columns.ClientName = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientReceipt.Fields.CLIENTNAME, ColumnType.Text, "Client", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 100, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The only column with a summary. Sum together with "c2" totals the amounts as currency to
      ' two decimals; for example, rows of 10 and 2.5 total 12.5, which shows as 12.50 with the
      ' current culture's currency symbol.
      Grid_Columns.ReceiptAmt = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientReceipt.Fields.RECEIPTAMT, ColumnType.Numeric, "Amount", 90, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.Sum, "c2", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
      ' Pinned right, so it stays in view while the other columns scroll. It is Unsecured and in
      ' the "Universal Full Access" group, unlike the Sales data columns. Each menu item's last
      ' argument is one of the hidden flag columns above. Those Shared properties start as
      ' Nothing, so moving this statement above their assignments would hand the items Nothing.
      ' The adjustment item alone uses the "Clients" group, and only the receipt item has its
      ' sixth argument True.
      Grid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.DropDownButton, "View Related >>", 100, PinnedColumnPosition.Right, PermissionType.Unsecured, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing,
        New List(Of DropDownButtonMenuItem) From {
          New DropDownButtonMenuItem("GRID_EDITCLIENTRECEIPTBUTTON", "Receipt >>", Nothing, "GridDropdownButton", "Sales", True, False, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.IsNonAdjustmentReceipt),
          New DropDownButtonMenuItem("GRID_EDITCLIENTPAYMENTBUTTON", "Refund >>", Nothing, "GridDropdownButton", "Sales", False, False, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.IsNonAdjustmentPayment),
          New DropDownButtonMenuItem("GRID_EDITCLIENTRECEIPT_ADJUSTMENTBUTTON", "Adjustment >>", Nothing, "GridDropdownButton", "Clients", False, False, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.IsAdjustment),
          New DropDownButtonMenuItem("GRID_EDITSALESORDERBUTTON", "Sales Order Details >>", Nothing, "GridDropdownButton", "Sales", False, False, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.HasSalesOrder)
        }, Nothing, Nothing, Nothing)

      ' Built only after every Grid_Columns property is set, and given the structure's type
      ' instead of a column list. The receipt ID field it receives is the same field behind the
      ' hidden ClientReceiptID column.
      Grid = New Grid("Grid", GetType(Grid_Columns), QUAVIRA.Common.DAL.Silos.ClientReceipt.Fields.CLIENTRECEIPTID, PermissionType.Unsecured, False, False, False, False, False, False, "Sales", False, Nothing, Nothing, Nothing, False, False)

      ' A strip with a single tab that starts on "Grid", matching GridTab's Name.
      ' UseCustomKeyHandlers is the only use of _cfg, which is why the field is stored as the
      ' constructor's first step.
      Tabs = New TabStrip(New List(Of Tab)(New Tab() {GridTab}), "Grid")
      Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

#Region " Properties "
    ''' <summary>
    ''' These three header labels are the only properties bound to IFields members.
    ''' </summary>
    Public Property HeaderPanelTitleLabel() As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel() As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel() As Label Implements IFields.HeaderPanelUserInfoLabel

    ''' <summary>
    ''' The filter panel's buttons and labels, created together near the start of the constructor.
    ''' </summary>
    Public Property FilterPanelClearButton() As Button
    Public Property FilterPanelFilterButton() As Button
    Public Property FilterPanelExpandedFilterLabel() As Label
    Public Property FilterPanelCollapsedFilterLabel() As Label
    Public Property FilterPanelCollapseButton() As Button
    Public Property FilterPanelExpandButton() As Button
    Public Property Filter_ValidationLabel() As Label

    ''' <summary>
    ''' Nullable, with an inline default, so it holds 283 from construction until something
    ''' reassigns it.
    ''' </summary>
    Public Property AppScreenID() As Integer? = 283

    Public Property Tabs() As TabStrip
    Public Property GridTab() As Tab

    Public Property AddClientReceiptButton() As Button
    Public Property AddClientPaymentButton() As Button
    Public Property ExportReportButton() As Button

    Public Property ClientIDFilterSelector() As NonMaskedTextBox
    ''' <summary>
    ''' Not set anywhere in this class, so it stays Nothing until other code assigns it. It is
    ''' separate from the text held by ClientIDFilterSelector.
    ''' </summary>
    Public Property ClientID() As Integer?
    Public Property ClientIDFilterSelector_Button() As Button
    Public Property ClientIDFilterSelector_Label() As Label

    Public Property PaymentMethodIDFilterComboBox() As ComboBox
    Public Property PaymentMethodIDFilterComboBox_Label() As Label

    Public Property VoucherNoFilterTextBox() As MaskedNumericTextBox(Of Integer)
    Public Property VoucherNoFilterTextBox_Label() As Label

    Public Property LocationIDFilterComboBox() As ComboBox
    Public Property LocationIDFilterComboBox_Label() As Label

    Public Property DateFromFilterDatePicker() As DatePicker
    Public Property DateFromFilterDatePicker_Label() As Label

    Public Property DateToFilterDatePicker() As DatePicker
    Public Property DateToFilterDatePicker_Label() As Label

    Public Property IsWWAgencyFilterCheckBox() As CheckBox
    Public Property IsWWAgencyFilterCheckBox_Label() As Label

    Public Property IsNotWWAgencyFilterCheckBox() As CheckBox
    Public Property IsNotWWAgencyFilterCheckBox_Label() As Label

    ''' <summary>
    ''' Created from the Grid_Columns type after all of its columns are assigned.
    ''' </summary>
    Public Property Grid() As Grid

#End Region

#Region " Screen Structure "
    ''' <summary>
    ''' A Friend structure used only to hold Shared properties, so there is one column set for the
    ''' whole program rather than one per Fields object. The grid receives GetType(Grid_Columns),
    ''' and the dropdown menu items hold references to four of these columns.
    ''' </summary>
    Friend Structure Grid_Columns

      ''' <summary>
      ''' Hidden columns named by literals and created first in the constructor.
      ''' </summary>
      Public Shared Property COLUMN_ISVALID As GridColumn
      Public Shared Property COLUMN_HASCHANGED As GridColumn
      Public Shared Property COLUMN_ISDELETED As GridColumn
      Public Shared Property COLUMN_ERRORFLAG As GridColumn
      Public Shared Property COLUMN_ERRORBUTTON As GridColumn
      Public Shared Property COLUMN_ERRORTEXT As GridColumn

      ''' <summary>
      ''' Hidden ID and flag columns; four of the flags are also attached to the dropdown menu
      ''' items.
      ''' </summary>
      Public Shared Property ClientID As GridColumn
      Public Shared Property ClientReceiptID As GridColumn
      Public Shared Property HasSalesOrder As GridColumn
      Public Shared Property IsAdjustment As GridColumn
      Public Shared Property IsNonAdjustmentPayment As GridColumn
      Public Shared Property IsNonAdjustmentReceipt As GridColumn
      Public Shared Property IsNotWWAgency As GridColumn
      Public Shared Property IsWWAgency As GridColumn
      Public Shared Property LocationID As GridColumn
      Public Shared Property PaymentMethodID As GridColumn
      Public Shared Property SalesOrderID As GridColumn

      ''' <summary>
      ''' Visible columns, listed in the same order the constructor creates them.
      ''' </summary>
      Public Shared Property ReceiptDateTime As GridColumn
      Public Shared Property LocationName As GridColumn
      Public Shared Property AddedByUserInitials As GridColumn
      Public Shared Property SaleByUserInitials As GridColumn
      Public Shared Property SalesOrderNoText As GridColumn
      Public Shared Property PaymentMethodName As GridColumn
      Public Shared Property VoucherNo As GridColumn
      Public Shared Property ClientName As GridColumn
      Public Shared Property ReceiptAmt As GridColumn
      ''' <summary>
      ''' Apart from the COLUMN_ entries, this is the only column whose name is a literal rather
      ''' than a silo field constant.
      ''' </summary>
      Public Shared Property GridDropdownButton As GridColumn
    End Structure
#End Region

  End Class

End Namespace
