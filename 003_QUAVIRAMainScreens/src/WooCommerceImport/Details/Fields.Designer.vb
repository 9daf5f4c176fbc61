Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Settings

Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports QUAVIRA.Common.Structs
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Silos
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace WooCommerceImport.Details

Public Class Fields
    Implements IFields

    Private ReadOnly _cfg As Configuration

    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

    Public Property FilterPanelClearButton As Button
    Public Property FilterPanelFilterButton As Button
    Public Property FilterPanelExpandedFilterLabel As Label
    Public Property FilterPanelCollapsedFilterLabel As Label
    Public Property FilterPanelCollapseButton As Button
    Public Property FilterPanelExpandButton As Button
    Public Property Filter_ValidationLabel As Label


    Public Property AppScreenID As Integer? = 4156

    Public Property Tabs As TabStrip

    Public Property MainTab As Tab
    Public Property EventLog_WooCommerceTab As Tab

    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button

    Public Property ImportButton As Button

    Public Property SalesOrderWooCommerceNoFilterTextBox As MaskedNumericTextBox(Of Integer)
    Public Property SalesOrderWooCommerceNoFilterTextBox_Label As Label

    Public Property DateFromFilterDatePicker As DatePicker
    Public Property DateFromFilterDatePicker_Label As Label

    Public Property DateToFilterDatePicker As DatePicker
    Public Property DateToFilterDatePicker_Label As Label

    Public Property IsCurrentErrorFilterCheckBox As CheckBox
    Public Property IsCurrentErrorFilterCheckBox_Label As Label


    Public Property WooCommerceImport_LogGrid As Grid

    Public Property EventLog_WooCommerceGrid As Grid

    Public Sub New(ByVal configuration As Configuration)


        _cfg = configuration

        HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "WooCommerce Import"}
        HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
        HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25!, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

        FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
        FilterPanelCollapsedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
        FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
        FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}
        FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
        FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}
        Filter_ValidationLabel = New Label With {.Caption = "", .Font = StyleHelper.GetFont(8.0!, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.NoAccess
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.NoAccess
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.NoAccess


        MainTab = New Tab With {.Name = "Main", .Caption = "WooCommerce Import"}
        MainTab.ControlPermissions.SecurityGroup = "WooCommerce Sync"

        MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
        MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        MainSaveButton.ControlPermissions.SecurityGroup = "WooCommerce Sync"

        EventLog_WooCommerceTab = New Tab With {.Name = "EventLog_WooCommerce", .Caption = "Event Log"}
        EventLog_WooCommerceTab.ControlPermissions.SecurityGroup = "WooCommerce Sync"

        ImportButton = New Button With {.Caption = "Imp&ort", .Name = "Import", .Height = 29, .IsDataAction = False}
        ImportButton.ControlPermissions.SecurityGroup = "WooCommerce Sync"

        SalesOrderWooCommerceNoFilterTextBox = New MaskedNumericTextBox(Of Integer) With {.Name = "SalesOrderWooCommerceNoFilterTextBox", .FormatString = "d0", .MinValue = -2000000000, .MaxValue = 2000000000, .IsFilter = True, .Height = 23}
        SalesOrderWooCommerceNoFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.NoAccess
        SalesOrderWooCommerceNoFilterTextBox_Label = New Label With {.ForeColor = Drawing.Color.White, .Caption = "Web Order No:"}
        SalesOrderWooCommerceNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.NoAccess

        DateFromFilterDatePicker = New DatePicker With {.Name = "DateFromFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
        DateFromFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.NoAccess
        DateFromFilterDatePicker_Label = New Label With {.ForeColor = Drawing.Color.White, .Caption = "Web Order Date From:"}
        DateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.NoAccess

        DateToFilterDatePicker = New DatePicker With {.Name = "DateToFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
        DateToFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.NoAccess
        DateToFilterDatePicker_Label = New Label With {.ForeColor = Drawing.Color.White, .Caption = "Web Order Date To:"}
        DateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.NoAccess


        IsCurrentErrorFilterCheckBox = New CheckBox With {.Name = "IsCurrentErrorFilterCheckBox", .IsFilter = True, .Height = 23}
        IsCurrentErrorFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.NoAccess
        IsCurrentErrorFilterCheckBox_Label = New Label With {.ForeColor = Drawing.Color.White, .Caption = "Retry Only?:"}
        IsCurrentErrorFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.NoAccess

        WooCommerceImport_LogGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        WooCommerceImport_LogGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        WooCommerceImport_LogGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        WooCommerceImport_LogGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        WooCommerceImport_LogGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        WooCommerceImport_LogGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        WooCommerceImport_LogGrid_Columns.CanAddSalesOrder = New GridColumn(WooCommerceImport_Log.Fields.CANADDSALESORDER, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        WooCommerceImport_LogGrid_Columns.CanRetry = New GridColumn(WooCommerceImport_Log.Fields.CANRETRY, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        WooCommerceImport_LogGrid_Columns.ClientID = New GridColumn(WooCommerceImport_Log.Fields.CLIENTID, ColumnType.Decimal, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        WooCommerceImport_LogGrid_Columns.DispatchLocationID = New GridColumn(WooCommerceImport_Log.Fields.DISPATCHLOCATIONID, ColumnType.Decimal, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        WooCommerceImport_LogGrid_Columns.ErrorMessage = New GridColumn(WooCommerceImport_Log.Fields.ERRORMESSAGE, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        WooCommerceImport_LogGrid_Columns.HasClient = New GridColumn(WooCommerceImport_Log.Fields.HASCLIENT, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        WooCommerceImport_LogGrid_Columns.HasError = New GridColumn(WooCommerceImport_Log.Fields.HASERROR, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        WooCommerceImport_LogGrid_Columns.HasSalesOrder = New GridColumn(WooCommerceImport_Log.Fields.HASSALESORDER, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        WooCommerceImport_LogGrid_Columns.IsCurrentError = New GridColumn(WooCommerceImport_Log.Fields.ISCURRENTERROR, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        WooCommerceImport_LogGrid_Columns.LogID = New GridColumn(WooCommerceImport_Log.Fields.LOGID, ColumnType.Decimal, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        WooCommerceImport_LogGrid_Columns.SaleLocationID = New GridColumn(WooCommerceImport_Log.Fields.SALELOCATIONID, ColumnType.Decimal, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        WooCommerceImport_LogGrid_Columns.SalesOrderID = New GridColumn(WooCommerceImport_Log.Fields.SALESORDERID, ColumnType.Decimal, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        WooCommerceImport_LogGrid_Columns.SalesOrderWooCommerceID = New GridColumn(WooCommerceImport_Log.Fields.SALESORDERWOOCOMMERCEID, ColumnType.Decimal, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        WooCommerceImport_LogGrid_Columns.TrafficLightID = New GridColumn(WooCommerceImport_Log.Fields.TRAFFICLIGHTID, ColumnType.Decimal, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        WooCommerceImport_LogGrid_Columns.WooCommerceCreatedDateTime = New GridColumn(WooCommerceImport_Log.Fields.WOOCOMMERCECREATEDDATETIME, ColumnType.Text, "Web Order" & vbCrLf & "Date/Time", 140, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "WooCommerce Sync", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
        WooCommerceImport_LogGrid_Columns.ImportDateTime = New GridColumn(WooCommerceImport_Log.Fields.IMPORTDATETIME, ColumnType.Text, "Import" & vbCrLf & "Date/Time", 140, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "WooCommerce Sync", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
        WooCommerceImport_LogGrid_Columns.SalesOrderWooCommerceNo = New GridColumn(WooCommerceImport_Log.Fields.SALESORDERWOOCOMMERCENO, ColumnType.Decimal, "Web Order" & vbCrLf & "No", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "WooCommerce Sync", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#################", "d0", Nothing)
        WooCommerceImport_LogGrid_Columns.ClientName = New GridColumn(WooCommerceImport_Log.Fields.CLIENTNAME, ColumnType.Text, "Client", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 100, Nothing, Nothing, "WooCommerce Sync", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        WooCommerceImport_LogGrid_Columns.SalesOrderNo = New GridColumn(WooCommerceImport_Log.Fields.SALESORDERNO, ColumnType.Decimal, "Sales Order" & vbCrLf & "No", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "WooCommerce Sync", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#################", "d0", Nothing)
        WooCommerceImport_LogGrid_Columns.OrderStatusName = New GridColumn(WooCommerceImport_Log.Fields.ORDERSTATUSNAME, ColumnType.Text, "Order" & vbCrLf & "Status", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "WooCommerce Sync", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        WooCommerceImport_LogGrid_Columns.StockTypeName = New GridColumn(WooCommerceImport_Log.Fields.STOCKTYPENAME, ColumnType.Text, "Stock" & vbCrLf & "Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 20, Nothing, Nothing, "WooCommerce Sync", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        WooCommerceImport_LogGrid_Columns.IsClientSuccess = New GridColumn(WooCommerceImport_Log.Fields.ISCLIENTSUCCESS, ColumnType.CheckBox, "Client" & vbCrLf & "Imported?", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "WooCommerce Sync", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        WooCommerceImport_LogGrid_Columns.IsInvoiceContactSuccess = New GridColumn(WooCommerceImport_Log.Fields.ISINVOICECONTACTSUCCESS, ColumnType.CheckBox, "Invoice Contact" & vbCrLf & "Imported?", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "WooCommerce Sync", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        WooCommerceImport_LogGrid_Columns.IsSalesOrderSuccess = New GridColumn(WooCommerceImport_Log.Fields.ISSALESORDERSUCCESS, ColumnType.CheckBox, "Sales Order" & vbCrLf & "Imported?", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "WooCommerce Sync", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        WooCommerceImport_LogGrid_Columns.SalesOrderLineText = New GridColumn(WooCommerceImport_Log.Fields.SALESORDERLINETEXT, ColumnType.Text, "Sales Order" & vbCrLf & "Line(s)", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 24, Nothing, Nothing, "WooCommerce Sync", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        WooCommerceImport_LogGrid_Columns.IsClientReceiptSuccess = New GridColumn(WooCommerceImport_Log.Fields.ISCLIENTRECEIPTSUCCESS, ColumnType.CheckBox, "Client Receipt" & vbCrLf & "Imported?", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "WooCommerce Sync", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        WooCommerceImport_LogGrid_Columns.IsRetry = New GridColumn(WooCommerceImport_Log.Fields.ISRETRY, ColumnType.CheckBox, "Retry?", 60, PinnedColumnPosition.None, PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, "WooCommerce Sync", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        WooCommerceImport_LogGrid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.DropDownButton, "View Related >>", 100, PinnedColumnPosition.Right, PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, New List(Of DropDownButtonMenuItem) From {
            New DropDownButtonMenuItem("WOOCOMMERCEIMPORT_LOGGRID_EDITSALESORDERBUTTON", "Sales Order Details >>", Nothing, "GridDropdownButton", "Sales", True, False, DropDownButtonMenuItemType.Standard, Nothing, WooCommerceImport_LogGrid_Columns.HasSalesOrder),
            New DropDownButtonMenuItem("WOOCOMMERCEIMPORT_LOGGRID_ADDSALESORDERBUTTON", "Add Sales Order >>", Nothing, "GridDropdownButton", "Sales", False, True, DropDownButtonMenuItemType.Standard, Nothing, WooCommerceImport_LogGrid_Columns.CanAddSalesOrder),
            New DropDownButtonMenuItem("WOOCOMMERCEIMPORT_LOGGRID_EDITCLIENTBUTTON", "Client Details >>", Nothing, "GridDropdownButton", "Clients", False, False, DropDownButtonMenuItemType.Standard, Nothing, WooCommerceImport_LogGrid_Columns.HasClient),
            New DropDownButtonMenuItem("WOOCOMMERCEIMPORT_LOGGRID_ERRORMESSAGEBUTTON", "Error Details >>", Nothing, "GridDropdownButton", "WooCommerce Sync", False, False, DropDownButtonMenuItemType.Standard, Nothing, WooCommerceImport_LogGrid_Columns.HasError)
        }, Nothing, Nothing, Nothing)
        WooCommerceImport_LogGrid_Columns.IsRetry.RuleColumn = WooCommerceImport_LogGrid_Columns.CanRetry

        WooCommerceImport_LogGrid = New Grid("WooCommerceImport_LogGrid", GetType(WooCommerceImport_LogGrid_Columns), WooCommerceImport_Log.Fields.LOGID, PermissionType.NoAccess, False, False, True, False, False, False, "WooCommerce Sync", False, Nothing, Nothing, Nothing, False, False)

        EventLog_WooCommerceGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        EventLog_WooCommerceGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        EventLog_WooCommerceGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        EventLog_WooCommerceGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        EventLog_WooCommerceGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        EventLog_WooCommerceGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        EventLog_WooCommerceGrid_Columns.EventLogID = New GridColumn(EventLog_WooCommerce.Fields.EVENTLOGID, ColumnType.Decimal, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        EventLog_WooCommerceGrid_Columns.TrafficLightID = New GridColumn(EventLog_WooCommerce.Fields.TRAFFICLIGHTID, ColumnType.Decimal, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        EventLog_WooCommerceGrid_Columns.JobDisplayName = New GridColumn(EventLog_WooCommerce.Fields.JOBDISPLAYNAME, ColumnType.Text, "Job", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 200, Nothing, Nothing, "WooCommerce Sync", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        EventLog_WooCommerceGrid_Columns.StartLocalDateTime = New GridColumn(EventLog_WooCommerce.Fields.STARTLOCALDATETIME, ColumnType.Text, "Start Date/Time", 140, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "WooCommerce Sync", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
        EventLog_WooCommerceGrid_Columns.EndLocalDateTime = New GridColumn(EventLog_WooCommerce.Fields.ENDLOCALDATETIME, ColumnType.Text, "End Date/Time", 140, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "WooCommerce Sync", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
        EventLog_WooCommerceGrid_Columns.EventSeconds = New GridColumn(EventLog_WooCommerce.Fields.EVENTSECONDS, ColumnType.Decimal, "Duraction" & vbCrLf & "(secs)", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "WooCommerce Sync", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
        EventLog_WooCommerceGrid_Columns.CompositeEventStatusName = New GridColumn(EventLog_WooCommerce.Fields.COMPOSITEEVENTSTATUSNAME, ColumnType.Text, "Event Status", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 55, Nothing, Nothing, "WooCommerce Sync", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        EventLog_WooCommerceGrid_Columns.UserName = New GridColumn(EventLog_WooCommerce.Fields.USERNAME, ColumnType.Text, "Username", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 100, Nothing, Nothing, "WooCommerce Sync", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        EventLog_WooCommerceGrid_Columns.ScheduleName = New GridColumn(EventLog_WooCommerce.Fields.SCHEDULENAME, ColumnType.Text, "Schedule", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "WooCommerce Sync", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        EventLog_WooCommerceGrid_Columns.ScheduleDateTime = New GridColumn(EventLog_WooCommerce.Fields.SCHEDULEDATETIME, ColumnType.Text, "Schedule Date/Time", 140, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "WooCommerce Sync", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
        EventLog_WooCommerceGrid_Columns.SchedulerName = New GridColumn(EventLog_WooCommerce.Fields.SCHEDULERNAME, ColumnType.Text, "Scheduler", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "WooCommerce Sync", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        EventLog_WooCommerceGrid_Columns.EditEventLogButton = New GridColumn("EVENTLOG_WOOCOMMERCEGRID_EDITEVENTLOGBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.NoAccess, True, False, False, False, Nothing, Nothing, Nothing, "WooCommerce Sync", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        EventLog_WooCommerceGrid = New Grid("EventLog_WooCommerceGrid", GetType(EventLog_WooCommerceGrid_Columns), EventLog_WooCommerce.Fields.EVENTLOGID, PermissionType.NoAccess, False, False, True, False, False, False, "WooCommerce Sync", False, Nothing, Nothing, Nothing, False, False)

        Tabs = New TabStrip(New List(Of Tab)({MainTab, EventLog_WooCommerceTab}), "Main")
        Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

    Friend Structure WooCommerceImport_LogGrid_Columns

        Public Shared Property COLUMN_ISVALID As GridColumn

        Public Shared Property COLUMN_HASCHANGED As GridColumn

        Public Shared Property COLUMN_ISDELETED As GridColumn

        Public Shared Property COLUMN_ERRORFLAG As GridColumn

        Public Shared Property COLUMN_ERRORBUTTON As GridColumn

        Public Shared Property COLUMN_ERRORTEXT As GridColumn

        Public Shared Property CanAddSalesOrder As GridColumn

        Public Shared Property CanRetry As GridColumn

        Public Shared Property ClientID As GridColumn

        Public Shared Property DispatchLocationID As GridColumn

        Public Shared Property ErrorMessage As GridColumn

        Public Shared Property HasClient As GridColumn

        Public Shared Property HasError As GridColumn

        Public Shared Property HasSalesOrder As GridColumn

        Public Shared Property IsCurrentError As GridColumn

        Public Shared Property LogID As GridColumn

        Public Shared Property SaleLocationID As GridColumn

        Public Shared Property SalesOrderID As GridColumn

        Public Shared Property SalesOrderWooCommerceID As GridColumn

        Public Shared Property TrafficLightID As GridColumn

        Public Shared Property WooCommerceCreatedDateTime As GridColumn

        Public Shared Property ImportDateTime As GridColumn

        Public Shared Property SalesOrderWooCommerceNo As GridColumn

        Public Shared Property ClientName As GridColumn

        Public Shared Property SalesOrderNo As GridColumn

        Public Shared Property OrderStatusName As GridColumn

        Public Shared Property StockTypeName As GridColumn

        Public Shared Property IsClientSuccess As GridColumn

        Public Shared Property IsInvoiceContactSuccess As GridColumn

        Public Shared Property IsSalesOrderSuccess As GridColumn

        Public Shared Property SalesOrderLineText As GridColumn

        Public Shared Property IsClientReceiptSuccess As GridColumn

        Public Shared Property IsRetry As GridColumn


        Public Shared Property GridDropdownButton As GridColumn
    End Structure


    Friend Structure EventLog_WooCommerceGrid_Columns

        Public Shared Property COLUMN_ISVALID As GridColumn

        Public Shared Property COLUMN_HASCHANGED As GridColumn

        Public Shared Property COLUMN_ISDELETED As GridColumn

        Public Shared Property COLUMN_ERRORFLAG As GridColumn

        Public Shared Property COLUMN_ERRORBUTTON As GridColumn

        Public Shared Property COLUMN_ERRORTEXT As GridColumn

        Public Shared Property EventLogID As GridColumn

        Public Shared Property TrafficLightID As GridColumn

        Public Shared Property JobDisplayName As GridColumn

        Public Shared Property StartLocalDateTime As GridColumn

        Public Shared Property EndLocalDateTime As GridColumn

        Public Shared Property EventSeconds As GridColumn

        Public Shared Property CompositeEventStatusName As GridColumn

        Public Shared Property UserName As GridColumn

        Public Shared Property ScheduleName As GridColumn

        Public Shared Property ScheduleDateTime As GridColumn

        Public Shared Property SchedulerName As GridColumn

        Public Shared Property EditEventLogButton As GridColumn
    End Structure

End Class

End Namespace
