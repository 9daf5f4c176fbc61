' Holds the controls and grid setup for a screen that picks one purchase order. The constructor
' builds the header labels, Cancel and Clear buttons and a search box, then defines every grid
' column as a shared property of Grid_Columns before it creates the Grid. PurchaseOrderID and
' PurchaseOrderNoText start empty and hold the chosen order's key and number.
' Main_SupplierIDFilter holds a supplier filter passed in when the screen is opened.
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Interfaces
Imports QUAVIRA.Common.DAL.Silos

Imports Telerik.WinControls.UI

Namespace PurchaseOrder.Selector

Public Class Fields
  Implements IFields

  Public Sub New(configuration As Configuration)

    ' Both start as Nothing, so a caller can tell that no order has been chosen yet.
    PurchaseOrderID = Nothing
    PurchaseOrderNoText = Nothing

    ' Setup header panel
    HeaderPanelTitleLabel = New Labels.Label()
    HeaderPanelTitleLabel.Font = StyleHelper.GetFont(14)
    HeaderPanelTitleLabel.ForeColor = Color.White
    HeaderPanelTitleLabel.Caption = "Select Purchase Order"
    HeaderPanelSubTitleLabel = New Labels.Label()
    HeaderPanelSubTitleLabel.Font = StyleHelper.GetFont(12)
    HeaderPanelSubTitleLabel.ForeColor = Color.Yellow

    ' The ampersand in each caption marks its accelerator letter: C for Cancel and L for Clear.
    MainCancelButton = New Buttons.Button()
    MainCancelButton.Caption = "&Cancel"
    MainCancelButton.DefaultTabStop = False
    MainClearButton = New Buttons.Button()
    MainClearButton.Caption = "C&lear"
    MainClearButton.DefaultTabStop = False

    SearchTextBox_Label = New Labels.Label()
    SearchTextBox_Label.Caption = "Search:"
    SearchTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Visible
    SearchTextBox = New TextBoxes.NonMaskedTextBox()
    SearchTextBox.Name = "SearchTextBox"
    SearchTextBox.ControlPermissions.SecurityGroup = "Universal Full Access"
    SearchTextBox.ControlPermissions.DesignPermissionType = PermissionType.Visible


    'setup Grid
    '-----------------------------------------------------------------------------
    Grid_Columns.PurchaseOrderID = New GridColumn(PurchaseOrder_Search.Fields.PURCHASEORDERID, ColumnType.Numeric, , , PinnedColumnPosition.None, PermissionType.Invisible)
    ' The two ID columns are invisible, so each row carries its keys without showing them.
    Grid_Columns.SupplierID = New GridColumn(PurchaseOrder_Search.Fields.SUPPLIERID, ColumnType.Numeric, , , PinnedColumnPosition.None, PermissionType.Invisible)
    Grid_Columns.PurchaseOrderNoText = New GridColumn(PurchaseOrder_Search.Fields.PURCHASEORDERNOTEXT, ColumnType.Text_Fixed, "Order No", , PinnedColumnPosition.Left, , , , , , , , , "Universal Full Access", ColumnSummaryType.None)
    ' A 5-pixel separator pinned to the left sits between the pinned order number and the columns
    ' that scroll.
    Grid_Columns.PostSeparator28625 = New GridColumn("PostSeparator28625", ColumnType.Separator, , 5, PinnedColumnPosition.Left)
    ' The format string shows a two-digit day, the short month name, the four-digit year and the
    ' time on a 24-hour clock.
    Grid_Columns.OrderDateTime = New GridColumn(PurchaseOrder_Search.Fields.ORDERDATETIME, ColumnType.Text_Fixed, "Order Date", 140, , , , , , , , , , "Universal Full Access", , , , , ContentAlignment.MiddleCenter, , , , "dd MMM yyyy HH:mm")
    Grid_Columns.StockTypeName = New GridColumn(PurchaseOrder_Search.Fields.STOCKTYPENAME, ColumnType.Text_Fixed, "Stock Type", , , , , , , , , , , "Universal Full Access", ColumnSummaryType.None)
    Grid_Columns.SupplierName = New GridColumn(PurchaseOrder_Search.Fields.SUPPLIERNAME, ColumnType.Text_Fixed, "Supplier", , , , , , , , , , , "Universal Full Access", ColumnSummaryType.None)
    ' This column has an empty header, so the currency code shows next to the total with no
    ' caption.
    Grid_Columns.CurrencyCode = New GridColumn(PurchaseOrder_Search.Fields.CURRENCYCODE, ColumnType.Text_Fixed, "", , , , , , , , , , , "Universal Full Access", ColumnSummaryType.None)
    ' "c2" is the currency format with two decimals, so 1234.5 shows as 1,234.50 with the current
    ' culture's currency symbol.
    Grid_Columns.TotalExcVAT = New GridColumn(PurchaseOrder_Search.Fields.TOTALEXCVAT, ColumnType.Numeric, "Total Exc VAT", 90, , , , , , , , , , "Universal Full Access", , , , , ContentAlignment.MiddleRight, , , , "c2")

    ' The Select button column is pinned to the right at 55 wide, so it stays in view while the
    ' other columns scroll.
    Grid_Columns.SelectButton = New GridColumn _
        (
            "GRID_SELECTBUTTON", ColumnType.Button, "Select", 55, PinnedColumnPosition.Right, PermissionType.Visible, True, , , , , , , "Universal Full Access"
        )

    ' The Grid gets the Grid_Columns type, so every column property above must be assigned before
    ' this line runs.
    Grid = New Grid("Grid", GetType(Grid_Columns), PurchaseOrder_Search.Fields.PURCHASEORDERID, PermissionType.Visible, , , , , , , "Universal Full Access")

  End Sub

  ''' <summary>
  ''' The properties are Shared, so all Fields instances share one set of columns, and each new
  ''' Fields replaces it.
  ''' </summary>
  Friend Structure Grid_Columns
    Public Shared Property PurchaseOrderID As GridColumn
    Public Shared Property SupplierID As GridColumn
    Public Shared Property PurchaseOrderNoText As GridColumn
    Public Shared Property PostSeparator28625 As GridColumn
    Public Shared Property OrderDateTime As GridColumn
    Public Shared Property StockTypeName As GridColumn
    Public Shared Property SupplierName As GridColumn
    Public Shared Property CurrencyCode As GridColumn
    Public Shared Property TotalExcVAT As GridColumn
    Public Shared Property SelectButton As GridColumn
  End Structure

  Public Property HeaderPanelTitleLabel As Labels.Label Implements IFields.HeaderPanelTitleLabel
  Public Property HeaderPanelSubTitleLabel As Labels.Label Implements IFields.HeaderPanelSubTitleLabel
  Public Property HeaderPanelUserInfoLabel As Labels.Label Implements IFields.HeaderPanelUserInfoLabel

  Public Property MainClearButton As Buttons.Button
  Public Property MainCancelButton As Buttons.Button

  Public Property HasFiltersChanged As Boolean

  Public Property SearchTextBox_Label As Labels.Label
  Public Property SearchTextBox As TextBoxes.NonMaskedTextBox

  Public Property PurchaseOrderID As Integer?
  Public Property PurchaseOrderNoText As String

  ' Filters for spawning.
  Public Property Main_SupplierIDFilter As Integer?

  Public Property Grid As Grid
  Public Property Grid_Label As Labels.Label

End Class

End Namespace
