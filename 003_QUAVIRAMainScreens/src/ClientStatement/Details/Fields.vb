Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Controls.Labels
Imports QUAVIRA.Common.DAL.Silos

Namespace ClientStatement.Details

    ''' <summary>
    ''' This class builds and holds every control of the client statement details screen. All
    ''' controls are created in the constructor, so afterwards only ClientStatementReport_TabReport,
    ''' SubtitleText and the control parameters can still be Nothing.
    ''' </summary>
    Public Class Fields : Implements IFields

#Region "Variables"

        ''' <summary>
        ''' This is set once in the constructor and read when the tab strip is built.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#End Region

#Region "Construction"

        ''' <summary>
        ''' The constructor builds the controls in a fixed order: header labels, the three tabs,
        ''' Save and Cancel, the four Main action buttons and the Main fields, then each grid's
        ''' Shared column definitions followed by that grid and its label, and the tab strip last.
        ''' The tab strip waits until the end because its tab list reads MainTab, OrdersTab and
        ''' ClientStatementReportTab as they stand when that line runs, so all three must already be
        ''' assigned.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            ' This must run before the tab strip is built at the end of the constructor, because
            ' that step passes _cfg to UseCustomKeyHandlers.
            Me._cfg = configuration

#Region "Tabs"

            ' The title caption is fixed text, so every statement shows the same title. Of the
            ' three header labels, only the subtitle is created without a caption.
            Me.HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Client Statement Details"}
            ' No caption is set here, so the subtitle stays empty until code outside this
            ' constructor assigns one. It is yellow, while the title and user info labels are
            ' white.
            Me.HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
            ' The caption is built once from the current user. A later change to the user's
            ' display name or role does not appear until a new Fields is built.
            Me.HeaderPanelUserInfoLabel = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25F, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

            ' The Name "Main" is matched by the string given to the TabStrip at the end of the
            ' constructor. Rename both together.
            Me.MainTab = New CloudStreet.WinForms.Layout.Tabs.Tab() With {.Name = "Main", .Caption = "Main Details"}
            ' Almost every control names the Sales group. The View Related column names "Universal
            ' Full Access", while each of its menu items still names Sales.
            Me.MainTab.ControlPermissions.SecurityGroup = "Sales"

            ' Cancel gets a Name but no security group and no IsDataAction flag. That sets it
            ' apart from Save and from the four action buttons, which have both.
            Me.MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}

            ' Save is the only button built here without a Name. It shares IsDataAction with the
            ' four action buttons and DefaultTabStop False only with Cancel.
            Me.MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            Me.MainSaveButton.ControlPermissions.SecurityGroup = "Sales"

            ' The Name "Orders" is not used anywhere else in this class. Of the three tab names,
            ' only "Main" appears again as a string, in the tab strip call.
            Me.OrdersTab = New CloudStreet.WinForms.Layout.Tabs.Tab() With {.Name = "Orders", .Caption = "Orders"}
            Me.OrdersTab.ControlPermissions.SecurityGroup = "Sales"

            ' The constructor creates this tab but never assigns ClientStatementReport_TabReport.
            ' Any code that reads that property for this tab must allow for Nothing.
            Me.ClientStatementReportTab = New CloudStreet.WinForms.Layout.Tabs.Tab() With {.Name = "ClientStatementReport", .Caption = "Report"}
            ' All three tabs get the Sales group, so no tab carries a different group from the
            ' others.
            Me.ClientStatementReportTab.ControlPermissions.SecurityGroup = "Sales"

#Region "Main"

#Region "Buttons"

            ' The four action buttons share Height 29 with Save and Cancel, and each sets
            ' IsDataAction True. Their Names drop the "Button" suffix that their properties carry,
            ' for example "Delete" for DeleteButton. Any lookup by Name must use the shorter form.
            Me.EditClientReceipt_BalanceButton = New Button With {.Caption = "&Reconcile Receipts", .Name = "EditClientReceipt_Balance", .Height = 29, .IsDataAction = True}
            Me.EditClientReceipt_BalanceButton.ControlPermissions.SecurityGroup = "Sales"

            Me.UpdateClientStatementButton = New Button With {.Caption = "&Update Statement", .Name = "UpdateClientStatement", .Height = 29, .IsDataAction = True}
            Me.UpdateClientStatementButton.ControlPermissions.SecurityGroup = "Sales"

            ' This is the only action button whose caption has no & before a letter. The other
            ' three captions each have one.
            Me.DeleteButton = New Button With {.Caption = "Delete Statement", .Name = "Delete", .Height = 29, .IsDataAction = True}
            Me.DeleteButton.ControlPermissions.SecurityGroup = "Sales"

            Me.EmailClientStatementButton = New Button With {.Caption = "&Email Statement", .Name = "EmailClientStatement", .Height = 29, .IsDataAction = True}
            Me.EmailClientStatementButton.ControlPermissions.SecurityGroup = "Sales"

#End Region

#Region "TextBoxes"

            ' All amount boxes use "c2", which is currency in the current culture with two
            ' decimals. For example, 1234.5 shows as £1,234.50 under en-GB.
            Me.Age30DaysTextBox = New Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "Age30DaysTextBox", .FormatString = "c2", .Height = 23}
            ' Each amount box follows the same steps: create the box, set its group, set ReadWrite
            ' as its design permission, then create its label. The labels get a group only and
            ' never a design permission type.
            Me.Age30DaysTextBox.ControlPermissions.SecurityGroup = "Sales"
            Me.Age30DaysTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
            Me.Age30DaysTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Aged Debt 30 Days:"}
            Me.Age30DaysTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

            ' The boxes are built in alphabetical order of property name, not in order of age. So
            ' AgeCurrent is built after Age90, and AgeOlderDays after that.
            Me.Age60DaysTextBox = New Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "Age60DaysTextBox", .FormatString = "c2", .Height = 23}
            Me.Age60DaysTextBox.ControlPermissions.SecurityGroup = "Sales"
            Me.Age60DaysTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
            Me.Age60DaysTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Aged Debt 60 Days:"}
            Me.Age60DaysTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

            Me.Age90DaysTextBox = New Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "Age90DaysTextBox", .FormatString = "c2", .Height = 23}
            Me.Age90DaysTextBox.ControlPermissions.SecurityGroup = "Sales"
            Me.Age90DaysTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
            Me.Age90DaysTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Aged Debt 90 Days:"}
            Me.Age90DaysTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

            ' The caption "Current Debt:" has no day count. Together with the 30, 60, 90 and 90+
            ' boxes, it makes five aging amounts, all using the same "c2" format.
            Me.AgeCurrentTextBox = New Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "AgeCurrentTextBox", .FormatString = "c2", .Height = 23}
            Me.AgeCurrentTextBox.ControlPermissions.SecurityGroup = "Sales"
            Me.AgeCurrentTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
            Me.AgeCurrentTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Current Debt:"}
            Me.AgeCurrentTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

            ' The caption "Aged Debt 90+ Days:" is what separates this box from Age90DaysTextBox,
            ' whose caption stops at 90 days.
            Me.AgeOlderDaysTextBox = New Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "AgeOlderDaysTextBox", .FormatString = "c2", .Height = 23}
            Me.AgeOlderDaysTextBox.ControlPermissions.SecurityGroup = "Sales"
            Me.AgeOlderDaysTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
            Me.AgeOlderDaysTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Aged Debt 90+ Days:"}
            Me.AgeOlderDaysTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

            ' The client name box sets no MaxLength, unlike Notes. Its length is therefore bounded
            ' only by whatever default the control itself has.
            Me.ClientNameTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "ClientNameTextBox", .Height = 23}
            Me.ClientNameTextBox.ControlPermissions.SecurityGroup = "Sales"
            Me.ClientNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
            Me.ClientNameTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Client Name:"}
            Me.ClientNameTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

            ' This checkbox and SentDateTimeTextBox are set up independently. Nothing in this
            ' constructor ties a ticked box to a filled-in sent date, or the other way round.
            Me.IsSentCheckBox = New Controls.CheckBoxes.CheckBox With {.Name = "IsSentCheckBox", .Height = 23}
            Me.IsSentCheckBox.ControlPermissions.SecurityGroup = "Sales"
            Me.IsSentCheckBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
            Me.IsSentCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Sent to Client?:"}
            Me.IsSentCheckBox_Label.ControlPermissions.SecurityGroup = "Sales"

            ' No items or data source are given to the depot combo here. Its list has to be filled
            ' elsewhere before it can offer a choice.
            Me.LocationIDComboBox = New Controls.ComboBoxes.ComboBox With {.Name = "LocationIDComboBox", .Height = 23}
            Me.LocationIDComboBox.ControlPermissions.SecurityGroup = "Sales"
            ' The depot is designed Read, while the amount and date fields here are ReadWrite.
            Me.LocationIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Read
            ' The depot label, like every Main label, gets the Sales group and nothing else.
            Me.LocationIDComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Depot:"}
            Me.LocationIDComboBox_Label.ControlPermissions.SecurityGroup = "Sales"

            ' MaxLength caps input at 500 characters. Like the depot, its design permission is
            ' Read.
            Me.NotesTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "NotesTextBox", .MaxLength = 500, .IsMultiLine = True, .Height = 23}
            Me.NotesTextBox.ControlPermissions.SecurityGroup = "Sales"
            Me.NotesTextBox.ControlPermissions.DesignPermissionType = PermissionType.Read
            Me.NotesTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Notes:"}
            Me.NotesTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

            ' The property name says ReceiptTotal, but the caption reads "Unallocated Receipts:".
            ' The caption is what the user sees, so rename or recaption with that in mind.
            Me.ReceiptTotalTextBox = New Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "ReceiptTotalTextBox", .FormatString = "c2", .Height = 23}
            Me.ReceiptTotalTextBox.ControlPermissions.SecurityGroup = "Sales"
            Me.ReceiptTotalTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
            Me.ReceiptTotalTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Unallocated Receipts:"}
            Me.ReceiptTotalTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

            ' In the same way, SaleTotalTextBox is captioned "Unpaid Sales:". The two grids carry
            ' similar wording in their per-row "Unallocated" and "Unpaid" columns.
            Me.SaleTotalTextBox = New Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "SaleTotalTextBox", .FormatString = "c2", .Height = 23}
            Me.SaleTotalTextBox.ControlPermissions.SecurityGroup = "Sales"
            Me.SaleTotalTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
            Me.SaleTotalTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Unpaid Sales:"}
            Me.SaleTotalTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

            ' This box is nullable, so a statement with no sent time can hold Nothing instead of a
            ' date. HH is a 24-hour clock, so 2:07 pm shows as 14:07.
            Me.SentDateTimeTextBox = New Controls.TextBoxes.MaskedDateTimeTextBox(Of Nullable(Of Date)) With {.Name = "SentDateTimeTextBox", .FormatString = "dd MMM yyyy HH:mm", .Height = 23}
            ' The sent date keeps hours and minutes, while the statement date below drops the time
            ' altogether.
            Me.SentDateTimeTextBox.ControlPermissions.SecurityGroup = "Sales"
            Me.SentDateTimeTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
            Me.SentDateTimeTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Sent Date:"}
            Me.SentDateTimeTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

            ' The balance also uses "c2", so a negative value shows in the culture's negative
            ' currency pattern. For example, -250 shows as -£250.00 under en-GB.
            Me.StatementBalanceTextBox = New Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "StatementBalanceTextBox", .FormatString = "c2", .Height = 23}
            Me.StatementBalanceTextBox.ControlPermissions.SecurityGroup = "Sales"
            Me.StatementBalanceTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
            Me.StatementBalanceTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Statement Balance:"}
            Me.StatementBalanceTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

            ' The format is date only, so any time part of the value is not shown.
            Me.StatementDateTextBox = New Controls.TextBoxes.MaskedDateTimeTextBox(Of Nullable(Of Date)) With {.Name = "StatementDateTextBox", .FormatString = "dd MMM yyyy", .Height = 23}
            Me.StatementDateTextBox.ControlPermissions.SecurityGroup = "Sales"
            Me.StatementDateTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
            Me.StatementDateTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Statement Date:"}
            Me.StatementDateTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

            ' The statement number is held in a plain text box rather than a numeric one. Letters
            ' or leading zeros in it are therefore not stripped by a numeric format.
            Me.StatementNoTextTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "StatementNoTextTextBox", .Height = 23}
            Me.StatementNoTextTextBox.ControlPermissions.SecurityGroup = "Sales"
            Me.StatementNoTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
            Me.StatementNoTextTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Statement No:"}
            Me.StatementNoTextTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

#End Region

#End Region

#Region "Orders"

#Region "ClientStatementReceiptGrid"

            ' Column Definitions
            Fields.ClientStatementReceiptGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Every column here is a Shared property of ClientStatementReceiptGrid_Columns. Each
            ' new Fields therefore replaces these column objects for all instances, and anything
            ' that reads them afterwards sees the latest set.
            Fields.ClientStatementReceiptGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' COLUMN_ISDELETED, like the other COLUMN_ helpers, is a Text column with no caption
            ' or width and a Hidden permission. The same six helper names are defined again for
            ' the sales order grid.
            Fields.ClientStatementReceiptGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Fields.ClientStatementReceiptGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The error button column is the only helper given a width (21) and a pin position
            ' (Left). Its permission is still Hidden, like the other helpers.
            Fields.ClientStatementReceiptGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Fields.ClientStatementReceiptGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This column is hidden, but the same field name is also passed to the receipt grid
            ' definition below. Keep the two in step.
            Fields.ClientStatementReceiptGrid_Columns.ClientReceiptID = New GridColumn(ClientStatementReceipt.Fields.CLIENTRECEIPTID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Fields.ClientStatementReceiptGrid_Columns.ClientStatementID = New GridColumn(ClientStatementReceipt.Fields.CLIENTSTATEMENTID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' IsPayment and IsReceipt must be assigned before GridDropdownButton below. Its two
            ' menu items receive these column objects as arguments when that line runs. If these
            ' lines moved after it, the first Fields built would pass Nothing, and later ones
            ' would pass the previous instance's columns.
            Fields.ClientStatementReceiptGrid_Columns.IsPayment = New GridColumn(ClientStatementReceipt.Fields.ISPAYMENT, ColumnType.Flag, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' IsReceipt and IsPayment are the only Flag columns in this grid. The dropdown's
            ' "Receipt >>" item receives IsReceipt, and its "Payment >>" item receives IsPayment.
            Fields.ClientStatementReceiptGrid_Columns.IsReceipt = New GridColumn(ClientStatementReceipt.Fields.ISRECEIPT, ColumnType.Flag, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Receipt dates use a Text column with "dd/MM/yyyy" in both format arguments, so day 5
            ' of month 3 shows as 05/03 followed by the four-digit year. Invoice dates in the
            ' other grid and the header date boxes use "dd MMM yyyy" instead.
            Fields.ClientStatementReceiptGrid_Columns.ReceiptDateTime = New GridColumn(ClientStatementReceipt.Fields.RECEIPTDATETIME, ColumnType.Text, "Receipt Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd/MM/yyyy", "dd/MM/yyyy", Nothing)
            ' Sum gives this column a total, shown in the same "c2" format as its cells.
            Fields.ClientStatementReceiptGrid_Columns.ReceiptAmt = New GridColumn(ClientStatementReceipt.Fields.RECEIPTAMT, ColumnType.Numeric, "Receipt Total", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.Sum, "c2", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
            ' Both receipt amount columns use Sum with "c2". Rows of 100 and 50.25 give a summary
            ' of 150.25, shown as £150.25 under en-GB. The View Related dropdown defined next is
            ' pinned Right, 100 wide, and has exactly two menu items.
            Fields.ClientStatementReceiptGrid_Columns.UnAllocatedAmt = New GridColumn(ClientStatementReceipt.Fields.UNALLOCATEDAMT, ColumnType.Numeric, "Unallocated", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.Sum, "c2", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)

            ' Dropdown Button Definitions
            Fields.ClientStatementReceiptGrid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.DropdownButton, "View Related >>", 100, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, New List(Of DropDownButtonMenuItem) From {New DropDownButtonMenuItem("CLIENTSTATEMENTRECEIPTGRID_EDITCLIENTRECEIPTBUTTON", "Receipt >>", Nothing, "GridDropdownButton", "Sales", False, False, DropDownButtonMenuItemType.Standard, Nothing, Fields.ClientStatementReceiptGrid_Columns.IsReceipt), New DropDownButtonMenuItem("CLIENTSTATEMENTRECEIPTGRID_EDITCLIENTPAYMENTBUTTON", "Payment >>", Nothing, "GridDropdownButton", "Sales", False, False, DropDownButtonMenuItemType.Standard, Nothing, Fields.ClientStatementReceiptGrid_Columns.IsPayment)}, Nothing, Nothing, Nothing)

            ' Grid Definition
            Me.ClientStatementReceiptGrid = New Controls.Grids.Grid("ClientStatementReceiptGrid", GetType(Fields.ClientStatementReceiptGrid_Columns), ClientStatementReceipt.Fields.CLIENTRECEIPTID, PermissionType.Read, False, False, False, False, False, False, "Sales", False, Nothing, Nothing, Nothing, False, False)

            ' Label Definition
            Me.ClientStatementReceiptGrid_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "RECEIPTS:"}

#End Region

#Region "ClientStatementSalesOrderGrid"

            ' Column Definitions
            Fields.ClientStatementSalesOrderGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' These follow the same Shared-property rule as the receipt columns. Building another
            ' Fields overwrites these definitions for every reader that comes after it.
            Fields.ClientStatementSalesOrderGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Fields.ClientStatementSalesOrderGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Fields.ClientStatementSalesOrderGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The sales grid's error button column matches the receipt grid's exactly, at width 21
            ' and pinned Left.
            Fields.ClientStatementSalesOrderGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Fields.ClientStatementSalesOrderGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This ClientStatementID takes its field name from the sales order field list, not the
            ' receipt one. The two grids' columns of this name are separate definitions.
            Fields.ClientStatementSalesOrderGrid_Columns.ClientStatementID = New GridColumn(ClientStatementSalesOrder.Fields.CLIENTSTATEMENTID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This column is hidden, but SALESORDERID is also passed to the sales invoice grid
            ' definition below. Keep the two in step.
            Fields.ClientStatementSalesOrderGrid_Columns.SalesOrderID = New GridColumn(ClientStatementSalesOrder.Fields.SALESORDERID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The mask has 17 digit placeholders. "d0" prints whole numbers with no separators or
            ' decimals, e.g. 10452 as "10452".
            Fields.ClientStatementSalesOrderGrid_Columns.SalesOrderNo = New GridColumn(ClientStatementSalesOrder.Fields.SALESORDERNO, ColumnType.Numeric, "Sales No", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#################", "d0", Nothing)
            ' Stock Type is the only visible column in either grid that passes Nothing as its
            ' width, where the others pass 60, 90 or 100. It is also the only column that passes a
            ' value in the eleventh argument.
            Fields.ClientStatementSalesOrderGrid_Columns.StockTypeName = New GridColumn(ClientStatementSalesOrder.Fields.STOCKTYPENAME, ColumnType.Text, "Stock Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, 20, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The invoice date is a Text column like the receipt date, but it uses "dd MMM yyyy".
            ' That matches the header date boxes rather than the receipt grid.
            Fields.ClientStatementSalesOrderGrid_Columns.InvoiceDate = New GridColumn(ClientStatementSalesOrder.Fields.INVOICEDATE, ColumnType.Text, "Invoice Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
            ' Invoice Total sums in "c2". Two rows of 120 and 80 give a summary of 200, shown as
            ' £200.00 under en-GB.
            Fields.ClientStatementSalesOrderGrid_Columns.NetTotalIncVAT = New GridColumn(ClientStatementSalesOrder.Fields.NETTOTALINCVAT, ColumnType.Numeric, "Invoice Total", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.Sum, "c2", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
            ' The property here is UnallocatedAmt with a lower-case a, while the receipt structure
            ' spells it UnAllocatedAmt. The captions also differ: "Unpaid" here and "Unallocated"
            ' there.
            Fields.ClientStatementSalesOrderGrid_Columns.UnallocatedAmt = New GridColumn(ClientStatementSalesOrder.Fields.UNALLOCATEDAMT, ColumnType.Numeric, "Unpaid", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.Sum, "c2", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)

            ' Button Column Definitions
            Fields.ClientStatementSalesOrderGrid_Columns.EditSalesOrderButton = New GridColumn("CLIENTSTATEMENTSALESORDERGRID_EDITSALESORDERBUTTON", ColumnType.Button, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Read, True, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Grid Definition
            Me.ClientStatementSalesOrderGrid = New Controls.Grids.Grid("ClientStatementSalesOrderGrid", GetType(Fields.ClientStatementSalesOrderGrid_Columns), ClientStatementSalesOrder.Fields.SALESORDERID, PermissionType.Read, False, False, False, False, False, False, "Sales", False, Nothing, Nothing, Nothing, False, False)

            ' Label Definition
            Me.ClientStatementSalesOrderGrid_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "SALES INVOICES:"}

#End Region

#End Region

#End Region

#Region "TabStrips"

            ' The list is built from the three tab properties in the order Main, Orders, Report.
            ' Each must already be assigned when this line runs, or Nothing goes into the list.
            Me.Tabs = New TabStrip(New List(Of Tab)({Me.MainTab, Me.OrdersTab, Me.ClientStatementReportTab}), "Main")
            ' This relies on _cfg, which is why the configuration is stored first in the
            ' constructor.
            Me.Tabs.UseCustomKeyHandlers(_cfg)

#End Region

        End Sub

#End Region

#Region "Control Fields"

#Region "Tabs"

        ''' <summary>
        ''' Each header label is created once, in the constructor. The public setter lets other code
        ''' swap in a new label, and that new label would not carry the font, colour or caption set
        ''' there.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
        ''' <summary>
        ''' Of the three header labels, only this one turns AutoSize off and sets a text alignment.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel
        ''' <summary>
        ''' This value is set by the initialiser, which runs before the constructor body, so it is
        ''' already in place while the controls are built.
        ''' </summary>
        Public Property AppScreenID As Integer? = 297

        ''' <summary>
        ''' Tabs is the last control assigned in the constructor. Until that line runs it is
        ''' Nothing, while every other control built there already exists.
        ''' </summary>
        Public Property Tabs As TabStrip
        Public Property MainTab As Tab
        Public Property OrdersTab As Tab
        Public Property ClientStatementReportTab As Tab

#End Region

#Region "Buttons"

        ''' <summary>
        ''' Save and Cancel are the only buttons that set DefaultTabStop, and both set it to False.
        ''' </summary>
        Public Property MainSaveButton As Button
        ''' <summary>
        ''' MainCancelButton is the only button here built without a security group.
        ''' </summary>
        Public Property MainCancelButton As Button

        ''' <summary>
        ''' This is not created in the constructor, so it stays Nothing until something assigns it.
        ''' Check it before use.
        ''' </summary>
        Public Property ClientStatementReport_TabReport As QUAVIRA.Common.Reports.ClientStatement.Custom.Report

        ''' <summary>
        ''' The four action buttons are the ones whose Names omit the "Button" suffix their property
        ''' names carry.
        ''' </summary>
        Public Property EditClientReceipt_BalanceButton As Button
        Public Property UpdateClientStatementButton As Button
        Public Property DeleteButton As Button
        Public Property EmailClientStatementButton As Button

#End Region

#Region "DropDownButtons"

#End Region

#End Region

#Region "Implement IFields"

#Region "ControlParameters"

        ''' <summary>
        ''' Nothing means no value has been supplied.
        ''' </summary>
        Public Property ClientID As Integer? = Nothing
        ''' <summary>
        ''' This is an Integer? parameter and has no link in this class to the two ClientStatementID
        ''' grid columns. Those are Shared GridColumn definitions in the nested structures.
        ''' </summary>
        Public Property ClientStatementID As Integer? = Nothing
        ''' <summary>
        ''' Nothing is distinct from False here.
        ''' </summary>
        Public Property HasStatementContact As Boolean? = Nothing
        ' This is stored so we can resubmit the details for the client statement without calling the database
        Public Property SubtitleText As String = Nothing

#End Region

#Region "Tabbed Fields"

#Region "Main"

        ''' <summary>
        ''' The Main properties are declared in pairs, label first and box second, in the same
        ''' alphabetical order in which the constructor builds them.
        ''' </summary>
        Public Property Age30DaysTextBox_Label As Labels.Label
        Public Property Age30DaysTextBox As Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property Age60DaysTextBox_Label As Labels.Label
        Public Property Age60DaysTextBox As Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property Age90DaysTextBox_Label As Labels.Label
        Public Property Age90DaysTextBox As Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property AgeCurrentTextBox_Label As Labels.Label
        Public Property AgeCurrentTextBox As Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property AgeOlderDaysTextBox_Label As Labels.Label
        Public Property AgeOlderDaysTextBox As Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property ClientNameTextBox_Label As Labels.Label
        Public Property ClientNameTextBox As Controls.TextBoxes.NonMaskedTextBox
        Public Property IsSentCheckBox_Label As Labels.Label
        Public Property IsSentCheckBox As Controls.CheckBoxes.CheckBox
        Public Property LocationIDComboBox_Label As Labels.Label
        ''' <summary>
        ''' LocationIDComboBox is the only combo box in the class. It is also the only Main box,
        ''' apart from Notes, whose design permission is Read.
        ''' </summary>
        Public Property LocationIDComboBox As Controls.ComboBoxes.ComboBox
        Public Property NotesTextBox_Label As Labels.Label
        ''' <summary>
        ''' NotesTextBox is multi-line and capped at 500 characters. The other two NonMaskedTextBox
        ''' properties set neither option.
        ''' </summary>
        Public Property NotesTextBox As Controls.TextBoxes.NonMaskedTextBox
        Public Property ReceiptTotalTextBox_Label As Labels.Label
        Public Property ReceiptTotalTextBox As Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property SaleTotalTextBox_Label As Labels.Label
        Public Property SaleTotalTextBox As Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property SentDateTimeTextBox_Label As Labels.Label
        ''' <summary>
        ''' Date? is the same type as the Nullable(Of Date) the constructor creates for this box.
        ''' </summary>
        Public Property SentDateTimeTextBox As Controls.TextBoxes.MaskedDateTimeTextBox(Of Date?)
        Public Property StatementBalanceTextBox_Label As Labels.Label
        Public Property StatementBalanceTextBox As Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property StatementDateTextBox_Label As Labels.Label
        ''' <summary>
        ''' The two date boxes share a type and differ in construction only by their names and
        ''' format strings.
        ''' </summary>
        Public Property StatementDateTextBox As Controls.TextBoxes.MaskedDateTimeTextBox(Of Date?)
        Public Property StatementNoTextTextBox_Label As Labels.Label
        Public Property StatementNoTextTextBox As Controls.TextBoxes.NonMaskedTextBox
#End Region

#Region "Orders"

        ''' <summary>
        ''' Each grid is keyed by the same field its hidden ID column uses: CLIENTRECEIPTID here and
        ''' SALESORDERID for the sales order grid. Both grids are built with PermissionType.Read and
        ''' the Sales group.
        ''' </summary>
        Public Property ClientStatementReceiptGrid As Controls.Grids.Grid
        ''' <summary>
        ''' The two grid labels, like the three header labels, are created without a security group.
        ''' </summary>
        Public Property ClientStatementReceiptGrid_Label As Labels.Label

        ''' <summary>
        ''' This grid follows the receipt grid's pattern of column definitions first, then the grid,
        ''' then its label. Its type argument names the sales order column structure.
        ''' </summary>
        Public Property ClientStatementSalesOrderGrid As Controls.Grids.Grid
        Public Property ClientStatementSalesOrderGrid_Label As Labels.Label
#End Region

#End Region

#End Region

#Region "Grid Columns"

        ''' <summary>
        ''' The column definitions are Shared, so they belong to the type rather than to a Fields
        ''' instance. The constructor overwrites all of them each time a Fields is built.
        ''' </summary>
        Friend Structure ClientStatementReceiptGrid_Columns
            ''' <summary>
            ''' The six COLUMN_ helpers come first in both structures, and all of them are Hidden
            ''' Text columns.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            Public Shared Property ClientReceiptID As GridColumn
            Public Shared Property ClientStatementID As GridColumn
            ''' <summary>
            ''' The constructor reads IsPayment and IsReceipt as well as writing them, because it
            ''' passes them into the dropdown's menu items.
            ''' </summary>
            Public Shared Property IsPayment As GridColumn
            Public Shared Property IsReceipt As GridColumn
            Public Shared Property ReceiptDateTime As GridColumn
            ''' <summary>
            ''' ReceiptAmt and UnAllocatedAmt are the only Sum columns in the receipt grid.
            ''' </summary>
            Public Shared Property ReceiptAmt As GridColumn
            Public Shared Property UnAllocatedAmt As GridColumn
            ''' <summary>
            ''' GridDropdownButton is the only DropdownButton column in either grid, and the only
            ''' column assigned to "Universal Full Access". Both of its menu item names begin with
            ''' CLIENTSTATEMENTRECEIPTGRID_, in the same pattern as the sales order grid's button
            ''' column.
            ''' </summary>
            Public Shared Property GridDropdownButton As GridColumn
        End Structure

        ''' <summary>
        ''' This works like the receipt columns. The Shared definitions are replaced on every
        ''' construction of Fields.
        ''' </summary>
        Friend Structure ClientStatementSalesOrderGrid_Columns
            ''' <summary>
            ''' The helper names repeat those of the receipt structure. Because the two structures
            ''' are separate types, assigning a column in one never changes the other.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            Public Shared Property ClientStatementID As GridColumn
            Public Shared Property SalesOrderID As GridColumn
            ''' <summary>
            ''' SalesOrderNo is the only column with a digit mask and the only one formatted with
            ''' "d0".
            ''' </summary>
            Public Shared Property SalesOrderNo As GridColumn
            Public Shared Property StockTypeName As GridColumn
            Public Shared Property InvoiceDate As GridColumn
            ''' <summary>
            ''' NetTotalIncVAT and UnallocatedAmt are the only Sum columns in the sales order grid.
            ''' </summary>
            Public Shared Property NetTotalIncVAT As GridColumn
            Public Shared Property UnallocatedAmt As GridColumn
            ''' <summary>
            ''' This is a Button column named CLIENTSTATEMENTSALESORDERGRID_EDITSALESORDERBUTTON,
            ''' captioned "&gt;&gt;", 29 wide and pinned Right. It is the only column in either grid
            ''' that passes True as its seventh argument.
            ''' </summary>
            Public Shared Property EditSalesOrderButton As GridColumn
        End Structure

#End Region

    End Class

End Namespace
