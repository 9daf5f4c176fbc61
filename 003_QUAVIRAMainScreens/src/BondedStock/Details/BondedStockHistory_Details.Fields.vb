' Builds the controls, grid columns, grid and tab strip for a bonded stock movement history
' screen, and holds them for other code to read. The constructor works top to bottom: header
' labels, filter panel controls, the depot filter combo box, then every Grid_Columns entry, then
' the Grid from GetType(Grid_Columns), and finally a TabStrip around MainTab. The order is
' required: the dropdown button column reads HasSalesOrder and HasBondedPickList, so those must be
' assigned first, and the Grid must come after all columns. Grid_Columns holds Shared properties,
' so each new instance replaces the column objects that every instance sees.
#Region "  Namespaces"
Imports QUAVIRA.Common.DAL
Imports CloudStreet.WinForms.Layout
Imports CloudStreet.WinForms.Navigation
Imports CloudStreet.WinForms.Screens
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Containers
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.Reporting
Imports CloudStreet.WinForms.Controls.Grids.GridColumnExtensions
Imports Telerik.WinControls.UI
Imports QUAVIRA.Common.DAL.Silos
#End Region

Namespace BondedStock.Details
''' <summary>
''' Only the three header labels are bound to IFields members; the filter, tab, combo box and grid
''' members are public on this class alone.
''' </summary>
Public Class Fields
    Implements IFields

    'Configuration
    Private ReadOnly _cfg As Configuration

#Region "  Header Panel"

    ''' <summary>
    ''' UI controls for 'Header Panel'.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel

    ''' <summary>
    ''' UI controls for 'Header Panel'.
    ''' </summary>
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel

    ''' <summary>
    ''' UI controls for 'Header Panel'.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

#End Region

#Region "  Filter Panel"

    ''' <summary>
    ''' UI controls for 'Filter Panel'.
    ''' </summary>
    Public Property FilterPanelClearButton As Button

    ''' <summary>
    ''' UI controls for 'Filter Panel'.
    ''' </summary>
    Public Property FilterPanelFilterButton As Button

    ''' <summary>
    ''' UI controls for 'Filter Panel'.
    ''' </summary>
    Public Property FilterPanelExpandedFilterLabel As Label

    ''' <summary>
    ''' UI controls for 'Filter Panel'.
    ''' </summary>
    Public Property FilterPanelCollapsedFilterLabel As Label

    ''' <summary>
    ''' UI controls for 'Filter Panel'.
    ''' </summary>
    Public Property FilterPanelCollapseButton As Button

    ''' <summary>
    ''' UI controls for 'Filter Panel'.
    ''' </summary>
    Public Property FilterPanelExpandButton As Button

    ''' <summary>
    ''' UI controls for 'Filter Panel'.
    ''' </summary>
    Public Property Filter_ValidationLabel As Label

    ''' <summary>
    ''' Preset on every instance; the constructor leaves it unchanged.
    ''' </summary>
    Public Property AppScreenID As Integer? = 334

#End Region

#Region "  Main"


    ''' <summary>
    ''' Assigned last in the constructor, after MainTab exists, because the TabStrip is built from a
    ''' list holding that tab.
    ''' </summary>
    Public Property Tabs As TabStrip
    Public Property MainTab As Tab

    ''' <summary>
    ''' Created with IsFilter True; its items are not filled here, so the list starts empty until
    ''' other code loads it.
    ''' </summary>
    Public Property LocationIDFilterComboBox As ComboBox
    Public Property LocationIDFilterComboBox_Label As Label

    ''' <summary>
    ''' Stays Nothing unless a caller sets it; the constructor gives HeaderPanelSubTitleLabel no
    ''' caption and does not read this value.
    ''' </summary>
    Public Property BondedStockSubtitleText As String = Nothing

    ''' <summary>
    ''' Nothing until a caller sets it; the constructor does not read it, though the Grid is keyed
    ''' on the PURCHASEORDERLINEID field name.
    ''' </summary>
    Public Property PurchaseOrderLineID As Integer? = Nothing

    ''' <summary>
    ''' Created near the end of the constructor, only after every Grid_Columns property has been
    ''' assigned.
    ''' </summary>
    Public Property Grid As Grid
#End Region

#Region "  New"
    ''' <summary>
    ''' WFSV.CurrentUser must already be set when this runs, because the user info caption reads its
    ''' DisplayName and UserRole directly and would throw on Nothing.
    ''' </summary>
    Public Sub New(configuration As Configuration)

        ' Stored before anything else because Tabs.UseCustomKeyHandlers reads it at the end of the
        ' constructor.
        _cfg = configuration

        'Header Panel
        HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Bonded Stock Movement History"}
        ' Styled but given no caption, so it shows nothing until a caption is assigned elsewhere.
        HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}
        ' Joins display name and role with a spaced dash, so a user "Ops User" in role "Manager"
        ' reads "Ops User - Manager"; AutoSize False keeps a fixed width so TopRight alignment
        ' pins the text to the right edge.
        HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

        'Filter Panel
        FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14), .ForeColor = Color.White}
        ' Same caption as the expanded label but drawn vertically, for the narrow collapsed state
        ' of the filter panel.
        FilterPanelCollapsedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .TextOrientation = System.Windows.Forms.Orientation.Vertical}
        ' Collapse and expand buttons use "<<" and ">>" and share the 29 height with the filter
        ' and clear buttons.
        FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
        FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}
        ' The ampersands in "&Filter" and "C&lear" follow the WinForms mnemonic convention,
        ' marking F and L as access-key letters.
        FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
        FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}
        ' Starts with an empty caption so no message shows until validation writes one.
        Filter_ValidationLabel = New Label With {.Caption = "", .Font = StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}

        ' These decorative labels, the validation label and the depot filter controls use
        ' PermissionType.Ignore, unlike grid columns, which use Hidden or ModuleAccess.
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Ignore
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Ignore
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Ignore

        MainTab = New Tab With {.Name = "Main", .Caption = "Bonded Stock Movement History"}
        ' Same "Investment Stock" group string as the grid and most data columns; keep them equal
        ' if it changes.
        MainTab.ControlPermissions.SecurityGroup = "Investment Stock"

        ' Name is set explicitly here, unlike the other filter controls, which are created without
        ' a Name.
        LocationIDFilterComboBox = New ComboBox() With {.Name = "LocationIDFilterComboBox", .IsFilter = True, .Height = 23}
        LocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Ignore
        LocationIDFilterComboBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Depot:"}
        LocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Ignore


        '************************************************************************************************
        'Grid Columns
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Like COLUMN_ISVALID, these bookkeeping columns are TextBox columns with
        ' PermissionType.Hidden, no caption and no security group.
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The only bookkeeping column given a fourth-argument value (21) and pinned left, although
        ' it is still Hidden.
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.TextBox, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Hidden ID and flag columns take their names from BondedStockPurchaseDetails.Fields
        ' constants, so renaming a constant renames the bound column.
        Grid_Columns.BondedPickListID = New GridColumn(BondedStockPurchaseDetails.Fields.BONDEDPICKLISTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Both flag columns must be assigned before GridDropdownButton, whose menu items take them
        ' as arguments.
        Grid_Columns.HasBondedPickList = New GridColumn(BondedStockPurchaseDetails.Fields.HASBONDEDPICKLIST, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.HasSalesOrder = New GridColumn(BondedStockPurchaseDetails.Fields.HASSALESORDER, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.LocationID = New GridColumn(BondedStockPurchaseDetails.Fields.LOCATIONID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.PurchaseOrderID = New GridColumn(BondedStockPurchaseDetails.Fields.PURCHASEORDERID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.PurchaseOrderLineID = New GridColumn(BondedStockPurchaseDetails.Fields.PURCHASEORDERLINEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.SalesOrderID = New GridColumn(BondedStockPurchaseDetails.Fields.SALESORDERID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.SalesOrderLineID = New GridColumn(BondedStockPurchaseDetails.Fields.SALESORDERLINEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Visible data columns use ModuleAccess with the "Investment Stock" group; this one and
        ' the other text columns leave the fourth argument Nothing and set the eleventh, while
        ' TransactionDateTime, BondedPickListNo and ItemQty do the reverse.
        Grid_Columns.LocationName = New GridColumn(BondedStockPurchaseDetails.Fields.LOCATIONNAME, ColumnType.TextBox, "Depot", Nothing, PinnedColumnPosition.None, PermissionType.ModuleAccess, False, False, False, False, 50, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.MovementTypeName = New GridColumn(BondedStockPurchaseDetails.Fields.MOVEMENTTYPENAME, ColumnType.TextBox, "Movement Type", Nothing, PinnedColumnPosition.None, PermissionType.ModuleAccess, False, False, False, False, 35, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ProductFullName = New GridColumn(BondedStockPurchaseDetails.Fields.PRODUCTFULLNAME, ColumnType.TextBox, "Product", Nothing, PinnedColumnPosition.None, PermissionType.ModuleAccess, False, False, False, False, 156, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.SupplierName = New GridColumn(BondedStockPurchaseDetails.Fields.SUPPLIERNAME, ColumnType.TextBox, "Supplier", Nothing, PinnedColumnPosition.None, PermissionType.ModuleAccess, False, False, False, False, 50, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ClientName = New GridColumn(BondedStockPurchaseDetails.Fields.CLIENTNAME, ColumnType.TextBox, "Client", Nothing, PinnedColumnPosition.None, PermissionType.ModuleAccess, False, False, False, False, 100, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' TextBox column shown centred with the custom .NET pattern "dd MMM yyyy HH:mm" in two
        ' slots; a value on day 5 of March at 14:07 prints as "05 Mar", then the four-digit year,
        ' then "14:07".
        Grid_Columns.TransactionDateTime = New GridColumn(BondedStockPurchaseDetails.Fields.TRANSACTIONDATETIME, ColumnType.TextBox, "Transaction Date", 140, PinnedColumnPosition.None, PermissionType.ModuleAccess, False, False, False, False, Nothing, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
        ' vbCrLf breaks the header caption onto two lines; the sales order column below does the
        ' same.
        Grid_Columns.PurchaseOrderLineNoText = New GridColumn(BondedStockPurchaseDetails.Fields.PURCHASEORDERLINENOTEXT, ColumnType.TextBox, "Purchase" & vbCrLf & "Order No", Nothing, PinnedColumnPosition.None, PermissionType.ModuleAccess, False, False, False, False, 21, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.SalesOrderLineNoText = New GridColumn(BondedStockPurchaseDetails.Fields.SALESORDERLINENOTEXT, ColumnType.TextBox, "Sales" & vbCrLf & "Order No", Nothing, PinnedColumnPosition.None, PermissionType.ModuleAccess, False, False, False, False, 21, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' "#################" prints digits with no grouping, so 1234 shows as "1234", and "d0"
        ' also writes whole numbers without padding, for example 42 as "42".
        Grid_Columns.BondedPickListNo = New GridColumn(BondedStockPurchaseDetails.Fields.BONDEDPICKLISTNO, ColumnType.Numeric, "Bonded" & vbCrLf & "Picklist No", 60, PinnedColumnPosition.None, PermissionType.ModuleAccess, False, False, False, False, Nothing, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, "#################", "d0", Nothing)
        Grid_Columns.RotationNo = New GridColumn(BondedStockPurchaseDetails.Fields.ROTATIONNO, ColumnType.TextBox, "Rotation No", Nothing, PinnedColumnPosition.None, PermissionType.ModuleAccess, False, False, False, False, 25, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Separator column of width 5 between the reference columns and Item Qty; unlike other
        ' visible columns it has no caption and no security group.
        Grid_Columns.PreSeparator9179 = New GridColumn("PreSeparator9179", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ModuleAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Only this column sets a Sum summary; with en-US culture the pattern
        ' "#####,###,###,###,##0.###" turns 1234.5 into "1,234.5", while "g3" keeps three
        ' significant digits, giving "1.23E+03".
        Grid_Columns.ItemQty = New GridColumn(BondedStockPurchaseDetails.Fields.ITEMQTY, ColumnType.Numeric, "Item Qty", 90, PinnedColumnPosition.None, PermissionType.ModuleAccess, False, False, False, False, Nothing, Nothing, Nothing, "Investment Stock", ColumnSummaryType.Sum, "#####,###,###,###,##0.###", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
        ' Pinned right with PermissionType.Ignore and the "Universal Full Access" group; the two
        ' sales order items pass HasSalesOrder and the pick list item passes HasBondedPickList as
        ' their last argument, while the purchase order items pass Nothing, so those flag columns
        ' are read at this moment.
        Grid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.DropDownButton, "View Related >>", 100, PinnedColumnPosition.Right, PermissionType.Ignore, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing,
            New List(Of DropDownButtonMenuItem) From {
                New DropDownButtonMenuItem("GRID_EDITPURCHASEORDERBUTTON", "Original Purchase Order >>", Nothing, "GridDropdownButton", "Purchases", False, False, DropDownButtonMenuItemType.Standard, Nothing, Nothing),
                New DropDownButtonMenuItem("GRID_EDITPURCHASEORDERLINEBUTTON", "Original Purchase Order Line >>", Nothing, "GridDropdownButton", "Purchases", False, False, DropDownButtonMenuItemType.Standard, Nothing, Nothing),
                New DropDownButtonMenuItem("GRID_EDITSALESORDERBUTTON", "Sales Order >>", Nothing, "GridDropdownButton", "Sales", False, False, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.HasSalesOrder),
                New DropDownButtonMenuItem("GRID_EDITSALESORDERLINE_BONDEDBUTTON", "Sales Order Line >>", Nothing, "GridDropdownButton", "Sales", False, False, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.HasSalesOrder),
                New DropDownButtonMenuItem("GRID_EDITBONDEDPICKLISTBUTTON", "Bonded Pick List >>", Nothing, "GridDropdownButton", "Investment Stock", True, False, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.HasBondedPickList)
            }, Nothing, Nothing, Nothing)


        '************************************************************************************************
        'Grid
        Grid = New Grid("Grid", GetType(Grid_Columns), BondedStockPurchaseDetails.Fields.PURCHASEORDERLINEID, PermissionType.Ignore, False, False, False, False, False, False, "Investment Stock", False, Nothing, Nothing, Nothing, False, False)


        '************************************************************************************************
        'Tabs
        Tabs = New TabStrip(New List(Of Tab)({MainTab}), "Main")
        ' Runs last because it needs both Tabs and the stored _cfg.
        Tabs.UseCustomKeyHandlers(_cfg)
    End Sub
#End Region

#Region "  Grid Columns"
    ''' <summary>
    ''' Shared properties keep one set of column objects for all instances; a second Fields
    ''' construction reassigns every one, so earlier instances then see the new objects. The Grid
    ''' receives this type, not the column values.
    ''' </summary>
    Friend Structure Grid_Columns
        ''' <summary>
        ''' Bookkeeping columns, all hidden, set first in the constructor.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn

        ''' <summary>
        ''' Hidden ID and flag columns; the two flag columns also feed the dropdown menu items.
        ''' </summary>
        Public Shared Property BondedPickListID As GridColumn
        Public Shared Property HasBondedPickList As GridColumn
        Public Shared Property HasSalesOrder As GridColumn
        Public Shared Property LocationID As GridColumn
        Public Shared Property PurchaseOrderID As GridColumn
        Public Shared Property PurchaseOrderLineID As GridColumn
        Public Shared Property SalesOrderID As GridColumn
        Public Shared Property SalesOrderLineID As GridColumn

        ''' <summary>
        ''' Visible data columns, in the order they are set in the constructor.
        ''' </summary>
        Public Shared Property LocationName As GridColumn
        Public Shared Property MovementTypeName As GridColumn
        Public Shared Property ProductFullName As GridColumn
        Public Shared Property SupplierName As GridColumn
        Public Shared Property ClientName As GridColumn
        Public Shared Property TransactionDateTime As GridColumn
        Public Shared Property PurchaseOrderLineNoText As GridColumn
        Public Shared Property SalesOrderLineNoText As GridColumn
        Public Shared Property BondedPickListNo As GridColumn
        Public Shared Property RotationNo As GridColumn
        ''' <summary>
        ''' Width 5 separator, the only Separator column in the grid.
        ''' </summary>
        Public Shared Property PreSeparator9179 As GridColumn
        Public Shared Property ItemQty As GridColumn
        ''' <summary>
        ''' Must stay last in the constructor order, since it reads HasSalesOrder and
        ''' HasBondedPickList when built.
        ''' </summary>
        Public Shared Property GridDropdownButton As GridColumn

    End Structure

#End Region

End Class
End Namespace
