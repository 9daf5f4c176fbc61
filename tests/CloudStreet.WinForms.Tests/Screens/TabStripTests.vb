Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Layout.Views
Imports CloudStreet.WinForms.Security

''' <summary>Which tab a strip ends on, and when it tells the screen.</summary>
Public Class TabStripTests

  <Fact>
  Public Sub SelectNextSkipsTabsThatCannotBeChosenAndRaisesTabChanged()
    Dim main As New Tab With {.Name = "Main", .Caption = "Main Details"}
    Dim orders As New Tab With {.Name = "Orders"}
    Dim report As New Tab With {.Name = "Report"}
    Dim tabs As New TabStrip(New List(Of Tab) From {main, orders, report}, "Main")
    Dim changes = 0
    AddHandler tabs.TabChanged, Sub(s, e) changes += 1

    orders.ControlPermissions.ModalPermissionType = PermissionType.Disabled
    orders.ControlPermissions.ApplyPermissionType()
    tabs.SelectNext()
    Assert.Equal("Report", tabs.SelectedTab)
    tabs.SelectNext()
    Assert.Equal("Main", tabs.SelectedTab)
    Assert.Equal(2, changes)
    Assert.False(tabs.IsTabEnabled("Orders"))
  End Sub

  <Fact>
  Public Sub TheProgramsSelectionShowsThatTabsPanelWithoutRaisingTabChanged()
    Dim grid As New Tab With {.Name = "Grid"}
    Dim contact As New Tab With {.Name = "Contact"}
    Dim tabs As New TabStrip(New List(Of Tab) From {grid, contact}, "Grid")
    AddHandler tabs.TabChanged, Sub(s, e) Assert.Fail("TabChanged")
    Dim gridPanel As New Panel(New List(Of ViewSection))
    Dim contactPanel As New Panel(New List(Of ViewSection))
    tabs.AddTabToTabDock("Grid", gridPanel)
    tabs.AddTabToTabDock("Contact", contactPanel)

    Using form As New System.Windows.Forms.Form()
      form.Controls.Add(tabs.TabDock)
      form.Show()
      tabs.SelectTab("Contact")
      Assert.Equal("Contact", tabs.SelectedTab)
      Assert.False(gridPanel.Visible)
      Assert.True(contactPanel.Visible)
    End Using
    tabs.SelectDefaultTab(False)
    Assert.Equal("Grid", tabs.SelectedTab)
  End Sub

  <Fact>
  Public Sub ADirtyScreensOtherTabsCannotBeChosenUntilItIsCleanAgain()
    ' WooCommerce Import sets View on its other tabs while dirty and Edit once clean; Client Details
    ' sets ViewOnly on an anonymous client's Main tab, which stays a tab to view.
    Dim main As New Tab With {.Name = "Main"}
    Dim eventLog As New Tab With {.Name = "EventLog_WooCommerce"}
    Dim tabs As New TabStrip(New List(Of Tab) From {main, eventLog}, "Main")
    main.ControlPermissions.StatePermissionType = PermissionType.ViewOnly
    eventLog.ControlPermissions.ModalPermissionType = PermissionType.View
    Assert.False(tabs.IsTabEnabled("EventLog_WooCommerce"))
    tabs.SelectNext()
    Assert.Equal("Main", tabs.SelectedTab)
    eventLog.ControlPermissions.ModalPermissionType = PermissionType.Edit
    Assert.True(tabs.IsTabEnabled("EventLog_WooCommerce"))
    Assert.True(tabs.IsTabEnabled("Main"))
  End Sub

End Class
