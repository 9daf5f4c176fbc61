Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings

''' <summary>
''' A grid's design permission given by its data binder once the grid is built applies as it is (Product Selection,
''' Client, Supplier and Stocktake details hide a new record's grid and show it once saved), while the design it
''' was built with is resolved through the grant (Bonded Stock Overview's grid built Universal_No_Access shows).
''' </summary>
<Collection("Signed-in user")>
Public Class GridDesignFromDataTests

  <Fact>
  Public Sub ABindersDesignAppliesAsItIsTheBuiltOneThroughTheGrant()
    Dim table As New DataTable()
    table.Columns.Add("SECURITYGROUPNAME", GetType(String))
    table.Columns.Add("PERMISSIONTYPEID", GetType(Integer))
    table.Rows.Add("Product Selection", 1)
    Try
      WFSV.CurrentUser = New DBUser With {.SecurityContext = New SecurityContext(table)}
      Dim overview As New Grid("Grid", Nothing, "ID", PermissionType.Universal_No_Access, securityGroup:="Product Selection")
      overview.Initialise()
      Assert.Equal(PermissionType.Enabled, overview.ControlPermissions.CurrentPermissionType)

      Dim items As New Grid("Grid", Nothing, "PRODUCTID", PermissionType.AllowAccess, securityGroup:="Product Selection")
      items.Initialise()
      items.ControlPermissions.DesignPermissionType = PermissionType.Invisible
      Assert.Equal(PermissionType.Hidden, items.ControlPermissions.CurrentPermissionType)
      items.ControlPermissions.DesignPermissionType = PermissionType.Editable
      Assert.Equal(PermissionType.Enabled, items.ControlPermissions.CurrentPermissionType)
    Finally
      WFSV.CurrentUser = Nothing
    End Try
  End Sub

End Class
