' Lays out a stock list screen as nested sections, columns, rows and cells, placing controls that
' all come from the Configuration passed to the constructor. CreateScreen builds a fixed-height
' header above a body of three columns: an expanded filter column, a collapsed filter column that
' starts at zero width, and a content column. It calls GetFilterPanel to fill the expanded column,
' and GetGridPanel to build the panel it registers as the "Grid" tab in the content column's tab
' dock. Initialise selects that tab, so it relies on CreateScreen having run first. Child items
' are reached by position, so each index depends on the order of the Add calls before it.
Imports CloudStreet.WinForms.Layout.Views
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Tables
Imports CloudStreet.WinForms.Constants

Namespace BondedStock.List
    ''' <summary>
    ''' Every control placed by this class is read from _cfg.Fields; the class only decides where
    ''' each one sits and how much room it gets.
    ''' </summary>
    Public Class View
        ''' <summary>
        ''' Set once in the constructor and read by every method, including Initialise, which needs
        ''' the Tabs object that CreateScreen has already filled.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Selects the tab registered under the key "Grid" in CreateScreen. The key must match the
        ''' one passed to AddTabToTabDock, and CreateScreen should have run first so that the tab
        ''' exists.
        ''' </summary>
        Public Sub Initialise()
            _cfg.Fields.Tabs.SelectTab("Grid")
        End Sub

        ''' <summary>
        ''' Returns the whole screen as one LayoutPanel made of two stacked sections: v(0) is the
        ''' header and v(1) is the body. The With blocks address sections, columns and rows by
        ''' index, so v(0) and v(1) are valid only because each section is added just before its
        ''' block.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel
            '
            ' Create the view
            '
            Dim v As New List(Of ViewSection)
            ' The header is fixed at 118 pixels. Its three rows take 32 + 32 + 29 = 93 pixels, and
            ' the column's 10-pixel top and bottom padding add 20, giving 113 of the 118.
            v.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118})
            With v(0)
                'Create component
                .AddViewColumn(New ViewColumn With {.Id = HEADER_PANEL,
                                                    .BackColor = MAINFORMSV.ApplicationColor,
                                                    .ForeColor = MAINFORMSV.ForeColor,
                                                    .Padding = New Padding(10, 10, 10, 10)})
                ' Inside this block a leading dot means the header column, so .AddViewRow appends
                ' rows to it. Cells are added through the full path, with ViewRows(n) meaning the
                ' nth row added, so reordering the AddViewRow calls moves cells between rows.
                With v(0).ViewColumns(0)
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
                    ' The title cell takes 100 percent of whatever width the 300-pixel user info
                    ' cell leaves in the same row.
                    v(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel,
                                                                                      .WidthSizeType = SizeType.Percent,
                                                                                      .Width = 100})
                    ' The user info cell keeps a fixed 300 pixels at the end of the title row
                    ' whatever the window width.
                    v(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel,
                                                                                      .WidthSizeType = SizeType.Absolute,
                                                                                      .Width = 300})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
                    v(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                                                                                      .WidthSizeType = SizeType.Percent,
                                                                                      .Width = 100})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                    ' In the shortest header row (29 pixels rather than 32), the export button
                    ' gets a fixed 160-pixel cell with 10 pixels of right padding.
                    v(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ExportReportButton,
                                                                                     .WidthSizeType = SizeType.Absolute,
                                                                                     .Width = 160,
                                                                                     .Padding = New Padding(0, 0, 10, 0)})
                    'Just a filler so we can move the button up a smidge
                    v(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell)
                End With
            End With

            'Body Panel
            v.Add(New ViewSection)
            ' The body section sets no height, unlike the 118-pixel header. It holds three columns
            ' whose positions matter: 0 is the expanded filter, 1 the collapsed filter and 2 the
            ' content. Inserting a column ahead of any of these shifts the ViewColumns indexes
            ' used below.
            With v(1)
                'Expanded Filter Panel
                .AddViewColumn(New ViewColumn With {.Id = EXPANDED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .WidthSizeType = SizeType.Absolute, .Width = 215, .Padding = New Padding(5, 0, 0, 10)})
                ' ViewColumns(0) is the expanded filter column only because it was the first
                ' column added to the body section.
                With v(1).ViewColumns(0)
                    ' The 41-pixel heading row puts the label first, so it fills whatever width
                    ' the 30-pixel collapse button leaves.
                    .AddViewRow(New ViewRow With {.Padding = New Padding(0, 0, 2, 0), .HeightSizeType = SizeType.Absolute, .Height = 41, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel}, New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = SizeType.Absolute, .Width = 30}}})
                    ' This row holds the panel from GetFilterPanel, carries the FILTER_PANEL Id
                    ' and is the only row in this column without a fixed height. The three fixed
                    ' rows around it take 41 + 22 + 39 = 102 pixels.
                    .AddViewRow(New ViewRow With {.Id = FILTER_PANEL, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = GetFilterPanel()}}})
                    ' A 22-pixel row for the validation label sits between the filter fields and
                    ' the buttons.
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 22, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.Filter_ValidationLabel}}})
                    ' The Clear and Filter buttons share one row, separated by an empty 10-pixel
                    ' cell that holds no control.
                    .AddViewRow(New ViewRow With {.Padding = New Padding(5, 0, 10, 0), .HeightSizeType = SizeType.Absolute, .Height = 39, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterPanelClearButton}, New ViewCell With {.WidthSizeType = SizeType.Absolute, .Width = 10}, New ViewCell With {.Control = _cfg.Fields.FilterPanelFilterButton}}})
                End With
                'Collapsed Filter Panel
                .AddViewColumn(New ViewColumn With {.Id = COLLAPSED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(5, 0, 2, 10), .WidthSizeType = SizeType.Absolute, .Width = 0})
                ' The collapsed column is added with width 0, so when the screen is first built it
                ' takes no space and only the expanded column shows. Its first row puts the
                ' 30-pixel expand button beside an empty cell. Its second row gives the collapsed
                ' label a cell 36 pixels wide and 100 pixels high.
                With v(1).ViewColumns(1)
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 41, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = SizeType.Absolute, .Width = 30}, New ViewCell}})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 100, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = SizeType.Absolute, .Width = 36}}})
                End With

                ' The content column sets no width, unlike the two fixed filter columns beside it.
                .AddViewColumn(New ViewColumn With {.Id = CONTENT_PANEL})
                ' The grid panel is built and registered as the "Grid" tab before the TabDock is
                ' placed in the layout. Initialise selects the tab by this same key.
                _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())
                With v(1).ViewColumns(2)
                    ' The content column's single row holds the whole TabDock rather than the grid
                    ' panel itself, so the grid appears as one tab inside it.
                    .AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}})
                End With
            End With

            'Create the panel
            Dim pnl As New LayoutPanel(v)
            ' SCREEN_PANEL tags the outer panel. The header, filter and content columns carry
            ' their own Ids from the same imported constants.
            pnl.Id = SCREEN_PANEL
            Return pnl
        End Function

        ''' <summary>
        ''' Builds the grid tab's content from one section, one column and one row, each at 100
        ''' percent. The grid therefore fills the panel except for 10 pixels of column padding on
        ''' each side and 6 more at the bottom of its cell.
        ''' </summary>
        Private Function GetGridPanel() As Panel
            'Get Grid Panel
            Dim v As New List(Of ViewSection)
            v.Add(New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100})
            With v(0)
                .AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
                With v(0).ViewColumns(0)
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
                    v(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Grid,
                                                                                     .WidthSizeType = SizeType.Percent,
                                                                                     .Width = 100,
                                                                                     .Padding = New Padding(0, 0, 0, 6)})
                End With
            End With
            Dim pnlGrid As New Panel(v)
            With pnlGrid
                ' With AutoScroll on, a visible area narrower than 935 pixels or shorter than 200
                ' pixels shows scroll bars instead of squeezing the grid further.
                .AutoScrollMinSize = New System.Drawing.Size(935, 200)
                .AutoScroll = True
            End With
            Return pnlGrid
        End Function

        ''' <summary>
        ''' Builds the filter controls for the expanded filter column as one column of fixed-height
        ''' rows. The rows repeat three shapes: a label row over a field row, a single row with a
        ''' label and a check box, and an empty spacer after each field or check box.
        ''' </summary>
        Private Function GetFilterPanel() As Panel
            'Get Filter Panel
            Dim v As New List(Of ViewSection)
            ' The section's 20 pixels of top padding leave a gap above the first label.
            v.Add(New ViewSection With {.Padding = New Padding(0, 20, 0, 0)})
            With v(0)
                ' The 5-pixel right padding keeps every field, and each check box at the end of
                ' its row, off the column's right edge.
                .AddViewColumn(New ViewColumn With {.Padding = New Padding(0, 0, 5, 0)})
                With v(0).ViewColumns(0)
                    ' Each label-and-field group takes 23 pixels for the label, 29 for the field
                    ' and 12 for the empty spacer after it, or 64 pixels in all.
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.DBSearchTextFilterTextBox_Label}}})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.DBSearchTextFilterTextBox}}})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.LocationIDFilterComboBox_Label}}})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.LocationIDFilterComboBox}}})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProductIDFilterSelector_Label}}})
                    ' Selector rows pair the selector, which has 3 pixels of right padding, with a
                    ' 28-pixel button cell. The button cell's 6 pixels of bottom padding leave it
                    ' 23 of the row's 29 pixels.
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProductIDFilterSelector, .Padding = New Padding(0, 0, 3, 0)}, New ViewCell With {.Control = _cfg.Fields.ProductIDFilterSelector_Button, .WidthSizeType = SizeType.Absolute, .Width = 28, .Padding = New Padding(0, 0, 0, 6)}}})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProductTypeIDFilterComboBox_Label}}})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProductTypeIDFilterComboBox}}})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProductCategoryIDFilterComboBox_Label}}})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProductCategoryIDFilterComboBox}}})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProductSubCategoryIDFilterComboBox_Label}}})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProductSubCategoryIDFilterComboBox}}})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
                    ' Check box rows put the label first, so it takes whatever width the 13-pixel
                    ' check box cell leaves. Each row takes 29 pixels and is followed by a
                    ' 12-pixel spacer.
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.IsOrganicFilterCheckBox_Label}, New ViewCell With {.Control = _cfg.Fields.IsOrganicFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.IsBiodynamicFilterCheckBox_Label}, New ViewCell With {.Control = _cfg.Fields.IsBiodynamicFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.IsFineWineFilterCheckBox_Label}, New ViewCell With {.Control = _cfg.Fields.IsFineWineFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.IsSparklingFilterCheckBox_Label}, New ViewCell With {.Control = _cfg.Fields.IsSparklingFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.IsVegetarianFilterCheckBox_Label}, New ViewCell With {.Control = _cfg.Fields.IsVegetarianFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.IsVeganFilterCheckBox_Label}, New ViewCell With {.Control = _cfg.Fields.IsVeganFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProducerIDFilterComboBox_Label}}})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProducerIDFilterComboBox}}})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterRegionIDFilterComboBox_Label}}})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterRegionIDFilterComboBox}}})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ColourIDFilterComboBox_Label}}})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ColourIDFilterComboBox}}})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.SupplierIDFilterSelector_Label}}})
                    ' The supplier selector uses the same shape as the product selector: 3 pixels
                    ' of right padding on the selector and a 28-pixel button cell with 6 pixels of
                    ' bottom padding.
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.SupplierIDFilterSelector, .Padding = New Padding(0, 0, 3, 0)}, New ViewCell With {.Control = _cfg.Fields.SupplierIDFilterSelector_Button, .WidthSizeType = SizeType.Absolute, .Width = 28, .Padding = New Padding(0, 0, 0, 6)}}})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.IsAgencyFilterCheckBox_Label}, New ViewCell With {.Control = _cfg.Fields.IsAgencyFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.IsVindiesFilterCheckBox_Label}, New ViewCell With {.Control = _cfg.Fields.IsVindiesFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.IsAgencyOrVindiesFilterCheckBox_Label}, New ViewCell With {.Control = _cfg.Fields.IsAgencyOrVindiesFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.IsNotAgencyAndNotVindiesFilterCheckBox_Label}, New ViewCell With {.Control = _cfg.Fields.IsNotAgencyAndNotVindiesFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterVarietyIDFilterComboBox_Label}}})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterVarietyIDFilterComboBox}}})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.VintageFilterTextBox_Label}}})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.VintageFilterTextBox}}})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.PurchaseOrderNoFilterTextBox_Label}}})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.PurchaseOrderNoFilterTextBox}}})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
                    ' The last check box row is followed by one more spacer and then the row added
                    ' with no settings.
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.IsNonZeroStockFilterCheckBox_Label}, New ViewCell With {.Control = _cfg.Fields.IsNonZeroStockFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
                    .AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
                    ' The fixed rows above add up to 1283 pixels. That is 13 label, field and
                    ' spacer groups of 64 pixels (832) plus 11 check box and spacer pairs of 41
                    ' pixels (451). This last row is added with no height or cells of its own.
                    .AddRow()
                End With
            End With
            Return New Panel(v, 1295)
        End Function
    End Class

End Namespace
