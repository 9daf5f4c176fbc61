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
  Public Sub TheProgramsSelectionRaisesTabChangedAsAClickDoesButNotWhileTheScreenRefreshes()
    ' Sales Order Details' F3 selects the Sales Lines tab; its TabChanged handler loads the lines.
    Dim main As New Tab With {.Name = "Main"}
    Dim lines As New Tab With {.Name = "SalesOrderLine"}
    Dim tabs As New TabStrip(New List(Of Tab) From {main, lines}, "Main")
    Dim changes = 0
    AddHandler tabs.TabChanged, Sub(s, e) changes += 1
    Dim linesPanel As New Panel(New List(Of ViewSection))
    tabs.AddTabToTabDock("SalesOrderLine", linesPanel)

    Using form As New System.Windows.Forms.Form()
      form.Controls.Add(tabs.TabDock)
      form.Show()
      tabs.SelectTab("SalesOrderLine")
      Assert.Equal(1, changes)
      Assert.True(linesPanel.Visible)
      tabs.SuspendDrawing()
      tabs.SelectDefaultTab(False)
      tabs.ResumeDrawing()
    End Using
    Assert.Equal("Main", tabs.SelectedTab)
    Assert.Equal(1, changes)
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
