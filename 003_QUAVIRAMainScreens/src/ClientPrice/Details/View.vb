' Assembles the client price screen as a tree of layout sections, columns, rows and cells, placing
' controls that the shared configuration already holds in its Fields rather than creating any
' here. CreateScreen builds the top-level panel: a fixed-height header with titles, user info and
' four action buttons, then a body of three side-by-side columns for expanded filters, collapsed
' filters and content. GetFilterPanel and GetClientPricePanel build the nested panels for the
' filter list and the price grid. The grid panel is registered as a tab under the key
' "ClientPrice" before the tab dock is placed, and Initialise selects that same key, so the two
' string literals must stay identical. Positions in the tree are reached by index, so each index
' depends on the order in which sections, columns and rows were added before it.
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views

Namespace ClientPrice.Details
    ''' <summary>
    ''' Keeps no state besides the configuration; every control and the tab container it lays out
    ''' are read from that configuration's Fields.
    ''' </summary>
    Public Class View

#Region "Fields"

        ''' <summary>
        ''' Set once in the constructor and never reassigned; both Initialise and CreateScreen read
        ''' their controls and tabs through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#End Region

#Region "Constructors"

        ''' <summary>
        ''' The configuration is stored without any check, so a Nothing value fails only later, when
        ''' Initialise or CreateScreen first reads its Fields.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Selects the tab by the key that CreateScreen passes to AddTabToTabDock; renaming one
        ''' string without the other breaks the match.
        ''' </summary>
        Public Sub Initialise()
            _cfg.Fields.Tabs.SelectTab("ClientPrice")
        End Sub

        ''' <summary>
        ''' Section 0 is the header and section 1 the body, whose columns are expanded filters
        ''' (index 0), collapsed filters (index 1) and content (index 2). Every later ViewColumns(n)
        ''' and ViewRows(n) lookup relies on that insertion order, so adding a column or row earlier
        ''' shifts the indexes after it.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel

            ' LAYOUT VIEWS
            Dim _views = New List(Of ViewSection) From
                {
                    New ViewSection With
                        {
                            .HeightSizeType = SizeType.Absolute,
                            .Height = 118
                        }
                }

            ' The header column gets the application colours and 10 pixels of padding on every
            ' side, inside a section fixed at 118 pixels high.
            _views(0).AddViewColumn(New ViewColumn With {
                    .Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL,
                    .BackColor = MAINFORMSV.ApplicationColor,
                    .ForeColor = MAINFORMSV.ForeColor,
                    .Padding = New Padding(10, 10, 10, 10)
                })
            ' Header rows are fixed at 32, 32 and 29 pixels, 93 in total; row 0 pairs a
            ' percentage-sized title with a user info label fixed at 300 pixels.
            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            _views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            _views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})
            ' The second header row holds only the subtitle, again sized by percentage.
            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            _views(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            ' The action bar is row index 2 because two rows were added to this column before it.
            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Each action button is fixed-width with 10 pixels of right padding as the gap to the
            ' next; three are 160 pixels and the last 165, so buttons and gaps take 645 + 40 = 685
            ' pixels.
            _views(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AddClientPriceButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            _views(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AddSalesOrder_GenerateButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            _views(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ExportClientPrice_ClientReportButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            _views(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ExportClientPrice_InternalReportButton, .WidthSizeType = SizeType.Absolute, .Width = 165, .Padding = New Padding(0, 0, 10, 0)})
            ' This trailing cell carries no control and no size settings, so it keeps ViewCell
            ' defaults after the fixed-width buttons.
            _views(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())

            ' The body section is created with default sizing, unlike the header's absolute 118
            ' pixels.
            _views.Add(New ViewSection())

            ' The expanded filter column is fixed at 215 pixels wide and shares the header's
            ' colours.
            _views(1).AddViewColumn(New ViewColumn With {
                    .Id = CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL,
                    .BackColor = MAINFORMSV.ApplicationColor,
                    .ForeColor = MAINFORMSV.ForeColor,
                    .WidthSizeType = SizeType.Absolute,
                    .Width = 215,
                    .Padding = New Padding(5, 0, 0, 10)
                })
            ' The title row of the expanded filters is 41 pixels high; the label keeps default
            ' width and the collapse button takes a fixed 30 pixels.
            _views(1).ViewColumns(0).AddViewRow(New ViewRow With {
                    .Padding = New Padding(0, 0, 2, 0),
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 41,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel},
                        New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = SizeType.Absolute, .Width = 30}
                    }
                })
            ' This row has no height set, unlike the fixed rows around it, and holds the panel
            ' built by GetFilterPanel under the filter panel id.
            _views(1).ViewColumns(0).AddViewRow(New ViewRow With {
                    .Id = CloudStreet.WinForms.Constants.View.FILTER_PANEL,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {.Control = GetFilterPanel()}
                    }
                })
            ' A 22-pixel row below the filter list holds the validation label.
            _views(1).ViewColumns(0).AddViewRow(New ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 22,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {.Control = _cfg.Fields.Filter_ValidationLabel}
                    }
                })
            ' The Clear and Filter buttons are separated by an empty 10-pixel cell that acts as a
            ' gap.
            _views(1).ViewColumns(0).AddViewRow(New ViewRow With {
                    .Padding = New Padding(5, 0, 10, 0),
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 39,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {.Control = _cfg.Fields.FilterPanelClearButton},
                        New ViewCell With {.WidthSizeType = SizeType.Absolute, .Width = 10},
                        New ViewCell With {.Control = _cfg.Fields.FilterPanelFilterButton}
                    }
                })

            ' The collapsed filter column starts at an absolute width of 0, so at creation only
            ' the expanded column takes up width; its right padding is 2 pixels where the expanded
            ' column has 0.
            _views(1).AddViewColumn(New ViewColumn With {
                    .Id = CloudStreet.WinForms.Constants.View.COLLAPSED_FILTER_PANEL,
                    .BackColor = MAINFORMSV.ApplicationColor,
                    .ForeColor = MAINFORMSV.ForeColor,
                    .Padding = New Padding(5, 0, 2, 10),
                    .WidthSizeType = SizeType.Absolute,
                    .Width = 0
                })
            ' The expand button gets a fixed 30-pixel cell, the same width as the collapse button
            ' in the expanded column, followed by an empty cell.
            _views(1).ViewColumns(1).AddViewRow(New ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 41,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = SizeType.Absolute, .Width = 30},
                        New ViewCell()
                    }
                })
            ' A 100-pixel row holds the collapsed filter label in a cell fixed at 36 pixels wide.
            _views(1).ViewColumns(1).AddViewRow(New ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 100,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = SizeType.Absolute, .Width = 36}
                    }
                })

            ' The content column carries only an id and keeps default sizing.
            _views(1).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})
            ' The client price panel is added to the tab dock before the dock is placed in a cell,
            ' so the dock already holds this tab when it joins the layout.
            _cfg.Fields.Tabs.AddTabToTabDock("ClientPrice", GetClientPricePanel())
            ' The content column's single row holds the tab dock from the configuration rather
            ' than the client price panel itself.
            _views(1).ViewColumns(2).AddViewRow(New ViewRow With {
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}
                    }
                })

            ' SCREEN PANEL
            Return New LayoutPanel(_views) With {
                    .Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL
                }

        End Function

#End Region

#Region "Functions"

#Region "Clients View"

        ''' <summary>
        ''' Builds the panel shown inside the client price tab: a grid filling the upper section and
        ''' a fixed button bar below it.
        ''' </summary>
        Private Function GetClientPricePanel() As Panel

            ' The grid section takes 100 percent of the height, while the button section added
            ' after it is fixed at 35 pixels.
            Dim views = New List(Of ViewSection) From
                {
                    New ViewSection With
                        {
                            .HeightSizeType = SizeType.Percent,
                            .Height = 100
                        }
                }

            ' One column padded 10 pixels on every side with one row and one cell at 100 percent,
            ' so the grid fills the column.
            views(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            ' The grid keeps 6 pixels of bottom padding as space above the button bar.
            views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientPriceGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            views.Add(New ViewSection With
                {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 35
                })

            views(1).AddViewColumn(New ViewColumn())
            ' The button bar column keeps default settings; its single row is 30 pixels inside the
            ' 35-pixel section.
            views(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 30})
            ' An empty cell comes first, then Cancel and Save, each fixed at 100 pixels with 10
            ' pixels of right padding.
            views(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
            views(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientPriceCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
            views(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientPriceSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

            ' The two omitted constructor arguments keep their defaults; with AutoScroll on, a
            ' minimum scroll size of 935 by 240 lets the content scroll once the panel is smaller
            ' than that in either direction.
            Return New Panel(views, , ) With {.AutoScrollMinSize = New System.Drawing.Size(935, 240), .AutoScroll = True}

        End Function

#End Region

        ''' <summary>
        ''' Builds the vertical list of filter controls for the expanded filter column. Each filter
        ''' is either a 23-pixel label row over a 29-pixel control row, or one 29-pixel row pairing
        ''' a label with a 13-pixel checkbox, and is followed by a 12-pixel spacer row; a new filter
        ''' added with the same rows keeps the spacing even.
        ''' </summary>
        Private Function GetFilterPanel() As Panel

            ' The single section has 20 pixels of top padding; its one column is padded 5 pixels
            ' on the right.
            Dim _views = New List(Of ViewSection) From
                {
                    New ViewSection With
                        {
                            .Padding = New Padding(0, 20, 0, 0)
                        }
                }

            _views(0).AddViewColumn(New ViewColumn With {.Padding = New Padding(0, 0, 5, 0)})

            ' The text search filter comes first: its label row, then the text box row.
            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                    .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.DBSearchTextFilterTextBox_Label}}})
            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.DBSearchTextFilterTextBox}}})
            ' An empty 12-pixel spacer row, repeated after every filter below.
            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                    .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ClientIDFilterSelector_Label}}})
            ' Selector rows place the selector beside a 28-pixel button; the selector keeps 3
            ' pixels of right padding and the button 6 pixels of bottom padding.
            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {.Control = _cfg.Fields.ClientIDFilterSelector, .Padding = New Padding(0, 0, 3, 0)},
                        New ViewCell With {.Control = _cfg.Fields.ClientIDFilterSelector_Button, .WidthSizeType = SizeType.Absolute, .Width = 28, .Padding = New Padding(0, 0, 0, 6)}}})
            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            ' The price group filter uses the plain label-over-combo pattern.
            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                    .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ClientPriceGroupIDFilterComboBox_Label}}})
            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ClientPriceGroupIDFilterComboBox}}})
            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                    .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.SupplierIDFilterSelector_Label}}})
            ' The supplier selector repeats the selector-plus-button layout of the client selector
            ' above.
            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {.Control = _cfg.Fields.SupplierIDFilterSelector, .Padding = New Padding(0, 0, 3, 0)},
                        New ViewCell With {.Control = _cfg.Fields.SupplierIDFilterSelector_Button, .WidthSizeType = SizeType.Absolute, .Width = 28, .Padding = New Padding(0, 0, 0, 6)}}})
            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            ' Checkbox filters use a single 29-pixel row: the label keeps default width and the
            ' checkbox takes a fixed 13 pixels.
            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {.Control = _cfg.Fields.IsAgencyFilterCheckBox_Label},
                        New ViewCell With {.Control = _cfg.Fields.IsAgencyFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {.Control = _cfg.Fields.IsVindiesFilterCheckBox_Label},
                        New ViewCell With {.Control = _cfg.Fields.IsVindiesFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {.Control = _cfg.Fields.IsAgencyOrVindiesFilterCheckBox_Label},
                        New ViewCell With {.Control = _cfg.Fields.IsAgencyOrVindiesFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {.Control = _cfg.Fields.IsNotAgencyAndNotVindiesFilterCheckBox_Label},
                        New ViewCell With {.Control = _cfg.Fields.IsNotAgencyAndNotVindiesFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            ' The product filters start here: type, category and subcategory combos, each with a
            ' label row above.
            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                    .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProductTypeIDFilterComboBox_Label}}})
            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProductTypeIDFilterComboBox}}})
            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                    .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProductCategoryIDFilterComboBox_Label}}})
            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProductCategoryIDFilterComboBox}}})
            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                    .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProductSubCategoryIDFilterComboBox_Label}}})
            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProductSubCategoryIDFilterComboBox}}})
            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            ' A second run of checkbox filters, laid out like the four above.
            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {.Control = _cfg.Fields.IsOrganicFilterCheckBox_Label},
                        New ViewCell With {.Control = _cfg.Fields.IsOrganicFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {.Control = _cfg.Fields.IsBiodynamicFilterCheckBox_Label},
                        New ViewCell With {.Control = _cfg.Fields.IsBiodynamicFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {.Control = _cfg.Fields.IsFineWineFilterCheckBox_Label},
                        New ViewCell With {.Control = _cfg.Fields.IsFineWineFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {.Control = _cfg.Fields.IsSparklingFilterCheckBox_Label},
                        New ViewCell With {.Control = _cfg.Fields.IsSparklingFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {.Control = _cfg.Fields.IsVegetarianFilterCheckBox_Label},
                        New ViewCell With {.Control = _cfg.Fields.IsVegetarianFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {.Control = _cfg.Fields.IsVeganFilterCheckBox_Label},
                        New ViewCell With {.Control = _cfg.Fields.IsVeganFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                    .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProducerIDFilterComboBox_Label}}})
            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProducerIDFilterComboBox}}})
            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                    .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProductIDFilterSelector_Label}}})
            ' The product selector repeats the selector-plus-button layout with the same widths
            ' and padding.
            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {.Control = _cfg.Fields.ProductIDFilterSelector, .Padding = New Padding(0, 0, 3, 0)},
                        New ViewCell With {.Control = _cfg.Fields.ProductIDFilterSelector_Button, .WidthSizeType = SizeType.Absolute, .Width = 28, .Padding = New Padding(0, 0, 0, 6)}}})
            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            ' The minimum and maximum strength text boxes each get their own label and control
            ' rows.
            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                    .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.MinProductStrengthFilterTextBox_Label}}})
            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.MinProductStrengthFilterTextBox}}})
            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                    .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.MaxProductStrengthFilterTextBox_Label}}})
            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.MaxProductStrengthFilterTextBox}}})
            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            ' The account manager combo is the last filter in the list.
            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                    .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.AccountManagerUIDFilterComboBox_Label}}})
            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.AccountManagerUIDFilterComboBox}}})
            _views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            ' A final row is added without settings after all fixed rows; those fixed rows total
            ' 1178 pixels, from twelve label-and-control filters at 64 each and ten checkbox
            ' filters at 41 each, plus 20 pixels of section top padding.
            _views(0).ViewColumns(0).AddRow()

            ' Unlike GetClientPricePanel, this panel is built with a numeric second argument and
            ' sets no scroll properties here.
            Return New Panel(_views, 1196)

        End Function

#End Region

    End Class
End Namespace
