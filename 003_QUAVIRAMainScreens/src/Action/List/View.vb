' Builds the layout for an action list screen from the controls held in the Configuration's
' Fields, without creating any controls itself. CreateScreen stacks a fixed-height header section
' above a second section with three side-by-side columns: an expanded filter column, a collapsed
' filter column that starts at zero width, and a content column holding a tab dock. GetFilterPanel
' and GetGridPanel build nested panels that CreateScreen places into cells of that tree.
' CreateScreen adds the grid panel to the tab dock under the name "Grid", and Initialise selects a
' tab by that same name, so the two calls depend on matching strings.
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views

Namespace Action.List
Public Class View
    ''' <summary>
    ''' Set once by the constructor; every control placed by this class is read from its Fields
    ''' object, so the layout and any code handling those controls share the same instances.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Selects the tab by the literal "Grid", which must match the name passed to AddTabToTabDock
    ''' in CreateScreen.
    ''' </summary>
    Public Sub Initialise()
        _cfg.Fields.Tabs.SelectTab("Grid")
    End Sub

    ''' <summary>
    ''' Sections, columns and rows are reached by their position in the order they were added, such
    ''' as content(1).ViewColumns(2), so inserting or removing an earlier element shifts every later
    ''' index used below.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel

        Dim content = New List(Of ViewSection)
        ' The header is fixed at 118 pixels. Its three rows take 32 + 32 + 29 = 93 pixels, and the
        ' column's top and bottom padding add 20, giving 113 inside that height.
        content.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118})
        content(0).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL, _
                                                      .BackColor = MAINFORMSV.ApplicationColor, _
                                                      .ForeColor = MAINFORMSV.ForeColor, _
                                                      .Padding = New Padding(10, 10, 10, 10)})

        ' First header row: the title cell is sized by percent, and the user info cell beside it
        ' is fixed at 300 pixels.
        content(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        content(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        content(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})

        content(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        content(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

        content(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' The two contact log buttons each get a fixed 160-pixel cell with 10 pixels of right
        ' padding. A cell with no control follows them in the same row.
        content(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AddContactLog_ClientButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
        content(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AddContactLog_SupplierButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
        content(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell)

        ' The second section has no explicit height. Its three columns are added in the order
        ' expanded filter, collapsed filter, content, so they are ViewColumns(0), (1) and (2).
        content.Add(New ViewSection())
        ' The expanded filter column is fixed at 215 pixels and shares the header's colours.
        content(1).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL, _
                                                      .BackColor = MAINFORMSV.ApplicationColor, _
                                                      .ForeColor = MAINFORMSV.ForeColor, _
                                                      .WidthSizeType = SizeType.Absolute, _
                                                      .Width = 215, _
                                                      .Padding = New Padding(5, 0, 0, 10)})

        ' Filter header row: the label cell has no size set, and the collapse button sits in a
        ' 30-pixel cell at the right.
        content(1).ViewColumns(0).AddViewRow(New ViewRow With {.Padding = New Padding(0, 0, 2, 0), .HeightSizeType = SizeType.Absolute, .Height = 41, _
                                                               .ViewCells = New List(Of ViewCell) From { _
                                                                   New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel}, _
                                                                   New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = SizeType.Absolute, .Width = 30}}})

        ' This row holds the nested panel from GetFilterPanel and has no fixed height, unlike the
        ' rows above and below it.
        content(1).ViewColumns(0).AddViewRow(New ViewRow With {.Id = CloudStreet.WinForms.Constants.View.FILTER_PANEL, _
                                                               .ViewCells = New List(Of ViewCell) From { _
                                                                   New ViewCell With {.Control = GetFilterPanel()}}})

        content(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 22, _
                                                               .ViewCells = New List(Of ViewCell) From { _
                                                                   New ViewCell With {.Control = _cfg.Fields.Filter_ValidationLabel}}})

        ' The clear and filter buttons are separated by an empty 10-pixel cell.
        content(1).ViewColumns(0).AddViewRow(New ViewRow With {.Padding = New Padding(5, 0, 10, 0), .HeightSizeType = SizeType.Absolute, .Height = 39, _
                                                               .ViewCells = New List(Of ViewCell) From { _
                                                                   New ViewCell With {.Control = _cfg.Fields.FilterPanelClearButton}, _
                                                                   New ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 10}, _
                                                                   New ViewCell With {.Control = _cfg.Fields.FilterPanelFilterButton}}})

        ' The collapsed column starts at width 0, so on first layout only the expanded filter
        ' column takes horizontal space.
        content(1).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.COLLAPSED_FILTER_PANEL, _
                                                      .BackColor = MAINFORMSV.ApplicationColor, _
                                                      .ForeColor = MAINFORMSV.ForeColor, _
                                                      .Padding = New Padding(5, 0, 2, 10), _
                                                      .WidthSizeType = SizeType.Absolute, _
                                                      .Width = 0})

        ' This row is 41 pixels high, the same as the expanded column's header row, so the expand
        ' and collapse buttons line up in the same band.
        content(1).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 41, _
                                                                 .ViewCells = New List(Of ViewCell) From { _
                                                                     New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = SizeType.Absolute, .Width = 30}, _
                                                                     New ViewCell}})

        ' A 100-pixel row holds the collapsed filter label in a 36-pixel cell.
        content(1).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 100, _
                                                                 .ViewCells = New List(Of ViewCell) From { _
                                                                     New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = SizeType.Absolute, .Width = 36}}})

        ' The content column has no width set and holds the tab dock.
        content(1).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})

        ' The grid panel is added to the dock under "Grid" before the dock control itself is
        ' placed in the content column's only row.
        _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())
        content(1).ViewColumns(2).AddViewRow(New ViewRow With { _
                                                 .ViewCells = New List(Of ViewCell) From { _
                                                     New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}})

        ' The returned root panel carries the SCREEN_PANEL Id, and the whole control tree built
        ' above hangs beneath it.
        Return New LayoutPanel(content) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}

    End Function

    ''' <summary>
    ''' A single section, column and row, each at 100 percent, so the grid cell fills the panel. The
    ''' column adds 10 pixels of padding on every side, and the cell adds 6 more at the bottom.
    ''' </summary>
    Private Function GetGridPanel() As CloudStreet.WinForms.Layout.Panels.Panel
        Dim content = New List(Of ViewSection)
        content.Add(New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100})
        content(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
        content(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
        content(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        ' AutoScroll is on with a minimum scroll size of 935 by 200, so the grid keeps at least
        ' that area and the panel scrolls when it is shown smaller.
        Return New CloudStreet.WinForms.Layout.Panels.Panel(content) With {.AutoScrollMinSize = New Size(935, 200), .AutoScroll = True}
    End Function

    ''' <summary>
    ''' Stacks six filters vertically, each as a 23-pixel label row, a 29-pixel input row and a
    ''' 12-pixel spacer row. That is 64 pixels per filter, 384 for all six, plus 20 pixels of top
    ''' padding on the section. Any new filter should follow the same three-row pattern to keep the
    ''' spacing even.
    ''' </summary>
    Private Function GetFilterPanel() As CloudStreet.WinForms.Layout.Panels.Panel
        Dim content = New List(Of ViewSection)
        content.Add(New ViewSection() With {.Padding = New Padding(0, 20, 0, 0)})
        content(0).AddViewColumn(New ViewColumn With {.Padding = New Padding(0, 0, 5, 0)})

        content(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, _
                                                               .ViewCells = New List(Of ViewCell) From { _
                                                                   New ViewCell With {.Control = _cfg.Fields.ActionFilterIDFilterComboBox_Label}}})

        content(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, _
                                                               .ViewCells = New List(Of ViewCell) From { _
                                                                   New ViewCell With {.Control = _cfg.Fields.ActionFilterIDFilterComboBox}}})

        content(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        content(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, _
                                                               .ViewCells = New List(Of ViewCell) From { _
                                                                   New ViewCell With {.Control = _cfg.Fields.DBSearchTextFilterTextBox_Label}}})

        content(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, _
                                                               .ViewCells = New List(Of ViewCell) From { _
                                                                   New ViewCell With {.Control = _cfg.Fields.DBSearchTextFilterTextBox}}})

        content(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        content(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, _
                                                               .ViewCells = New List(Of ViewCell) From { _
                                                                   New ViewCell With {.Control = _cfg.Fields.ActionByUIDFilterComboBox_Label}}})

        content(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, _
                                                               .ViewCells = New List(Of ViewCell) From { _
                                                                   New ViewCell With {.Control = _cfg.Fields.ActionByUIDFilterComboBox}}})

        content(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        content(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, _
                                                               .ViewCells = New List(Of ViewCell) From { _
                                                                   New ViewCell With {.Control = _cfg.Fields.AccountManagerUIDFilterComboBox_Label}}})

        content(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, _
                                                               .ViewCells = New List(Of ViewCell) From { _
                                                                   New ViewCell With {.Control = _cfg.Fields.AccountManagerUIDFilterComboBox}}})

        content(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        content(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, _
                                                               .ViewCells = New List(Of ViewCell) From { _
                                                                   New ViewCell With {.Control = _cfg.Fields.ClientIDFilterSelector_Label}}})

        ' Selector rows split the width between the selector, with 3 pixels of right padding, and
        ' a 28-pixel button with 6 pixels of bottom padding. The supplier row below uses the same
        ' sizes.
        content(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, _
                                                               .ViewCells = New List(Of ViewCell) From { _
                                                                   New ViewCell With {.Control = _cfg.Fields.ClientIDFilterSelector, .Padding = New Padding(0, 0, 3, 0)}, _
                                                                   New ViewCell With {.Control = _cfg.Fields.ClientIDFilterSelector_Button, .WidthSizeType = SizeType.Absolute, .Width = 28, .Padding = New Padding(0, 0, 0, 6)}}})

        content(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        content(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, _
                                                               .ViewCells = New List(Of ViewCell) From { _
                                                                   New ViewCell With {.Control = _cfg.Fields.SupplierIDFilterSelector_Label}}})

        content(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, _
                                                               .ViewCells = New List(Of ViewCell) From { _
                                                                   New ViewCell With {.Control = _cfg.Fields.SupplierIDFilterSelector, .Padding = New Padding(0, 0, 3, 0)}, _
                                                                   New ViewCell With {.Control = _cfg.Fields.SupplierIDFilterSelector_Button, .WidthSizeType = SizeType.Absolute, .Width = 28, .Padding = New Padding(0, 0, 0, 6)}}})

        content(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
        ' After the last spacer, one more row is added through AddRow rather than AddViewRow, with
        ' no cells or size given here.
        content(0).ViewColumns(0).AddRow()

        ' The panel is built from the section list together with the number 396.
        Return New CloudStreet.WinForms.Layout.Panels.Panel(content, 396)
    End Function

End Class
End Namespace
