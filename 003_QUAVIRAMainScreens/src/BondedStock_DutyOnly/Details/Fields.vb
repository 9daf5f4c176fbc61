' Builds the layout description for a bonded stock duty payments detail screen: header labels, one
' tab, and a grid whose columns are Shared properties of a nested structure. The constructor does
' all the work, in order. It builds the header labels, then the tab and its security group, then
' the drop-down menu items, then each column. Next it creates the grid, which is handed the column
' structure's type, and last the tab strip, whose custom key handling uses the stored
' configuration. Because the column properties are Shared, every instance writes to the same set,
' so the most recently constructed instance defines the columns all instances see. Apart from the
' hidden columns, every column is read-only except the trailing drop-down button column, which has
' full access and offers links to related purchase orders.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Helpers
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Imports QUAVIRA.Common.DAL.Silos

Namespace BondedStock_DutyOnly.Details
''' <summary>
''' Supplies the three header labels through IFields and exposes the tab strip, main tab and grid as
''' plain properties; nothing is built lazily, so the layout properties are ready once the
''' constructor returns.
''' </summary>
Public Class Fields
	Implements IFields

   ''' <summary>
   ''' Kept so the constructor can pass it to the tab strip's custom key handlers at the end of
   ''' setup; no other shown code reads it.
   ''' </summary>
   Private ReadOnly _cfg As Configuration

   ''' <summary>
   ''' Only these three label properties are IFields members; everything else is reached through
   ''' this class directly.
   ''' </summary>
   Public Property HeaderPanelTitleLabel As Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
   Public Property HeaderPanelSubTitleLabel As Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
   Public Property HeaderPanelUserInfoLabel As Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel
   Public Property AppScreenID As Integer? = 340


#Region " Layout.Tabs "
   Public Property Tabs As Layout.Tabs.TabStrip
   
   ''' <summary>
   ''' Also the only tab handed to the tab strip, so the strip and this property refer to the same
   ''' object.
   ''' </summary>
   Public Property MainTab As Layout.Tabs.Tab

   ''' <summary>
   ''' The constructor leaves this and PurchaseOrderLineID at Nothing, so they hold values only once
   ''' a caller assigns them; the subtitle label's caption is not filled from this text here.
   ''' </summary>
   Public Property BondedStockSubtitleText As String = Nothing
   Public Property PurchaseOrderLineID As Integer? = Nothing
#End Region

#Region " Layout.Controls "
   ''' <summary>
   ''' Nothing until the constructor creates it from the Grid_Columns definitions.
   ''' </summary>
   Public Property Grid As Controls.Grids.Grid
   
   ''' <summary>
   ''' Holds column definitions as Shared properties only, with no instance data; the grid receives
   ''' this structure's type rather than column objects, so the definitions must be set before the
   ''' grid is created, and constructing a second Fields replaces them for every instance.
   ''' </summary>
   Friend Structure Grid_Columns

      ''' <summary>
      ''' The six COLUMN_ entries are created hidden under fixed string names rather than data field
      ''' names.
      ''' </summary>
      Public Shared Property COLUMN_ISVALID As GridColumn  'MainGrid.MainTab
      Public Shared Property COLUMN_HASCHANGED As GridColumn  'MainGrid.MainTab
      Public Shared Property COLUMN_ISDELETED As GridColumn  'MainGrid.MainTab
      Public Shared Property COLUMN_ERRORFLAG As GridColumn  'MainGrid.MainTab
      Public Shared Property COLUMN_ERRORBUTTON As GridColumn  'MainGrid.MainTab
      Public Shared Property COLUMN_ERRORTEXT As GridColumn  'MainGrid.MainTab

      ''' <summary>
      ''' From here on, column names come from BondedStockPurchaseDutyDetails.Fields, so each column
      ''' lines up with the data field of that name; the first four of these are hidden identifiers.
      ''' </summary>
      Public Shared Property OriginalPurchaseOrderLineID As GridColumn  'MainGrid.MainTab
      Public Shared Property PurchaseOrderID As GridColumn  'MainGrid.MainTab
      Public Shared Property PurchaseOrderLineID As GridColumn  'MainGrid.MainTab
      Public Shared Property TrafficLightID As GridColumn  'MainGrid.MainTab
      Public Shared Property LocationName As GridColumn  'MainGrid.MainTab
      Public Shared Property ProductFullName As GridColumn  'MainGrid.MainTab
      Public Shared Property SupplierName As GridColumn  'MainGrid.MainTab
      Public Shared Property TransactionDateTime As GridColumn  'MainGrid.MainTab
      Public Shared Property OriginalPurchaseOrderLineNoText As GridColumn  'MainGrid.MainTab
      ''' <summary>
      ''' Its name is a literal, not taken from the data fields, and it is created with the
      ''' Separator column type.
      ''' </summary>
      Public Shared Property PostSeparator9310 As GridColumn  'MainGrid.MainTab
      Public Shared Property ExciseCode As GridColumn  'MainGrid.MainTab
      Public Shared Property ProductVolume As GridColumn  'MainGrid.MainTab
      Public Shared Property ProductStrength As GridColumn  'MainGrid.MainTab
      Public Shared Property ItemPrice As GridColumn  'MainGrid.MainTab
      Public Shared Property ItemQty As GridColumn  'MainGrid.MainTab
      Public Shared Property LinePrice As GridColumn  'MainGrid.MainTab
      Public Shared Property OrderStatusName As GridColumn  'MainGrid.MainTab

      ''' <summary>
      ''' Its name string "GridDropdownButton" is repeated as the parent name of every menu item
      ''' built in the constructor, so the two must change together.
      ''' </summary>
      Public Shared Property GridDropdownButton As GridColumn  'MainGrid.MainTab

   End Structure

#End Region

   ''' <summary>
   ''' Builds everything in one pass and in a fixed order, because the grid and the tab strip both
   ''' depend on objects made earlier in the same call.
   ''' </summary>
   Public Sub New(configuration As Configuration)
      _cfg = configuration
      ' The title caption is fixed; the subtitle label gets a font and colour but no caption here.
      HeaderPanelTitleLabel =
         New Controls.Labels.Label With {.Font = StyleHelper.GetFont(14.0F, False, False), .ForeColor = Color.White, .Caption = "Bonded Stock Duty Payments"}
      HeaderPanelSubTitleLabel =
         New Controls.Labels.Label With {.Font = StyleHelper.GetFont(12.0F, False, False), .ForeColor = Color.Yellow}
      ' The user text is read once, when the constructor runs, so later changes to the current
      ' user do not show; with &, a Nothing display name or role concatenates as an empty string,
      ' so a display name X with a Nothing role gives "X - ".
      HeaderPanelUserInfoLabel = New Controls.Labels.Label With _
                                                                {
                                                                   .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                                                                   .AutoSize = False,
                                                                   .Font = StyleHelper.GetFont(8.25F, False, False),
                                                                   .ForeColor = Color.White,
                                                                   .TextAlignment = ContentAlignment.TopRight
                                                                }

#Region " Layout.Tabs "
      ' The tab's Name "Main" is the same string passed to the tab strip at the end, and its
      ' "Investment Stock" group is the one used by the visible data columns.
      MainTab = New Layout.Tabs.Tab() With {.Name = "Main", .Caption = "Bonded Stock Duty Payments"}
      MainTab.ControlPermissions.SecurityGroup = "Investment Stock"
#End Region

#Region " Layout.Controls "
      ' Four menu entries of type Popup for the drop-down button column, each naming
      ' "GridDropdownButton" as its parent column and "Purchases" as its group; this list is
      ' passed to that column further down.
      Dim GridDropDownButtonItems As New List(Of DropDownButtonMenuItem)
      GridDropDownButtonItems.Add(New DropDownButtonMenuItem("GRID_EDITPURCHASEORDERBUTTON", "Original Purchase Order >>", Nothing,
                                                             "GridDropdownButton", "Purchases", False, False,
                                                             DropDownButtonMenuItemType.Popup, Nothing, Nothing))
      GridDropDownButtonItems.Add(New DropDownButtonMenuItem("GRID_EDITPURCHASEORDERLINEBUTTON",
                                                             "Original Purchase Order Line >>", Nothing,
                                                             "GridDropdownButton", "Purchases", False, False,
                                                             DropDownButtonMenuItemType.Popup, Nothing, Nothing))
      ' Each entry has its own key name; all four captions end in ">>" like the column's own
      ' caption "View Related >>".
      GridDropDownButtonItems.Add(New DropDownButtonMenuItem("GRID_EDITDUTYPURCHASEORDERBUTTON",
                                                             "Duty Purchase Order >>", Nothing,
                                                             "GridDropdownButton", "Purchases", False, False,
                                                             DropDownButtonMenuItemType.Popup, Nothing, Nothing))
      GridDropDownButtonItems.Add(New DropDownButtonMenuItem("GRID_EDITDUTYPURCHASEORDERLINEBUTTON",
                                                             "Duty Purchase Order Line >>", Nothing,
                                                             "GridDropdownButton", "Purchases", False, False,
                                                             DropDownButtonMenuItemType.Popup, Nothing, Nothing))

      ' The hidden columns in this block share the same arguments except the error button column,
      ' which alone sets 21 in the fourth position and is pinned left.
      Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None,
                                                   PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                   ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                   Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None,
                                                      PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                      ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                      Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None,
                                                     PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                     ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                     Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None,
                                                     PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                     ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                     Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Pinned to the left while every other column in this block is unpinned, so it stays in view
      ' when the grid scrolls horizontally.
      Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left,
                                                       PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                       ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                       Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None,
                                                     PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                     ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                     Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' Numeric identifier columns created with PermissionType.Hidden are present in the grid but
      ' not shown.
      Grid_Columns.OriginalPurchaseOrderLineID = New GridColumn(BondedStockPurchaseDutyDetails.Fields.ORIGINALPURCHASEORDERLINEID, ColumnType.Numeric,
                                                                Nothing, Nothing, PinnedColumnPosition.None,
                                                                PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                                ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.PurchaseOrderID = New GridColumn(BondedStockPurchaseDutyDetails.Fields.PURCHASEORDERID, ColumnType.Numeric,
                                                    Nothing, Nothing, PinnedColumnPosition.None,
                                                    PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                    ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                    Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Uses the same field name that is passed to the Grid constructor below.
      Grid_Columns.PurchaseOrderLineID = New GridColumn(BondedStockPurchaseDutyDetails.Fields.PURCHASEORDERLINEID, ColumnType.Numeric,
                                                        Nothing, Nothing, PinnedColumnPosition.None,
                                                        PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                        ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                        Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.TrafficLightID = New GridColumn(BondedStockPurchaseDutyDetails.Fields.TRAFFICLIGHTID, ColumnType.Numeric,
                                                   Nothing, Nothing, PinnedColumnPosition.None,
                                                   PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                   ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                   Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Visible data columns start here: read-only, captioned, and under the "Investment Stock"
      ' security group set on the main tab.
      Grid_Columns.LocationName = New GridColumn(BondedStockPurchaseDutyDetails.Fields.LOCATIONNAME, ColumnType.Text,
                                                 "Depot", Nothing, PinnedColumnPosition.None,
                                                 PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Investment Stock",
                                                 ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                 Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.ProductFullName = New GridColumn(BondedStockPurchaseDutyDetails.Fields.PRODUCTFULLNAME, ColumnType.Text,
                                                    "Product", Nothing, PinnedColumnPosition.None,
                                                    PermissionType.ReadOnly, False, False, False, False, 156, Nothing, Nothing, "Investment Stock",
                                                    ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                    Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.SupplierName = New GridColumn(BondedStockPurchaseDutyDetails.Fields.SUPPLIERNAME, ColumnType.Text,
                                                 "Supplier", Nothing, PinnedColumnPosition.None,
                                                 PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Investment Stock",
                                                 ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                 Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Read as .NET date patterns, "dd MMM yyyy HH:mm" gives a two-digit day, abbreviated month
      ' name, four-digit year and a 24-hour time, so hour 14 and minute 7 appear as "14:07"; the
      ' same pattern is given twice and the text is centred.
      Grid_Columns.TransactionDateTime = New GridColumn(BondedStockPurchaseDutyDetails.Fields.TRANSACTIONDATETIME, ColumnType.Text,
                                                        "Transaction Date", 140, PinnedColumnPosition.None,
                                                        PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Investment Stock",
                                                        ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter,
                                                        Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
      ' vbCrLf splits the header into two lines, "Purchase" over "Order No"; the strength and
      ' order status headers use the same device.
      Grid_Columns.OriginalPurchaseOrderLineNoText = New GridColumn(BondedStockPurchaseDutyDetails.Fields.ORIGINALPURCHASEORDERLINENOTEXT, ColumnType.Text,
                                                                    "Purchase" & vbCrLf & "Order No", Nothing, PinnedColumnPosition.None,
                                                                    PermissionType.ReadOnly, False, False, False, False, 21, Nothing, Nothing, "Investment Stock",
                                                                    ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                                    Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Separator type with no caption and a 5 in the fourth position; its literal name matches
      ' the Grid_Columns property name.
      Grid_Columns.PostSeparator9310 = New GridColumn("PostSeparator9310", ColumnType.Separator,
                                                      Nothing, 5, PinnedColumnPosition.None,
                                                      PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                      ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                      Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.ExciseCode = New GridColumn(BondedStockPurchaseDutyDetails.Fields.EXCISECODE, ColumnType.Text,
                                               "Excise Code", Nothing, PinnedColumnPosition.None,
                                               PermissionType.ReadOnly, False, False, False, False, 35, Nothing, Nothing, "Investment Stock",
                                               ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                               Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The custom pattern forces only the last digit before the point and shows up to three
      ' decimals, so 12345.5 displays as "12,345.5" and 0 as "0"; the second pattern, "g3", keeps
      ' three significant digits, so 12345.5 becomes "1.23E+04".
      Grid_Columns.ProductVolume = New GridColumn(BondedStockPurchaseDutyDetails.Fields.PRODUCTVOLUME, ColumnType.Numeric,
                                                  "Volume", 90, PinnedColumnPosition.None,
                                                  PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Investment Stock",
                                                  ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight,
                                                  Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
      ' "p2" multiplies by 100 and adds a percent sign, so a stored 0.4 shows as 40.00 % while a
      ' stored 40 shows as 4,000.00 %, with spacing decided by the culture.
      Grid_Columns.ProductStrength = New GridColumn(BondedStockPurchaseDutyDetails.Fields.PRODUCTSTRENGTH, ColumnType.Numeric,
                                                    "Strength" & vbCrLf & "(%)", 90, PinnedColumnPosition.None,
                                                    PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Investment Stock",
                                                    ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight,
                                                    Nothing, Nothing, Nothing, "p2", "p2", Nothing)
      ' "c2" formats as currency with two decimals using the current culture's symbol, so 12.5
      ' shows as that symbol followed by 12.50.
      Grid_Columns.ItemPrice = New GridColumn(BondedStockPurchaseDutyDetails.Fields.ITEMPRICE, ColumnType.Numeric,
                                              "Item Price", 90, PinnedColumnPosition.None,
                                              PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Investment Stock",
                                              ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight,
                                              Nothing, Nothing, Nothing, "c2", "c2", Nothing)
      ' Unlike the columns above, this one has a Sum summary with its own format, so quantities 3
      ' and 4.5 total 7.5 and show as "7.5".
      Grid_Columns.ItemQty = New GridColumn(BondedStockPurchaseDutyDetails.Fields.ITEMQTY, ColumnType.Numeric,
                                            "Item Qty", 90, PinnedColumnPosition.None,
                                            PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Investment Stock",
                                            ColumnSummaryType.Sum, "#####,###,###,###,##0.###", False, Nothing, ContentAlignment.MiddleRight,
                                            Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
      ' Also summed, with the total formatted as "c2", so lines of 10 and 2.25 total 12.25 and
      ' show with the culture's currency symbol and two decimals.
      Grid_Columns.LinePrice = New GridColumn(BondedStockPurchaseDutyDetails.Fields.LINEPRICE, ColumnType.Numeric,
                                              "Line Price", 90, PinnedColumnPosition.None,
                                              PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Investment Stock",
                                              ColumnSummaryType.Sum, "c2", False, Nothing, ContentAlignment.MiddleRight,
                                              Nothing, Nothing, Nothing, "c2", "c2", Nothing)
      ' The last data column before the drop-down button; like the order number column, it sets a
      ' small number in the eleventh position and uses a two-line header.
      Grid_Columns.OrderStatusName = New GridColumn(BondedStockPurchaseDutyDetails.Fields.ORDERSTATUSNAME, ColumnType.Text,
                                                    "Purchase" & vbCrLf & "Order Status", Nothing, PinnedColumnPosition.None,
                                                    PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Investment Stock",
                                                    ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                    Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' The only column with full access and the "Universal Full Access" group; it is pinned
      ' right, and it is the one place the drop-down item list is passed in.
      Grid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.DropDownButton,
                                                       "View Related >>", 100, PinnedColumnPosition.Right,
                                                       PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access",
                                                       ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                       Nothing, Nothing, GridDropDownButtonItems, Nothing, Nothing, Nothing)

      ' Created after every Grid_Columns property is set, because it receives the structure's type
      ' rather than the column objects; moved earlier, it would be handed a type whose properties
      ' are still unset on first construction, or left from an earlier instance.
      Grid = New Controls.Grids.Grid("Grid", GetType(Grid_Columns), BondedStockPurchaseDutyDetails.Fields.PURCHASEORDERLINEID,
                                     PermissionType.FullAccess, False, False, True, False, False, False, "Investment Stock", False,
                                     Nothing, Nothing, Nothing, False, False)
#End Region

      ' A strip with a single tab, opened with "Main", the same string as MainTab.Name.
      Tabs = New Layout.Tabs.TabStrip(New List(Of Layout.Tabs.Tab) From {MainTab}, "Main")
      ' Called last, once the strip holds its tab; this is the only use of the stored
      ' configuration.
      Tabs.UseCustomKeyHandlers(_cfg)

   End Sub

End Class
End Namespace
