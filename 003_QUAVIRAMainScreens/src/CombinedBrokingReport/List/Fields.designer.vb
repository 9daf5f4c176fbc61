Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL.Silos
Namespace CombinedBrokingReport.List

Public Class Fields
    Implements IFields

    Private ReadOnly _cfg As Configuration

#Region " HEADER PANEL FIELDS "


    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

#End Region


#Region " FILTER PANEL FIELDS "

    Public Property FilterPanelClearButton As Button
    Public Property FilterPanelFilterButton As Button
    Public Property FilterPanelExpandedFilterLabel As Label
    Public Property FilterPanelCollapsedFilterLabel As Label
    Public Property FilterPanelCollapseButton As Button
    Public Property FilterPanelExpandButton As Button

    Public Property Filter_ValidationLabel As Label

#End Region

    Public Property AppScreenID As Integer? = 909

    Public Property Tabs As TabStrip

    Public Property GridTab As Tab
    Public Property ExportReportButton As Button

    Public Property ClientIDFilterSelector As NonMaskedTextBox
    Public Property ClientID As Integer?
    Public Property ClientIDFilterSelector_Button As Button
    Public Property ClientIDFilterSelector_Label As Label

    Public Property ProductIDFilterSelector As NonMaskedTextBox
    Public Property ProductID As Integer?
    Public Property ProductIDFilterSelector_Button As Button
    Public Property ProductIDFilterSelector_Label As Label

    Public Property LocationIDFilterComboBox As ComboBox
    Public Property LocationIDFilterComboBox_Label As Label
    Public Property VintageFilterTextBox As MaskedNumericTextBox(Of Integer)
    Public Property VintageFilterTextBox_Label As Label

    Public Property FilterRegionIDFilterComboBox As ComboBox
    Public Property FilterRegionIDFilterComboBox_Label As Label

    Public Property Grid As Grid

    Public Sub New(configuration As Configuration)
        _cfg = configuration

        Me.HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14.0F, False, False), .ForeColor = Color.White, .Caption = "Combined Broking Report"}
        Me.HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12.0F, False, False), .ForeColor = Color.Yellow}
        Me.HeaderPanelUserInfoLabel = New Label() With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25F, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

        Me.FilterPanelExpandedFilterLabel = New Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14.0F, False, False), .ForeColor = Color.White}
        Me.FilterPanelCollapsedFilterLabel = New Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14.0F, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}

        Me.FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
        Me.FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}

        Me.FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
        Me.FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}

        Me.Filter_ValidationLabel = New Label() With {.Caption = "", .Font = StyleHelper.GetFont(8.0F, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}


        Me.FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Full
        Me.FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Full
        Me.Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Full

        Me.GridTab = New Tab() With {.Name = "Grid", .Caption = "Combined Broking Report"}
        Me.GridTab.ControlPermissions.SecurityGroup = "Stock Control"

        Me.ExportReportButton = New Button() With {.Caption = "E&xport to PDF", .Name = "ExportReport", .Height = 29, .IsDataAction = False}
        Me.ExportReportButton.ControlPermissions.SecurityGroup = "Stock Control"

        Me.ClientIDFilterSelector = New NonMaskedTextBox() With {.Name = "ClientIDFilterSelector", .IsFilter = True, .Height = 23}
        Me.ClientIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        Me.ClientIDFilterSelector_Label = New Label() With {.ForeColor = Color.White, .Caption = "Client:"}
        Me.ClientIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        Me.ClientIDFilterSelector_Button = New Button() With {.Caption = ">>"}

        Me.ProductIDFilterSelector = New NonMaskedTextBox() With {.Name = "ProductIDFilterSelector", .IsFilter = True, .Height = 23}
        Me.ProductIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        Me.ProductIDFilterSelector_Label = New Label() With {.ForeColor = Color.White, .Caption = "Product:"}
        Me.ProductIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        Me.ProductIDFilterSelector_Button = New Button() With {.Caption = ">>"}

        Me.LocationIDFilterComboBox = New ComboBox() With {.Name = "LocationIDFilterComboBox", .IsFilter = True, .Height = 23}
        Me.LocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Full
        Me.LocationIDFilterComboBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Depot:"}
        Me.LocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Full

        Me.VintageFilterTextBox = New MaskedNumericTextBox(Of Integer) With {.Name = "VintageFilterTextBox", .FormatString = "d0", .MinValue = -2000000000, .MaxValue = 2000000000, .IsFilter = True, .Height = 23}
        Me.VintageFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Full
        Me.VintageFilterTextBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Vintage:"}
        Me.VintageFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Full

        Me.FilterRegionIDFilterComboBox = New ComboBox() With {.Name = "FilterRegionIDFilterComboBox", .IsFilter = True, .Height = 23}
        Me.FilterRegionIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Full
        Me.FilterRegionIDFilterComboBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Region:"}
        Me.FilterRegionIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Full


        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ClientID = New GridColumn(BrokingStock_CombinedList.Fields.CLIENTID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.FilterRegionID = New GridColumn(BrokingStock_CombinedList.Fields.FILTERREGIONID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.LocationID = New GridColumn(BrokingStock_CombinedList.Fields.LOCATIONID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ProductID = New GridColumn(BrokingStock_CombinedList.Fields.PRODUCTID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.SalesOrderLineID = New GridColumn(BrokingStock_CombinedList.Fields.SALESORDERLINEID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)


        Grid_Columns.StockTypeName = New GridColumn(BrokingStock_CombinedList.Fields.STOCKTYPENAME, ColumnType.Text, "Stock Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 20, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ClientName = New GridColumn(BrokingStock_CombinedList.Fields.CLIENTNAME, ColumnType.Text, "Client", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 100, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.LocationName = New GridColumn(BrokingStock_CombinedList.Fields.LOCATIONNAME, ColumnType.Text, "Depot", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ProductFullName = New GridColumn(BrokingStock_CombinedList.Fields.PRODUCTFULLNAME, ColumnType.Text, "Product", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 156, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.Vintage = New GridColumn(BrokingStock_CombinedList.Fields.VINTAGE, ColumnType.Numeric, "Vintage", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#################", "d0", Nothing)
        Grid_Columns.CountryName = New GridColumn(BrokingStock_CombinedList.Fields.COUNTRYNAME, ColumnType.Text, "Country", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ParentRegionName = New GridColumn(BrokingStock_CombinedList.Fields.PARENTREGIONNAME, ColumnType.Text, "Region", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.SubRegionName = New GridColumn(BrokingStock_CombinedList.Fields.SUBREGIONNAME, ColumnType.Text, "Sub Region", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.SubSubRegionName = New GridColumn(BrokingStock_CombinedList.Fields.SUBSUBREGIONNAME, ColumnType.Text, "Sub Sub Region", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.SalesOrderLineNoText = New GridColumn(BrokingStock_CombinedList.Fields.SALESORDERLINENOTEXT, ColumnType.Text, "Line No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 21, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.RotationNo = New GridColumn(BrokingStock_CombinedList.Fields.ROTATIONNO, ColumnType.Text, "Rotation No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        Grid_Columns.StockQty = New GridColumn(BrokingStock_CombinedList.Fields.STOCKQTY, ColumnType.Numeric, "Item Qty", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        Grid_Columns.ItemPriceExcVAT = New GridColumn(BrokingStock_CombinedList.Fields.ITEMPRICEEXCVAT, ColumnType.Numeric, "Selling Price" & vbCrLf & "Exc VAT", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
        Grid_Columns.TotalSellingValue = New GridColumn(BrokingStock_CombinedList.Fields.TOTALSELLINGVALUE, ColumnType.Numeric, "Total Selling" & vbCrLf & "Value", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", ColumnSummaryType.Sum, "c2", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
        Grid_Columns.CommissionExcVAT = New GridColumn(BrokingStock_CombinedList.Fields.COMMISSIONEXCVAT, ColumnType.Numeric, "Commission" & vbCrLf & "Exc VAT", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
        Grid_Columns.TotalBrokingClientValue = New GridColumn(BrokingStock_CombinedList.Fields.TOTALBROKINGCLIENTVALUE, ColumnType.Numeric, "Total Broking" & vbCrLf & "Client Value", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", ColumnSummaryType.Sum, "c2", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
        Grid_Columns.BatchSize = New GridColumn(BrokingStock_CombinedList.Fields.BATCHSIZE, ColumnType.Numeric, "Case Size", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)


        Me.Grid = New Grid("Grid", GetType(Grid_Columns), BrokingStock_CombinedList.Fields.SALESORDERLINEID, PermissionType.Full, False, False, False, False, False, False, "Stock Control", False, Nothing, Nothing, Nothing, False, False)

        ' TABS
        Me.Tabs = New TabStrip(New List(Of Tab)(New Tab() {Me.GridTab
                                          }), "Grid")


        Me.Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

    Friend Structure Grid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        Public Shared Property ClientID As GridColumn
        Public Shared Property FilterRegionID As GridColumn
        Public Shared Property LocationID As GridColumn
        Public Shared Property ProductID As GridColumn
        Public Shared Property SalesOrderLineID As GridColumn
        Public Shared Property StockTypeName As GridColumn
        Public Shared Property ClientName As GridColumn
        Public Shared Property LocationName As GridColumn
        Public Shared Property ProductFullName As GridColumn
        Public Shared Property Vintage As GridColumn
        Public Shared Property CountryName As GridColumn
        Public Shared Property ParentRegionName As GridColumn
        Public Shared Property SubRegionName As GridColumn
        Public Shared Property SubSubRegionName As GridColumn
        Public Shared Property SalesOrderLineNoText As GridColumn
        Public Shared Property RotationNo As GridColumn
        Public Shared Property StockQty As GridColumn
        Public Shared Property ItemPriceExcVAT As GridColumn
        Public Shared Property TotalSellingValue As GridColumn
        Public Shared Property CommissionExcVAT As GridColumn
        Public Shared Property TotalBrokingClientValue As GridColumn
        Public Shared Property BatchSize As GridColumn
    End Structure

End Class
End Namespace
