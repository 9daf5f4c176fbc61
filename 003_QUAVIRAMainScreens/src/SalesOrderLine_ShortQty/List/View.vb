' Builds a WinForms screen layout out of ViewSection, ViewColumn, ViewRow and ViewCell objects,
' and places controls that all come from the injected Configuration's Fields. CreateScreen
' assembles a fixed-height header band and a second section with three side-by-side columns: an
' expanded filter panel, a collapsed filter strip that starts at zero width, and a content column
' holding a tab dock. GetFilterPanel and GetGridPanel build nested panels that CreateScreen places
' into cells, and the grid panel is registered as the "Grid" tab before the tab dock itself is
' laid out. Initialise selects that same "Grid" tab, so the tab name has to stay in step between
' the two methods. Nothing is cached: each CreateScreen call builds new layout objects around the
' same Field controls.
Imports CloudStreet.WinForms.Layout.Controls
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views

Namespace SalesOrderLine_ShortQty.List
    Public Class View
        ''' <summary>
        ''' Source of every control placed on the screen, including the tab control; set once in the
        ''' constructor and never replaced.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        Public Sub Initialise()
            ' CreateScreen registers this tab with AddTabToTabDock under the literal name "Grid";
            ' renaming it in one place and not the other leaves this call pointing at a name that
            ' was never added.
            _cfg.Fields.Tabs.SelectTab("Grid")
        End Sub

        ''' <summary>
        ''' Rows and columns are reached by position, as in ViewColumns(0).ViewRows(2), so each
        ''' index equals the order of the AddViewColumn and AddViewRow calls; inserting a row or
        ''' column above an indexed one shifts every later index and puts controls into the wrong
        ''' cells.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel

            ' The header section is fixed at 118 high; its three rows take 32 + 32 + 29 = 93 and
            ' the column's 10 padding at top and bottom brings that to 113, leaving 5 spare, so
            ' enlarging rows past that means raising 118 as well.
            Dim sections = New List(Of ViewSection) From {
                New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118}
            }

            'Header Panel'
            sections(0).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            ' The title takes a percent width while the user info label beside it is held at a
            ' fixed 300.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' The export button gets a fixed width of 160 with 10 padding on its right, and the
            ' empty cell added next fills the rest of the row.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ExportReportButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())
            'Filter Panel
            sections.Add(New ViewSection())
            ' Expanded filter column, fixed at 215 wide; its twin added below starts at width 0,
            ' so only this one has room to show when the screen opens. Both take their colours
            ' from MAINFORMSV, like the header.
            sections(1).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .WidthSizeType = SizeType.Absolute, .Width = 215, .Padding = New Padding(5, 0, 0, 10)})
            ' The filter label sits beside a 30-wide collapse button; the row is 41 high, the same
            ' as the first row of the collapsed column that holds the expand button.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Padding = New Padding(0, 0, 2, 0), .HeightSizeType = SizeType.Absolute, .Height = 41, .ViewCells =
                New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel},
                    New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = SizeType.Absolute, .Width = 30}
                }})
            ' Holds the filter fields from GetFilterPanel; unlike the 41, 22 and 39 high rows
            ' around it this row sets no height, so it is the one row in the column whose size is
            ' not fixed.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Id = CloudStreet.WinForms.Constants.View.FILTER_PANEL, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = GetFilterPanel()}}})
            ' Fixed 22-high row for the filter validation label, placed between the fields and the
            ' buttons.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 22, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.Filter_ValidationLabel}}})
            ' Clear and Filter buttons separated by an empty 10-wide cell; the row padding of 5 on
            ' the left and 10 on the right insets the pair from the column edges.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Padding = New Padding(5, 0, 10, 0), .HeightSizeType = SizeType.Absolute, .Height = 39, .ViewCells =
                New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.FilterPanelClearButton},
                    New ViewCell With {.WidthSizeType = SizeType.Absolute, .Width = 10},
                    New ViewCell With {.Control = _cfg.Fields.FilterPanelFilterButton}
                }})

            'Collapsed Filter Panel'
            sections(1).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.COLLAPSED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(5, 0, 2, 10), .WidthSizeType = SizeType.Absolute, .Width = 0})
            ' The collapsed strip holds only the 30-wide expand button plus an empty filler cell,
            ' mirroring the collapse button's row in the expanded column.
            sections(1).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 41, .ViewCells =
                New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = SizeType.Absolute, .Width = 30},
                    New ViewCell
                }})
            ' A fixed 100-high row whose single 36-wide cell holds the collapsed filter label.
            sections(1).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 100, .ViewCells =
                New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = SizeType.Absolute, .Width = 36}
                }})

            ' The third column sets no width, unlike the 215 and 0 columns beside it, and holds
            ' only the tab dock.
            sections(1).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})
            ' The grid panel is added as the "Grid" tab before TabDock is placed into the cell
            ' below; the name must match the one Initialise selects.
            _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())
            sections(1).ViewColumns(2).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}})

            ' The root panel is tagged with the SCREEN_PANEL id, alongside the header, filter and
            ' content ids used on the columns above.
            Return New LayoutPanel(sections) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        ''' <summary>
        ''' Wraps the grid in a single full-size cell, 100 percent in both directions, with 10
        ''' padding all round plus 6 more at the bottom of the grid cell.
        ''' </summary>
        Private Function GetGridPanel() As Panel
            Dim sections = New List(Of ViewSection) From {New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}}

            sections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' AutoScroll with a minimum size of 935 by 200 lets the panel scroll rather than
            ' shrink the grid further when the tab area is smaller than that.
            Return New Panel(sections) With {.AutoScrollMinSize = New Size(935, 200), .AutoScroll = True}
        End Function

        ''' <summary>
        ''' Every filter uses the same three rows: a 23-high label, a 29-high input and a 12-high
        ''' blank spacer, 64 in all. The thirteen filters here total 13 × 64 = 832, and the
        ''' section's 20 top padding brings that to 852.
        ''' </summary>
        Private Function GetFilterPanel() As Panel
            Dim sections = New List(Of ViewSection) From {New ViewSection With {.Padding = New Padding(0, 20, 0, 0)}}

            ' The single column's right padding of 5 keeps every filter input off the panel's
            ' right edge.
            sections(0).AddViewColumn(New ViewColumn With {.Padding = New Padding(0, 0, 5, 0)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells =
                New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.FilterOrderStatusIDFilterComboBox_Label}
                }})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells =
                New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.FilterOrderStatusIDFilterComboBox}
                }})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells =
                New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.ClientIDFilterSelector_Label}
                }})
            ' Selector filters put the selector beside a 28-wide button; the selector's right
            ' padding of 3 keeps a gap between them, and the button carries a bottom padding of 6.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells =
                New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.ClientIDFilterSelector, .Padding = New Padding(0, 0, 3, 0)},
                    New ViewCell With {.Control = _cfg.Fields.ClientIDFilterSelector_Button, .WidthSizeType = SizeType.Absolute, .Width = 28, .Padding = New Padding(0, 0, 0, 6)}
                }})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells =
                New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.AccountManagerUIDFilterComboBox_Label}
                }})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells =
                New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.AccountManagerUIDFilterComboBox}
                }})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells =
                New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.StockTypeIDFilterComboBox_Label}
                }})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells =
                New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.StockTypeIDFilterComboBox}
                }})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells =
                New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.ProductTypeIDFilterComboBox_Label}
                }})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells =
                New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.ProductTypeIDFilterComboBox}
                }})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells =
                New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.ProductCategoryIDFilterComboBox_Label}
                }})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells =
                New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.ProductCategoryIDFilterComboBox}
                }})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})


            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells =
                New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.ProductIDFilterSelector_Label}
                }})
            ' Same selector-and-button layout as the client filter, with the same 3 and 6
            ' paddings.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells =
                New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.ProductIDFilterSelector, .Padding = New Padding(0, 0, 3, 0)},
                    New ViewCell With {.Control = _cfg.Fields.ProductIDFilterSelector_Button, .WidthSizeType = SizeType.Absolute, .Width = 28, .Padding = New Padding(0, 0, 0, 6)}
                }})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells =
                New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.ProducerIDFilterComboBox_Label}
                }})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells =
                New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.ProducerIDFilterComboBox}
                }})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})


            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells =
                New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.SupplierIDFilterSelector_Label}
                }})
            ' Third use of the selector-and-button layout; changing one of these rows without the
            ' others leaves the filters misaligned.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells =
                New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.SupplierIDFilterSelector, .Padding = New Padding(0, 0, 3, 0)},
                    New ViewCell With {.Control = _cfg.Fields.SupplierIDFilterSelector_Button, .WidthSizeType = SizeType.Absolute, .Width = 28, .Padding = New Padding(0, 0, 0, 6)}
                }})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            ' Date filters come in From and To pairs, order date first and then dispatch date,
            ' each using the same label, picker and spacer rows as the other filters.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells =
                New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.OrderDateFromFilterDatePicker_Label}
                }})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells =
                New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.OrderDateFromFilterDatePicker}
                }})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells =
                New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.OrderDateToFilterDatePicker_Label}
                }})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells =
                New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.OrderDateToFilterDatePicker}
                }})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells =
                New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.DispatchDateFromFilterDatePicker_Label}
                }})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells =
                New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.DispatchDateFromFilterDatePicker}
                }})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells =
                New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.DispatchDateToFilterDatePicker_Label}
                }})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells =
                New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.DispatchDateToFilterDatePicker}
                }})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            ' AddRow appends one more row after the last spacer, with no height given here.
            sections(0).ViewColumns(0).AddRow()
            ' The panel receives the sections together with the value 850. The fixed rows and top
            ' padding above add up to 852, so adding or removing a filter changes that total by
            ' 64.
            Return New Panel(sections, 850)
        End Function
    End Class
End Namespace
