' Defines the controls, grid columns and held values for a screen that lists purchase order lines
' and lets the user pick one. The constructor builds the header labels, the Cancel and Clear
' buttons and the search box, then assigns every column in Grid_Columns, and only then creates the
' Grid, passing it the Grid_Columns type and the purchase order line ID field as the row key.
' Because the columns are shared properties, each new Fields instance overwrites the column
' definitions that earlier instances set.
#Region " Imports "

Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Types
Imports QUAVIRA.Common.DAL.Silos
Imports Telerik.WinControls.UI
Imports CloudStreet.WinForms.UI.MVP
Imports CloudStreet.WinForms.Interfaces

#End Region

Namespace PurchaseOrderLine.Selector

#Region " Fields Class "

    ''' <summary>
    ''' Implements IFields so that code working through the interface can reach the header labels.
    ''' The buttons, search box and grid are reached only through this class.
    ''' </summary>
    Public Class Fields
        Implements IFields

#Region " Form Controls "

        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel

        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

        Public Property MainClearButton As Button

        Public Property MainCancelButton As Button

        Public Property HasFiltersChanged As Boolean

        Public Property SearchTextBox_Label As Label

        Public Property SearchTextBox As NonMaskedTextBox

#End Region

#Region " Grid & Main Grid Screen Column Definitions for Fields "

        ''' <summary>
        ''' Each column is a Shared property, so there is one set per process rather than one per
        ''' screen. The Grid is handed GetType(Grid_Columns), so a column added here must also be
        ''' assigned in the constructor before the Grid is created.
        ''' </summary>
        Friend Structure Grid_Columns

            Public Shared Property PurchaseOrderID As GridColumn

            Public Shared Property PurchaseOrderLineID As GridColumn

            Public Shared Property SupplierID As GridColumn

            Public Shared Property OrderDateTime As GridColumn

            Public Shared Property PostSeparator28629 As GridColumn

            Public Shared Property PurchaseOrderLineNoText As GridColumn

            Public Shared Property StockTypeName As GridColumn

            Public Shared Property OrderLineSummary As GridColumn

            Public Shared Property ProductCode As GridColumn

            Public Shared Property ProducerName As GridColumn

            Public Shared Property SelectButton As GridColumn

        End Structure

#End Region

#Region " Form Datastore Variables "

        Public Property PurchaseOrderLineID As Integer? = Nothing

        Public Property PurchaseOrderLineNoText As String = Nothing

        Public Property Main_PurchaseOrderIDFilter As Integer?

        Public Property Main_SupplierIDFilter As Integer?

        Public Property Grid As Grid

        Public Property Grid_Label As Label

#End Region

#Region " Screen Generated Datastore Variables "

        ''' <summary>
        ''' The order is fixed. The controls come first, then the columns, and last the Grid, which
        ''' needs the column type and the key field.
        ''' </summary>
        Sub New(configuration As Configuration)

            Me.HeaderPanelTitleLabel = New Label()
            Me.HeaderPanelTitleLabel.Font = StyleHelper.GetFont(14)
            Me.HeaderPanelTitleLabel.ForeColor = System.Drawing.Color.White
            Me.HeaderPanelTitleLabel.Caption = "Select Purchase Order Line"

            ' The subtitle label gets a font and colour here, but no caption. Its text has to be
            ' set somewhere else.
            Me.HeaderPanelSubTitleLabel = New Label()
            Me.HeaderPanelSubTitleLabel.Font = StyleHelper.GetFont(12)
            Me.HeaderPanelSubTitleLabel.ForeColor = System.Drawing.Color.Yellow

            ' Both buttons set DefaultTabStop to False. Tabbing stays on the search box and grid,
            ' and the buttons are still reachable through their & access keys (Alt+C and Alt+L).
            Me.MainCancelButton = New Button()
            Me.MainCancelButton.Caption = "&Cancel"
            Me.MainCancelButton.DefaultTabStop = False

            Me.MainClearButton = New Button()
            Me.MainClearButton.Caption = "C&lear"
            Me.MainClearButton.DefaultTabStop = False

            Me.SearchTextBox_Label = New Label()
            Me.SearchTextBox_Label.Caption = "Search:"
            ' Both the label and the search box are designed as ReadonlyDisabled. The box also
            ' carries the "Universal Full Access" security group, which can decide what a given
            ' user actually gets.
            Me.SearchTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadonlyDisabled

            Me.SearchTextBox = New NonMaskedTextBox()
            Me.SearchTextBox.Name = "SearchTextBox"
            Me.SearchTextBox.ControlPermissions.SecurityGroup = "Universal Full Access"
            Me.SearchTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadonlyDisabled

            ' The three ID columns are numeric and Hidden. Each row carries its purchase order,
            ' line and supplier keys without showing them.
            Grid_Columns.PurchaseOrderID = New GridColumn(PurchaseOrderLine_Search.Fields.PURCHASEORDERID, ColumnType.Numeric, , , PinnedColumnPosition.None, PermissionType.Hidden)

            Grid_Columns.PurchaseOrderLineID = New GridColumn(PurchaseOrderLine_Search.Fields.PURCHASEORDERLINEID, ColumnType.Numeric, , , PinnedColumnPosition.None, PermissionType.Hidden)

            Grid_Columns.SupplierID = New GridColumn(PurchaseOrderLine_Search.Fields.SUPPLIERID, ColumnType.Numeric, , , PinnedColumnPosition.None, PermissionType.Hidden)

            ' The order date is a Text column with the format string "dd MMM yyyy HH:mm". It is
            ' 140 wide, centred and pinned left, so it stays visible while the user scrolls
            ' sideways.
            Grid_Columns.OrderDateTime = New GridColumn(PurchaseOrderLine_Search.Fields.ORDERDATETIME, ColumnType.Text, "Order Date", 140, PinnedColumnPosition.Left, PermissionType.ReadonlyEnabled, , , , , , , , "Universal Full Access", , , , , ContentAlignment.MiddleCenter, , , , "dd MMM yyyy HH:mm")

            ' This column holds no data field. It is a 5-wide separator, pinned left like the date
            ' column, so the gap stays next to the date when the user scrolls.
            Grid_Columns.PostSeparator28629 = New GridColumn("PostSeparator28629", ColumnType.Separator, , 5, PinnedColumnPosition.Left, PermissionType.ReadonlyEnabled)

            Grid_Columns.PurchaseOrderLineNoText = New GridColumn(PurchaseOrderLine_Search.Fields.PURCHASEORDERLINENOTEXT, ColumnType.Text, "Line No", , PinnedColumnPosition.None, PermissionType.ReadonlyEnabled, , , , , , , , "Universal Full Access")

            Grid_Columns.StockTypeName = New GridColumn(PurchaseOrderLine_Search.Fields.STOCKTYPENAME, ColumnType.Text, "Stock Type", , PinnedColumnPosition.None, PermissionType.ReadonlyEnabled, , , , , , , , "Universal Full Access")

            Grid_Columns.OrderLineSummary = New GridColumn(PurchaseOrderLine_Search.Fields.ORDERLINESUMMARY, ColumnType.Text, "Line Summary", , PinnedColumnPosition.None, PermissionType.ReadonlyEnabled, , , , , , , , "Universal Full Access")

            Grid_Columns.ProductCode = New GridColumn(PurchaseOrderLine_Search.Fields.PRODUCTCODE, ColumnType.Text, "Product Code", , PinnedColumnPosition.None, PermissionType.ReadonlyEnabled, , , , , , , , "Universal Full Access")

            Grid_Columns.ProducerName = New GridColumn(PurchaseOrderLine_Search.Fields.PRODUCERNAME, ColumnType.Text, "Producer", , PinnedColumnPosition.None, PermissionType.ReadonlyEnabled, , , , , , , , "Universal Full Access")

            ' The Select button is the only column that uses PermissionType.Visible. It is pinned
            ' right at width 55, so it stays on screen however many text columns there are.
            Grid_Columns.SelectButton = New GridColumn("GRID_SELECTBUTTON", ColumnType.Button, "Select", 55, PinnedColumnPosition.Right, PermissionType.Visible, True, False, , False, Nothing, Nothing, Nothing, "Universal Full Access")

            ' The key field, PURCHASEORDERLINEID, is the same field as the hidden
            ' PurchaseOrderLineID column, so each row is identified by its line ID.
            Me.Grid = New Grid("Grid", GetType(Grid_Columns), PurchaseOrderLine_Search.Fields.PURCHASEORDERLINEID, PermissionType.Visible, , , , , , , "Universal Full Access")

        End Sub

#End Region

    End Class

#End Region

End Namespace
