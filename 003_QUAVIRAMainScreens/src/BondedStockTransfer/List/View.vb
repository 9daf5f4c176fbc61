Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views
Imports CloudStreet.WinForms.Controls.Separators

Namespace BondedStockTransfer.List
  ''' <summary>
  ''' Builds the list screen layout from the controls in Configuration.Fields. Configuration calls
  ''' Initialise to pick the starting tab and CreateScreen through GetScreenView.
  ''' </summary>
  Public Class View

    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

    Public Sub Initialise()
      ' Runs after SelectDefaultTab in Configuration.Initialise, so Grid is the tab selected at
      ' start.
      _cfg.Fields.Tabs.SelectTab("Grid")
    End Sub

    ''' <summary>
    ''' Builds two sections: a fixed 118-pixel header, and a body with the expanded filter column,
    ''' the collapsed filter column and the content column side by side. Header rows of 32 + 32 + 29
    ''' plus 10 + 10 padding give 113 pixels, which fits within 118.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel
      Dim sections As New List(Of ViewSection) From {New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118}}
      Dim header As New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)}
      sections(0).AddViewColumn(header)
      header.AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel}, New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300}}})
      header.AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel}}})
      Dim buttons As New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29}
      ' An empty cell that keeps the 29-pixel row as a spacer beneath the subtitle.
      buttons.ViewCells.Add(New ViewCell)
      header.AddViewRow(buttons)
      sections.Add(New ViewSection)
      ' The expanded filter column has a fixed width of 215 pixels. Its id is what
      ' Configuration.SelectFirstFilter looks up.
      Dim expanded As New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .WidthSizeType = SizeType.Absolute, .Width = 215, .Padding = New Padding(5, 0, 0, 10)}
      sections(1).AddViewColumn(expanded)
      expanded.AddViewRow(New ViewRow With {.Padding = New Padding(0, 0, 2, 0), .HeightSizeType = SizeType.Absolute, .Height = 41, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel}, New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = SizeType.Absolute, .Width = 30}}})
      ' This row's FILTER_PANEL id is how Configuration.Refresh finds the panel to reset its
      ' scrollbars. The row has no fixed height, unlike the fixed rows around it.
      expanded.AddViewRow(New ViewRow With {.Id = CloudStreet.WinForms.Constants.View.FILTER_PANEL, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = GetFilterPanel()}}})
      expanded.AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 22, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.Filter_ValidationLabel}}})
      expanded.AddViewRow(New ViewRow With {.Padding = New Padding(5, 0, 10, 0), .HeightSizeType = SizeType.Absolute, .Height = 39, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterPanelClearButton}, New ViewCell With {.WidthSizeType = SizeType.Absolute, .Width = 10}, New ViewCell With {.Control = _cfg.Fields.FilterPanelFilterButton}}})
      ' Starts at width 0, so only the expanded filter column is visible when the screen opens.
      Dim collapsed As New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.COLLAPSED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(5, 0, 2, 10), .WidthSizeType = SizeType.Absolute, .Width = 0}
      sections(1).AddViewColumn(collapsed)
      ' The empty second cell takes the width left over beside the 30-pixel expand button.
      collapsed.AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 41, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = SizeType.Absolute, .Width = 30}, New ViewCell}})
      collapsed.AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 100, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = SizeType.Absolute, .Width = 36}}})
      ' The CONTENT_PANEL id is the one Configuration uses to find the panel for focus and to show
      ' or hide it.
      Dim content As New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL}
      sections(1).AddViewColumn(content)
      ' The Grid tab must be registered before TabDock is placed in the content row.
      _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())
      content.AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}})
      ' Each call registers the Grid tab again and returns a new panel tree.
      Return New LayoutPanel(sections) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}
    End Function

    ''' <summary>
    ''' The grid fills a section sized at 100 percent, and a fixed 35-pixel section below holds a
    ''' 30-pixel button row. The row's first empty cell takes the remaining width, which pushes
    ''' Cancel and Save (100 pixels each) to the right edge.
    ''' </summary>
    Private Function GetGridPanel() As Panel
      Dim sections As New List(Of ViewSection) From {New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}}
      Dim col As New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)}
      sections(0).AddViewColumn(col)
      col.AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.Grid, .Padding = New Padding(0, 0, 0, 6)}}})
      sections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 35})
      Dim buttons As New ViewColumn
      sections(1).AddViewColumn(buttons)
      Dim buttonRow As New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 30}
      buttonRow.ViewCells.Add(New ViewCell)
      buttonRow.ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.GridCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
      buttonRow.ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.GridSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
      buttons.AddViewRow(buttonRow)
      ' Scrollbars appear once the panel is smaller than 935 by 240 pixels.
      Return New Panel(sections) With {.AutoScrollMinSize = New System.Drawing.Size(935, 240), .AutoScroll = True}
    End Function

    ''' <summary>
    ''' Stacks a label and input for each filter: the purchase order selector with a 28-pixel
    ''' button, then the product combo, each followed by a 12-pixel spacer. The fixed rows total 128
    ''' pixels below a 20-pixel top padding, and a final unsized row follows them.
    ''' </summary>
    Private Function GetFilterPanel() As Panel
      Dim sections As New List(Of ViewSection) From {New ViewSection With {.Padding = New Padding(0, 20, 0, 0)}}
      Dim col As New ViewColumn With {.Padding = New Padding(0, 0, 5, 0)}
      sections(0).AddViewColumn(col)
      col.AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.PurchaseOrderIDFilterSelector_Label}}})
      col.AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.PurchaseOrderIDFilterSelector, .Padding = New Padding(0, 0, 3, 0)}, New ViewCell With {.Control = _cfg.Fields.PurchaseOrderIDFilterSelector_Button, .WidthSizeType = SizeType.Absolute, .Width = 28, .Padding = New Padding(0, 0, 0, 6)}}})
      col.AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
      col.AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProductIDFilterComboBox_Label}}})
      col.AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProductIDFilterComboBox}}})
      col.AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
      col.AddRow()
      Return New Panel(sections, 682)
    End Function

  End Class
End Namespace
