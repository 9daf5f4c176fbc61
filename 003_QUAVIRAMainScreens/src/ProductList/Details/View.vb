' Builds the product list screen as a tree of ViewSection, ViewColumn, ViewRow and ViewCell
' objects and hands it to the CloudStreet layout classes, which do the actual sizing. Every
' control placed in the tree comes from the Fields of the Configuration given to the constructor;
' the view creates none of its own and only decides where each one sits. CreateScreen is the entry
' point: it lays out a fixed header, then a main section with an expanded filter column, a
' collapsed filter column and a content column. It calls GetFilterPanel, GetGridPanel and
' GetProduct_LabelPanel to build the nested panels, and registers the Grid and Product_Label tabs
' on the shared Tabs object. Initialise selects the Grid tab by that same name.
Imports Telerik.WinControls.UI
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Layout
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views
Imports CloudStreet.WinForms.Enums

Namespace ProductList.Details

    ''' <summary>
    ''' Keeps no layout state of its own apart from the configuration. Each CreateScreen call builds
    ''' fresh section lists, but every cell points at the same control instances held in
    ''' _cfg.Fields.
    ''' </summary>
    Public Class View
        ''' <summary>
        ''' Source of every control placed on the screen and of the Tabs object; set once in the
        ''' constructor and read by Initialise and by each builder method below.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Stores the configuration as given, without checks; a Nothing config only fails later,
        ''' when Initialise or CreateScreen dereferences _cfg.Fields.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' The "Grid" string must match the tab name CreateScreen passes to AddTabToTabDock;
        ''' renaming it in one place and not the other leaves this call selecting a name this class
        ''' never adds.
        ''' </summary>
        Public Sub Initialise()
            'always intiliaise with the grid tab
            _cfg.Fields.Tabs.SelectTab("Grid")
        End Sub


        ''' <summary>
        ''' Returns the root LayoutPanel for the whole screen. Sections, columns and rows are
        ''' reached by their position in the lists, so screen(0) is the header and screen(1) the
        ''' main area; inserting a section, column or row ahead of another shifts every index used
        ''' after it.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel
            ' Holds the top-level sections; the LayoutPanel built at the end receives this list as
            ' its whole content.
            Dim screen As New List(Of ViewSection)

            '----------------------------------------------------------------------------
            ' The Header
            '----------------------------------------------------------------------------
            screen.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118})
            ' The header section is fixed at 118 pixels and holds one column coloured from
            ' MAINFORMSV, with three fixed rows of 32, 32 and 29 pixels, 93 in all; the column's
            ' 10-pixel top and bottom padding adds 20 more, for 113.
            screen(0).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
            ' First header row: the title takes the percentage share of the width, while the user
            ' info label is held at a fixed 300 pixels beside it.
            screen(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            screen(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            screen(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})
            ' Second row carries only the subtitle, stretched across the full percentage width.
            screen(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            screen(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            ' Third row is the 29-pixel button bar. Its four buttons are fixed at 160, 160, 160
            ' and 213 pixels, 693 in all, and each has 10 pixels of right padding that separates
            ' it from the next.
            screen(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            screen(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AddProductButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            screen(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ExportReportButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            screen(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ExportLabelReportButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            screen(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DBUserProduct_ClearButton, .WidthSizeType = SizeType.Absolute, .Width = 213, .Padding = New Padding(0, 0, 10, 0)})
            ' Trailing cell with no control and no size set; it sits after the fixed-width buttons
            ' as filler, so adding a button means inserting it before this cell to keep the filler
            ' last.
            screen(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell)

            '----------------------------------------------------------------------------
            ' Main Content Panel
            '----------------------------------------------------------------------------
            screen.Add(New ViewSection)

            '  Filter Panel
            screen(1).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .WidthSizeType = SizeType.Absolute, .Width = 215, .Padding = New Padding(5, 0, 0, 10)})

            '  Expanded Filter Panel
            screen(1).ViewColumns(0).AddViewRow(New ViewRow With {.Padding = New Padding(0, 0, 2, 0), .HeightSizeType = SizeType.Absolute, .Height = 41, .ViewCells = New List(Of ViewCell) From {
                New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel},
                New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = SizeType.Absolute, .Width = 30}}})
            ' The expanded filter column is 215 pixels wide with four rows: a 41-pixel header
            ' holding the collapse button, this filter list row, a 22-pixel validation row and a
            ' 39-pixel apply/clear row. With 41 + 22 + 39 = 102 pixels fixed by the other three,
            ' this is the one row whose height is not set here. GetFilterPanel runs at this point,
            ' during CreateScreen, so the filter controls are placed each time the screen is
            ' built.
            screen(1).ViewColumns(0).AddViewRow(New ViewRow With {.Id = CloudStreet.WinForms.Constants.View.FILTER_PANEL, .ViewCells = New List(Of ViewCell) From {
                New ViewCell With {.Control = GetFilterPanel()}}})
            '  Validation Panel
            screen(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 22, .ViewCells = New List(Of ViewCell) From {
                New ViewCell With {.Control = _cfg.Fields.Filter_ValidationLabel}}})
            '  Apply/Clear Filter Panel
            screen(1).ViewColumns(0).AddViewRow(New ViewRow With {.Padding = New Padding(5, 0, 10, 0), .HeightSizeType = SizeType.Absolute, .Height = 39, .ViewCells = New List(Of ViewCell) From {
                New ViewCell With {.Control = _cfg.Fields.FilterPanelClearButton},
                New ViewCell With {.WidthSizeType = SizeType.Absolute, .Width = 10},
                New ViewCell With {.Control = _cfg.Fields.FilterPanelFilterButton}}})

            '  Collapsed Filter Panel
            screen(1).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.COLLAPSED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(5, 0, 2, 10), .WidthSizeType = SizeType.Absolute, .Width = 0}) 'Refer to FilterPanel.Display to view dynamic sizing of this section based on user interaction
            ' The collapsed column starts at 0 width, so at first only the expanded 215-pixel
            ' filter column takes space. Its first row uses the same 41-pixel height as the
            ' expanded column's header, with the 30-pixel expand button beside an empty filler
            ' cell.
            screen(1).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 41, .ViewCells = New List(Of ViewCell) From {
                New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = SizeType.Absolute, .Width = 30},
                New ViewCell
            }})
            ' A 100-pixel row holds the collapsed filter label, held to 36 pixels wide; the
            ' collapsed column has no other rows.
            screen(1).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 100, .ViewCells = New List(Of ViewCell) From {
                New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = SizeType.Absolute, .Width = 36}
            }})

            '  Content Panel
            screen(1).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})

            'Tabs
            _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())
            ' Both tab panels are built eagerly, so the Product_Label grid is placed in its layout
            ' even if that tab is never opened. The tabs are added before the tab dock is put into
            ' the content column below.
            _cfg.Fields.Tabs.AddTabToTabDock("Product_Label", GetProduct_LabelPanel())

            ' ViewColumns(2) is the content column only because it was added third, after the
            ' expanded and collapsed filter columns. The tab dock fills its single unsized row.
            screen(1).ViewColumns(2).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {
                New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}
            }})

            ' The root panel takes both sections and is tagged with the screen-level Id, from the
            ' same Constants.View set used to tag the header, filter and content regions above.
            Return New LayoutPanel(screen) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        ''' <summary>
        ''' Builds the Grid tab's panel: a percentage-sized grid area above a 35-pixel strip holding
        ''' Cancel and Save. Because the first section and its column and row are all 100 percent,
        ''' the grid takes whatever height is left after the fixed button strip.
        ''' </summary>
        Private Function GetGridPanel() As Panel
            Dim grid As New List(Of ViewSection)
            ' The section is 100 percent high, so it takes the space the fixed 35-pixel section
            ' added below does not use.
            grid.Add(New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100})
            grid(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            grid(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            ' Besides its own 6-pixel bottom padding, the grid is inset by the column's 10-pixel
            ' padding on every side.
            grid(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}) 'Removed padding to ensure that the grid views the full data

            ' The button strip section is 35 pixels high, but its only row is 30, which leaves 5
            ' pixels of the section outside that row.
            grid.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 35})
            grid(1).AddViewColumn(New ViewColumn)
            grid(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 30})
            ' Empty leading cell with no size. Cells follow list order, so this filler comes
            ' before the two buttons; moving it after them would put the filler on the other side.
            grid(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell)
            ' Cancel and Save are each 100 pixels wide with 10 pixels of right padding, so the two
            ' buttons take 200 pixels of width.
            grid(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.GridCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
            grid(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.GridSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

            ' With AutoScroll on and a minimum scroll size of 935 by 240, a tab area smaller than
            ' that scrolls rather than squeezing the grid and buttons further.
            Return New Panel(grid) With {.AutoScrollMinSize = New Size(935, 240), .AutoScroll = True}
        End Function

        ''' <summary>
        ''' Builds the Product_Label tab the same way as the Grid tab, but with one section only:
        ''' the label grid fills the whole panel and there is no Cancel/Save strip.
        ''' </summary>
        Private Function GetProduct_LabelPanel() As Panel
            Dim grid As New List(Of ViewSection)
            grid.Add(New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100})
            grid(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            grid(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            ' The same 6-pixel bottom padding and 10-pixel column padding as the Grid tab, so both
            ' grids sit at the same inset.
            grid(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Product_LabelGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}) 'Removed padding to ensure that the grid views the full data

            ' The minimum scroll height is 200 here, against 240 on the Grid tab, which also has
            ' to fit its 35-pixel button section.
            Return New Panel(grid) With {.AutoScrollMinSize = New Size(935, 200), .AutoScroll = True}
        End Function

        ''' <summary>
        ''' Builds the list of filter inputs shown in the expanded filter column. Everything sits in
        ''' one section with one column, and each AddViewRow appends a row, so the call order is the
        ''' top-to-bottom order on screen.
        ''' </summary>
        Private Function GetFilterPanel() As Panel
            Dim filter As New List(Of ViewSection)
            ' The 20-pixel top padding leaves a gap between the filter header row above this panel
            ' and the first filter label.
            filter.Add(New ViewSection With {
                .Padding = New Padding(0, 20, 0, 0)
            })


            ' The 5-pixel right padding keeps the inputs off the right edge of the 215-pixel
            ' filter column.
            filter(0).AddViewColumn(New ViewColumn With {
                .Padding = New Padding(0, 0, 5, 0)
            })

            '-------------------------------------------------------------------------------------------------
            '------------------------------------- Name Textbox ----------------------------------------------
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.DBSearchTextFilterTextBox_Label}}})
            ' Text and selector filters take three rows: a 23-pixel label row, a 29-pixel control
            ' row and a 12-pixel blank spacer, 64 pixels per filter. A new filter of this kind
            ' should follow the same three rows so the spacing matches.
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.DBSearchTextFilterTextBox}}})
            ' Spacer rows have no cells; they only reserve their 12 pixels between filters.
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            '-------------------------------------------------------------------------------------------------
            '------------------------------------- Is User Product CheckBox ----------------------------------------------
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
                New ViewCell With {.Control = _cfg.Fields.IsUserProductFilterCheckBox_Label},
                New ViewCell With {.Control = _cfg.Fields.IsUserProductFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            ' Checkbox filters fit on one 29-pixel row, with the label beside a checkbox held to
            ' 13 pixels wide, then the usual 12-pixel spacer: 41 pixels per filter instead of 64.
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            '-------------------------------------------------------------------------------------------------
            '------------------------------------- ProductTypeID Selector ----------------------------------------------
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProductTypeIDFilterComboBox_Label}}})
            ' The product type, category and subcategory selectors that follow each use the
            ' 64-pixel label, control and spacer layout.
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProductTypeIDFilterComboBox}}})
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            '-------------------------------------------------------------------------------------------------
            '------------------------------------- ProductCategoryID Selector ----------------------------------------------
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProductCategoryIDFilterComboBox_Label}}})
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProductCategoryIDFilterComboBox}}})
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            '-------------------------------------------------------------------------------------------------
            '------------------------------------- ProductSubCategoryID Selector ----------------------------------------------
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProductSubCategoryIDFilterComboBox_Label}}})
            ' The label takes the percentage share of the row here, and the control sits alone on
            ' the next row at full column width.
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProductSubCategoryIDFilterComboBox}}})
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            '-------------------------------------------------------------------------------------------------
            '------------------------------------- Is Organic CheckBox ----------------------------------------------
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
                New ViewCell With {.Control = _cfg.Fields.IsOrganicFilterCheckBox_Label},
                New ViewCell With {.Control = _cfg.Fields.IsOrganicFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            ' The organic, biodynamic, fine wine, sparkling, vegetarian and vegan checkboxes all
            ' use the single-row checkbox layout.
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            '-------------------------------------------------------------------------------------------------
            '------------------------------------- Is Biodynamic CheckBox ----------------------------------------------
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
                New ViewCell With {.Control = _cfg.Fields.IsBiodynamicFilterCheckBox_Label},
                New ViewCell With {.Control = _cfg.Fields.IsBiodynamicFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            '-------------------------------------------------------------------------------------------------
            '------------------------------------- Is FineWine CheckBox ----------------------------------------------
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
                New ViewCell With {.Control = _cfg.Fields.IsFineWineFilterCheckBox_Label},
                New ViewCell With {.Control = _cfg.Fields.IsFineWineFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            '-------------------------------------------------------------------------------------------------
            '------------------------------------- IS Sparkling Wine CheckBox ----------------------------------------------
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
                New ViewCell With {.Control = _cfg.Fields.IsSparklingFilterCheckBox_Label},
                New ViewCell With {.Control = _cfg.Fields.IsSparklingFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            ' Each checkbox keeps its label in an unsized cell, so only the 13-pixel checkbox
            ' width is fixed in the row.
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            '-------------------------------------------------------------------------------------------------
            '------------------------------------- IS Vegetarian CheckBox ----------------------------------------------
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
                New ViewCell With {.Control = _cfg.Fields.IsVegetarianFilterCheckBox_Label},
                New ViewCell With {.Control = _cfg.Fields.IsVegetarianFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            '-------------------------------------------------------------------------------------------------
            '------------------------------------- IS Vegan CheckBox ----------------------------------------------
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
                New ViewCell With {.Control = _cfg.Fields.IsVeganFilterCheckBox_Label},
                New ViewCell With {.Control = _cfg.Fields.IsVeganFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            '-------------------------------------------------------------------------------------------------
            '------------------------------------- Producer ID Selector ----------------------------------------------
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProducerIDFilterComboBox_Label}}})
            ' The producer and search region selectors go back to the 64-pixel label, control and
            ' spacer layout.
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProducerIDFilterComboBox}}})
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            '-------------------------------------------------------------------------------------------------
            '------------------------------------- Search RegionID Selector ----------------------------------------------
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.SearchRegionIDFilterComboBox_Label}}})
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.SearchRegionIDFilterComboBox}}})
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            '-------------------------------------------------------------------------------------------------
            '------------------------------------- Is Supplier Filter Panel----------------------------------------------
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.SupplierIDFilterSelector_Label}}})
            ' The supplier selector shares its 29-pixel row with a 28-pixel button. The selector's
            ' 3-pixel right padding separates the two, and the button's 6-pixel bottom padding
            ' leaves space under it within the row.
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.SupplierIDFilterSelector, .Padding = New Padding(0, 0, 3, 0)},
                                                                                                                                                  New ViewCell With {.Control = _cfg.Fields.SupplierIDFilterSelector_Button, .WidthSizeType = SizeType.Absolute, .Width = 28, .Padding = New Padding(0, 0, 0, 6)}}})
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            '-------------------------------------------------------------------------------------------------
            '------------------------------------- Is Agency Supplier CheckBox ----------------------------------------------
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
                New ViewCell With {.Control = _cfg.Fields.IsAgencyFilterCheckBox_Label},
                New ViewCell With {.Control = _cfg.Fields.IsAgencyFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            ' Agency, Vindies, Agency or Vindies, and Not Agency and Not Vindies are four separate
            ' checkboxes; this view only places them and applies no rule between them.
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            '-------------------------------------------------------------------------------------------------
            '------------------------------------- IS Vindies CheckBox ----------------------------------------------
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
                New ViewCell With {.Control = _cfg.Fields.IsVindiesFilterCheckBox_Label},
                New ViewCell With {.Control = _cfg.Fields.IsVindiesFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            '-------------------------------------------------------------------------------------------------
            '------------------------------------- IS Agency Or Vindies CheckBox ----------------------------------------------
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
                New ViewCell With {.Control = _cfg.Fields.IsAgencyOrVindiesFilterCheckBox_Label},
                New ViewCell With {.Control = _cfg.Fields.IsAgencyOrVindiesFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            '-------------------------------------------------------------------------------------------------
            '------------------------------------- Is NOT Agency AND NOT Vindies CheckBox --------------------------------------
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
                New ViewCell With {.Control = _cfg.Fields.IsNotAgencyAndNotVindiesFilterCheckBox_Label},
                New ViewCell With {.Control = _cfg.Fields.IsNotAgencyAndNotVindiesFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            ' The spacer after the last agency checkbox keeps the 12-pixel gap before the tag
            ' selector's label.
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            '-------------------------------------------------------------------------------------------------
            '------------------------------------- ProductTagID Selector ----------------------------------------------
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProductTagIDFilterComboBox_Label}}})
            ' The tag, variety and colour selectors that follow use the 64-pixel label, control
            ' and spacer layout.
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProductTagIDFilterComboBox}}})
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            '-------------------------------------------------------------------------------------------------
            '------------------------------------- ProductVarietyID Selector ----------------------------------------------
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProductVarietyIDFilterComboBox_Label}}})
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProductVarietyIDFilterComboBox}}})
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            '-------------------------------------------------------------------------------------------------
            '------------------------------------- ColourID Selector ----------------------------------------------
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ColourIDFilterComboBox_Label}}})
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ColourIDFilterComboBox}}})
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            '-------------------------------------------------------------------------------------------------
            '------------------------------------- Vintage  Textbox----------------------------------------------
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.VintageFilterTextBox_Label}}})
            ' Vintage and the minimum and maximum strength filters are plain textboxes in the same
            ' three-row layout.
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.VintageFilterTextBox}}})
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            '-------------------------------------------------------------------------------------------------
            '------------------------------------- MinProductStrength  Textbox----------------------------------------------
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.MinProductStrengthFilterTextBox_Label}}})
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.MinProductStrengthFilterTextBox}}})
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            '-------------------------------------------------------------------------------------------------
            '------------------------------------- MaxProductStrength  Textbox----------------------------------------------
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.MaxProductStrengthFilterTextBox_Label}}})
            ' Minimum and maximum strength sit one after the other as separate textboxes; this
            ' layout applies no check between their values.
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.MaxProductStrengthFilterTextBox}}})
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            '-------------------------------------------------------------------------------------------------
            '------------------------------------- ExciseCodeID Selector----------------------------------------------
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ExciseCodeIDFilterComboBox_Label}}})
            ' The excise code selector follows the same 23, 29 and 12 pixel rows as the other
            ' selectors.
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ExciseCodeIDFilterComboBox}}})
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            '-------------------------------------------------------------------------------------------------
            '------------------------------------- Is Added Date From DatePicker ----------------------------------------------
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.AddedDateFromFilterDatePicker_Label}}})
            ' The added-date picker uses the label, control and spacer layout rather than the
            ' single checkbox row.
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.AddedDateFromFilterDatePicker}}})
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            '-------------------------------------------------------------------------------------------------
            '------------------------------------- Is Pending CheckBox ----------------------------------------------
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
                New ViewCell With {.Control = _cfg.Fields.IsPendingFilterCheckBox_Label},
                New ViewCell With {.Control = _cfg.Fields.IsPendingFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            ' The pending checkbox and the four web checkboxes after it each use the 41-pixel
            ' single-row checkbox layout.
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            '-------------------------------------------------------------------------------------------------
            '------------------------------------- IS Web Always Selector ----------------------------------------------
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
                New ViewCell With {.Control = _cfg.Fields.IsWebAlwaysFilterCheckBox_Label},
                New ViewCell With {.Control = _cfg.Fields.IsWebAlwaysFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            '-------------------------------------------------------------------------------------------------
            '------------------------------------- IS Web If Stock Selector ----------------------------------------------
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
                New ViewCell With {.Control = _cfg.Fields.IsWebIfStockFilterCheckBox_Label},
                New ViewCell With {.Control = _cfg.Fields.IsWebIfStockFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            '-------------------------------------------------------------------------------------------------
            '------------------------------------- IS Web Bonded Selector ----------------------------------------------
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
                New ViewCell With {.Control = _cfg.Fields.IsWebBondedFilterCheckBox_Label},
                New ViewCell With {.Control = _cfg.Fields.IsWebBondedFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            '-------------------------------------------------------------------------------------------------
            '------------------------------------- IS Web Duty Paid Selector ----------------------------------------------
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
                New ViewCell With {.Control = _cfg.Fields.IsWebDutyPaidFilterCheckBox_Label},
                New ViewCell With {.Control = _cfg.Fields.IsWebDutyPaidFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            ' The spacer after the duty paid checkbox keeps the 12-pixel gap before the active
            ' checkbox.
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            '-------------------------------------------------------------------------------------------------
            '------------------------------------- IS Active CheckBox ----------------------------------------------
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
                New ViewCell With {.Control = _cfg.Fields.IsActiveFilterCheckBox_Label},
                New ViewCell With {.Control = _cfg.Fields.IsActiveFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            ' The spacer after the active checkbox is the last fixed-height row in the list.
            filter(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            ' Unlike the AddViewRow calls above, AddRow is called with no arguments, so this code
            ' gives the final row no height and no cells.
            filter(0).ViewColumns(0).AddRow()

            ' The panel is built from the single filter section and the literal 1663. That number
            ' is written here directly and is not derived from the row heights above, so adding or
            ' removing filter rows leaves it unchanged.
            Return New Panel(filter, 1663)
        End Function
    End Class
End Namespace
