Imports QUAVIRA.Common
Imports QUAVIRA.Main.Screens.Sops
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Layout
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.DataStructures
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Security
Imports Telerik.WinControls.UI
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Main.Silos
Imports CloudStreet.WinForms.Controls.TextBoxes

Namespace VoucherNo.List

    Partial Public Class Fields
        Implements CloudStreet.WinForms.Interfaces.IFields

        Private ReadOnly _cfg As Configuration

        Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel

        Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel

        Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel

        Public Property FilterPanelClearButton As CloudStreet.WinForms.Controls.Buttons.Button

        Public Property FilterPanelFilterButton As CloudStreet.WinForms.Controls.Buttons.Button

        Public Property FilterPanelExpandedFilterLabel As CloudStreet.WinForms.Controls.Labels.Label

        Public Property FilterPanelCollapsedFilterLabel As CloudStreet.WinForms.Controls.Labels.Label

        Public Property FilterPanelCollapseButton As CloudStreet.WinForms.Controls.Buttons.Button

        Public Property FilterPanelExpandButton As CloudStreet.WinForms.Controls.Buttons.Button

        Public Property Filter_ValidationLabel As CloudStreet.WinForms.Controls.Labels.Label

        Public Property AppScreenID As Integer? = 2629

        Public Sub New(configuration As Configuration)
            _cfg = configuration

            HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
                .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "Gift Vouchers"
            }

            HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
                .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
            }

            HeaderPanelUserInfoLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
                .Caption = CloudStreet.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & CloudStreet.WinForms.Settings.WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(8.25!, False, False),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight
            }

            FilterPanelExpandedFilterLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .Caption = "Filters",
                .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White}

            FilterPanelCollapsedFilterLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .Caption = "Filters",
                .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .TextOrientation = System.Windows.Forms.Orientation.Vertical}

            FilterPanelCollapseButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {
                .Caption = "<<",
                .Height = 29}

            FilterPanelExpandButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {
                .Caption = ">>",
                .Height = 29}

            FilterPanelFilterButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {
                .Caption = "&Filter",
                .Height = 29}

            FilterPanelClearButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {
                .Caption = "C&lear",
                .Height = 29}

            Filter_ValidationLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .Caption = "",
                .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(8, True, False),
                .ForeColor = Color.FromArgb(255, 247, 91)}

            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.None
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.None
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.None

            GridTab = New Tab() With {
                .Name = "Grid",
                .Caption = "Gift Vouchers"}
            GridTab.ControlPermissions.SecurityGroup = "Sales"

            ExportReportButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {
                .Caption = "E&xport to Excel",
                .Name = "ExportReport",
                .Height = 29,
                .IsDataAction = False}
            ExportReportButton.ControlPermissions.SecurityGroup = "Sales"

            ClientIDFilterSelector = New NonMaskedTextBox() With {
                .Name = "ClientIDFilterSelector",
                .IsFilter = True,
                .Height = 23}
            ClientIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.SelectOnly

            ClientIDFilterSelector_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .ForeColor = Color.White,
                .Caption = "Client:"}
            ClientIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.SelectOnly

            ClientIDFilterSelector_Button = New CloudStreet.WinForms.Controls.Buttons.Button() With {
                .Caption = ">>"}

            VoucherNoFilterTextBox = New MaskedNumericTextBox(Of Integer)() With {
                .Name = "VoucherNoFilterTextBox",
                .FormatString = "d0",
                .MinValue = -2000000000D,
                .MaxValue = 2000000000D,
                .IsFilter = True,
                .Height = 23}
            VoucherNoFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.None

            VoucherNoFilterTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .ForeColor = Color.White,
                .Caption = "Voucher No:"}
            VoucherNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

            WooCommerceVoucherNoFilterTextBox = New NonMaskedTextBox() With {
                .Name = "WooCommerceVoucherNoFilterTextBox",
                .IsFilter = True,
                .Height = 23}
            WooCommerceVoucherNoFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.None

            WooCommerceVoucherNoFilterTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .ForeColor = Color.White,
                .Caption = "Web Shop Reference:"}
            WooCommerceVoucherNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

            HasValueRemainingFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {
                .Name = "HasValueRemainingFilterCheckBox",
                .IsFilter = True,
                .Height = 23}
            HasValueRemainingFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.None

            HasValueRemainingFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .ForeColor = Color.White,
                .Caption = "Value Remaining > £0 ?:"}
            HasValueRemainingFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

            IsDispatchedFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {
                .Name = "IsDispatchedFilterCheckBox",
                .IsFilter = True,
                .Height = 23}
            IsDispatchedFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.None

            IsDispatchedFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .ForeColor = Color.White,
                .Caption = "Dispatched Only?:"}
            IsDispatchedFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ClientID = New GridColumn(VoucherNo_List.Fields.CLIENTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.HasValueRemaining = New GridColumn(VoucherNo_List.Fields.HASVALUEREMAINING, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.SalesOrderID = New GridColumn(VoucherNo_List.Fields.SALESORDERID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TrafficLightID = New GridColumn(VoucherNo_List.Fields.TRAFFICLIGHTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.VoucherNo = New GridColumn(VoucherNo_List.Fields.VOUCHERNO, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.VoucherNoText = New GridColumn(VoucherNo_List.Fields.VOUCHERNOTEXT, ColumnType.Text, "Voucher No", Nothing, PinnedColumnPosition.None, PermissionType.SelectOnly, False, False, False, False, 4, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.WooCommerceVoucherNo = New GridColumn(VoucherNo_List.Fields.WOOCOMMERCEVOUCHERNO, ColumnType.Text, "Web Shop" & vbCrLf & "Reference", Nothing, PinnedColumnPosition.None, PermissionType.SelectOnly, False, False, False, False, 25, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ClientName = New GridColumn(VoucherNo_List.Fields.CLIENTNAME, ColumnType.Text, "Buying Client", Nothing, PinnedColumnPosition.None, PermissionType.SelectOnly, False, False, False, False, 100, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.OrderDateTime = New GridColumn(VoucherNo_List.Fields.ORDERDATETIME, ColumnType.Text, "Order Date", 140, PinnedColumnPosition.None, PermissionType.SelectOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
            Grid_Columns.VoucherValue = New GridColumn(VoucherNo_List.Fields.VOUCHERVALUE, ColumnType.Numeric, "Voucher" & vbCrLf & "Value", 90, PinnedColumnPosition.None, PermissionType.SelectOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.Sum, "c2", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
            Grid_Columns.ValueRemaining = New GridColumn(VoucherNo_List.Fields.VALUEREMAINING, ColumnType.Numeric, "Value" & vbCrLf & "Remaining", 90, PinnedColumnPosition.None, PermissionType.SelectOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.Sum, "c2", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
            Grid_Columns.IsDispatched = New GridColumn(VoucherNo_List.Fields.ISDISPATCHED, ColumnType.CheckBox, "Dispatched?", 60, PinnedColumnPosition.None, PermissionType.SelectOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ViewClientReceiptButton = New GridColumn("GRID_VIEWCLIENTRECEIPTBUTTON", ColumnType.Button, "Client Receipt >>", 128, PinnedColumnPosition.Right, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.EditSalesOrderButton = New GridColumn("GRID_EDITSALESORDERBUTTON", ColumnType.Button, "Sales Order >>", 108, PinnedColumnPosition.Right, PermissionType.None, True, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid = New CloudStreet.WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), VoucherNo_List.Fields.VOUCHERNO, PermissionType.None, False, False, True, False, False, False, "Sales", False, Nothing, Nothing, Nothing, False, False)

            Tabs = New TabStrip(New List(Of Tab)(New Tab() {GridTab}), "Grid")
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub
    End Class

End Namespace
