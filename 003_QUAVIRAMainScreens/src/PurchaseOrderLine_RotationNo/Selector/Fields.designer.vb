Namespace PurchaseOrderLine_RotationNo.Selector
Public Class Fields
    Implements CloudStreet.WinForms.Interfaces.IFields

#Region "Fields"
    Private _HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label
    Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
        Get
            Return _HeaderPanelTitleLabel
        End Get
        Set(ByVal value As CloudStreet.WinForms.Controls.Labels.Label)
            _HeaderPanelTitleLabel = value
        End Set
    End Property


    Private _HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label
    Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
        Get
            Return _HeaderPanelSubTitleLabel
        End Get
        Set(ByVal value As CloudStreet.WinForms.Controls.Labels.Label)
            _HeaderPanelSubTitleLabel = value
        End Set
    End Property

    Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel

    Private _MainClearButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property MainClearButton As CloudStreet.WinForms.Controls.Buttons.Button
        Get
            Return _MainClearButton
        End Get
        Set(ByVal value As CloudStreet.WinForms.Controls.Buttons.Button)
            _MainClearButton = value
        End Set
    End Property

    Private _MainCancelButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property MainCancelButton As CloudStreet.WinForms.Controls.Buttons.Button
        Get
            Return _MainCancelButton
        End Get
        Set(ByVal value As CloudStreet.WinForms.Controls.Buttons.Button)
            _MainCancelButton = value
        End Set
    End Property

    Private _HasFiltersChanged As Boolean
    Public Property HasFiltersChanged As Boolean
        Get
            Return _HasFiltersChanged
        End Get
        Set(ByVal value As Boolean)
            _HasFiltersChanged = value
        End Set
    End Property

    Private _SearchTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property SearchTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Get
            Return _SearchTextBox_Label
        End Get
        Set(ByVal value As CloudStreet.WinForms.Controls.Labels.Label)
            _SearchTextBox_Label = value
        End Set
    End Property


    Private _SearchTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property SearchTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Get
            Return _SearchTextBox
        End Get
        Set(ByVal value As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox)
            _SearchTextBox = value
        End Set
    End Property

    Public Property PurchaseOrderLineID As Integer? = Nothing

    Public Property RotationNo As String = Nothing


    Public Property Main_LocationIDFilter As Integer?
    Public Property Main_ProductIDFilter As Integer?


    Private _Grid As CloudStreet.WinForms.Controls.Grids.Grid
    Public Property Grid As CloudStreet.WinForms.Controls.Grids.Grid
        Get
            Return _Grid
        End Get
        Set(value As CloudStreet.WinForms.Controls.Grids.Grid)
            _Grid = value
        End Set
    End Property


    Private _Grid_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property Grid_Label As CloudStreet.WinForms.Controls.Labels.Label
        Get
            Return _Grid_Label
        End Get
        Set(ByVal value As CloudStreet.WinForms.Controls.Labels.Label)
            _Grid_Label = value
        End Set
    End Property


#End Region

    Public Sub New(configuration As Configuration)

        Me.HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label
        Me.HeaderPanelTitleLabel.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False)
        Me.HeaderPanelTitleLabel.ForeColor = Color.White
        Me.HeaderPanelTitleLabel.Caption = "Select Rotation No"


        Me.HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label
        Me.HeaderPanelSubTitleLabel.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12, False, False)
        Me.HeaderPanelSubTitleLabel.ForeColor = Color.Yellow

        Me.MainCancelButton = New CloudStreet.WinForms.Controls.Buttons.Button
        Me.MainCancelButton.Caption = "&Cancel"
        Me.MainCancelButton.DefaultTabStop = False
        Me.MainClearButton = New CloudStreet.WinForms.Controls.Buttons.Button
        Me.MainClearButton.Caption = "C&lear"
        Me.MainClearButton.DefaultTabStop = False
        Me.SearchTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label
        Me.SearchTextBox_Label.Caption = "Search:"

        Me.SearchTextBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Editor

        Me.SearchTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Me.SearchTextBox.Name = "SearchTextBox"

        Me.SearchTextBox.ControlPermissions.SecurityGroup = "Universal Full Access"

        Me.SearchTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Editor

        Grid_Columns.LocationID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockPurchaseSummary_Search.Fields.LOCATIONID, CloudStreet.WinForms.Controls.Grids.ColumnType.Quantity, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.DataEditor, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ProductID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockPurchaseSummary_Search.Fields.PRODUCTID, CloudStreet.WinForms.Controls.Grids.ColumnType.Quantity, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.DataEditor, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.PurchaseOrderLineID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockPurchaseSummary_Search.Fields.PURCHASEORDERLINEID, CloudStreet.WinForms.Controls.Grids.ColumnType.Quantity, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.DataEditor, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.RotationNo = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockPurchaseSummary_Search.Fields.ROTATIONNO, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "Rotation No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Left, CloudStreet.WinForms.Security.PermissionType.DataViewer, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.PostSeparator85043 = New CloudStreet.WinForms.Controls.Grids.GridColumn("PostSeparator85043", CloudStreet.WinForms.Controls.Grids.ColumnType.PostSeparator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.Left, CloudStreet.WinForms.Security.PermissionType.DataViewer, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.PurchaseOrderLineNoText = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockPurchaseSummary_Search.Fields.PURCHASEORDERLINENOTEXT, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "PO Line No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.DataViewer, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ProductFullName = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockPurchaseSummary_Search.Fields.PRODUCTFULLNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "Product", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.DataViewer, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.CurrentStockQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockPurchaseSummary_Search.Fields.CURRENTSTOCKQTY, CloudStreet.WinForms.Controls.Grids.ColumnType.Quantity, "Stock" & vbCrLf & "Qty", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.DataViewer, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", Nothing, Nothing)
        Grid_Columns.DutyUnpaidQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockPurchaseSummary_Search.Fields.DUTYUNPAIDQTY, CloudStreet.WinForms.Controls.Grids.ColumnType.Quantity, "Duty Unpaid" & vbCrLf & "Qty", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.DataViewer, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", Nothing, Nothing)
        Grid_Columns.StockTypeName = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockPurchaseSummary_Search.Fields.STOCKTYPENAME, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "Stock Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.DataViewer, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.SelectButton = New CloudStreet.WinForms.Controls.Grids.GridColumn("GRID_SELECTBUTTON", CloudStreet.WinForms.Controls.Grids.ColumnType.Button, "Select", 55, Telerik.WinControls.UI.PinnedColumnPosition.Right, CloudStreet.WinForms.Security.PermissionType.Editor, True, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        Me.Grid = New CloudStreet.WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), QUAVIRA.Common.DAL.Silos.BondedStockPurchaseSummary_Search.Fields.PURCHASEORDERLINEID, CloudStreet.WinForms.Security.PermissionType.Editor, False, False, False, False, False, False, "Universal Full Access", False, Nothing, Nothing, Nothing, False, False)

    End Sub

#Region "Columns"


    Friend Structure Grid_Columns
        Public Shared Property LocationID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ProductID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property PurchaseOrderLineID As CloudStreet.WinForms.Controls.Grids.GridColumn

        Public Shared Property RotationNo As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property PostSeparator85043 As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property PurchaseOrderLineNoText As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ProductFullName As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property CurrentStockQty As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property DutyUnpaidQty As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property StockTypeName As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property SelectButton As CloudStreet.WinForms.Controls.Grids.GridColumn
    End Structure
#End Region

End Class
End Namespace
