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
  Public Sub AGuardComparesTheNameTheScreenSetWhileTheControlShowsItsLevel()
    ' The grid lists (Colour, Title ...): Save is Mandatory while the grid is not valid, Enabled while it is,
    ' and GridSaveButton_Click returns unless the button is Enabled.
    Dim button As New System.Windows.Forms.Button()
    Dim save As New ControlPermissions(button)
    save.ModalPermissionType = PermissionType.Mandatory
    Assert.True(save.CurrentPermissionType <> PermissionType.Enabled)
    Assert.True(save.CurrentPermissionType = PermissionType.Mandatory)
    Assert.True(button.Enabled)
    save.ModalPermissionType = PermissionType.Enabled
    Assert.True(save.CurrentPermissionType = PermissionType.Enabled)
    ' A spelling the screen never set on the control goes by the level (Sales Order sets Enabled, asks Allowed).
    Assert.True(save.CurrentPermissionType = PermissionType.Allowed)

    ' The duty paid line: Allow while valid, Prompt while not; its Save returns unless Allow.
    Dim dutyPaid As New ControlPermissions() With {.ModalPermissionType = PermissionType.Allow}
    dutyPaid.ModalPermissionType = PermissionType.Prompt
    Assert.True(dutyPaid.CurrentPermissionType <> PermissionType.Allow)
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
