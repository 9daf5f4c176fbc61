' Builds every control for an aged-stock list screen and exposes them as properties: header
' labels, filter-panel buttons, filter combo boxes, a product selector, filter check boxes, an
' export button, a one-tab strip and a grid. All of the work happens in the constructor, which
' creates each control, sets its caption, size, filter flag and permissions, then defines the grid
' columns and finally builds the grid and the tab strip. The grid column definitions live in
' Shared properties of a nested structure, so one set exists per process and each new instance
' overwrites it. The grid receives only that structure's type, and the columns are assigned before
' the grid is constructed.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL.Silos

Namespace Stock_AgedReport.List

	''' <summary>
	''' Holds the screen's controls. Only the three header labels are declared as implementations of
	''' IFields; every other property is a plain public property that callers read directly.
	''' </summary>
	Public Class Fields
        Implements IFields

		''' <summary>
		''' Set once in the constructor and read only when the tab strip's key handlers are
		''' installed.
		''' </summary>
		Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' The title label gets a fixed caption. The subtitle label's caption is never set here, so
        ''' it starts with whatever default the label class gives.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel

        ''' <summary>
        ''' Both filter-panel action buttons are created at height 29, the same as the collapse and
        ''' expand buttons.
        ''' </summary>
        Public Property FilterPanelClearButton As Controls.Buttons.Button
        Public Property FilterPanelFilterButton As Controls.Buttons.Button

        Public Property FilterPanelExpandedFilterLabel As Controls.Labels.Label
        Public Property FilterPanelCollapsedFilterLabel As Controls.Labels.Label

        ''' <summary>
        ''' Both buttons are always created. Nothing in this class decides which of the pair is
        ''' visible.
        ''' </summary>
        Public Property FilterPanelCollapseButton As Controls.Buttons.Button
        Public Property FilterPanelExpandButton As Controls.Buttons.Button

        ''' <summary>
        ''' Starts with an empty caption. Its bold 8-point yellow styling is fixed in the
        ''' constructor.
        ''' </summary>
        Public Property Filter_ValidationLabel As Controls.Labels.Label

        ''' <summary>
        ''' Every new instance starts at 309. Because the type is Integer?, a caller can also set it
        ''' to Nothing.
        ''' </summary>
        Public Property AppScreenID As Integer? = 309

        ''' <summary>
        ''' Holds only GridTab.
        ''' </summary>
        Public Property Tabs As TabStrip
		Public Property GridTab As Tab
        Public Property ExportReportButton As Controls.Buttons.Button
        ''' <summary>
        ''' Each filter combo box is marked IsFilter = True, given height 23, and given a Name equal
        ''' to its property name.
        ''' </summary>
        Public Property ProductTypeIDFilterComboBox As Controls.ComboBoxes.ComboBox
        Public Property ProductTypeIDFilterComboBox_Label As Controls.Labels.Label
        Public Property ProducerIDFilterComboBox As Controls.ComboBoxes.ComboBox
        Public Property ProducerIDFilterComboBox_Label As Controls.Labels.Label
        ''' <summary>
        ''' The product filter is a text box paired with a "&gt;&gt;" button and the ProductID
        ''' property. Unlike the other filters, the box and its label get ViewOnly rather than
        ''' AlwaysAllow design permission.
        ''' </summary>
        Public Property ProductIDFilterSelector As Controls.TextBoxes.NonMaskedTextBox
        ''' <summary>
        ''' The constructor never assigns this, so it is Nothing until other code sets it.
        ''' </summary>
        Public Property ProductID As Integer?
        Public Property ProductIDFilterSelector_Button As Controls.Buttons.Button
        Public Property ProductIDFilterSelector_Label As Controls.Labels.Label
        Public Property ProductCategoryIDFilterComboBox As Controls.ComboBoxes.ComboBox
        Public Property ProductCategoryIDFilterComboBox_Label As Controls.Labels.Label
        Public Property ProductSubCategoryIDFilterComboBox As Controls.ComboBoxes.ComboBox
        Public Property ProductSubCategoryIDFilterComboBox_Label As Controls.Labels.Label
        ''' <summary>
        ''' Each check-box filter is paired with a white label whose caption ends in "?:". All of
        ''' them are created with IsFilter = True and AlwaysAllow design permission.
        ''' </summary>
        Public Property IsOrganicFilterCheckBox As Controls.CheckBoxes.CheckBox
        Public Property IsOrganicFilterCheckBox_Label As Controls.Labels.Label
        Public Property IsBiodynamicFilterCheckBox As Controls.CheckBoxes.CheckBox
        Public Property IsBiodynamicFilterCheckBox_Label As Controls.Labels.Label
        Public Property IsFineWineFilterCheckBox As Controls.CheckBoxes.CheckBox
        Public Property IsFineWineFilterCheckBox_Label As Controls.Labels.Label
        Public Property IsSparklingFilterCheckBox As Controls.CheckBoxes.CheckBox
        Public Property IsSparklingFilterCheckBox_Label As Controls.Labels.Label
        Public Property IsVegetarianFilterCheckBox As Controls.CheckBoxes.CheckBox
        Public Property IsVegetarianFilterCheckBox_Label As Controls.Labels.Label
        Public Property IsVeganFilterCheckBox As Controls.CheckBoxes.CheckBox
        Public Property IsVeganFilterCheckBox_Label As Controls.Labels.Label


        'Grid
        Public Property Grid As Controls.Grids.Grid
        ''' <summary>
        ''' Column definitions are Shared, so every Fields instance shares the same GridColumn
        ''' objects and the latest constructor call wins. The grid is handed GetType(Grid_Columns),
        ''' not an instance. Friend scope keeps the definitions inside this assembly.
        ''' </summary>
        Friend Structure Grid_Columns
            ''' <summary>
            ''' These six bookkeeping columns are keyed by literal strings rather than by report
            ''' field constants, and all of them use the Text column type.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            ''' <summary>
            ''' Each data column is keyed by the matching Product_AgedStockReport.Fields constant.
            ''' Renaming a column here does not change the field it binds to.
            ''' </summary>
            Public Shared Property IsActive As GridColumn
            Public Shared Property IsBiodynamic As GridColumn
            Public Shared Property IsFineWine As GridColumn
            Public Shared Property IsOrganic As GridColumn
            Public Shared Property IsSparkling As GridColumn
            Public Shared Property IsVegan As GridColumn
            Public Shared Property IsVegetarian As GridColumn
            Public Shared Property ProducerID As GridColumn
            Public Shared Property ProductCategoryID As GridColumn
            Public Shared Property ProductID As GridColumn
            Public Shared Property ProductSubCategoryID As GridColumn
            Public Shared Property ProductTypeID As GridColumn
            Public Shared Property ProductFullName As GridColumn
            ''' <summary>
            ''' The six age-bucket columns are the report's quantity breakdown. All are built
            ''' identically apart from their field and caption.
            ''' </summary>
            Public Shared Property Age30Days As GridColumn
            Public Shared Property Age60Days As GridColumn
            Public Shared Property Age90Days As GridColumn
            Public Shared Property Age120Days As GridColumn
            Public Shared Property Age365Days As GridColumn
            Public Shared Property AgeOlderDays As GridColumn
            Public Shared Property StockQty As GridColumn
            Public Shared Property ItemCostPrice As GridColumn
            Public Shared Property TotalValue As GridColumn

            ''' <summary>
            ''' A button column, not a data column. Its key is a literal string that does not come
            ''' from the report's fields.
            ''' </summary>
            Public Shared Property ViewStock_LocationButton As GridColumn
        End Structure

        ''' <summary>
        ''' Order matters in two places. The grid columns are assigned before the grid that receives
        ''' their type is built, and the tab is created before the TabStrip that lists it.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            _cfg = configuration

            HeaderPanelTitleLabel = New Controls.Labels.Label With {.Font = StyleHelper.GetFont(14), .ForeColor = Drawing.Color.White, .Caption = "Aged Stock"}
            HeaderPanelSubTitleLabel = New Controls.Labels.Label With {.Font = StyleHelper.GetFont(12), .ForeColor = Drawing.Color.Yellow}
            ' The caption is built once, from the current user at construction time. For a display
            ' name X and role Y it reads "X - Y", and it is not refreshed afterwards. AutoSize is
            ' off so that the TopRight alignment applies within the label's own width.
            HeaderPanelUserInfoLabel = New Controls.Labels.Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25F), .ForeColor = Drawing.Color.White, .TextAlignment = Drawing.ContentAlignment.TopRight}

            FilterPanelExpandedFilterLabel = New Controls.Labels.Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14), .ForeColor = Drawing.Color.White}
            ' Same caption as the expanded label, but drawn vertically for the collapsed panel.
            FilterPanelCollapsedFilterLabel = New Controls.Labels.Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14), .ForeColor = Drawing.Color.White, .TextOrientation = System.Windows.Forms.Orientation.Vertical}

            FilterPanelCollapseButton = New Controls.Buttons.Button With {.Caption = "<<", .Height = 29}
            FilterPanelExpandButton = New Controls.Buttons.Button With {.Caption = ">>", .Height = 29}
            FilterPanelFilterButton = New Controls.Buttons.Button With {.Caption = "&Filter", .Height = 29}
            FilterPanelClearButton = New Controls.Buttons.Button With {.Caption = "C&lear", .Height = 29}


            ' The three-argument FromArgb gives an opaque colour from red 255, green 247, blue 91.
            Filter_ValidationLabel = New Controls.Labels.Label With {.Caption = "", .Font = StyleHelper.GetFont(8, True), .ForeColor = System.Drawing.Color.FromArgb(255, 247, 91)}

            ' These three labels get AlwaysAllow design permission. No SecurityGroup is set on
            ' them, unlike the grid tab and the export button.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.AlwaysAllow
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.AlwaysAllow
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.AlwaysAllow


            ' Its Name "Grid" is the same string passed to the TabStrip constructor below, so
            ' changing one without the other breaks that match.
            GridTab = New Tab With {.Name = "Grid", .Caption = "Aged Stock"}
            ' The literal "Stock Control" is repeated on the tab, the export button, many grid
            ' columns and the grid itself. Renaming the group means changing every occurrence.
            GridTab.ControlPermissions.SecurityGroup = "Stock Control"

            ' The only button here marked IsDataAction = True.
            ExportReportButton = New Controls.Buttons.Button With {.Caption = "E&xport to Excel", .Name = "ExportReport", .Height = 29, .IsDataAction = True}
            ExportReportButton.ControlPermissions.SecurityGroup = "Stock Control"

            ProductTypeIDFilterComboBox = New Controls.ComboBoxes.ComboBox With {.Name = "ProductTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
            ProductTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.AlwaysAllow
            ProductTypeIDFilterComboBox_Label = New Controls.Labels.Label With {.ForeColor = Drawing.Color.White, .Caption = "Product Type:"}
            ProductTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.AlwaysAllow

            ProducerIDFilterComboBox = New Controls.ComboBoxes.ComboBox With {.Name = "ProducerIDFilterComboBox", .IsFilter = True, .Height = 23}
            ProducerIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.AlwaysAllow
            ProducerIDFilterComboBox_Label = New Controls.Labels.Label With {.ForeColor = Drawing.Color.White, .Caption = "Producer:"}
            ProducerIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.AlwaysAllow

            ' This filter control, and its label, are the only ones given ViewOnly design
            ' permission.
            ProductIDFilterSelector = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "ProductIDFilterSelector", .IsFilter = True, .Height = 23}
            ProductIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.ViewOnly
            ProductIDFilterSelector_Label = New Controls.Labels.Label With {.ForeColor = Drawing.Color.White, .Caption = "Product:"}
            ProductIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.ViewOnly
            ' Unlike the other filter controls, this button gets no Name, no IsFilter flag and no
            ' design permission.
            ProductIDFilterSelector_Button = New Controls.Buttons.Button With {.Caption = ">>"}

            ProductCategoryIDFilterComboBox = New Controls.ComboBoxes.ComboBox With {.Name = "ProductCategoryIDFilterComboBox", .IsFilter = True, .Height = 23}
            ProductCategoryIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.AlwaysAllow
            ProductCategoryIDFilterComboBox_Label = New Controls.Labels.Label With {.ForeColor = Drawing.Color.White, .Caption = "Product Category:"}
            ProductCategoryIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.AlwaysAllow

            ProductSubCategoryIDFilterComboBox = New Controls.ComboBoxes.ComboBox With {.Name = "ProductSubCategoryIDFilterComboBox", .IsFilter = True, .Height = 23}
            ProductSubCategoryIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.AlwaysAllow
            ProductSubCategoryIDFilterComboBox_Label = New Controls.Labels.Label With {.ForeColor = Drawing.Color.White, .Caption = "Product Sub Category:"}
            ProductSubCategoryIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.AlwaysAllow


            ' Each check box follows the same pattern: a Name equal to the property name, IsFilter
            ' = True, height 23, and a white label with AlwaysAllow design permission.
            IsOrganicFilterCheckBox = New Controls.CheckBoxes.CheckBox With {.Name = "IsOrganicFilterCheckBox", .IsFilter = True, .Height = 23}
            IsOrganicFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.AlwaysAllow
            IsOrganicFilterCheckBox_Label = New Controls.Labels.Label With {.ForeColor = Drawing.Color.White, .Caption = "Organic?:"}
            IsOrganicFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.AlwaysAllow


            IsBiodynamicFilterCheckBox = New Controls.CheckBoxes.CheckBox With {.Name = "IsBiodynamicFilterCheckBox", .IsFilter = True, .Height = 23}
            IsBiodynamicFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.AlwaysAllow
            IsBiodynamicFilterCheckBox_Label = New Controls.Labels.Label With {.ForeColor = Drawing.Color.White, .Caption = "Biodynamic?:"}
            IsBiodynamicFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.AlwaysAllow


            IsFineWineFilterCheckBox = New Controls.CheckBoxes.CheckBox With {.Name = "IsFineWineFilterCheckBox", .IsFilter = True, .Height = 23}
            IsFineWineFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.AlwaysAllow
            IsFineWineFilterCheckBox_Label = New Controls.Labels.Label With {.ForeColor = Drawing.Color.White, .Caption = "Fine Wine?:"}
            IsFineWineFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.AlwaysAllow


            IsSparklingFilterCheckBox = New Controls.CheckBoxes.CheckBox With {.Name = "IsSparklingFilterCheckBox", .IsFilter = True, .Height = 23}
            IsSparklingFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.AlwaysAllow
            IsSparklingFilterCheckBox_Label = New Controls.Labels.Label With {.ForeColor = Drawing.Color.White, .Caption = "Sparkling?:"}
            IsSparklingFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.AlwaysAllow


            IsVegetarianFilterCheckBox = New Controls.CheckBoxes.CheckBox With {.Name = "IsVegetarianFilterCheckBox", .IsFilter = True, .Height = 23}
            IsVegetarianFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.AlwaysAllow
            IsVegetarianFilterCheckBox_Label = New Controls.Labels.Label With {.ForeColor = Drawing.Color.White, .Caption = "Vegetarian?:"}
            IsVegetarianFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.AlwaysAllow


            IsVeganFilterCheckBox = New Controls.CheckBoxes.CheckBox With {.Name = "IsVeganFilterCheckBox", .IsFilter = True, .Height = 23}
            IsVeganFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.AlwaysAllow
            IsVeganFilterCheckBox_Label = New Controls.Labels.Label With {.ForeColor = Drawing.Color.White, .Caption = "Vegan?:"}
            IsVeganFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.AlwaysAllow


            ' The bookkeeping columns are created with no caption.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text)
            ' The only bookkeeping column given a width (21) and pinned to the left.
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, , 21, Telerik.WinControls.UI.PinnedColumnPosition.Left)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text)

            ' The flag columns use the Checkbox type and the ID columns use the Numeric type. None
            ' of them is given a caption, width or security group.
            Grid_Columns.IsActive = New GridColumn(Product_AgedStockReport.Fields.ISACTIVE, ColumnType.Checkbox)
            Grid_Columns.IsBiodynamic = New GridColumn(Product_AgedStockReport.Fields.ISBIODYNAMIC, ColumnType.Checkbox)
            Grid_Columns.IsFineWine = New GridColumn(Product_AgedStockReport.Fields.ISFINEWINE, ColumnType.Checkbox)
            Grid_Columns.IsOrganic = New GridColumn(Product_AgedStockReport.Fields.ISORGANIC, ColumnType.Checkbox)
            Grid_Columns.IsSparkling = New GridColumn(Product_AgedStockReport.Fields.ISSPARKLING, ColumnType.Checkbox)
            Grid_Columns.IsVegan = New GridColumn(Product_AgedStockReport.Fields.ISVEGAN, ColumnType.Checkbox)
            Grid_Columns.IsVegetarian = New GridColumn(Product_AgedStockReport.Fields.ISVEGETARIAN, ColumnType.Checkbox)
            Grid_Columns.ProducerID = New GridColumn(Product_AgedStockReport.Fields.PRODUCERID, ColumnType.Numeric)
            Grid_Columns.ProductCategoryID = New GridColumn(Product_AgedStockReport.Fields.PRODUCTCATEGORYID, ColumnType.Numeric)
            Grid_Columns.ProductID = New GridColumn(Product_AgedStockReport.Fields.PRODUCTID, ColumnType.Numeric)
            Grid_Columns.ProductSubCategoryID = New GridColumn(Product_AgedStockReport.Fields.PRODUCTSUBCATEGORYID, ColumnType.Numeric)
            Grid_Columns.ProductTypeID = New GridColumn(Product_AgedStockReport.Fields.PRODUCTTYPEID, ColumnType.Numeric)
            ' The product name column is ViewOnly and carries the "Stock Control" security group.
            ' Its other settings are left to the constructor's defaults except for the value 156.
            Grid_Columns.ProductFullName = New GridColumn(Product_AgedStockReport.Fields.PRODUCTFULLNAME, ColumnType.Text, "Product", , , PermissionType.ViewOnly, , , , , 156, , , "Stock Control")
            ' Every age column is width 60, ViewOnly, right-aligned and summed, and uses "n0" in
            ' each of its format slots. Under .NET formatting, "n0" shows 1234.4 as "1,234" in a
            ' culture that uses a comma as the group separator.
            Grid_Columns.Age30Days = New GridColumn(Product_AgedStockReport.Fields.AGE30DAYS, ColumnType.Numeric, "30 Days", 60, , PermissionType.ViewOnly, , , , , , , , "Stock Control", ColumnSummaryType.Sum, "n0", , , System.Drawing.ContentAlignment.MiddleRight, , , , "n0", "n0")
            Grid_Columns.Age60Days = New GridColumn(Product_AgedStockReport.Fields.AGE60DAYS, ColumnType.Numeric, "60 Days", 60, , PermissionType.ViewOnly, , , , , , , , "Stock Control", ColumnSummaryType.Sum, "n0", , , System.Drawing.ContentAlignment.MiddleRight, , , , "n0", "n0")
            Grid_Columns.Age90Days = New GridColumn(Product_AgedStockReport.Fields.AGE90DAYS, ColumnType.Numeric, "90 Days", 60, , PermissionType.ViewOnly, , , , , , , , "Stock Control", ColumnSummaryType.Sum, "n0", , , System.Drawing.ContentAlignment.MiddleRight, , , , "n0", "n0")
            Grid_Columns.Age120Days = New GridColumn(Product_AgedStockReport.Fields.AGE120DAYS, ColumnType.Numeric, "120 Days", 60, , PermissionType.ViewOnly, , , , , , , , "Stock Control", ColumnSummaryType.Sum, "n0", , , System.Drawing.ContentAlignment.MiddleRight, , , , "n0", "n0")
            Grid_Columns.Age365Days = New GridColumn(Product_AgedStockReport.Fields.AGE365DAYS, ColumnType.Numeric, "365 Days", 60, , PermissionType.ViewOnly, , , , , , , , "Stock Control", ColumnSummaryType.Sum, "n0", , , System.Drawing.ContentAlignment.MiddleRight, , , , "n0", "n0")
            ' The bucket past 365 days is captioned "365+ Days".
            Grid_Columns.AgeOlderDays = New GridColumn(Product_AgedStockReport.Fields.AGEOLDERDAYS, ColumnType.Numeric, "365+ Days", 60, , PermissionType.ViewOnly, , , , , , , , "Stock Control", ColumnSummaryType.Sum, "n0", , , System.Drawing.ContentAlignment.MiddleRight, , , , "n0", "n0")
            ' The custom pattern shows up to three decimals with group separators, so 1234.5 shows
            ' as "1,234.5" and 12 as "12". The last argument is "g3" instead; under .NET
            ' formatting that keeps three significant digits, so 1234.5 would show as "1.23E+03"
            ' wherever that format is applied.
            Grid_Columns.StockQty = New GridColumn(Product_AgedStockReport.Fields.STOCKQTY, ColumnType.Numeric, "Total Stock", 90, , PermissionType.ViewOnly, , , , , , , , "Stock Control", ColumnSummaryType.Sum, "#####,###,###,###,##0.###", , , System.Drawing.ContentAlignment.MiddleRight, , , , "#####,###,###,###,##0.###", "g3")
            ' The only value column with ColumnSummaryType.None. The "c2" format follows the
            ' current culture's currency symbol and two decimals.
            Grid_Columns.ItemCostPrice = New GridColumn(Product_AgedStockReport.Fields.ITEMCOSTPRICE, ColumnType.Numeric, "Avg Cost Price", 90, , PermissionType.ViewOnly, , , , , , , , "Stock Control", ColumnSummaryType.None, "c2", , , System.Drawing.ContentAlignment.MiddleRight, , , , "c2", "c2")
            ' Summed like the quantity columns, but with currency formatting.
            Grid_Columns.TotalValue = New GridColumn(Product_AgedStockReport.Fields.TOTALVALUE, ColumnType.Numeric, "Total Value", 90, , PermissionType.ViewOnly, , , , , , , , "Stock Control", ColumnSummaryType.Sum, "c2", , , System.Drawing.ContentAlignment.MiddleRight, , , , "c2", "c2")

            ' The button column is pinned to the right at width 108 with AlwaysAllow permission,
            ' so it stays visible beside the scrolling data columns.
            Grid_Columns.ViewStock_LocationButton = New GridColumn("GRID_VIEWSTOCK_LOCATIONBUTTON", ColumnType.Button, "Depot Stock >>", 108, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.AlwaysAllow, True, , , , , , , "Stock Control")

            ' Built after all the Shared column properties are assigned. The grid is keyed on the
            ' report's PRODUCTID field and uses the same "Stock Control" group as its columns.
            Grid = New Controls.Grids.Grid("Grid", GetType(Grid_Columns), QUAVIRA.Common.DAL.Silos.Product_AgedStockReport.Fields.PRODUCTID, PermissionType.AlwaysAllow, False, False, False, False, True, False, "Stock Control", False, Nothing, Nothing, Nothing, False, False)

            ' The strip holds the single grid tab. The configuration from the constructor is used
            ' here, and only here, to install the custom key handlers.
            Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

    End Class

End Namespace
