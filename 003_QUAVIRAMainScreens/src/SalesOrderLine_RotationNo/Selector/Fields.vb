' Builds the controls and grid columns for a selector screen that lists bonded stock sale summary
' rows, each with a Select button. The constructor creates the header labels, the Clear and Cancel
' buttons, the search box and every column, then builds the grid last from the Grid_Columns type.
' Column objects live in shared properties of Grid_Columns, so each new Fields instance replaces
' them for every instance. RotationNo, SalesOrderLineID and the client, location and product
' filters are plain nullable values that other code reads and sets.
Imports QUAVIRA.Common

Namespace SalesOrderLine_RotationNo.Selector
Public Class Fields
    Implements CloudStreet.WinForms.Interfaces.IFields

#Region " Constructors "

    ''' <summary>
    ''' Order matters here: every Grid_Columns property is assigned before the Grid constructor
    ''' runs. By the time Grid is constructed with GetType(Grid_Columns), none of the shared column
    ''' properties is Nothing.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)
        ' Title and subtitle take StyleHelper fonts at sizes 14 and 12. The subtitle gets no
        ' caption here, so its text is left empty until other code sets it.
        HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
            .ForeColor = Color.White,
            .Caption = "Select Broking Rotation No"
        }

        HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
            .ForeColor = Color.Yellow
        }

        ' Both main buttons opt out of the default tab stop. Their captions put the ampersand
        ' before different letters, C for Cancel and L for Clear, so their access keys do not
        ' collide.
        MainCancelButton = New CloudStreet.WinForms.Controls.Buttons.Button With {
            .Caption = "&Cancel",
            .DefaultTabStop = False
        }

        MainClearButton = New CloudStreet.WinForms.Controls.Buttons.Button With {
            .Caption = "C&lear",
            .DefaultTabStop = False
        }

        SearchTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "Search:"
        }
        ' The label sets only a design permission type of View. The search box below also names
        ' the Universal Full Access security group, the same group given to each visible column.
        SearchTextBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.View

        SearchTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "SearchTextBox"
        }
        SearchTextBox.ControlPermissions.SecurityGroup = "Universal Full Access"
        SearchTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.View

        ' The client, location and product ID columns are built with PermissionType.Hidden and no
        ' caption. Their names match the Main_ClientIDFilter, Main_LocationIDFilter and
        ' Main_ProductIDFilter properties.
        Grid_Columns.ClientID = New CloudStreet.WinForms.Controls.Grids.GridColumn(DAL.Silos.BondedStockSaleSummary_Search.Fields.CLIENTID, CloudStreet.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.LocationID = New CloudStreet.WinForms.Controls.Grids.GridColumn(DAL.Silos.BondedStockSaleSummary_Search.Fields.LOCATIONID, CloudStreet.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ProductID = New CloudStreet.WinForms.Controls.Grids.GridColumn(DAL.Silos.BondedStockSaleSummary_Search.Fields.PRODUCTID, CloudStreet.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' SalesOrderLineID is also hidden, and the same field name is handed to the Grid
        ' constructor below.
        Grid_Columns.SalesOrderLineID = New CloudStreet.WinForms.Controls.Grids.GridColumn(DAL.Silos.BondedStockSaleSummary_Search.Fields.SALESORDERLINEID, CloudStreet.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' SO Line and the separator column after it are both pinned left, so they stay in view
        ' while the unpinned columns scroll.
        Grid_Columns.SalesOrderLineNoText = New CloudStreet.WinForms.Controls.Grids.GridColumn(DAL.Silos.BondedStockSaleSummary_Search.Fields.SALESORDERLINENOTEXT, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "SO Line", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Left, CloudStreet.WinForms.Security.PermissionType.Change, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.PostSeparator85101 = New CloudStreet.WinForms.Controls.Grids.GridColumn("PostSeparator85101", CloudStreet.WinForms.Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.Left, CloudStreet.WinForms.Security.PermissionType.Change, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        Grid_Columns.RotationNo = New CloudStreet.WinForms.Controls.Grids.GridColumn(DAL.Silos.BondedStockSaleSummary_Search.Fields.ROTATIONNO, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "Rotation No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Change, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.PurchaseOrderLineNoText = New CloudStreet.WinForms.Controls.Grids.GridColumn(DAL.Silos.BondedStockSaleSummary_Search.Fields.PURCHASEORDERLINENOTEXT, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "PO Line", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Change, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        Grid_Columns.ProductFullName = New CloudStreet.WinForms.Controls.Grids.GridColumn(DAL.Silos.BondedStockSaleSummary_Search.Fields.PRODUCTFULLNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "Product", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Change, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Stock Qty is the only right-aligned column. Its format string groups thousands, keeps at
        ' least one integer digit and shows up to three decimals. In an English culture 1234.5
        ' displays as 1,234.5 and 0 as 0.
        Grid_Columns.CurrentStockQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(DAL.Silos.BondedStockSaleSummary_Search.Fields.CURRENTSTOCKQTY, CloudStreet.WinForms.Controls.Grids.ColumnType.Number, "Stock Qty", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Change, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", Nothing, Nothing)
        Grid_Columns.StockTypeName = New CloudStreet.WinForms.Controls.Grids.GridColumn(DAL.Silos.BondedStockSaleSummary_Search.Fields.STOCKTYPENAME, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "Stock Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Change, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Select is a button column pinned right, so it stays visible however far the grid
        ' scrolls. Its name is the literal GRID_SELECTBUTTON rather than a search field constant,
        ' and it is the only column passing True as its first Boolean argument.
        Grid_Columns.SelectButton = New CloudStreet.WinForms.Controls.Grids.GridColumn("GRID_SELECTBUTTON", CloudStreet.WinForms.Controls.Grids.ColumnType.Button, "Select", 55, Telerik.WinControls.UI.PinnedColumnPosition.Right, CloudStreet.WinForms.Security.PermissionType.View, True, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The grid is built last, after all shared columns are set. It is handed the Grid_Columns
        ' type, the sales order line ID field name, View permission and the Universal Full Access
        ' group.
        Grid = New CloudStreet.WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), DAL.Silos.BondedStockSaleSummary_Search.Fields.SALESORDERLINEID, CloudStreet.WinForms.Security.PermissionType.View, False, False, False, False, False, False, "Universal Full Access", False, Nothing, Nothing, Nothing, False, False)
    End Sub

#End Region '/ Constructors

#Region " Public Properties - Controls "

    Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    ''' <summary>
    ''' The constructor does not create HeaderPanelUserInfoLabel, so it stays Nothing until other
    ''' code assigns it. Grid_Label below works the same way.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
    Public Property MainClearButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property MainCancelButton As CloudStreet.WinForms.Controls.Buttons.Button
    ''' <summary>
    ''' HasFiltersChanged starts False, and nothing in this class changes it.
    ''' </summary>
    Public Property HasFiltersChanged As Boolean

    Public Property SearchTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property SearchTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

#End Region '/ Public Properties - Controls

#Region " Public Properties - Fields "

    ''' <summary>
    ''' RotationNo and SalesOrderLineID both start as Nothing, meaning no value has been stored yet.
    ''' </summary>
    Public Property RotationNo As String = Nothing
    Public Property SalesOrderLineID As Integer? = Nothing

    ' Filters -  All tabs
    Public Property Main_ClientIDFilter As Integer?
    Public Property Main_LocationIDFilter As Integer?
    Public Property Main_ProductIDFilter As Integer?

#End Region '/ Public Properties - Fields

#Region " Public Properties - Layout Controls "

    Public Property Grid As CloudStreet.WinForms.Controls.Grids.Grid
    Public Property Grid_Label As CloudStreet.WinForms.Controls.Labels.Label

#End Region '/ Public Properties - Layout Controls

#Region " Types "

    ''' <summary>
    ''' This structure only holds shared column properties and has no instance state.
    ''' GetType(Grid_Columns) is how the grid is pointed at the column set. Its values belong to
    ''' whichever Fields instance was constructed last.
    ''' </summary>
    Friend Structure Grid_Columns
        Public Shared Property ClientID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property LocationID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ProductID As CloudStreet.WinForms.Controls.Grids.GridColumn

        Public Shared Property SalesOrderLineID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property SalesOrderLineNoText As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property PostSeparator85101 As CloudStreet.WinForms.Controls.Grids.GridColumn

        Public Shared Property RotationNo As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property PurchaseOrderLineNoText As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ProductFullName As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property CurrentStockQty As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property StockTypeName As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property SelectButton As CloudStreet.WinForms.Controls.Grids.GridColumn
    End Structure

#End Region '/ Types

End Class '/ Fields
End Namespace
