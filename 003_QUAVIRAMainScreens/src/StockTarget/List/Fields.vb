' Builds every control of a depot stock target list screen in one constructor: header labels, a
' filter panel that can be shown expanded or collapsed, one input and one caption label per
' filter, the grid's column definitions, the grid itself and a single-tab strip that holds it. The
' configuration passed in is kept in the read-only _cfg and is handed to the tab strip as the very
' last step, after Tabs exists. Column definitions are stored on the Grid_Columns type before the
' Grid is built, because the grid receives that type rather than a list of columns. No data is
' loaded or bound here; apart from fixed captions the controls start empty.
Imports QUAVIRA.Common.DAL.Silos
Imports CloudStreet.WinForms.Interfaces

Namespace StockTarget.List
Partial Public Class Fields
    Implements CloudStreet.WinForms.Interfaces.IFields
    ''' <summary>
    ''' Takes the screen's Configuration and creates the controls in a fixed order: header, filter
    ''' panel, filter inputs, grid columns, grid, tabs. Later steps refer to objects made by earlier
    ''' ones (the grid to Grid_Columns, the strip to GridTab), so that order must be kept when
    ''' inserting new controls.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)
        ' Assigned before any control is built; nothing between here and the final
        ' UseCustomKeyHandlers call reads it.
        _cfg = configuration

        ' Title and subtitle use 14 and 12 point StyleHelper fonts; only the title gets fixed
        ' caption text.
        HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
            .ForeColor = System.Drawing.Color.White,
            .Caption = "Depot Stock Targets"
        }

        ' Yellow text sets the subtitle apart from the white title; it has no caption, so it shows
        ' nothing until a caption is assigned to it.
        HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
            .ForeColor = System.Drawing.Color.Yellow
        }

        ' The caption is concatenated once from WFSV.CurrentUser when the screen is built, so a
        ' display name X and role Y give "X - Y", and a later change of user or role only shows
        ' after a new Fields is constructed. AutoSize is off, so the label keeps its given size
        ' and the text is aligned to the top right of that area.
        HeaderPanelUserInfoLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = CloudStreet.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " &
                       CloudStreet.WinForms.Settings.WFSV.CurrentUser.UserRole,
            .AutoSize = False,
            .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(8.25, False, False),
            .ForeColor = System.Drawing.Color.White,
            .TextAlignment = System.Drawing.ContentAlignment.TopRight
        }

        ' Two labels with the same caption and font exist so that one can show while the filter
        ' panel is open and the other while it is collapsed; they differ only in that the
        ' collapsed one is turned vertical.
        FilterPanelExpandedFilterLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "Filters",
            .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
            .ForeColor = System.Drawing.Color.White}

        FilterPanelCollapsedFilterLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "Filters",
            .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
            .ForeColor = System.Drawing.Color.White,
            .TextOrientation = System.Windows.Forms.Orientation.Vertical
        }

        ' The collapse and expand buttons are a pair with opposite arrow captions; like every
        ' captioned button here except the two selector buttons, they use height 29.
        FilterPanelCollapseButton = New CloudStreet.WinForms.Controls.Buttons.Button With {
            .Caption = "<<",
            .Height = 29
        }
        FilterPanelExpandButton = New CloudStreet.WinForms.Controls.Buttons.Button With {
            .Caption = ">>",
            .Height = 29
        }

        FilterPanelFilterButton = New CloudStreet.WinForms.Controls.Buttons.Button With {
            .Caption = "&Filter",
            .Height = 29
        }
        FilterPanelClearButton = New CloudStreet.WinForms.Controls.Buttons.Button With {
            .Caption = "C&lear",
            .Height = 29
        }

        ' Starts with an empty caption, so it shows nothing until validation text is written to
        ' it; bold 8 point text in RGB 255, 247, 91, a pale yellow, distinguishes it from the
        ' white labels.
        Filter_ValidationLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "",
            .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(8, True, False),
            .ForeColor = System.Drawing.Color.FromArgb(255, 247, 91)}

        ' These three labels get VisibleEnabled as their design-time permission, as do the search
        ' box, the three combo boxes and their labels below; the product and supplier selectors
        ' and their labels get EnabledOnly instead.
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.VisibleEnabled
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.VisibleEnabled
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.VisibleEnabled

        ' The tab's Name "Grid" is the same string passed as the second argument of the TabStrip
        ' at the end, and its security group "Stock Control" is the single group string used for
        ' every secured control and visible column in this screen.
        GridTab = New CloudStreet.WinForms.Layout.Tabs.Tab With {.Name = "Grid", .Caption = "Depot Stock Targets"}
        GridTab.ControlPermissions.SecurityGroup = "Stock Control"
        ' Cancel is the only grid button given neither a security group nor IsDataAction; both
        ' grid buttons set DefaultTabStop = False.
        GridCancelButton = New CloudStreet.WinForms.Controls.Buttons.Button With {
            .Name = "CancelButton",
            .Caption = "&Cancel",
            .Height = 29,
            .DefaultTabStop = False
        }
        ' IsDataAction is True for Save and Add Stock Target and explicitly False for Export to
        ' Excel, even though all three share the "Stock Control" security group; a new button
        ' should copy the settings of the one it most resembles.
        GridSaveButton = New CloudStreet.WinForms.Controls.Buttons.Button With {
            .IsDataAction = True,
            .Caption = "&Save",
            .Height = 29,
            .DefaultTabStop = False
        }
        GridSaveButton.ControlPermissions.SecurityGroup = "Stock Control"

        AddStockTargetButton = New CloudStreet.WinForms.Controls.Buttons.Button With {
            .Caption = "&Add Stock Target",
            .Name = "AddStockTarget",
            .Height = 29,
            .IsDataAction = True
        }
        AddStockTargetButton.ControlPermissions.SecurityGroup = "Stock Control"

        ExportReportButton = New CloudStreet.WinForms.Controls.Buttons.Button With {
            .Caption = "E&xport to Excel",
            .Name = "ExportReport",
            .Height = 29,
            .IsDataAction = False
        }
        ExportReportButton.ControlPermissions.SecurityGroup = "Stock Control"

        ' Every filter input is marked IsFilter = True, gets a Name equal to its own field name
        ' and height 23, and is paired with a white caption label whose field name adds _Label.
        DBSearchTextFilterTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "DBSearchTextFilterTextBox", .IsFilter = True, .Height = 23}

        DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.VisibleEnabled
        DBSearchTextFilterTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .ForeColor = System.Drawing.Color.White,
            .Caption = "Search:"
        }
        DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.VisibleEnabled
        ' Depot, Stock Location and Producer are filtered by combo boxes; no items are added to
        ' them in this constructor.
        LocationIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "LocationIDFilterComboBox", .IsFilter = True, .Height = 23}

        LocationIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.VisibleEnabled
        LocationIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .ForeColor = System.Drawing.Color.White,
            .Caption = "Depot:"
        }
        LocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.VisibleEnabled
        DefaultStockLocationIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "DefaultStockLocationIDFilterComboBox", .IsFilter = True, .Height = 23}

        DefaultStockLocationIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.VisibleEnabled
        DefaultStockLocationIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .ForeColor = System.Drawing.Color.White,
            .Caption = "Stock Location:"
        }
        DefaultStockLocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.VisibleEnabled
        ProducerIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "ProducerIDFilterComboBox", .IsFilter = True, .Height = 23}

        ProducerIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.VisibleEnabled
        ProducerIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .ForeColor = System.Drawing.Color.White,
            .Caption = "Producer:"
        }
        ProducerIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.VisibleEnabled
        ' Product and Supplier are filtered through a NonMaskedTextBox plus a ">>" button rather
        ' than a combo box, and these controls and their labels use EnabledOnly instead of
        ' VisibleEnabled as design permission.
        ProductIDFilterSelector = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "ProductIDFilterSelector", .IsFilter = True, .Height = 23}

        ProductIDFilterSelector.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.EnabledOnly
        ProductIDFilterSelector_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .ForeColor = System.Drawing.Color.White,
            .Caption = "Product:"
        }
        ProductIDFilterSelector_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.EnabledOnly
        ' The selector buttons are created with a caption only, so unlike the other buttons they
        ' keep the control's default height and get no Name or permission setting here.
        ProductIDFilterSelector_Button = New CloudStreet.WinForms.Controls.Buttons.Button With {
            .Caption = ">>"
        }
        SupplierIDFilterSelector = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "SupplierIDFilterSelector", .IsFilter = True, .Height = 23}

        SupplierIDFilterSelector.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.EnabledOnly
        SupplierIDFilterSelector_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .ForeColor = System.Drawing.Color.White,
            .Caption = "Supplier:"
        }
        SupplierIDFilterSelector_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.EnabledOnly
        SupplierIDFilterSelector_Button = New CloudStreet.WinForms.Controls.Buttons.Button With {
            .Caption = ">>"
        }

        ' The six COLUMN_ columns are named by literal strings rather than StockTarget_List.Fields
        ' constants; all are hidden String columns with no caption, pinned nowhere except the
        ' error button.
        Grid_Columns.COLUMN_ISVALID = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", CloudStreet.WinForms.Controls.Grids.ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.NONE, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", CloudStreet.WinForms.Controls.Grids.ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.NONE, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", CloudStreet.WinForms.Controls.Grids.ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.NONE, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", CloudStreet.WinForms.Controls.Grids.ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.NONE, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' COLUMN_ERRORBUTTON differs from its hidden neighbours in having width 21 and being
        ' pinned to the left.
        Grid_Columns.COLUMN_ERRORBUTTON = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", CloudStreet.WinForms.Controls.Grids.ColumnType.String, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.NONE, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", CloudStreet.WinForms.Controls.Grids.ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.NONE, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' ID columns are Integer and Hidden; StockTargetID among them uses the same constant that
        ' is passed again to the Grid constructor below.
        Grid_Columns.DefaultStockLocationID = New CloudStreet.WinForms.Controls.Grids.GridColumn(StockTarget_List.Fields.DEFAULTSTOCKLOCATIONID, CloudStreet.WinForms.Controls.Grids.ColumnType.[Integer], Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.NONE, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.LocationID = New CloudStreet.WinForms.Controls.Grids.GridColumn(StockTarget_List.Fields.LOCATIONID, CloudStreet.WinForms.Controls.Grids.ColumnType.[Integer], Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.NONE, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ProducerID = New CloudStreet.WinForms.Controls.Grids.GridColumn(StockTarget_List.Fields.PRODUCERID, CloudStreet.WinForms.Controls.Grids.ColumnType.[Integer], Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.NONE, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ProductID = New CloudStreet.WinForms.Controls.Grids.GridColumn(StockTarget_List.Fields.PRODUCTID, CloudStreet.WinForms.Controls.Grids.ColumnType.[Integer], Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.NONE, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.StockTargetID = New CloudStreet.WinForms.Controls.Grids.GridColumn(StockTarget_List.Fields.STOCKTARGETID, CloudStreet.WinForms.Controls.Grids.ColumnType.[Integer], Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.NONE, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.SupplierID = New CloudStreet.WinForms.Controls.Grids.GridColumn(StockTarget_List.Fields.SUPPLIERID, CloudStreet.WinForms.Controls.Grids.ColumnType.[Integer], Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.NONE, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.TrafficLightID = New CloudStreet.WinForms.Controls.Grids.GridColumn(StockTarget_List.Fields.TRAFFICLIGHTID, CloudStreet.WinForms.Controls.Grids.ColumnType.[Integer], Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.NONE, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' From here the columns are visible with EnabledOnly permission, a header caption and the
        ' "Stock Control" group; the three name columns pass 50, 156 and 50 in an argument slot
        ' that the numeric columns leave as Nothing.
        Grid_Columns.LocationName = New CloudStreet.WinForms.Controls.Grids.GridColumn(StockTarget_List.Fields.LOCATIONNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.String, "Depot", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.EnabledOnly, False, False, False, False, 50, Nothing, Nothing, "Stock Control", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.NONE, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ProductFullName = New CloudStreet.WinForms.Controls.Grids.GridColumn(StockTarget_List.Fields.PRODUCTFULLNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.String, "Product", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.EnabledOnly, False, False, False, False, 156, Nothing, Nothing, "Stock Control", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.NONE, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' vbCrLf inside a caption splits the column header over two lines, here "Default" above
        ' "Stock Location"; the numeric columns below use the same device.
        Grid_Columns.DefaultStockLocationName = New CloudStreet.WinForms.Controls.Grids.GridColumn(StockTarget_List.Fields.DEFAULTSTOCKLOCATIONNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.String, "Default" & vbCrLf & "Stock Location", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.EnabledOnly, False, False, False, False, 50, Nothing, Nothing, "Stock Control", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.NONE, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Stock and sales quantities are right-aligned with SUM summaries. The custom format
        ' "#####,###,###,###,##0.###" groups thousands and keeps up to three decimals without
        ' padding, so in an en-US culture 1234.5 shows as "1,234.5", and 0 shows as "0" because
        ' the last integer placeholder is a zero.
        Grid_Columns.StockQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(StockTarget_List.Fields.STOCKQTY, CloudStreet.WinForms.Controls.Grids.ColumnType.[Integer], "Depot Stock", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.EnabledOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.SUM, "#####,###,###,###,##0.###", False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
        Grid_Columns.Last90DaySalesQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(StockTarget_List.Fields.LAST90DAYSALESQTY, CloudStreet.WinForms.Controls.Grids.ColumnType.[Integer], "Last 90" & vbCrLf & "Days Sales", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.EnabledOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.SUM, "#####,###,###,###,##0.###", False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
        ' Sales Days and Days Since Last Sale use ColumnSummaryType.NONE, so unlike the quantity
        ' columns they get no total; "n0" shows whole numbers with group separators, for example
        ' 1500 as "1,500".
        Grid_Columns.SalesDays = New CloudStreet.WinForms.Controls.Grids.GridColumn(StockTarget_List.Fields.SALESDAYS, CloudStreet.WinForms.Controls.Grids.ColumnType.[Integer], "Sales Days" & vbCrLf & "In Stock", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.EnabledOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.NONE, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        Grid_Columns.DaysSinceLastSale = New CloudStreet.WinForms.Controls.Grids.GridColumn(StockTarget_List.Fields.DAYSSINCELASTSALE, CloudStreet.WinForms.Controls.Grids.ColumnType.[Integer], "Days Since" & vbCrLf & "Last Sale", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.EnabledOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.NONE, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        ' Trigger and Max Target quantities use the all-"#" format, which has no separators and no
        ' zero placeholder, so 1500 shows as "1500" and a value of 0 shows as an empty string;
        ' "d0" is the standard integer format with no minimum digit count.
        Grid_Columns.MinQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(StockTarget_List.Fields.MINQTY, CloudStreet.WinForms.Controls.Grids.ColumnType.[Integer], "Trigger" & vbCrLf & "Qty", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.EnabledOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.SUM, "#################", False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#################", "d0", Nothing)
        Grid_Columns.MaxQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(StockTarget_List.Fields.MAXQTY, CloudStreet.WinForms.Controls.Grids.ColumnType.[Integer], "Max Target" & vbCrLf & "Qty", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.EnabledOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.SUM, "#################", False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#################", "d0", Nothing)
        ' The edit and delete columns are Button columns pinned right with VisibleEnabled
        ' permission and widths 29 and 22; they differ in the boolean pair that follows the
        ' permission, True, False for edit and False, True for delete.
        Grid_Columns.EditStockTargetButton = New CloudStreet.WinForms.Controls.Grids.GridColumn("GRID_EDITSTOCKTARGETBUTTON", CloudStreet.WinForms.Controls.Grids.ColumnType.Button, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, CloudStreet.WinForms.Security.PermissionType.VisibleEnabled, True, False, False, False, Nothing, Nothing, Nothing, "Stock Control", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.NONE, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.DeleteButton = New CloudStreet.WinForms.Controls.Grids.GridColumn("GRID_DELETEBUTTON", CloudStreet.WinForms.Controls.Grids.ColumnType.Button, "X", 22, Telerik.WinControls.UI.PinnedColumnPosition.Right, CloudStreet.WinForms.Security.PermissionType.VisibleEnabled, False, True, False, False, Nothing, Nothing, Nothing, "Stock Control", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.NONE, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The grid is given the Grid_Columns type, not an instance, and the column members are
        ' reached through that type name, so they are shared and must be assigned before this
        ' line; constructing another Fields replaces those column objects for every user of the
        ' type. STOCKTARGETID is the constant that also names the hidden StockTargetID column, and
        ' "Stock Control" matches the group on the tab and buttons.
        Grid = New CloudStreet.WinForms.Controls.Grids.Grid("Grid",
                                     GetType(Grid_Columns),
                                     StockTarget_List.Fields.STOCKTARGETID,
                                     CloudStreet.WinForms.Security.PermissionType.VisibleEnabled,
                                     False, False, True, False, False, False, "Stock Control",
                                     False, Nothing, Nothing, Nothing, False, False)

        ' The strip holds a single tab, and its "Grid" argument matches GridTab.Name, so renaming
        ' the tab means changing both strings.
        Tabs = New CloudStreet.WinForms.Layout.Tabs.TabStrip(New System.Collections.Generic.List(Of CloudStreet.WinForms.Layout.Tabs.Tab)(New CloudStreet.WinForms.Layout.Tabs.Tab() {GridTab}), "Grid")

        ' Key handlers are attached last, once the strip exists, using the configuration kept in
        ' _cfg.
        Tabs.UseCustomKeyHandlers(_cfg)

    End Sub

    ''' <summary>
    ''' ReadOnly, so the constructor's assignment is final; within this class it is read only by the
    ''' tab strip key handler call.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

End Class
End Namespace
