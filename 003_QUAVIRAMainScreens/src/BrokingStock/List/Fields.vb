' Builds, in its constructor, every control definition for a duty-paid broking stock list screen.
' The screen has header labels, a collapsible filter panel with client, depot and product filters,
' add and export buttons, and a one-tab strip holding a grid. Column definitions are written to
' shared properties of the nested Grid_Columns structure, and the Grid receives that structure's
' type rather than a list of columns. Most controls carry either a security group or a design
' permission type, which ties their visibility or editability to the security model. The
' constructor finishes by handing the stored configuration to the tab strip's custom key handlers,
' so the TabStrip must exist by then.
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings

Namespace BrokingStock.List
    ''' <summary>
    ''' Only the three header label properties are tied to IFields members through Implements
    ''' clauses; every other control is exposed as a plain public property of this class.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Security group applied to the grid tab, both buttons, the visible grid columns, the grid
        ''' itself and three of the four row dropdown menu items.
        ''' </summary>
        Private Const SECURITY_CONTROL_GROUP As String = "Stock Control"
        ''' <summary>
        ''' Used only by the Broking Client Prices menu item, so that action follows a different
        ''' security group from the rest of the row menu.
        ''' </summary>
        Private Const PRODUCT_PRICING_SECURITY_CONTROL_GROUP As String = "Product Prices"

        ''' <summary>
        ''' Kept from the constructor argument; in this class its only use is being passed to
        ''' Tabs.UseCustomKeyHandlers at the end of construction.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#Region "Controls"

        'Header Panel
        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        ''' <summary>
        ''' Its caption is concatenated once during construction from WFSV.CurrentUser, so it shows
        ''' the display name and role as they were when the object was built.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

        'Filter Panel
        Public Property FilterPanelClearButton As Button
        Public Property FilterPanelFilterButton As Button
        Public Property FilterPanelExpandedFilterLabel As Label
        Public Property FilterPanelCollapsedFilterLabel As Label
        Public Property FilterPanelCollapseButton As Button
        Public Property FilterPanelExpandButton As Button

        ''' <summary>
        ''' Created with an empty caption and a bold yellow font; it starts blank until other code
        ''' sets a caption.
        ''' </summary>
        Public Property Filter_ValidationLabel As Label

        ''' <summary>
        ''' The property initializer sets 317 before the constructor body runs; because the type is
        ''' Integer?, callers may also set it to Nothing.
        ''' </summary>
        Public Property AppScreenID As Integer? = 317

        ''' <summary>
        ''' Assigned near the end of the constructor, after GridTab exists, with GridTab as its only
        ''' tab.
        ''' </summary>
        Public Property Tabs As TabStrip

        Public Property GridTab As Tab

        'Grid
        Public Property AddBrokingStock_AddButton As Button

        Public Property ExportReportButton As Button

        ''' <summary>
        ''' Each selector text box is paired with a nullable ID property; the constructor never sets
        ''' ClientID or ProductID, so both start as Nothing.
        ''' </summary>
        Public Property ClientIDFilterSelector As NonMaskedTextBox
        Public Property ClientID As Integer?
        Public Property ClientIDFilterSelector_Button As Button
        Public Property ClientIDFilterSelector_Label As Label
        ''' <summary>
        ''' The depot filter is a combo box rather than a text box with a selector button, so it has
        ''' no matching ID property here.
        ''' </summary>
        Public Property LocationIDFilterComboBox As ComboBox
        Public Property LocationIDFilterComboBox_Label As Label
        Public Property ProductIDFilterSelector As NonMaskedTextBox
        Public Property ProductID As Integer?
        Public Property ProductIDFilterSelector_Button As Button
        Public Property ProductIDFilterSelector_Label As Label
        Public Property Grid As Grid
        ''' <summary>
        ''' Every member is Shared, so each new Fields instance overwrites the column objects seen
        ''' through this structure by any earlier instance.
        ''' </summary>
        Friend Structure Grid_Columns
            ''' <summary>
            ''' Six marker columns with literal names; all are text columns and are given no
            ''' caption.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            ''' <summary>
            ''' Key columns named from the Movement_BrokingStock field constants, numeric and
            ''' uncaptioned, so their names match the data field names.
            ''' </summary>
            Public Shared Property ClientID As GridColumn
            Public Shared Property LocationID As GridColumn
            Public Shared Property MinCurrentStockID As GridColumn
            Public Shared Property ProductID As GridColumn
            Public Shared Property ProductTypeID As GridColumn
            Public Shared Property StockTypeID As GridColumn

            ''' <summary>
            ''' Captioned display columns, all using Lock permission and the stock control security
            ''' group.
            ''' </summary>
            Public Shared Property ClientName As GridColumn
            Public Shared Property LocationName As GridColumn
            Public Shared Property ProductFullName As GridColumn
            Public Shared Property StockQty As GridColumn
            Public Shared Property BrokingSellingPriceExcVAT As GridColumn
            Public Shared Property TotalSellingValue As GridColumn
            Public Shared Property TotalCommissionValue As GridColumn
            Public Shared Property TotalBrokingClientValue As GridColumn
            ''' <summary>
            ''' Action column whose cells open a dropdown menu of per-row stock actions.
            ''' </summary>
            Public Shared Property GridDropdownButton As GridColumn
        End Structure

#End Region 'Controls

        ''' <summary>
        ''' Order matters: labels, buttons and filters first, then every shared column, then the
        ''' grid that takes the column structure's type, then the tab strip, and last the key
        ''' handlers that need the configuration.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            ' Stored before any control is built; only the final UseCustomKeyHandlers call reads
            ' it.
            _cfg = configuration

            'Header Panel
            HeaderPanelTitleLabel = New Label() With {
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Drawing.Color.White,
                .Caption = "DP Broking Stock"}
            ' Gets no caption here, so the subtitle stays empty until it is set elsewhere.
            HeaderPanelSubTitleLabel = New Label() With {
                .Font = StyleHelper.GetFont(12, False, False),
                .ForeColor = Drawing.Color.Yellow}
            ' The caption format is display name, a spaced hyphen, then role, for example "Jo
            ' Bloggs - Manager".
            HeaderPanelUserInfoLabel = New Label() With {
                .Caption = (WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole),
                .AutoSize = False,
                .Font = StyleHelper.GetFont(8.25F, False, False),
                .ForeColor = Drawing.Color.White,
                .TextAlignment = Drawing.ContentAlignment.TopRight}

            'Build Filter Panel
            FilterPanelExpandedFilterLabel = New Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Drawing.Color.White}
            ' Same text and font as the expanded label, but drawn vertically for use when the
            ' filter panel is collapsed.
            FilterPanelCollapsedFilterLabel = New Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Drawing.Color.White, .TextOrientation = Orientation.Vertical}
            ' The collapse and expand buttons share the 29 pixel height used by every other
            ' captioned panel button in this constructor.
            FilterPanelCollapseButton = New Button() With {.Caption = "<<", .Height = 29}
            FilterPanelExpandButton = New Button() With {.Caption = ">>", .Height = 29}
            FilterPanelFilterButton = New Button() With {.Caption = "&Filter", .Height = 29}
            FilterPanelClearButton = New Button() With {.Caption = "C&lear", .Height = 29}

            ' FromArgb with three arguments takes red, green and blue with full opacity, here
            ' giving a pale yellow.
            Filter_ValidationLabel = New Label() With {
                .Caption = "",
                .Font = StyleHelper.GetFont(8, True, False),
                .ForeColor = Drawing.Color.FromArgb(255, 247, 91)
                }
            ' These three filter labels take OwnedByLoadAction, whereas the client and product
            ' filter labels below are set to Lock.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.OwnedByLoadAction
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.OwnedByLoadAction
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.OwnedByLoadAction

            'Tabs
            GridTab = New Tab() With {.Name = "Grid", .Caption = "DP Broking Stock"}
            ' Only the tab gets a security group; its Name "Grid" is also the tab name passed to
            ' the TabStrip constructor below.
            GridTab.ControlPermissions.SecurityGroup = SECURITY_CONTROL_GROUP

            'Buttons
            AddBrokingStock_AddButton = New Button() With {.Caption = "Add Duty Paid &Broking Stock", .Name = "AddBrokingStock_Add", .Height = 29, .IsDataAction = True}
            AddBrokingStock_AddButton.ControlPermissions.SecurityGroup = SECURITY_CONTROL_GROUP
            ' Reuses the stock control group, so both buttons fall under the same security rule.
            ExportReportButton = New Button() With {.Caption = "E&xport Broking Stock Report", .Name = "ExportReport", .Height = 29, .IsDataAction = False}
            ExportReportButton.ControlPermissions.SecurityGroup = SECURITY_CONTROL_GROUP

            'Hidden/Locked Fields
            ClientIDFilterSelector = New NonMaskedTextBox() With {.Name = "ClientIDFilterSelector", .IsFilter = True, .Height = 23}
            ' Lock applies to the text box and its label; the selector button below gets neither a
            ' name nor a permission setting.
            ClientIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.Lock
            ClientIDFilterSelector_Label = New Label() With {.ForeColor = Drawing.Color.White, .Caption = "Client:"}
            ClientIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.Lock
            ' Caption only; no Name or Height is set on either selector button.
            ClientIDFilterSelector_Button = New Button() With {.Caption = ">>"}

            ' Unlike the two selector text boxes, the depot combo box and its label use
            ' OwnedByLoadAction instead of Lock.
            LocationIDFilterComboBox = New ComboBox() With {.Name = "LocationIDFilterComboBox", .IsFilter = True, .Height = 23}
            LocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.OwnedByLoadAction
            LocationIDFilterComboBox_Label = New Label() With {.ForeColor = Drawing.Color.White, .Caption = "Depot:"}
            LocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.OwnedByLoadAction
            ' Built the same way as the client selector: a locked filter text box, a locked label
            ' and a plain ">>" button.
            ProductIDFilterSelector = New NonMaskedTextBox() With {.Name = "ProductIDFilterSelector", .IsFilter = True, .Height = 23}
            ProductIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.Lock
            ProductIDFilterSelector_Label = New Label() With {.ForeColor = Drawing.Color.White, .Caption = "Product:"}
            ProductIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.Lock
            ProductIDFilterSelector_Button = New Button() With {.Caption = ">>"}

            ' The six marker columns share identical arguments except COLUMN_ERRORBUTTON, which
            ' alone passes 21 as its fourth argument and is pinned to the left.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ViewAndEdit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ViewAndEdit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ViewAndEdit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ViewAndEdit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Being pinned left keeps this column in place when the grid scrolls horizontally.
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.ViewAndEdit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ViewAndEdit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Key columns take their names from the data layer field constants, so a renamed field
            ' constant renames the column with it.
            Grid_Columns.ClientID = New GridColumn(QUAVIRA.Common.DAL.Silos.Movement_BrokingStock.Fields.CLIENTID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ViewAndEdit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.LocationID = New GridColumn(QUAVIRA.Common.DAL.Silos.Movement_BrokingStock.Fields.LOCATIONID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ViewAndEdit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.MinCurrentStockID = New GridColumn(QUAVIRA.Common.DAL.Silos.Movement_BrokingStock.Fields.MINCURRENTSTOCKID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ViewAndEdit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ProductID = New GridColumn(QUAVIRA.Common.DAL.Silos.Movement_BrokingStock.Fields.PRODUCTID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ViewAndEdit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ProductTypeID = New GridColumn(QUAVIRA.Common.DAL.Silos.Movement_BrokingStock.Fields.PRODUCTTYPEID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ViewAndEdit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.StockTypeID = New GridColumn(QUAVIRA.Common.DAL.Silos.Movement_BrokingStock.Fields.STOCKTYPEID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ViewAndEdit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            'Screen Specific Fields
            Grid_Columns.ClientName = New GridColumn(QUAVIRA.Common.DAL.Silos.Movement_BrokingStock.Fields.CLIENTNAME, ColumnType.Text, "Client", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Lock, False, False, False, False, 100, Nothing, Nothing, SECURITY_CONTROL_GROUP, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Passes 50 in the same argument slot where the client column passes 100 and the
            ' product column passes 156.
            Grid_Columns.LocationName = New GridColumn(QUAVIRA.Common.DAL.Silos.Movement_BrokingStock.Fields.LOCATIONNAME, ColumnType.Text, "Depot", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Lock, False, False, False, False, 50, Nothing, Nothing, SECURITY_CONTROL_GROUP, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ProductFullName = New GridColumn(QUAVIRA.Common.DAL.Silos.Movement_BrokingStock.Fields.PRODUCTFULLNAME, ColumnType.Text, "Product", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Lock, False, False, False, False, 156, Nothing, Nothing, SECURITY_CONTROL_GROUP, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Summed in the column summary and shown with "n0", the .NET format with group
            ' separators and no decimals, so 1234 displays as "1,234" under an English culture.
            Grid_Columns.StockQty = New GridColumn(QUAVIRA.Common.DAL.Silos.Movement_BrokingStock.Fields.STOCKQTY, ColumnType.Numeric, "Item Qty", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Lock, False, False, False, False, Nothing, Nothing, Nothing, SECURITY_CONTROL_GROUP, ColumnSummaryType.Summation, "n0", False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' The vbCrLf splits the header over two lines; "c2" is the .NET currency format with
            ' two decimals and the culture's symbol, for example 12.5 displayed as "£12.50" under
            ' en-GB.
            Grid_Columns.BrokingSellingPriceExcVAT = New GridColumn(QUAVIRA.Common.DAL.Silos.Movement_BrokingStock.Fields.BROKINGSELLINGPRICEEXCVAT, ColumnType.Numeric, "Selling Price" & vbCrLf & "Exc VAT", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Lock, False, False, False, False, Nothing, Nothing, Nothing, SECURITY_CONTROL_GROUP, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
            ' Uses Summation, like Item Qty and Total Broking Client Value; the selling price and
            ' commission columns pass ColumnSummaryType.None and are not summed.
            Grid_Columns.TotalSellingValue = New GridColumn(QUAVIRA.Common.DAL.Silos.Movement_BrokingStock.Fields.TOTALSELLINGVALUE, ColumnType.Numeric, "Total Selling" & vbCrLf & "Value", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Lock, False, False, False, False, Nothing, Nothing, Nothing, SECURITY_CONTROL_GROUP, ColumnSummaryType.Summation, "c2", False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
            ' Formatted as currency but left out of the summary row.
            Grid_Columns.TotalCommissionValue = New GridColumn(QUAVIRA.Common.DAL.Silos.Movement_BrokingStock.Fields.TOTALCOMMISSIONVALUE, ColumnType.Numeric, "Commission" & vbCrLf & "Exc VAT", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Lock, False, False, False, False, Nothing, Nothing, Nothing, SECURITY_CONTROL_GROUP, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
            ' The third and last currency column with a summation, shown with the "c2" format.
            Grid_Columns.TotalBrokingClientValue = New GridColumn(QUAVIRA.Common.DAL.Silos.Movement_BrokingStock.Fields.TOTALBROKINGCLIENTVALUE, ColumnType.Numeric, "Total Broking" & vbCrLf & "Client Value", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Lock, False, False, False, False, Nothing, Nothing, Nothing, SECURITY_CONTROL_GROUP, ColumnSummaryType.Summation, "c2", False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)

            ' Pinned right with the "Universal Full Access" group, but each menu item names its
            ' own group. The three stock-control items use SECURITY_CONTROL_GROUP and Broking
            ' Client Prices uses the pricing group. Move and Remove pass True in the seventh item
            ' argument, where the two ">>" items pass False.
            Grid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.GridDropdownButton, "Stock Actions >>", 106, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.OwnedByLoadAction, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, New List(Of DropDownButtonMenuItem) From {
                                                                                                                                   New DropDownButtonMenuItem("GRID_EDITBROKINGSTOCK_MOVEBUTTON", "Move Stock", Nothing, "GridDropdownButton", SECURITY_CONTROL_GROUP, False, True, DropDownButtonMenuItemType.Standard, Nothing, Nothing),
                                                                                                                                   New DropDownButtonMenuItem("GRID_EDITBROKINGSTOCK_REMOVEBUTTON", "Remove Stock", Nothing, "GridDropdownButton", SECURITY_CONTROL_GROUP, False, True, DropDownButtonMenuItemType.Standard, Nothing, Nothing),
                                                                                                                                   New DropDownButtonMenuItem("GRID_VIEWSTOCK_MOVEMENTBUTTON", "Stock History >>", Nothing, "GridDropdownButton", SECURITY_CONTROL_GROUP, False, False, DropDownButtonMenuItemType.Standard, Nothing, Nothing),
                                                                                                                                   New DropDownButtonMenuItem("GRID_VIEWBROKINGCLIENTPRICEBUTTON", "Broking Client Prices >>", Nothing, "GridDropdownButton", PRODUCT_PRICING_SECURITY_CONTROL_GROUP, False, False, DropDownButtonMenuItemType.Standard, Nothing, Nothing)}, Nothing, Nothing, Nothing)

            'Grid Definition
            Grid = New Grid("Grid", GetType(Grid_Columns), QUAVIRA.Common.DAL.Silos.Movement_BrokingStock.Fields.PRODUCTID, PermissionType.OwnedByLoadAction, False, False, False, False, False, False, SECURITY_CONTROL_GROUP, False, Nothing, Nothing, Nothing, False, False)

            ' Comes after the column assignments and the Grid built from GetType(Grid_Columns), so
            ' each shared column already holds this constructor's object when the grid receives
            ' the type. The second argument "Grid" matches GridTab's Name.
            Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")

            ' Must run after Tabs is assigned, since it is called on that object.
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

    End Class

End Namespace
