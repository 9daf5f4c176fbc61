Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings

''' <summary>Which permission wins: the most limiting layer that is set, with the user's grant for the control's group resolved through its design permission.</summary>
<Collection("Signed-in user")>
Public Class PermissionTests

  Private Shared Function Grants(ParamArray groups() As Object) As SecurityContext
    Dim table As New DataTable()
    table.Columns.Add("SECURITYGROUPNAME", GetType(String))
    table.Columns.Add("PERMISSIONTYPEID", GetType(Integer))
    For i = 0 To groups.Length - 1 Step 2
      table.Rows.Add(groups(i), groups(i + 1))
    Next
    Return New SecurityContext(table)
  End Function

  <Fact>
  Public Sub TheMostLimitingLayerWinsAndUnsetLayersLimitNothing()
    Dim permissions As New ControlPermissions()
    Assert.Equal(PermissionType.Enabled, permissions.CurrentPermissionType)

    permissions.DesignPermissionType = PermissionType.Full
    permissions.ModalPermissionType = PermissionType.ReadOnly
    permissions.StatePermissionType = PermissionType.Disabled
    Assert.Equal(PermissionType.Disabled, permissions.CurrentPermissionType)

    permissions.DependencyPermissionType = PermissionType.Hidden
    Assert.Equal(PermissionType.Hidden, permissions.CurrentPermissionType)

    permissions.ResetState()
    Assert.Equal(PermissionType.ReadOnly, permissions.CurrentPermissionType)
    Assert.True(permissions.IsModal)
  End Sub

  <Fact>
  Public Sub TheUsersGrantLimitsTheControlAndAGroupNotGrantedHidesIt()
    Try
      WFSV.CurrentUser = New DBUser With {.SecurityContext = Grants("Sales", 2, "Clients", 1, "Stock", 3)}
      Dim sales As New ControlPermissions() With {.SecurityGroup = "Sales", .DesignPermissionType = PermissionType.Enabled}
      Dim salesHidden As New ControlPermissions() With {.SecurityGroup = "Sales", .DesignPermissionType = PermissionType.Hidden}
      Dim clientsHidden As New ControlPermissions() With {.SecurityGroup = "Clients", .DesignPermissionType = PermissionType.Hidden}
      Dim clients As New ControlPermissions() With {.SecurityGroup = "Clients", .SuperFilterLockPermissionType = PermissionType.ReadOnly}
      Dim stock As New ControlPermissions() With {.SecurityGroup = "Stock"}
      Dim other As New ControlPermissions() With {.SecurityGroup = "Purchasing"}

      Assert.Equal(PermissionType.ReadOnly, sales.CurrentPermissionType)
      Assert.Equal(PermissionType.Hidden, salesHidden.CurrentPermissionType)
      Assert.Equal(PermissionType.Enabled, clientsHidden.CurrentPermissionType)
      Assert.Equal(PermissionType.ReadOnly, clients.CurrentPermissionType)
      Assert.Equal(PermissionType.Hidden, stock.CurrentPermissionType)
      Assert.Equal(PermissionType.Hidden, other.CurrentPermissionType)
      Assert.Equal(PermissionType.None, WFSV.CurrentUser.SecurityContext.GetPermissionType("Purchasing", False))
    Finally
      WFSV.CurrentUser = Nothing
    End Try
  End Sub

  <Fact>
  Public Sub ASaveGuardComparesTheNameTheScreenSetWhileTheButtonShowsItsLevel()
    ' A Save set Editable shows usable, and a Click that returns unless Enabled stops; set Enabled, the Click goes on.
    Dim save As New CloudStreet.WinForms.Controls.Buttons.Button()
    save.ControlPermissions.ModalPermissionType = PermissionType.Editable
    Assert.True(save.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled)
    Assert.True(save.Enabled)
    save.ControlPermissions.ModalPermissionType = PermissionType.Enabled
    Assert.True(save.ControlPermissions.CurrentPermissionType = PermissionType.Enabled)
    ' The level's own name leaves the level to decide (Sales Order sets Enabled and asks Allowed), and a more
    ' limiting layer wins whatever the name.
    Assert.True(save.ControlPermissions.CurrentPermissionType = PermissionType.Allowed)
    save.ControlPermissions.StatePermissionType = PermissionType.View
    Assert.True(save.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled)

    ' A Save set Prompt, another name of the same level, stops a Click that asks Allow.
    Dim dutyPaid As New CloudStreet.WinForms.Controls.Buttons.Button()
    dutyPaid.ControlPermissions.ModalPermissionType = PermissionType.Prompt
    Assert.True(dutyPaid.ControlPermissions.CurrentPermissionType <> PermissionType.Allow)

    ' A grid list (Colour, Title ...) skips its rows' check only for a Mandatory grid; its grid is Enabled.
    Dim grid As New CloudStreet.WinForms.Controls.Grids.Grid("Grid", Nothing, "ID")
    grid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled
    Assert.True(grid.ControlPermissions.CurrentPermissionType <> PermissionType.Mandatory)
  End Sub

  <Fact>
  Public Sub ANotValidNameLeavesTheButtonUnusable()
    ' Stock Locations sets Save Ignored while a row is not valid and Run while all are; Total Stock sets Filter
    ' Selectable without a filter; WooCommerce Import sets Filter Dependency while its filters are not valid.
    Dim button As New CloudStreet.WinForms.Controls.Buttons.Button()
    For Each name In {PermissionType.Ignored, PermissionType.Selectable, PermissionType.Dependency}
      button.ControlPermissions.ModalPermissionType = name
      Assert.False(button.Enabled)
      Assert.True(button.ControlPermissions.CurrentPermissionType <> PermissionType.Run)
    Next
    button.ControlPermissions.ModalPermissionType = PermissionType.Run
    Assert.True(button.Enabled)
    Assert.True(button.ControlPermissions.CurrentPermissionType = PermissionType.Run)
  End Sub

  <Fact>
  Public Sub TheNameADirtyScreenSetsLeavesTheMenusUnusable()
    ' While dirty, Client Receipt Balance sets AlwaysEnabled, Supplier Invoice Balance Partial, Producers
    ' AllowedIfModalButtonOrNoModal and Stock Targets DataMode on the menus, other windows and edit buttons.
    Dim menu As New CloudStreet.WinForms.Menu.TopMenu()
    For Each name In {PermissionType.AlwaysEnabled, PermissionType.Partial, PermissionType.AllowedIfModalButtonOrNoModal, PermissionType.DataMode}
      menu.ControlPermissions.ModalPermissionType = name
      Assert.False(menu.Enabled)
      Assert.True(menu.ControlPermissions.IsModal)
    Next
    menu.ControlPermissions.ModalPermissionType = PermissionType.Enabled
    Assert.True(menu.Enabled)
  End Sub

  <Fact>
  Public Sub ApplyPushesTheCurrentPermissionOntoTheControl()
    Dim box As New System.Windows.Forms.TextBox()
    Dim permissions As New ControlPermissions(box) With {.RuntimePermissionType = PermissionType.Disabled}
    permissions.ApplyPermissionType()
    Assert.False(box.Enabled)
    permissions.RuntimePermissionType = PermissionType.Edit
    permissions.ApplyPermissionType()
    Assert.True(box.Enabled)
  End Sub

End Class
