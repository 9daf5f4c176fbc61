Namespace Product.Selector
Public Class Fields
  Implements CloudStreet.WinForms.Interfaces.IFields
#Region " Public Properties "
#Region " CONTROLS "
  Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
  Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
  Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel

  Public Property MainClearButton As CloudStreet.WinForms.Controls.Buttons.Button
  Public Property MainCancelButton As CloudStreet.WinForms.Controls.Buttons.Button

  Public Property HasFiltersChanged As Boolean

  Public Property SearchTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
  Public Property SearchTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

#End Region
#Region " FIELDS "

  Public Property ProductFullName As String = Nothing
  Public Property ProductID As System.Nullable(Of Integer) = Nothing

#End Region
#Region " Filter Fields "

  Public Property Main_IsActiveFilter As Boolean
  Public Property Main_ProducerIDFilter As System.Nullable(Of Integer)
  Public Property Main_ColourIDFilter As System.Nullable(Of Integer)
  Public Property Main_ProductCategoryIDFilter As System.Nullable(Of Integer)
  Public Property Main_ProductSubCategoryIDFilter As System.Nullable(Of Integer)
  Public Property Main_ProductTypeIDFilter As System.Nullable(Of Integer)
  Public Property Main_RegionIDFilter As System.Nullable(Of Integer)
  Public Property Main_VintageFilter As System.Nullable(Of Integer)
  Public Property Main_IsBiodynamicFilter As Boolean
  Public Property Main_IsFineWineFilter As Boolean
  Public Property Main_IsOrganicFilter As Boolean
  Public Property Main_IsSparklingFilter As Boolean
  Public Property Main_IsWWBottlingFilter As Boolean
  Public Property Main_ProductTagIDFilter As System.Nullable(Of Integer)
  Public Property Main_ProductVarietyIDFilter As System.Nullable(Of Integer)
  Public Property Main_IsVegetarianFilter As Boolean
  Public Property Main_IsVeganFilter As Boolean
  Public Property Main_IsAgencyFilter As Boolean
  Public Property Main_IsVindiesFilter As Boolean

#End Region
#End Region
#Region " Grid "

  Friend Structure Grid_Columns
    Public Shared Property ColourID As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property IsActive As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property IsAgency As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property IsBiodynamic As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property IsFineWine As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property IsOrganic As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property IsSparkling As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property IsVegan As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property IsVegetarian As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property IsVindies As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property ProducerID As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property ProductCategoryID As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property ProductFullName As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property ProductID As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property ProductSubCategoryID As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property ProductTagID As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property ProductTypeID As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property ProductVarietyID As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property RegionID As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property ProducerName As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property PostSeparator5204 As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property ProductName As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property ProductNoText As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property Vintage As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property ProductVolume As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property ProductStrength As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property RegionName As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property SelectButton As CloudStreet.WinForms.Controls.Grids.GridColumn
  End Structure

  Public Property Grid As CloudStreet.WinForms.Controls.Grids.Grid
  Public Property Grid_Label As CloudStreet.WinForms.Controls.Labels.Label
#End Region
  Public Sub New(ByVal configuration As Configuration)
    Me.HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label
    Me.HeaderPanelTitleLabel.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False)
    Me.HeaderPanelTitleLabel.ForeColor = System.Drawing.Color.White
    Me.HeaderPanelTitleLabel.Caption = "Select Product"

    Me.HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label
    Me.HeaderPanelSubTitleLabel.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12, False, False)
    Me.HeaderPanelSubTitleLabel.ForeColor = System.Drawing.Color.Yellow

    Me.MainCancelButton = New CloudStreet.WinForms.Controls.Buttons.Button
    Me.MainCancelButton.Caption = "&Cancel"
    Me.MainCancelButton.DefaultTabStop = False

    Me.MainClearButton = New CloudStreet.WinForms.Controls.Buttons.Button
    Me.MainClearButton.Caption = "C&lear"
    Me.MainClearButton.DefaultTabStop = False

#Region " Instantiate Controls "

    Me.SearchTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label
    Me.SearchTextBox_Label.Caption = "Search:"

    Me.SearchTextBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

    Me.SearchTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Me.SearchTextBox.Name = "SearchTextBox"

    Me.SearchTextBox.ControlPermissions.SecurityGroup = "Universal Full Access"
    Me.SearchTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

#End Region

#Region " Instantiate Grid "

    Fields.Grid_Columns.ColourID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Product_Search.Fields.COLOURID, CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, Global.System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Fields.Grid_Columns.IsActive = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Product_Search.Fields.ISACTIVE, CloudStreet.WinForms.Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, Global.System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Fields.Grid_Columns.IsAgency = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Product_Search.Fields.ISAGENCY, CloudStreet.WinForms.Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, Global.System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Fields.Grid_Columns.IsBiodynamic = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Product_Search.Fields.ISBIODYNAMIC, CloudStreet.WinForms.Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, Global.System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Fields.Grid_Columns.IsFineWine = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Product_Search.Fields.ISFINEWINE, CloudStreet.WinForms.Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, Global.System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Fields.Grid_Columns.IsOrganic = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Product_Search.Fields.ISORGANIC, CloudStreet.WinForms.Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, Global.System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Fields.Grid_Columns.IsSparkling = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Product_Search.Fields.ISSPARKLING, CloudStreet.WinForms.Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, Global.System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Fields.Grid_Columns.IsVegan = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Product_Search.Fields.ISVEGAN, CloudStreet.WinForms.Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, Global.System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Fields.Grid_Columns.IsVegetarian = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Product_Search.Fields.ISVEGETARIAN, CloudStreet.WinForms.Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, Global.System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Fields.Grid_Columns.IsVindies = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Product_Search.Fields.ISVINDIES, CloudStreet.WinForms.Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, Global.System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Fields.Grid_Columns.ProducerID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Product_Search.Fields.PRODUCERID, CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, Global.System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Fields.Grid_Columns.ProductCategoryID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Product_Search.Fields.PRODUCTCATEGORYID, CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, Global.System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Fields.Grid_Columns.ProductFullName = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Product_Search.Fields.PRODUCTFULLNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, Global.System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Fields.Grid_Columns.ProductID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Product_Search.Fields.PRODUCTID, CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, Global.System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Fields.Grid_Columns.ProductSubCategoryID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Product_Search.Fields.PRODUCTSUBCATEGORYID, CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, Global.System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Fields.Grid_Columns.ProductTagID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Product_Search.Fields.PRODUCTTAGID, CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, Global.System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Fields.Grid_Columns.ProductTypeID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Product_Search.Fields.PRODUCTTYPEID, CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, Global.System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Fields.Grid_Columns.ProductVarietyID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Product_Search.Fields.PRODUCTVARIETYID, CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, Global.System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Fields.Grid_Columns.RegionID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Product_Search.Fields.REGIONID, CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, Global.System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Fields.Grid_Columns.ProducerName = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Product_Search.Fields.PRODUCERNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "Producer", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Left, CloudStreet.WinForms.Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, Global.System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Fields.Grid_Columns.PostSeparator5204 = New CloudStreet.WinForms.Controls.Grids.GridColumn("PostSeparator5204", CloudStreet.WinForms.Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.Left, CloudStreet.WinForms.Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, Global.System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Fields.Grid_Columns.ProductName = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Product_Search.Fields.PRODUCTNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "Product Name", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, Global.System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Fields.Grid_Columns.ProductNoText = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Product_Search.Fields.PRODUCTNOTEXT, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "Product No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, Global.System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Fields.Grid_Columns.Vintage = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Product_Search.Fields.VINTAGE, CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric, "Vintage", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, Global.System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#################", Nothing, Nothing)
    Fields.Grid_Columns.ProductVolume = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Product_Search.Fields.PRODUCTVOLUME, CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric, "Volume", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, Global.System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", Nothing, Nothing)
    Fields.Grid_Columns.ProductStrength = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Product_Search.Fields.PRODUCTSTRENGTH, CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric, "Strength" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(%)", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, Global.System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "p2", Nothing, Nothing)
    Fields.Grid_Columns.RegionName = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Product_Search.Fields.REGIONNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "Region", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, Global.System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Fields.Grid_Columns.SelectButton = New CloudStreet.WinForms.Controls.Grids.GridColumn("GRID_SELECTBUTTON", CloudStreet.WinForms.Controls.Grids.ColumnType.Button, "Select", 55, Telerik.WinControls.UI.PinnedColumnPosition.Right, CloudStreet.WinForms.Security.PermissionType.ReadOnly, True, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, Global.System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    Me.Grid = New CloudStreet.WinForms.Controls.Grids.Grid("Grid", GetType(Fields.Grid_Columns), QUAVIRA.Common.DAL.Silos.Product_Search.Fields.PRODUCTID, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, True, False, "Universal Full Access", False, Nothing, Nothing, Nothing, False, False)
#End Region
  End Sub

End Class
End Namespace
