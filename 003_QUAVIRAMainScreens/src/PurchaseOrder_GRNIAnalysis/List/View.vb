Imports CloudStreet.WinForms.Layout.Views
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Controls.Separators

Namespace PurchaseOrder_GRNIAnalysis.List
    ''' <summary>
    ''' Lays out the screen from the controls that Fields creates.
    ''' </summary>
    Public Class View

        ''' <summary>
        ''' Holds the Configuration whose Fields provides every control and the tab set used on this
        ''' screen. It is read by each builder after the constructor sets it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Selects the tab set's default tab. Grid is the one tab CreateScreen adds here.
        ''' </summary>
        Public Sub Initialise()
            _cfg.Fields.Tabs.SelectDefaultTab()
        End Sub

        ''' <summary>
        ''' Builds a header over a body with three columns in a fixed order: expanded filter at
        ''' index 0, collapsed filter at 1 and content at 2. The code below reaches these columns by
        ''' their indexes.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel
            ' The header's rows of 32, 32 and 29 plus 10 top and 10 bottom padding make 113 of
            ' this 118.
            Dim sections As New List(Of ViewSection) From {New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 118}}
            sections(0).AddViewColumn(New ViewColumn() With {.Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
            ' The title takes the 100 percent share, and the user info cell is fixed at 300 wide.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100}, New ViewCell() With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100}}})
            ' The export button is fixed at 160 wide with 10 right padding, followed by an empty
            ' cell.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.ExportReportButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)}, New ViewCell()}})

            sections.Add(New ViewSection)
            ' The expanded filter column is 215 wide, with 5 left and 10 bottom padding.
            sections(1).AddViewColumn(New ViewColumn() With {.Id = CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .WidthSizeType = SizeType.Absolute, .Width = 215, .Padding = New Padding(5, 0, 0, 10)})
            ' Heading row: the filter label beside a 30-wide collapse button, with 2 right padding
            ' on the row.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.Padding = New Padding(0, 0, 2, 0), .HeightSizeType = SizeType.Absolute, .Height = 41, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel}, New ViewCell() With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = SizeType.Absolute, .Width = 30}}})
            ' The filter fields row has no fixed height, while its neighbours take 41, 22 and 39.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.Id = CloudStreet.WinForms.Constants.View.FILTER_PANEL, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = GetFilterPanel()}}})
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 22, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.Filter_ValidationLabel}}})
            ' An empty 10-wide cell keeps Clear and Filter apart.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.Padding = New Padding(5, 0, 10, 0), .HeightSizeType = SizeType.Absolute, .Height = 39, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.FilterPanelClearButton}, New ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 10}, New ViewCell() With {.Control = _cfg.Fields.FilterPanelFilterButton}}})
            ' Its width of 0 means this column takes no horizontal room when the screen is built.
            sections(1).AddViewColumn(New ViewColumn() With {.Id = CloudStreet.WinForms.Constants.View.COLLAPSED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(5, 0, 2, 10), .WidthSizeType = SizeType.Absolute, .Width = 0})
            sections(1).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 41, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = SizeType.Absolute, .Width = 30}, New ViewCell()}})
            ' The collapsed label sits in a 36-wide cell in a 100-high row, under the 41-high
            ' expand button row.
            sections(1).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 100, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = SizeType.Absolute, .Width = 36}}})
            sections(1).AddViewColumn(New ViewColumn() With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})
            ' Grid is the only tab added to the dock here, and it is added before the dock is
            ' placed in the content column.
            _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())
            ' Index 2 refers to the content column because it was the third column added above.
            sections(1).ViewColumns(2).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.Tabs.TabDock}}})

            Return New LayoutPanel(sections) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        ''' <summary>
        ''' The grid fills a 100 percent section, column and row. It has 10 padding on each side and
        ''' 6 extra at the bottom, and the panel scrolls.
        ''' </summary>
        Private Function GetGridPanel() As Panel
            Dim sections As New List(Of ViewSection)
            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            Return New Panel(sections) With {.AutoScroll = True}
        End Function

        ''' <summary>
        ''' Three groups, each a 23-high label row, a 29-high control row and a 12-high spacer: 3 ×
        ''' 64 = 192, plus 20 top padding, is 212.
        ''' </summary>
        Private Function GetFilterPanel() As Panel
            Dim sections As New List(Of ViewSection) From {New ViewSection() With {.Padding = New Padding(0, 20, 0, 0)}}
            sections(0).AddViewColumn(New ViewColumn() With {.Padding = New Padding(0, 0, 5, 0)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.SupplierIDFilterSelector_Label}}})
            ' The supplier selector has 3 right padding, beside a search button fixed at 28 wide
            ' with 6 bottom padding.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.SupplierIDFilterSelector, .Padding = New Padding(0, 0, 3, 0)}, New ViewCell() With {.Control = _cfg.Fields.SupplierIDFilterSelector_Button, .WidthSizeType = SizeType.Absolute, .Width = 28, .Padding = New Padding(0, 0, 0, 6)}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.CurrencyIDFilterComboBox_Label}}})
            ' The currency combo. Whether its cache is still valid is checked by
            ' FILTER_PANEL_DATA.IsValid, but only when the combo's permission is Enabled.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.CurrencyIDFilterComboBox}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.OrderFromDateFilterDatePicker_Label}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.OrderFromDateFilterDatePicker}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            ' Adds a final row with no settings of its own, after the last 12-high spacer.
            sections(0).ViewColumns(0).AddRow()
            ' 232 is a literal. Adding or removing a group changes the fixed heights by 64, and
            ' this value does not follow that change by itself.
            Return New Panel(sections, 232)
        End Function

    End Class

End Namespace
