Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports Telerik.WinControls.UI

''' <summary>
''' What a design permission and a permission name come to on the screens' grid columns and buttons, for a user
''' with full rights and one with a read-only grant (never while PermissionTests signs in its own user).
''' </summary>
<Collection("Signed-in user")>
Public Class PermissionLevelTests

  Friend Structure Grid_Columns
    Public Shared Property COLUMN_ERRORBUTTON As GridColumn
    Public Shared Property ItemCost As GridColumn
    Public Shared Property ReturnButton As GridColumn
  End Structure

  Private Shared Function Grants(group As String, permissionTypeId As Integer) As SecurityContext
    Dim table As New DataTable()
    table.Columns.Add("SECURITYGROUPNAME", GetType(String))
    table.Columns.Add("PERMISSIONTYPEID", GetType(Integer))
    table.Rows.Add(group, permissionTypeId)
    Return New SecurityContext(table)
  End Function

  Private Shared Function Column(design As PermissionType, Optional group As String = "Stock") As ControlPermissions
    Return New GridColumn("C", ColumnType.Numeric, "C", Nothing, PinnedColumnPosition.None, design, False, False, False, False,
                          Nothing, Nothing, Nothing, group).ControlPermissions
  End Function

  <Fact>
  Public Sub EachDesignAndNameShowsAsTheScreensUseIt()
    Try
      WFSV.CurrentUser = New DBUser With {.SecurityContext = Grants("Stock", 1)}
      ' Columns and buttons designed hidden in a group (Delivery Method, Supplier Invoices, Discontinue Stock,
      ' Bonded Stock Overview, Client Invoice Summary) and a Select box designed RequiredReadOnly are for use.
      For Each designed In {PermissionType.Hidden, PermissionType.DenyAccess, PermissionType.Hidden_not_Chameleon,
                          PermissionType.Transactional_No_Access, PermissionType.Universal_No_Access,
                          PermissionType.RemovedFromDesign, PermissionType.RequiredReadOnly}
        Assert.Equal(PermissionType.Enabled, Grid.PermissionOf(Column(designed)))
      Next
      ' Bonded Pick List: Item Qty designed Disabled is what its state makes it.
      Dim itemQty = Column(PermissionType.Disabled)
      itemQty.StatePermissionType = PermissionType.Enabled
      Assert.Equal(PermissionType.Enabled, Grid.PermissionOf(itemQty))
      itemQty.StatePermissionType = PermissionType.View
      Assert.Equal(PermissionType.ReadOnly, Grid.PermissionOf(itemQty))
      ' Add Supplier's address boxes and Discontinue Stock's names stay read-only whatever the grant.
      Assert.Equal(PermissionType.ReadOnly, Grid.PermissionOf(Column(PermissionType.ReadOnlyEx)))
      Assert.Equal(PermissionType.Disabled, Grid.PermissionOf(Column(PermissionType.Visible___Disabled)))
      ' The error button has no group: the data binders switch it between Hidden (or None) and ReadOnly.
      Dim errorButton = Column(PermissionType.None, Nothing)
      Assert.Equal(PermissionType.Hidden, Grid.PermissionOf(errorButton))
      errorButton.DesignPermissionType = PermissionType.ReadOnly
      Assert.Equal(PermissionType.ReadOnly, Grid.PermissionOf(errorButton))

      ' Save held back by EditOnly (Sales Order Credit Line) or RW (Import Prices, busy) cannot be used; R can.
      Dim save As New Controls.Buttons.Button With {.IsDataAction = True}
      For Each name In {PermissionType.EditOnly, PermissionType.RW, PermissionType.R}
        save.ControlPermissions.ModalPermissionType = name
        save.ControlPermissions.ApplyPermissionType()
        Assert.Equal(name = PermissionType.R, save.Enabled)
      Next

      ' A grid set Read (DP Broking Client Prices, Return Stock) keeps its cells and its data-action Return button.
      Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden)
      Grid_Columns.ItemCost = New GridColumn("ITEMCOST", ColumnType.Numeric, "Item Cost", 90, PinnedColumnPosition.None, PermissionType.Hidden,
                                             False, False, False, True, Nothing, Nothing, Nothing, "Stock")
      Grid_Columns.ReturnButton = New GridColumn("RETURNBUTTON", ColumnType.Button, "Return", 60, PinnedColumnPosition.Right, PermissionType.Enabled,
                                                 False, True, False, False, Nothing, Nothing, Nothing, "Stock")
      Dim data As New DataTable()
      data.Columns.Add("ITEMCOST", GetType(Decimal))
      data.Rows.Add(2.5D)
      Dim costGrid As New Grid("Grid", GetType(Grid_Columns), "ITEMCOST", PermissionType.Hidden, False, False, False, False, False, False, "Stock")
      costGrid.RefreshGrid(data)
      costGrid.ControlPermissions.RuntimePermissionType = PermissionType.Read
      costGrid.ApplyPermissionType()
      Assert.False(costGrid.View.Columns("COLUMN_ERRORBUTTON").Visible)
      Assert.True(costGrid.View.Columns("ITEMCOST").Visible)
      Assert.False(costGrid.View.Columns("ITEMCOST").ReadOnly)
      Assert.True(costGrid.IsClickable(Grid_Columns.ReturnButton.ControlPermissions, True, Nothing, costGrid.CurrentRow()))

      ' A read-only grant hides what is designed hidden and leaves the rest read-only.
      WFSV.CurrentUser = New DBUser With {.SecurityContext = Grants("Stock", 2)}
      Assert.Equal(PermissionType.Hidden, Grid.PermissionOf(Column(PermissionType.Transactional_No_Access)))
      Assert.Equal(PermissionType.ReadOnly, Grid.PermissionOf(Column(PermissionType.Enabled)))
    Finally
      WFSV.CurrentUser = Nothing
    End Try
  End Sub

  <Fact>
  Public Sub ABoxDesignedFilterableIsReadOnlyForAFullGrantAndShowsItsReadOnlyBackColour()
    Try
      ' Duty paid line's Current Stock: shown read-only, in the traffic light colour its screen sets.
      WFSV.CurrentUser = New DBUser With {.SecurityContext = Grants("Sales", 1)}
      Dim stock As New Controls.TextBoxes.MaskedNumericTextBox(Of Integer)()
      stock.ControlPermissions.SecurityGroup = "Sales"
      stock.ControlPermissions.DesignPermissionType = PermissionType.Filterable
      stock.ReadOnlyBackColor = Color.Red
      stock.ControlPermissions.ApplyPermissionType()
      Dim box = stock.Controls.OfType(Of System.Windows.Forms.TextBox)().Single()
      Assert.True(box.ReadOnly)
      Assert.Equal(Color.Red, box.BackColor)
    Finally
      WFSV.CurrentUser = Nothing
    End Try
  End Sub

End Class
