Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Security
Imports Telerik.WinControls.UI

''' <summary>
''' A data column designed as a status icon without a caption is not shown, as no other captionless data column is
''' (DP Broking Client Prices showed its client and product names again in two blank columns); the error button is.
''' </summary>
Public Class CaptionlessIconColumnTests

  Friend Structure Grid_Columns
    Public Shared Property COLUMN_ERRORBUTTON As GridColumn
    Public Shared Property SellingClientName As GridColumn
    Public Shared Property ItemPrice As GridColumn
  End Structure

  <Fact>
  Public Sub AStatusIconColumnWithoutACaptionIsNotShown()
    Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.VisibilityStatusIcon, Nothing, 21, PinnedColumnPosition.Left)
    Grid_Columns.SellingClientName = New GridColumn("SELLINGCLIENTNAME", ColumnType.VisibilityStatusIcon, Nothing, Nothing, PinnedColumnPosition.None)
    Grid_Columns.ItemPrice = New GridColumn("ITEMPRICE", ColumnType.Double, "Price", 90, PinnedColumnPosition.None, PermissionType.Full)
    Dim data As New DataTable()
    data.Columns.Add("SELLINGCLIENTNAME", GetType(String))
    data.Columns.Add("ITEMPRICE", GetType(Decimal))
    data.Rows.Add("Client", 20D)
    Dim grid As New Grid("Grid", GetType(Grid_Columns), "ITEMPRICE", PermissionType.Full, False, False, False, False, False, False, Nothing, False, Nothing, Nothing, Nothing, False, False)
    grid.Initialise()
    grid.RefreshGrid(data, Nothing)

    Assert.False(grid.View.Columns("SELLINGCLIENTNAME").Visible)
    Assert.True(grid.View.Columns("COLUMN_ERRORBUTTON").Visible)
    Assert.True(grid.View.Columns("ITEMPRICE").Visible)
  End Sub

End Class
