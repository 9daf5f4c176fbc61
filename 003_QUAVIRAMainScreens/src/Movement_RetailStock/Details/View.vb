' Lays out a screen with a fixed-height header band above a band that holds an expanded filter
' column, a collapsed filter column and a content column with a tab dock. It builds this from the
' layout library's section, column, row and cell objects. Every control it places comes from the
' Fields of the Configuration passed to the constructor. CreateScreen builds the whole screen and
' calls GetGridPanel and GetCategorisedPanel to fill two tabs, and GetFilterPanel to build the
' long stack of filter fields. Initialise selects the tab named "Grid", which this class adds to
' the dock in CreateScreen, so CreateScreen runs first for that name to match a tab added here.
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views
Imports CloudStreet.WinForms.Constants

Namespace Movement_RetailStock.Details
    Public Class View

        ''' <summary>
        ''' Supplies every control placed by this class, including the tab dock, through its Fields.
        ''' It is set once in the constructor and is never replaced.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Only stores the configuration. No control is touched or placed until CreateScreen runs.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Selects the tab by the same "Grid" string that CreateScreen uses to register it, so both
        ''' strings must change together.
        ''' </summary>
        Public Sub Initialise()
            _cfg.Fields.Tabs.SelectTab("Grid")
        End Sub

        ''' <summary>
        ''' Returns the root LayoutPanel and, as a side effect, adds the "Grid" and "Categorised"
        ''' tabs to the shared tab dock on every call. Lookups such as ViewRows(2) or ViewColumns(2)
        ''' count from the order of the Add calls. Inserting, removing or moving an Add therefore
        ''' shifts the index of every later item, and each lookup that follows must be updated to
        ''' match.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel
            ' The first section is the header band, fixed at 118 pixels. Its three rows take 32 +
            ' 32 + 29 = 93 pixels, and the column's 10-pixel top and bottom padding adds 20,
            ' giving 113 within the 118.
            Dim sections = New List(Of ViewSection) From {
                New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118}
            }

            ' The header column gets the HEADER_PANEL Id and the ApplicationColor background. It
            ' is the only column in this section, so the lines below reach it as ViewColumns(0).
            sections(0).AddViewColumn(
                New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL,
                                     .BackColor = ApplicationColor,
                                     .ForeColor = ForeColor,
                                     .Padding = New Padding(10, 10, 10, 10)})
            ' Row 0 holds the title label at 100 percent width, followed by the user info label at
            ' a fixed 300 pixels after it.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})
            ' Row 1 holds only the subtitle, across the full width at 100 percent.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            ' Row 2 is 29 pixels high, 3 less than the two rows above, and holds the two export
            ' buttons side by side.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Each export button cell has a fixed width, 192 and 274 pixels, plus 10 pixels of
            ' right padding, which separates the two buttons and the second from what follows.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.ExportReportButton, .WidthSizeType = SizeType.Absolute, .Width = 192,
                    .Padding = New Padding(0, 0, 10, 0)})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.ExportCategorisedReportButton, .WidthSizeType = SizeType.Absolute, .Width = 274,
                    .Padding = New Padding(0, 0, 10, 0)})
            ' A blank cell with no control and no size settings closes the row after the two
            ' fixed-width buttons.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())

            ' The second section has no size settings. It holds three columns whose order of
            ' addition gives them indexes 0, 1 and 2.
            sections.Add(New ViewSection())
            ' The expanded filter column is 215 pixels wide and tagged EXPANDED_FILTER_PANEL. Its
            ' 10-pixel bottom padding keeps the button row off the lower edge.
            sections(1).AddViewColumn(
                New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL,
                                     .BackColor = ApplicationColor,
                                     .ForeColor = ForeColor,
                                     .WidthSizeType = SizeType.Absolute,
                                     .Width = 215,
                                     .Padding = New Padding(5, 0, 0, 10)})
            ' The top row of the expanded column holds the filter heading label next to a 30-pixel
            ' collapse button. Its 2-pixel right padding matches the right padding of the
            ' collapsed column.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Padding = New Padding(0, 0, 2, 0),
                                                   .HeightSizeType = SizeType.Absolute,
                                                   .Height = 41,
                                                   .ViewCells = New List(Of ViewCell) From {
                                                   New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel},
                                                   New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = SizeType.Absolute, .Width = 30}
                                                   }})
            ' The row tagged FILTER_PANEL has no height settings, unlike its fixed neighbours of
            ' 41, 22 and 39 pixels. It holds the stack of filter fields built by GetFilterPanel,
            ' which is called once here for each CreateScreen call.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Id = CloudStreet.WinForms.Constants.View.FILTER_PANEL,
                                                   .ViewCells = New List(Of ViewCell) From {
                                                   New ViewCell With {.Control = GetFilterPanel()}
                                                   }})
            ' A 22-pixel row for the filter validation label sits between the field stack and the
            ' buttons.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 22,
                                                   .ViewCells = New List(Of ViewCell) From {
                                                   New ViewCell With {.Control = _cfg.Fields.Filter_ValidationLabel}
                                                   }})
            ' The Clear and Filter buttons share the row, separated by an empty 10-pixel cell. The
            ' row's padding insets them by 5 pixels on the left and 10 on the right.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Padding = New Padding(5, 0, 10, 0),
                                                   .HeightSizeType = SizeType.Absolute,
                                                   .Height = 39,
                                                   .ViewCells = New List(Of ViewCell) From {
                                                   New ViewCell With {.Control = _cfg.Fields.FilterPanelClearButton},
                                                   New ViewCell With {.WidthSizeType = SizeType.Absolute, .Width = 10},
                                                   New ViewCell With {.Control = _cfg.Fields.FilterPanelFilterButton}
                                                   }})

            ' The collapsed filter column starts at width 0, so in the initial layout only the
            ' 215-pixel expanded column takes space. Both columns use the same colours and are
            ' told apart by their Id constants.
            sections(1).AddViewColumn(
                New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.COLLAPSED_FILTER_PANEL,
                                     .BackColor = ApplicationColor,
                                     .ForeColor = ForeColor,
                                     .Padding = New Padding(5, 0, 2, 10),
                                     .WidthSizeType = SizeType.Absolute,
                                     .Width = 0})
            ' The expand button is fixed at 30 pixels, the same width as the collapse button in
            ' the expanded column, and is followed by a blank cell.
            sections(1).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 41,
                                                   .ViewCells = New List(Of ViewCell) From {
                                                   New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = SizeType.Absolute, .Width = 30},
                                                   New ViewCell()
                                                   }})
            ' A 100-pixel-high row gives the collapsed filter label a cell 36 pixels wide.
            sections(1).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 100,
                                                   .ViewCells = New List(Of ViewCell) From {
                                                   New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = SizeType.Absolute, .Width = 36}
                                                   }})

            ' The third column, CONTENT_PANEL, has no width settings. It is ViewColumns(2) only
            ' because the two filter columns were added before it.
            sections(1).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})
            ' Both tabs are registered on the tab dock before the dock itself is placed in the
            ' content column. "Grid" is the name Initialise later selects.
            _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())
            _cfg.Fields.Tabs.AddTabToTabDock("Categorised", GetCategorisedPanel())
            ' The tab dock becomes the single cell of the content column, so both grid panels are
            ' reached through it rather than placed directly in the layout.
            sections(1).ViewColumns(2).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {
                                                   New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}
                                                   }})

            ' Wraps both sections in a LayoutPanel tagged SCREEN_PANEL, which is the value handed
            ' back to the caller.
            Return New LayoutPanel(sections) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        ''' <summary>
        ''' Wraps the main grid in a single cell at 100 percent width and height, with 10 pixels of
        ''' column padding on each side and 6 pixels of cell padding below the grid.
        ''' GetCategorisedPanel repeats this layout line for line, so a change made to one is not
        ''' applied to the other.
        ''' </summary>
        Private Function GetGridPanel() As Panel
            Dim sections = New List(Of ViewSection) From {
                New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}
            }
            sections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
                New ViewCell() With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            ' AutoScroll is switched on with a minimum scroll size of 935 by 200 pixels, the same
            ' pair used in GetCategorisedPanel.
            Return New Panel(sections) With {.AutoScrollMinSize = New Size(935, 200), .AutoScroll = True}
        End Function

        ''' <summary>
        ''' Same layout as GetGridPanel, with the categorised grid as its only control. The result
        ''' is registered as the "Categorised" tab.
        ''' </summary>
        Private Function GetCategorisedPanel() As Panel
            Dim sections = New List(Of ViewSection) From {
                New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}
            }
            sections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
                New ViewCell() With {.Control = _cfg.Fields.CategorisedGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            Return New Panel(sections) With {.AutoScrollMinSize = New Size(935, 200), .AutoScroll = True}
        End Function

        ''' <summary>
        ''' Builds the filter stack as one section with one column of rows. Each field is either a
        ''' 23-pixel label row plus a 29-pixel control row, or a single 29-pixel row with a label
        ''' and a 13-pixel check box, and each field is followed by a 12-pixel spacer. With 14
        ''' label-and-control fields at 23 + 29 + 12 = 64 pixels and 12 check box fields at 29 + 12
        ''' = 41 pixels, the fixed rows add up to 896 + 492 = 1388 pixels. The order of the
        ''' AddViewRow calls is the order of the fields on screen.
        ''' </summary>
        Private Function GetFilterPanel() As Panel
            ' The section's 20-pixel top padding sets the first label lower in the panel, and the
            ' column adds 5 pixels of padding on the right.
            Dim sections = New List(Of ViewSection) From {
                New ViewSection With {.Padding = New Padding(0, 20, 0, 0)}
            }
            sections(0).AddViewColumn(New ViewColumn With {.Padding = New Padding(0, 0, 5, 0)})

            ' The free-text search field comes first, as a label row followed by its text box row.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.DBSearchTextFilterTextBox_Label}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.DBSearchTextFilterTextBox}}})
            ' A spacer row with no cells; the same 12-pixel row follows every field below.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            ' Three combo boxes for type, category and subcategory follow in the same label,
            ' control and spacer pattern.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProductTypeIDFilterComboBox_Label}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProductTypeIDFilterComboBox}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProductCategoryIDFilterComboBox_Label}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProductCategoryIDFilterComboBox}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProductSubCategoryIDFilterComboBox_Label}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProductSubCategoryIDFilterComboBox}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            ' Selector fields place a 28-pixel button cell after the selector cell. The selector
            ' has 3 pixels of right padding to keep it off the button, and the button cell has 6
            ' pixels of bottom padding within the 29-pixel row.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProductIDFilterSelector_Label}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.ProductIDFilterSelector, .Padding = New Padding(0, 0, 3, 0)},
                    New ViewCell With {.Control = _cfg.Fields.ProductIDFilterSelector_Button, .WidthSizeType = SizeType.Absolute, .Width = 28, .Padding = New Padding(0, 0, 0, 6)}
                }})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            ' Check box fields need only one row: the label cell comes first with no size settings
            ' and the 13-pixel check box cell comes last, so the box follows the label at the end
            ' of the row.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.IsOrganicFilterCheckBox_Label},
                    New ViewCell With {.Control = _cfg.Fields.IsOrganicFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}
                }})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            ' The same single-row check box pattern repeats for the next five flags, each with its
            ' own spacer.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.IsBiodynamicFilterCheckBox_Label},
                    New ViewCell With {.Control = _cfg.Fields.IsBiodynamicFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}
                }})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.IsFineWineFilterCheckBox_Label},
                    New ViewCell With {.Control = _cfg.Fields.IsFineWineFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}
                }})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.IsSparklingFilterCheckBox_Label},
                    New ViewCell With {.Control = _cfg.Fields.IsSparklingFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}
                }})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.IsVegetarianFilterCheckBox_Label},
                    New ViewCell With {.Control = _cfg.Fields.IsVegetarianFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}
                }})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.IsVeganFilterCheckBox_Label},
                    New ViewCell With {.Control = _cfg.Fields.IsVeganFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}
                }})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            ' The producer and region combo boxes return to the two-row label and control pattern.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProducerIDFilterComboBox_Label}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProducerIDFilterComboBox}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.SearchRegionIDFilterComboBox_Label}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.SearchRegionIDFilterComboBox}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            ' The second selector field is laid out exactly like the product selector above, with
            ' the same 3-pixel gap and 28-pixel button.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.SupplierIDFilterSelector_Label}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.SupplierIDFilterSelector, .Padding = New Padding(0, 0, 3, 0)},
                    New ViewCell With {.Control = _cfg.Fields.SupplierIDFilterSelector_Button, .WidthSizeType = SizeType.Absolute, .Width = 28, .Padding = New Padding(0, 0, 0, 6)}
                }})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            ' IsAgency, IsVindies, IsAgencyOrVindies and IsNotAgencyAndNotVindies each get their
            ' own check box row. The layout only places them and does not link their values.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.IsAgencyFilterCheckBox_Label},
                    New ViewCell With {.Control = _cfg.Fields.IsAgencyFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}
                }})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.IsVindiesFilterCheckBox_Label},
                    New ViewCell With {.Control = _cfg.Fields.IsVindiesFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}
                }})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.IsAgencyOrVindiesFilterCheckBox_Label},
                    New ViewCell With {.Control = _cfg.Fields.IsAgencyOrVindiesFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}
                }})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.IsNotAgencyAndNotVindiesFilterCheckBox_Label},
                    New ViewCell With {.Control = _cfg.Fields.IsNotAgencyAndNotVindiesFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}
                }})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            ' Three more combo boxes for tag, variety and colour follow, each as a label row and
            ' control row.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProductTagIDFilterComboBox_Label}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProductTagIDFilterComboBox}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProductVarietyIDFilterComboBox_Label}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProductVarietyIDFilterComboBox}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ColourIDFilterComboBox_Label}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ColourIDFilterComboBox}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            ' Vintage, then the minimum and maximum strength text boxes, each form a separate
            ' label and control pair, with the minimum placed above the maximum.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.VintageFilterTextBox_Label}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.VintageFilterTextBox}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.MinProductStrengthFilterTextBox_Label}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.MinProductStrengthFilterTextBox}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.MaxProductStrengthFilterTextBox_Label}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.MaxProductStrengthFilterTextBox}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            ' The last two check box rows are IsActive and HasStock, each followed by its spacer
            ' like every field before it.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.IsActiveFilterCheckBox_Label},
                    New ViewCell With {.Control = _cfg.Fields.IsActiveFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}
                }})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.HasStockFilterCheckBox_Label},
                    New ViewCell With {.Control = _cfg.Fields.HasStockFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}
                }})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            ' A final row with no size settings and no cells is appended after the last 12-pixel
            ' spacer.
            sections(0).ViewColumns(0).AddRow()
            Return New Panel(sections, 1400)
        End Function

    End Class
End Namespace
