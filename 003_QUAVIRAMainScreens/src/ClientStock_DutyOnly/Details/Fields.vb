' Builds the definition of the client stock duty payments screen: header labels, one tab
' restricted to the "Investment Stock" security group, a single grid, and the tab strip that hosts
' the tab. Everything is created in the constructor in a fixed order: labels, then the tab, then
' every column held in Grid_Columns, then the Grid, which is handed the Grid_Columns type, and
' last the TabStrip wrapping the tab. The columns live in Shared properties, so every instance
' shares them, and each new Fields object assigns them again. The configuration passed in is
' stored and then given to the tab strip's key handling.
Imports Telerik.WinControls.UI
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Layout
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Interfaces
Imports DutyDetails = QUAVIRA.Common.DAL.Silos.BondedStockSaleDutyDetails

Namespace ClientStock_DutyOnly.Details
''' <summary>
''' Holds the controls and column definitions of one screen; callers read the public properties
''' after construction, and the IFields members expose the three header labels.
''' </summary>
Public Class Fields : Implements IFields

    ''' <summary>
    ''' Set in the constructor with a fixed caption; the public setter lets a caller replace the
    ''' label afterwards.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
    ''' <summary>
    ''' Nullable and 332 on every new instance; the constructor never changes it.
    ''' </summary>
    Public Property AppScreenID As Integer? = 332


#Region " Tabs "

    ''' <summary>
    ''' Filled at the end of the constructor with a strip that holds only MainTab.
    ''' </summary>
    Public Property Tabs As TabStrip
    ''' <summary>
    ''' Created before the grid section and wrapped by Tabs at the end; its Name "Main" is the same
    ''' string given to the TabStrip as its second argument.
    ''' </summary>
    Public Property MainTab As Tab

#End Region

#Region " Filters "


    ' When passed in on opening a screen, filter by this Sales Order
    Public Property SalesOrderLineID As Integer? = Nothing

#End Region

#Region " Session "

    ''' <summary>
    ''' The constructor never assigns it, so it stays Nothing until a caller sets it; the subtitle
    ''' label is also created without a caption.
    ''' </summary>
    Public Property SubtitleText As String = Nothing

#End Region

#Region " Grids "


    ''' <summary>
    ''' Built only after every Grid_Columns property is assigned, because it is given the
    ''' Grid_Columns type rather than a list of columns.
    ''' </summary>
    Public Property Grid As Grid

    ''' <summary>
    ''' Serves only as a container type: it has no instance members, and its Shared properties hold
    ''' the GridColumn objects the Grid reaches through GetType(Grid_Columns). Being Shared, there
    ''' is one set for the whole program, and each new Fields replaces the set built by the previous
    ''' one.
    ''' </summary>
    Friend Structure Grid_Columns
        ''' <summary>
        ''' The six COLUMN_ properties are housekeeping columns named by string literals, and all
        ''' are created with PermissionType.Hidden.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn

        ''' <summary>
        ''' From here on, every column except PostSeparator129349 and GridDropdownButton takes its
        ''' name from a DutyDetails.Fields constant rather than a literal.
        ''' </summary>
        Public Shared Property OriginalSalesOrderID As GridColumn
        Public Shared Property OriginalSalesOrderLineID As GridColumn
        Public Shared Property ProductID As GridColumn
        Public Shared Property SalesOrderID As GridColumn
        Public Shared Property SalesOrderLineID As GridColumn
        Public Shared Property TrafficLightID As GridColumn
        Public Shared Property LocationName As GridColumn
        Public Shared Property ProductFullName As GridColumn
        Public Shared Property ClientName As GridColumn
        Public Shared Property TransactionDateTime As GridColumn
        Public Shared Property OriginalSalesOrderLineNoText As GridColumn
        Public Shared Property SalesOrderLineNoText As GridColumn
        ''' <summary>
        ''' A separator column; its name is a literal used as it stands.
        ''' </summary>
        Public Shared Property PostSeparator129349 As GridColumn
        Public Shared Property ExciseCode As GridColumn
        Public Shared Property ProductVolume As GridColumn
        Public Shared Property ProductStrength As GridColumn
        Public Shared Property ItemPrice As GridColumn
        Public Shared Property ItemQty As GridColumn
        Public Shared Property LinePrice As GridColumn
        Public Shared Property OrderStatusName As GridColumn
        ''' <summary>
        ''' Pinned to the right, this column carries the "View Related &gt;&gt;" menu.
        ''' </summary>
        Public Shared Property GridDropdownButton As GridColumn
    End Structure

#End Region

    ''' <summary>
    ''' Kept from the constructor argument; its only use here is the tab strip's custom key
    ''' handlers.
    ''' </summary>
    Private ReadOnly _cfg As Base.Configuration

    ''' <summary>
    ''' Order matters: Grid_Columns must be filled before the Grid line, and MainTab must exist
    ''' before the TabStrip is built from it.
    ''' </summary>
    Public Sub New(configuration As Base.Configuration)
        _cfg = configuration

#Region " Header Panel "
        ' White 14-point title with a fixed caption; the two Boolean arguments to GetFont are
        ' False for all three labels.
        HeaderPanelTitleLabel = New Label With {
            .Font = StyleHelper.GetFont(14, False, False),
            .ForeColor = System.Drawing.Color.White,
            .Caption = "Client Stock Duty Payments"
        }
        ' Yellow 12-point subtitle; no caption is set here.
        HeaderPanelSubTitleLabel = New Label With {
            .Font = StyleHelper.GetFont(12, False, False),
            .ForeColor = System.Drawing.Color.Yellow
        }
        ' The caption is read from the current user once, at construction, as display name, " - ",
        ' then role, so a user "Jo" with role "Admin" gives "Jo - Admin"; a later change of user
        ' does not update it. AutoSize is off, with top-right text alignment.
        HeaderPanelUserInfoLabel = New Label With {
            .Caption = Settings.WFSV.CurrentUser.DisplayName & " - " & Settings.WFSV.CurrentUser.UserRole,
            .AutoSize = False,
            .Font = StyleHelper.GetFont(8.25F, False, False),
            .ForeColor = System.Drawing.Color.White,
            .TextAlignment = System.Drawing.ContentAlignment.TopRight
        }

#End Region

        MainTab = New Tab With {.Name = "Main", .Caption = "Client Stock Duty Payments"}
        ' The visible data columns below pass this same "Investment Stock" string as their group.
        MainTab.ControlPermissions.SecurityGroup = "Investment Stock"


#Region " Grid "

        ' Each housekeeping column is Text, unpinned, Hidden and left-aligned, and passes Nothing
        ' where the visible columns pass a group name.
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                     False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                     Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                        False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                        Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                       False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                       Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                       False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                       Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Differs from the other housekeeping columns only by the number 21 in the fourth argument
        ' and by being pinned to the left.
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden,
                                                         False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                         Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                       False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                       Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Six Numeric ID columns, all Hidden, so they sit in the grid without being shown.
        Grid_Columns.OriginalSalesOrderID = New GridColumn(DutyDetails.Fields.ORIGINALSALESORDERID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                           Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.OriginalSalesOrderLineID = New GridColumn(DutyDetails.Fields.ORIGINALSALESORDERLINEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                               False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                               Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ProductID = New GridColumn(DutyDetails.Fields.PRODUCTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.SalesOrderID = New GridColumn(DutyDetails.Fields.SALESORDERID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                   False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                   Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.SalesOrderLineID = New GridColumn(DutyDetails.Fields.SALESORDERLINEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                       False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                       Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.TrafficLightID = New GridColumn(DutyDetails.Fields.TRAFFICLIGHTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
                                                     False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                     Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)


        ' From here to OrderStatusName, columns use PermissionType.View_Hide, and all but the
        ' separator name "Investment Stock". Across this constructor a number sits either in the
        ' fourth argument or in the eleventh, never both; here 50 is in the eleventh.
        Grid_Columns.LocationName = New GridColumn(DutyDetails.Fields.LOCATIONNAME, ColumnType.Text, "Depot", Nothing, PinnedColumnPosition.None, PermissionType.View_Hide,
                                                   False, False, False, False, 50, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing,
                                                   Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ProductFullName = New GridColumn(DutyDetails.Fields.PRODUCTFULLNAME, ColumnType.Text, "Product", Nothing, PinnedColumnPosition.None, PermissionType.View_Hide,
                                                      False, False, False, False, 156, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing,
                                                      Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ClientName = New GridColumn(DutyDetails.Fields.CLIENTNAME, ColumnType.Text, "Client", Nothing, PinnedColumnPosition.None, PermissionType.View_Hide,
                                                 False, False, False, False, 100, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing,
                                                 Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Typed as Text although it holds a date-time; both format strings are "dd MMM yyyy
        ' HH:mm", which under .NET date formatting gives a two-digit day, abbreviated month,
        ' four-digit year and 24-hour time. It is the only centred column.
        Grid_Columns.TransactionDateTime = New GridColumn(DutyDetails.Fields.TRANSACTIONDATETIME, ColumnType.Text, "Transaction Date", 140, PinnedColumnPosition.None, PermissionType.View_Hide,
                                                          False, False, False, False, Nothing, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing,
                                                          Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
        ' vbCrLf splits the header onto two lines, "Original Sales" over "Order No".
        Grid_Columns.OriginalSalesOrderLineNoText = New GridColumn(DutyDetails.Fields.ORIGINALSALESORDERLINENOTEXT, ColumnType.Text, "Original Sales" & vbCrLf & "Order No", Nothing, PinnedColumnPosition.None, PermissionType.View_Hide,
                                                                   False, False, False, False, 21, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing,
                                                                   Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Same layout as the original order column, captioned "Duty Sales" over "Order No".
        Grid_Columns.SalesOrderLineNoText = New GridColumn(DutyDetails.Fields.SALESORDERLINENOTEXT, ColumnType.Text, "Duty Sales" & vbCrLf & "Order No", Nothing, PinnedColumnPosition.None, PermissionType.View_Hide,
                                                           False, False, False, False, 21, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing,
                                                           Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' ColumnType.Separator with 5 in the fourth argument and no caption, placed between the
        ' identifying columns and the excise and pricing columns.
        Grid_Columns.PostSeparator129349 = New GridColumn("PostSeparator129349", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.View_Hide,
                                                          False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                          Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ExciseCode = New GridColumn(DutyDetails.Fields.EXCISECODE, ColumnType.Text, "Excise Code", Nothing, PinnedColumnPosition.None, PermissionType.View_Hide,
                                                 False, False, False, False, 35, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing,
                                                 Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' If the two strings are applied as .NET numeric formats, the first adds group separators
        ' and up to three decimals, so 1234.5 shows as "1,234.5", while "g3" keeps three
        ' significant digits and gives "1.23E+03" for the same value.
        Grid_Columns.ProductVolume = New GridColumn(DutyDetails.Fields.PRODUCTVOLUME, ColumnType.Numeric, "Volume", 90, PinnedColumnPosition.None, PermissionType.View_Hide,
                                                    False, False, False, False, Nothing, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing,
                                                    Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
        ' "p2" as a .NET format multiplies by 100 and adds a percent sign, so a stored 0.4 shows
        ' as "40.00 %", while a value stored as 40 would show as "4,000.00 %"; the symbol's
        ' spacing depends on culture. The header puts "(%)" on its second line.
        Grid_Columns.ProductStrength = New GridColumn(DutyDetails.Fields.PRODUCTSTRENGTH, ColumnType.Numeric, "Strength" & vbCrLf & "(%)", 90, PinnedColumnPosition.None, PermissionType.View_Hide,
                                                      False, False, False, False, Nothing, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing,
                                                      Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "p2", "p2", Nothing)
        ' "c2" shows two decimals with the current culture's currency symbol, so the symbol
        ' follows the machine's culture, not the data.
        Grid_Columns.ItemPrice = New GridColumn(DutyDetails.Fields.ITEMPRICE, ColumnType.Numeric, "Item Price", 90, PinnedColumnPosition.None, PermissionType.View_Hide,
                                                False, False, False, False, Nothing, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing,
                                                Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
        ' Uses the same pair of numeric formats as ProductVolume, so a quantity of 12 shows as
        ' "12" and 1234.5 as "1,234.5".
        Grid_Columns.ItemQty = New GridColumn(DutyDetails.Fields.ITEMQTY, ColumnType.Numeric, "Item Qty", 90, PinnedColumnPosition.None, PermissionType.View_Hide,
                                              False, False, False, False, Nothing, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing,
                                              Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
        ' Same currency format as ItemPrice; like every column here, it passes
        ' ColumnSummaryType.None.
        Grid_Columns.LinePrice = New GridColumn(DutyDetails.Fields.LINEPRICE, ColumnType.Numeric, "Line Price", 90, PinnedColumnPosition.None, PermissionType.View_Hide,
                                                False, False, False, False, Nothing, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing,
                                                Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)

        ' Text status column, captioned on two lines, "Sales" over "Order Status".
        Grid_Columns.OrderStatusName = New GridColumn(DutyDetails.Fields.ORDERSTATUSNAME, ColumnType.Text, "Sales" & vbCrLf & "Order Status", Nothing, PinnedColumnPosition.None, PermissionType.View_Hide,
                                                      False, False, False, False, 25, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing,
                                                      Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The only column with ViewAdd_Edit_Disable_Hide and the group "Universal Full Access"
        ' instead of "Investment Stock". Each of its four menu items passes "GridDropdownButton",
        ' this column's own name, as its fourth argument and "Sales" as its fifth; the first
        ' string of each item, such as "GRID_EDITSALESORDERBUTTON", is its identifier.
        Grid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.DropDownButton, "View Related >>", 100, PinnedColumnPosition.Right, PermissionType.ViewAdd_Edit_Disable_Hide,
                                                         False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing,
                                                         Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing,
                                                         New List(Of DropDownButtonMenuItem) From {
                New DropDownButtonMenuItem("GRID_EDITSALESORDERBUTTON", "Original Sales Order >>", Nothing, "GridDropdownButton", "Sales", False, False, DropDownButtonMenuItemType.Standard, Nothing, Nothing),
                New DropDownButtonMenuItem("GRID_EDITSALESORDERLINE_BONDEDBUTTON", "Original Sales Order Line >>", Nothing, "GridDropdownButton", "Sales", False, False, DropDownButtonMenuItemType.Standard, Nothing, Nothing),
                New DropDownButtonMenuItem("GRID_EDITDUTYSALESORDERBUTTON", "Duty Sales Order >>", Nothing, "GridDropdownButton", "Sales", False, False, DropDownButtonMenuItemType.Standard, Nothing, Nothing),
                New DropDownButtonMenuItem("GRID_EDITSALESORDERLINE_DUTYPAIDBUTTON", "Duty Sales Order Line >>", Nothing, "GridDropdownButton", "Sales", False, False, DropDownButtonMenuItemType.Standard, Nothing, Nothing)
                },
                                                         Nothing, Nothing, Nothing)


        ' Receives the Grid_Columns type, so it reads the Shared properties assigned above;
        ' building it earlier would hand it properties that are still Nothing. It also gets the
        ' product ID field name and the "Investment Stock" group.
        Grid = New Grid("Grid", GetType(Grid_Columns), DutyDetails.Fields.PRODUCTID, PermissionType.ViewAdd_Edit_Disable_Hide,
                        False, False, True, False, False, False, "Investment Stock", False, Nothing, Nothing, Nothing, False, False)

#End Region

#Region " Tabs "

        ' The list holds only MainTab, and "Main" matches the Name set on MainTab.
        Tabs = New TabStrip(New List(Of Tab)({MainTab}), "Main")
        ' Must follow the TabStrip creation; this is the only place the stored configuration is
        ' used.
        Tabs.UseCustomKeyHandlers(_cfg)

#End Region
    End Sub

End Class
End Namespace
