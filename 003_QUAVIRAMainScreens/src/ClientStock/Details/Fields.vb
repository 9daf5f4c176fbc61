' Builds every control and grid column for a read-only Client Stock Movement History screen:
' header labels, a filter panel with collapse and expand controls and a depot combo box, one main
' tab, and a grid of stock movements. The constructor does all the work in a fixed order. It fills
' the instance properties, then the Shared Grid_Columns slots, then hands the Grid the
' Grid_Columns type, and last builds the tab strip with the configuration it was given. Data
' column names come from BondedStockSaleDetails.Fields constants, so the grid is tied to that
' record's field names.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Services
Imports CloudStreet.WinForms.Settings
Imports Telerik.WinControls.UI
Imports QUAVIRA.Common.DAL.Silos

Namespace ClientStock.Details

    ''' <summary>
    ''' Exposes the screen's controls as public properties so other code can place them and attach
    ''' handlers. Through IFields, only the three header labels are declared; every other control is
    ''' reached through this concrete type.
    ''' </summary>
    Public Class Fields
        Implements IFields
        ' ReSharper disable MemberCanBePrivate.Global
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

        ''' <summary>
        ''' Each instance starts with 324. The property is read-write, so code outside can replace
        ''' or clear it after construction.
        ''' </summary>
        Public Property AppScreenID As Integer? = 324

        ' ReSharper restore MemberCanBePrivate.Global

        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Assigned last in the constructor, after MainTab exists, and it holds just that single
        ''' tab.
        ''' </summary>
        Public Property Tabs As TabStrip
        Public Property MainTab As Tab


        ''' <summary>
        ''' Its combo box and label are created together, and both get a read-only design
        ''' permission.
        ''' </summary>
        Public Property LocationIDFilterComboBox As ComboBox
        Public Property LocationIDFilterComboBox_Label As Label

        ''' <summary>
        ''' Nothing in this class assigns these three values, so they stay Nothing unless set after
        ''' construction. SubtitleText is not copied into HeaderPanelSubTitleLabel here.
        ''' </summary>
        Public Property ClientID As Integer? = Nothing
        Public Property SalesOrderLineID As Integer? = Nothing
        Public Property SubtitleText As String = Nothing

        ''' <summary>
        ''' Created only after every Grid_Columns slot has been filled, because it receives the
        ''' Grid_Columns type rather than a list of column objects.
        ''' </summary>
        Public Property Grid As Grid

        ''' <summary>
        ''' The properties are Shared, so every Fields instance writes the same slots. Constructing
        ''' a second Fields replaces the column objects for all instances, including any grid built
        ''' earlier from this type.
        ''' </summary>
        Friend Structure Grid_Columns
            ''' <summary>
            ''' These six COLUMN_* entries are bookkeeping columns with literal names. All of them
            ''' are String typed and hidden.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            ''' <summary>
            ''' The data columns from here on are named after BondedStockSaleDetails.Fields
            ''' constants rather than these property names.
            ''' </summary>
            Public Shared Property BondedPickListID As GridColumn
            Public Shared Property ClientID As GridColumn
            Public Shared Property HasBondedPickList As GridColumn
            Public Shared Property LocationID As GridColumn
            Public Shared Property MovementID As GridColumn
            Public Shared Property RelatedPurchaseOrderID As GridColumn
            Public Shared Property RelatedPurchaseOrderLineID As GridColumn
            Public Shared Property SalesOrderID As GridColumn
            Public Shared Property SalesOrderLineID As GridColumn
            Public Shared Property LocationName As GridColumn
            Public Shared Property MovementTypeName As GridColumn
            Public Shared Property ProductFullName As GridColumn
            Public Shared Property ClientName As GridColumn
            Public Shared Property TransactionDateTime As GridColumn
            Public Shared Property SalesOrderLineNoText As GridColumn
            Public Shared Property RelatedPurchaseOrderLineNoText As GridColumn
            Public Shared Property BondedPickListNo As GridColumn
            Public Shared Property RotationNo As GridColumn
            Public Shared Property ItemQty As GridColumn
            ''' <summary>
            ''' Unlike the data columns, its name is a literal string. That name is repeated as the
            ''' parent argument of each of its menu items.
            ''' </summary>
            Public Shared Property GridDropdownButton As GridColumn
        End Structure

        ''' <summary>
        ''' Requires WFSV.CurrentUser to be set beforehand; if it is Nothing, reading DisplayName
        ''' throws a NullReferenceException before any control is built. The steps run in dependency
        ''' order: controls, then columns, then the grid, then the tabs.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)

            _cfg = configuration

            ' The title uses a 14-point font and the subtitle a 12-point font. The subtitle gets
            ' no caption here, so it shows nothing until something assigns one.
            HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Client Stock Movement History"}
            HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
            ' The caption is built once, from the display name and role joined by " - ". It is a
            ' snapshot and does not follow later changes to CurrentUser. AutoSize is off, so the
            ' label keeps its given size and the text sits top-right within it.
            HeaderPanelUserInfoLabel = New Label With {.Caption = CloudStreet.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & CloudStreet.WinForms.Settings.WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

            FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
            ' Both filter labels exist at the same time with the same caption. This one is laid
            ' out vertically, for use when the panel is collapsed.
            FilterPanelCollapsedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
            ' The collapse and expand buttons, like the Filter and Clear buttons, are all 29
            ' pixels high.
            FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
            FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}
            ' In WinForms convention the ampersand marks the mnemonic letter: Alt+F for Filter and
            ' Alt+L for Clear. Clear uses L because F is already taken.
            FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
            FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}

            ' Starts with an empty caption in bold 8-point text. FromArgb with three arguments
            ' gives an opaque colour with red 255, green 247 and blue 91.
            Filter_ValidationLabel = New Label With {.Caption = "", .Font = StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}

            ' Only the two filter labels, the validation label, the depot combo box and its label
            ' get this design permission. None of the buttons or header labels do.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            ' The Name "Main" must match the second argument passed to TabStrip at the end of the
            ' constructor.
            MainTab = New Tab With {.Name = "Main", .Caption = "Client Stock Movement History"}

            ' "Investment Stock" is the same security group string given to every visible data
            ' column and to the grid itself.
            MainTab.ControlPermissions.SecurityGroup = "Investment Stock"
            ' IsFilter marks this combo box as a filter input.
            LocationIDFilterComboBox = New ComboBox With {.Name = "LocationIDFilterComboBox", .IsFilter = True, .Height = 23}
            LocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            ' "Depot:" matches the "Depot" caption of the LocationName grid column, so the filter
            ' and the column read as the same field.
            LocationIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Depot:"}
            LocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            ' Each hidden column passes Nothing for both numeric size-like positions (the fourth
            ' and eleventh arguments). None is pinned except COLUMN_ERRORBUTTON.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This is the only bookkeeping column with a numeric fourth argument (21). It is
            ' pinned to the left, so it stays in place while the other columns scroll.
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.String, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The IDs from here down to SalesOrderLineID are hidden Integer columns. They carry
            ' keys for each row without displaying them.
            Grid_Columns.BondedPickListID = New GridColumn(BondedStockSaleDetails.Fields.BONDEDPICKLISTID, ColumnType.[Integer], Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ClientID = New GridColumn(BondedStockSaleDetails.Fields.CLIENTID, ColumnType.[Integer], Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This is the only hidden Boolean column. It must be assigned before the
            ' GridDropdownButton column, whose last menu item reads
            ' Grid_Columns.HasBondedPickList; moved later, that item would receive Nothing.
            Grid_Columns.HasBondedPickList = New GridColumn(BondedStockSaleDetails.Fields.HASBONDEDPICKLIST, ColumnType.Boolean, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.LocationID = New GridColumn(BondedStockSaleDetails.Fields.LOCATIONID, ColumnType.[Integer], Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.MovementID = New GridColumn(BondedStockSaleDetails.Fields.MOVEMENTID, ColumnType.[Integer], Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.RelatedPurchaseOrderID = New GridColumn(BondedStockSaleDetails.Fields.RELATEDPURCHASEORDERID, ColumnType.[Integer], Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.RelatedPurchaseOrderLineID = New GridColumn(BondedStockSaleDetails.Fields.RELATEDPURCHASEORDERLINEID, ColumnType.[Integer], Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.SalesOrderID = New GridColumn(BondedStockSaleDetails.Fields.SALESORDERID, ColumnType.[Integer], Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.SalesOrderLineID = New GridColumn(BondedStockSaleDetails.Fields.SALESORDERLINEID, ColumnType.[Integer], Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Each visible column sets either the fourth argument or the eleventh argument, never
            ' both. For example, LocationName uses 50 in the eleventh position, while
            ' TransactionDateTime uses 140 in the fourth.
            Grid_Columns.LocationName = New GridColumn(BondedStockSaleDetails.Fields.LOCATIONNAME, ColumnType.String, "Depot", Nothing, PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, 50, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.MovementTypeName = New GridColumn(BondedStockSaleDetails.Fields.MOVEMENTTYPENAME, ColumnType.String, "Movement Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, 35, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ProductFullName = New GridColumn(BondedStockSaleDetails.Fields.PRODUCTFULLNAME, ColumnType.String, "Product", Nothing, PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, 156, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ClientName = New GridColumn(BondedStockSaleDetails.Fields.CLIENTNAME, ColumnType.String, "Client", Nothing, PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, 100, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The column is typed String but is given the .NET date pattern "dd MMM yyyy HH:mm"
            ' twice. That pattern means a two-digit day, an abbreviated month name, a four-digit
            ' year and 24-hour time. It is the only visible column centred.
            Grid_Columns.TransactionDateTime = New GridColumn(BondedStockSaleDetails.Fields.TRANSACTIONDATETIME, ColumnType.String, "Transaction Date", 140, PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
            ' Chr(13) & Chr(10) is a carriage return and line feed. It splits the header over two
            ' lines, "Sales" above "Order No"; the next two captions do the same.
            Grid_Columns.SalesOrderLineNoText = New GridColumn(BondedStockSaleDetails.Fields.SALESORDERLINENOTEXT, ColumnType.String, "Sales" & Chr(13) & Chr(10) & "Order No", Nothing, PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, 21, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.RelatedPurchaseOrderLineNoText = New GridColumn(BondedStockSaleDetails.Fields.RELATEDPURCHASEORDERLINENOTEXT, ColumnType.String, "Purchase" & Chr(13) & Chr(10) & "Order No", Nothing, PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, 21, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Under .NET custom formatting, "#################" prints 123 as "123" but prints 0
            ' as an empty string, because # placeholders suppress insignificant zeros. "d0" is the
            ' standard integer format with no zero padding.
            Grid_Columns.BondedPickListNo = New GridColumn(BondedStockSaleDetails.Fields.BONDEDPICKLISTNO, ColumnType.Integer, "Bonded" & Chr(13) & Chr(10) & "Picklist No", 60, PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, "#################", "d0", Nothing)
            Grid_Columns.RotationNo = New GridColumn(BondedStockSaleDetails.Fields.ROTATIONNO, ColumnType.[String], "Rotation No", Nothing, PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, 25, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This is the only column with a Sum summary. Its custom format groups thousands and
            ' shows at least one integer digit and up to three decimals, so 1234567 becomes
            ' "1,234,567" and 0 becomes "0".
            Grid_Columns.ItemQty = New GridColumn(BondedStockSaleDetails.Fields.ITEMQTY, ColumnType.[Integer], "Item Qty", 90, PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Investment Stock", ColumnSummaryType.Sum, "#####,###,###,###,##0.###", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)

            ' The column is pinned right and uses the "Universal Full Access" group, while its
            ' items use "Purchases", "Sales" or "Investment Stock". Only the Bonded Picklist item
            ' sets its first Boolean to True and references another column (HasBondedPickList);
            ' the other four pass Nothing there.
            Grid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.DropDownButton, "View Related >>", 100, PinnedColumnPosition.Right, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing,
                    New List(Of DropDownButtonMenuItem) From {
                        New DropDownButtonMenuItem("GRID_EDITPURCHASEORDERBUTTON", "Original Purchase Order >>", Nothing, "GridDropdownButton", "Purchases", False, False, DropDownButtonMenuItemType.Normal, Nothing, Nothing),
                        New DropDownButtonMenuItem("GRID_EDITPURCHASEORDERLINEBUTTON", "Original Purchase Order Line >>", Nothing, "GridDropdownButton", "Purchases", False, False, DropDownButtonMenuItemType.Normal, Nothing, Nothing),
                        New DropDownButtonMenuItem("GRID_EDITSALESORDERBUTTON", "Sales Order >>", Nothing, "GridDropdownButton", "Sales", False, False, DropDownButtonMenuItemType.Normal, Nothing, Nothing),
                        New DropDownButtonMenuItem("GRID_EDITSALESORDERLINE_BONDEDBUTTON", "Sales Order Line >>", Nothing, "GridDropdownButton", "Sales", False, False, DropDownButtonMenuItemType.Normal, Nothing, Nothing),
                        New DropDownButtonMenuItem("GRID_EDITBONDEDPICKLISTBUTTON", "Bonded Picklist >>", Nothing, "GridDropdownButton", "Investment Stock", True, False, DropDownButtonMenuItemType.Normal, Nothing, Grid_Columns.HasBondedPickList)
                    },
                    Nothing, Nothing, Nothing)

            ' Passes the MOVEMENTID field name next to the Grid_Columns type, and that name
            ' matches the hidden MovementID column. The grid is ReadOnly and uses the same
            ' "Investment Stock" group as its data columns.
            Grid = New Grid("Grid",
                            GetType(Grid_Columns), BondedStockSaleDetails.Fields.MOVEMENTID,
                            PermissionType.ReadOnly, False, False, False, False, False, False, "Investment Stock", False, Nothing, Nothing, Nothing, False, False)

            ' The list holds only MainTab, and "Main" matches that tab's Name.
            Tabs = New TabStrip(New List(Of Tab)({MainTab}), "Main")
            ' This is the only place the stored configuration is used. The call runs after the
            ' strip exists, so the handlers apply to the finished tab set.
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

    End Class

End Namespace
