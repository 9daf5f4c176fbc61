' Builds every control and grid column that a client statement list screen shows, and exposes them
' as public properties for the screen to lay out and wire up. All construction happens in the
' constructor, in a fixed order: header labels, filter panel labels and buttons, the grid tab and
' action buttons, then each filter input with its caption label. Next it fills the Shared
' properties of Grid_Columns, and only after every column exists does it build the Grid from that
' structure's type. The TabStrip is created last, from GridTab, and is given the stored
' configuration. Because Grid_Columns holds Shared properties, each new Fields instance replaces
' the column objects that every instance sees.
Imports System.Drawing
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Layout.Tabs
Imports QUAVIRA.Common.DAL.Silos
Namespace ClientStatement.List
Public Class Fields
    Implements CloudStreet.WinForms.Interfaces.IFields
#Region " Constructor / Fields "

	''' <summary>
	''' Kept only so the TabStrip built at the end of the constructor can be handed it through
	''' UseCustomKeyHandlers; no other member reads it.
	''' </summary>
	Private ReadOnly _cfg As Configuration

	''' <summary>
	''' Order matters here: the Grid_Columns properties must all be assigned before the Grid is
	''' built from GetType(Grid_Columns), and GridTab must exist before the TabStrip that wraps it.
	''' </summary>
	Public Sub New(configuration As Configuration)

        _cfg = configuration

        ' The title caption is fixed. The subtitle on the next line is styled but has no caption,
        ' so whatever text it shows must be set by other code.
        Me.HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14.0F), .ForeColor = Color.White, .Caption = "Client Statements"}
		Me.HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12.0F), .ForeColor = Color.Yellow}
		' The caption is worked out once, from WFSV.CurrentUser at construction: display name,
		' then " - ", then role. It is not refreshed afterwards. AutoSize is off and the text is
		' aligned top-right, so the text sits in the right corner of whatever width the layout
		' gives the label.
		Me.HeaderPanelUserInfoLabel = New Label() With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25F), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

		' Two labels carry the same "Filters" caption. The vertical one is meant for the collapsed
		' panel, where only a narrow strip is shown.
		Me.FilterPanelExpandedFilterLabel = New Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14.0F), .ForeColor = Color.White}
		Me.FilterPanelCollapsedFilterLabel = New Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14.0F), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
		' The collapse and expand buttons share the 29 height used by the other panel buttons, so
		' they line up in a row.
		Me.FilterPanelCollapseButton = New Button() With {.Caption = "<<", .Height = 29}
		Me.FilterPanelExpandButton = New Button() With {.Caption = ">>", .Height = 29}
		' By the WinForms convention, the ampersand makes the following letter the access key,
		' here F for Filter and L for Clear.
		Me.FilterPanelFilterButton = New Button() With {.Caption = "&Filter", .Height = 29}
		Me.FilterPanelClearButton = New Button() With {.Caption = "C&lear", .Height = 29}
		' Starts with an empty caption and uses a bold 8pt yellow-toned colour. Its text is filled
		' in by other code when filter input fails validation.
		Me.Filter_ValidationLabel = New Label() With {.Caption = "", .Font = StyleHelper.GetFont(8.0F, True), .ForeColor = Color.FromArgb(255, 247, 91)}

		' These two filter labels and the validation label take Inherited design permission, so
		' they follow whatever permission their container resolves to rather than having their
		' own.
		Me.FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Inherited
		Me.FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Inherited
		Me.Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Inherited

        ' The tab and every action button below belong to the "Sales" security group, the same
        ' group given to the visible grid columns and to the Grid itself.
        Me.GridTab = New Tab() With {.Name = "Grid", .Caption = "Client Statements"}
		Me.GridTab.ControlPermissions.SecurityGroup = "Sales"

        ' Each action button gets a Name, separate from its caption, with the access key marked by
        ' the ampersand. IsDataAction is set to True on the three generate and email buttons.
        Me.AddClientStatementButton = New Button() With {.Caption = "Gener&ate Statement", .Name = "AddClientStatement", .Height = 29}
		Me.AddClientStatementButton.IsDataAction = True
		Me.AddClientStatementButton.ControlPermissions.SecurityGroup = "Sales"
        Me.GenerateAllStatementsButton = New Button() With {.Caption = "Gene&rate All Statements", .Name = "GenerateAllStatements", .Height = 29}
		Me.GenerateAllStatementsButton.IsDataAction = True
		Me.GenerateAllStatementsButton.ControlPermissions.SecurityGroup = "Sales"
        Me.AddClientStatement_ProcessButton = New Button() With {.Caption = "&Email All Statements", .Name = "AddClientStatement_Process", .Height = 29}
		Me.AddClientStatement_ProcessButton.IsDataAction = True
		Me.AddClientStatement_ProcessButton.ControlPermissions.SecurityGroup = "Sales"

        ' The export button is the only action button with IsDataAction set to False, which sets
        ' it apart from the three statement-producing buttons above it.
        Me.ExportClientStatementListButton = New Button() With {.Caption = "E&xport Client Statements", .Name = "ExportClientStatementList", .Height = 29}
		Me.ExportClientStatementListButton.IsDataAction = False
		Me.ExportClientStatementListButton.ControlPermissions.SecurityGroup = "Sales"

		' Free-text search filter. Every filter input is flagged IsFilter and given a height of
		' 23. Each has a companion _Label with white text for the dark filter panel.
		Me.DBSearchTextFilterTextBox = New NonMaskedTextBox() With {.Name = "DBSearchTextFilterTextBox", .IsFilter = True, .Height = 23}
		Me.DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Inherited
		Me.DBSearchTextFilterTextBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Search:"}
		Me.DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Inherited

		' Combo box filters are created empty here; their item lists must be loaded elsewhere
		' before they offer any choice.
		Me.ClientTypeIDFilterComboBox = New ComboBox() With {.Name = "ClientTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
		Me.ClientTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Inherited
		Me.ClientTypeIDFilterComboBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Client Type:"}
		Me.ClientTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Inherited

		' The client filter is a text box paired with a ">>" button and the ClientID property, not
		' a combo box. Unlike the other filters, it and its label use Visible rather than
		' Inherited design permission, so they are shown regardless of the container's permission.
		Me.ClientIDFilterSelector = New NonMaskedTextBox() With {.Name = "ClientIDFilterSelector", .IsFilter = True, .Height = 23}
		Me.ClientIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.Visible
		Me.ClientIDFilterSelector_Label = New Label() With {.ForeColor = Color.White, .Caption = "Client:"}
		Me.ClientIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.Visible
        ' The selector button has no Name and no explicit height, unlike the other buttons in this
        ' class.
        Me.ClientIDFilterSelector_Button = New Button() With {.Caption = ">>"}

		Me.AccountManagerUIDFilterComboBox = New ComboBox() With {.Name = "AccountManagerUIDFilterComboBox", .IsFilter = True, .Height = 23}
		Me.AccountManagerUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Inherited
		Me.AccountManagerUIDFilterComboBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Account Manager:"}
		Me.AccountManagerUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Inherited

        Me.LastSaleLocationIDFilterComboBox = New ComboBox() With {.Name = "LastSaleLocationIDFilterComboBox", .IsFilter = True, .Height = 23}
		Me.LastSaleLocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Inherited
        ' The caption tells users that this filter only covers depots recorded as the last non-web
        ' sale location.
        Me.LastSaleLocationIDFilterComboBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Last Sale Depot (Non-web):"}
		Me.LastSaleLocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Inherited

		Me.FilterDirectDebitScheduleTypeIDFilterComboBox = New ComboBox() With {.Name = "FilterDirectDebitScheduleTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
		Me.FilterDirectDebitScheduleTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Inherited
		Me.FilterDirectDebitScheduleTypeIDFilterComboBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Direct Debit Type:"}
		Me.FilterDirectDebitScheduleTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Inherited

		' Both date filters show dd/MM/yyyy and are bounded to the same range. The bounds come
		' from CDate on strings, which parses using the current culture. Day and month are both
		' 01, so each string gives the same date whether the culture reads day-first or
		' month-first.
		Me.FromDateFilterDatePicker = New DatePicker() With {.Name = "FromDateFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
		Me.FromDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Inherited
		Me.FromDateFilterDatePicker_Label = New Label() With {.ForeColor = Color.White, .Caption = "From Date:"}
		Me.FromDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Inherited

        ' Nothing in this class requires the From date to be earlier than the To date; any such
        ' check must happen where the filters are applied.
        Me.ToDateFilterDatePicker = New DatePicker() With {.Name = "ToDateFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
		Me.ToDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Inherited
		Me.ToDateFilterDatePicker_Label = New Label() With {.ForeColor = Color.White, .Caption = "To Date:"}
		Me.ToDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Inherited

		' Boolean filters are check boxes with the standard filter height. Each label caption ends
		' in "?:" to read as a yes/no question.
		Me.HasPositiveStatementBalanceFilterCheckBox = New CheckBox() With {.Name = "HasPositiveStatementBalanceFilterCheckBox", .IsFilter = True, .Height = 23}
		Me.HasPositiveStatementBalanceFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Inherited
		Me.HasPositiveStatementBalanceFilterCheckBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Positive Balance Only?:"}
		Me.HasPositiveStatementBalanceFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Inherited

		' The agency and non-agency check boxes below are independent. Nothing here stops both
		' being ticked at once, or neither.
		Me.IsWWAgencyFilterCheckBox = New CheckBox() With {.Name = "IsWWAgencyFilterCheckBox", .IsFilter = True, .Height = 23}
		Me.IsWWAgencyFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Inherited
		Me.IsWWAgencyFilterCheckBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "QUAVIRA Agencies?:"}
		Me.IsWWAgencyFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Inherited

		Me.IsNotWWAgencyFilterCheckBox = New CheckBox() With {.Name = "IsNotWWAgencyFilterCheckBox", .IsFilter = True, .Height = 23}
		Me.IsNotWWAgencyFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Inherited
		Me.IsNotWWAgencyFilterCheckBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Non QUAVIRA Agencies?:"}
		Me.IsNotWWAgencyFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Inherited

		' The caption "Current Only?" is shown for the IsNotSent filter. The matching hidden grid
		' column is IsNotSent, while the visible grid column is IsSent.
		Me.IsNotSentFilterCheckBox = New CheckBox() With {.Name = "IsNotSentFilterCheckBox", .IsFilter = True, .Height = 23}
		Me.IsNotSentFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Inherited
        Me.IsNotSentFilterCheckBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Current Only?:"}
		Me.IsNotSentFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Inherited

		' GridColumn takes 25 positional arguments. Read from these calls, the first is the column
		' name, the second its type, the third the header text, the fifth the pinning and the
		' sixth the permission. These three bookkeeping columns are hidden, typed String, and
		' named by literals rather than by ClientStatement_List.Fields constants.
		Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

		' The three error columns are hidden like the row-state columns above, but the button
		' column is pinned Left and given 21 as its fourth argument.
		Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.String, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Hidden key and filter columns are named by ClientStatement_List.Fields constants. IDs
        ' are typed Number and flags Boolean, so those values travel with each row without being
        ' shown. ClientStatementID among them is the key field passed to the Grid below.
        Grid_Columns.AccountManagerUID = New GridColumn(ClientStatement_List.Fields.ACCOUNTMANAGERUID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ClientID = New GridColumn(ClientStatement_List.Fields.CLIENTID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ClientStatementID = New GridColumn(ClientStatement_List.Fields.CLIENTSTATEMENTID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ClientTypeID = New GridColumn(ClientStatement_List.Fields.CLIENTTYPEID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.FilterDirectDebitScheduleTypeID = New GridColumn(ClientStatement_List.Fields.FILTERDIRECTDEBITSCHEDULETYPEID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.HasPositiveStatementBalance = New GridColumn(ClientStatement_List.Fields.HASPOSITIVESTATEMENTBALANCE, ColumnType.Boolean, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsNotSent = New GridColumn(ClientStatement_List.Fields.ISNOTSENT, ColumnType.Boolean, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsNotWWAgency = New GridColumn(ClientStatement_List.Fields.ISNOTWWAGENCY, ColumnType.Boolean, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsWWAgency = New GridColumn(ClientStatement_List.Fields.ISWWAGENCY, ColumnType.Boolean, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.LastSaleLocationID = New GridColumn(ClientStatement_List.Fields.LASTSALELOCATIONID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Visible columns appear in the order they are assigned here. vbCrLf in a header splits it
        ' over two lines, so "Statement" & vbCrLf & "No" shows as Statement above No. Text columns
        ' that leave the fourth argument Nothing carry a number as the eleventh argument instead:
        ' 5 here, 100 for Client.
        Grid_Columns.StatementNoText = New GridColumn(ClientStatement_List.Fields.STATEMENTNOTEXT, ColumnType.String, "Statement" & vbCrLf & "No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, 5, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The two "dd MMM yyyy" arguments render a two-digit day, the abbreviated month name and a
        ' four-digit year. The content is centred rather than left-aligned.
        Grid_Columns.StatementDate = New GridColumn(ClientStatement_List.Fields.STATEMENTDATE, ColumnType.String, "Statement Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
        Grid_Columns.ClientName = New GridColumn(ClientStatement_List.Fields.CLIENTNAME, ColumnType.String, "Client", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, 100, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ClientTypeName = New GridColumn(ClientStatement_List.Fields.CLIENTTYPENAME, ColumnType.String, "Client" & vbCrLf & "Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, 15, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.AccountManagerUserDisplayName = New GridColumn(ClientStatement_List.Fields.ACCOUNTMANAGERUSERDISPLAYNAME, ColumnType.String, "Account" & vbCrLf & "Manager", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, 30, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.LastSaleLocationName = New GridColumn(ClientStatement_List.Fields.LASTSALELOCATIONNAME, ColumnType.String, "Last Sale Depot" & vbCrLf & "(Non-web)", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, 50, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.DirectDebitScheduleTypeName = New GridColumn(ClientStatement_List.Fields.DIRECTDEBITSCHEDULETYPENAME, ColumnType.String, "Direct Debit" & vbCrLf & "Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, 25, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' "c2" is the .NET currency format with two decimals in the current culture. For example,
        ' 1234.5 shows as 1,234.50 with that culture's currency symbol. The money columns are
        ' right-aligned so the decimals line up.
        Grid_Columns.SaleTotal = New GridColumn(ClientStatement_List.Fields.SALETOTAL, ColumnType.Number, "Total" & vbCrLf & "Sales", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
        Grid_Columns.ReceiptTotal = New GridColumn(ClientStatement_List.Fields.RECEIPTTOTAL, ColumnType.Number, "Total" & vbCrLf & "Receipts", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
        ' From StatementBalance onward, the columns pass ColumnSummaryType.Sum with "c2" as the
        ' summary format, so they get a currency total. Total Sales and Total Receipts pass None
        ' and get no total.
        Grid_Columns.StatementBalance = New GridColumn(ClientStatement_List.Fields.STATEMENTBALANCE, ColumnType.Number, "Statement" & vbCrLf & "Balance", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.Sum, "c2", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
        ' The age bucket headers share their boundaries (30, 60, 90, 120 days). Which bucket a
        ' boundary day lands in is decided by the data that fills these fields, not by this class.
        Grid_Columns.AgeCurrent = New GridColumn(ClientStatement_List.Fields.AGECURRENT, ColumnType.Number, "30 days" & vbCrLf & "or less", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.Sum, "c2", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
        Grid_Columns.Age30Days = New GridColumn(ClientStatement_List.Fields.AGE30DAYS, ColumnType.Number, "30-60" & vbCrLf & "days", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.Sum, "c2", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
        Grid_Columns.Age60Days = New GridColumn(ClientStatement_List.Fields.AGE60DAYS, ColumnType.Number, "60-90" & vbCrLf & "days", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.Sum, "c2", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
        Grid_Columns.Age90Days = New GridColumn(ClientStatement_List.Fields.AGE90DAYS, ColumnType.Number, "90-120" & vbCrLf & "days", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.Sum, "c2", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
        Grid_Columns.AgeOlderDays = New GridColumn(ClientStatement_List.Fields.AGEOLDERDAYS, ColumnType.Number, "120+" & vbCrLf & "days", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.Sum, "c2", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
        ' IsSent is the visible Boolean column, centred, with 60 as its fourth argument.
        ' IsNotSent, above, stays hidden for filtering.
        Grid_Columns.IsSent = New GridColumn(ClientStatement_List.Fields.ISSENT, ColumnType.Boolean, "Sent?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The edit column is the only one with type Button, pinning Right, and True as its seventh
        ' argument. It is named by a literal and shows ">>" as its header. Its permission is
        ' Inherited, so it follows the grid's permission.
        Grid_Columns.EditClientStatementButton = New GridColumn("GRID_EDITCLIENTSTATEMENTBUTTON", ColumnType.Button, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Inherited, True, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		' Built only after every Grid_Columns property is assigned, because the Grid receives that
		' structure's type. CLIENTSTATEMENTID is passed as the key field, and "Sales" as its
		' security group.
		Grid = New Grid("Grid", GetType(Grid_Columns), ClientStatement_List.Fields.CLIENTSTATEMENTID, PermissionType.Inherited, False, False, False, False, False, False, "Sales", False, Nothing, Nothing, Nothing, False, False)

		' The strip holds the single GridTab. The "Grid" argument matches that tab's Name.
		Me.Tabs = New TabStrip(New List(Of Tab)(New Tab() {Me.GridTab}), "Grid")
		' Uses the configuration stored at the start of the constructor. This is the only place
		' _cfg is read.
		Me.Tabs.UseCustomKeyHandlers(_cfg)

    End Sub

#End Region

#Region " Form Controls "
    ''' <summary>
    ''' Nullable, initialised to 295 by the property initialiser before the constructor body runs.
    ''' Nothing in this class changes it.
    ''' </summary>
    Public Property AppScreenID As Integer? = 295
    ''' <summary>
    ''' Only the three header labels are declared as implementing IFields members. The remaining
    ''' properties are plain public properties of this class.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

	''' <summary>
	''' Filter panel chrome, created in the constructor and exposed so the hosting screen can place
	''' and wire it.
	''' </summary>
	Public Property FilterPanelClearButton As Button
	Public Property FilterPanelFilterButton As Button
	Public Property FilterPanelExpandedFilterLabel As Label
	Public Property FilterPanelCollapsedFilterLabel As Label
	Public Property FilterPanelCollapseButton As Button
	Public Property FilterPanelExpandButton As Button
	Public Property Filter_ValidationLabel As Label

	''' <summary>
	''' The TabStrip wraps GridTab and is built after it in the constructor.
	''' </summary>
	Public Property Tabs As TabStrip
	Public Property GridTab As Tab

    ''' <summary>
    ''' Action buttons, all in the "Sales" group. The first three are flagged as data actions and
    ''' the export button is not.
    ''' </summary>
    Public Property AddClientStatementButton As Button
    Public Property GenerateAllStatementsButton As Button
    Public Property AddClientStatement_ProcessButton As Button
    Public Property ExportClientStatementListButton As Button

	''' <summary>
	''' Each filter input is followed by its _Label property. Names repeat the control kind, for
	''' example FilterComboBox or FilterCheckBox.
	''' </summary>
	Public Property DBSearchTextFilterTextBox As NonMaskedTextBox
	Public Property DBSearchTextFilterTextBox_Label As Label
	Public Property ClientTypeIDFilterComboBox As ComboBox
	Public Property ClientTypeIDFilterComboBox_Label As Label
	Public Property ClientIDFilterSelector As NonMaskedTextBox
	''' <summary>
	''' Never assigned in this class, so it starts as Nothing. It sits with the client selector text
	''' box and button, not with the grid's ClientID column.
	''' </summary>
	Public Property ClientID As Integer?
	Public Property ClientIDFilterSelector_Button As Button
	Public Property ClientIDFilterSelector_Label As Label
	Public Property AccountManagerUIDFilterComboBox As ComboBox
	Public Property AccountManagerUIDFilterComboBox_Label As Label
	Public Property LastSaleLocationIDFilterComboBox As ComboBox
	Public Property LastSaleLocationIDFilterComboBox_Label As Label
	Public Property FilterDirectDebitScheduleTypeIDFilterComboBox As ComboBox
	Public Property FilterDirectDebitScheduleTypeIDFilterComboBox_Label As Label
	Public Property FromDateFilterDatePicker As DatePicker
	Public Property FromDateFilterDatePicker_Label As Label
	Public Property ToDateFilterDatePicker As DatePicker
	Public Property ToDateFilterDatePicker_Label As Label
	Public Property HasPositiveStatementBalanceFilterCheckBox As CheckBox
	Public Property HasPositiveStatementBalanceFilterCheckBox_Label As Label
	Public Property IsWWAgencyFilterCheckBox As CheckBox
	Public Property IsWWAgencyFilterCheckBox_Label As Label
	Public Property IsNotWWAgencyFilterCheckBox As CheckBox
	Public Property IsNotWWAgencyFilterCheckBox_Label As Label
	Public Property IsNotSentFilterCheckBox As CheckBox
	Public Property IsNotSentFilterCheckBox_Label As Label

    ''' <summary>
    ''' Holds only Shared properties, so it carries no instance data. It works as a named set of
    ''' columns that the Grid receives by type. Every Fields constructor reassigns all of them, so
    ''' the latest instance's column objects are the ones every reader sees.
    ''' </summary>
    Friend Structure Grid_Columns

        ''' <summary>
        ''' Row-state columns, all built hidden.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn

		''' <summary>
		''' Error columns, all hidden. Only the button column is pinned.
		''' </summary>
		Public Shared Property COLUMN_ERRORFLAG As GridColumn
		Public Shared Property COLUMN_ERRORBUTTON As GridColumn
		Public Shared Property COLUMN_ERRORTEXT As GridColumn

        ''' <summary>
        ''' Hidden data columns, assigned in the constructor from ClientStatement_List.Fields
        ''' constants.
        ''' </summary>
        Public Shared Property AccountManagerUID As GridColumn
        Public Shared Property ClientID As GridColumn
        Public Shared Property ClientStatementID As GridColumn
        Public Shared Property ClientTypeID As GridColumn
        Public Shared Property FilterDirectDebitScheduleTypeID As GridColumn
        Public Shared Property HasPositiveStatementBalance As GridColumn
        Public Shared Property IsNotSent As GridColumn
        Public Shared Property IsNotWWAgency As GridColumn
        Public Shared Property IsWWAgency As GridColumn
        Public Shared Property LastSaleLocationID As GridColumn

        ''' <summary>
        ''' Visible columns, in the same order as they are assigned in the constructor.
        ''' </summary>
        Public Shared Property StatementNoText As GridColumn
        Public Shared Property StatementDate As GridColumn
        Public Shared Property ClientName As GridColumn
        Public Shared Property ClientTypeName As GridColumn
        Public Shared Property AccountManagerUserDisplayName As GridColumn
        Public Shared Property LastSaleLocationName As GridColumn
        Public Shared Property DirectDebitScheduleTypeName As GridColumn
        Public Shared Property SaleTotal As GridColumn
        Public Shared Property ReceiptTotal As GridColumn
        Public Shared Property StatementBalance As GridColumn
        Public Shared Property AgeCurrent As GridColumn
        Public Shared Property Age30Days As GridColumn
        Public Shared Property Age60Days As GridColumn
        Public Shared Property Age90Days As GridColumn
        Public Shared Property AgeOlderDays As GridColumn
        Public Shared Property IsSent As GridColumn

		''' <summary>
		''' Right-pinned button column, assigned last in the constructor just before the Grid is
		''' created.
		''' </summary>
		Public Shared Property EditClientStatementButton As GridColumn

    End Structure

    ''' <summary>
    ''' Assigned only after every Grid_Columns property, with ClientStatementID as its key field.
    ''' </summary>
    Public Property Grid As Grid
#End Region

End Class
End Namespace
