' Builds the layout of a list screen: a header band, a filter sidebar and a grid, described as
' nested ViewSection, ViewColumn, ViewRow and ViewCell objects. Every control placed comes from
' the Fields of the Configuration passed to the constructor. CreateScreen returns the root
' LayoutPanel, which has a fixed-height header section above a section with three columns: an
' expanded filter column, a collapsed filter column and a content column. GetFilterPanel and
' GetGridPanel build nested Panels; the grid panel is registered as the "Grid" tab of the tab dock
' that fills the content column. Initialise selects that tab, so it relies on CreateScreen having
' added it first.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Layout
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views

Namespace ClientStock.List

    ''' <summary>
    ''' The configuration reference is the only state kept here. Each CreateScreen call builds new
    ''' section lists and panels, but it places the same control instances taken from _cfg.Fields.
    ''' </summary>
    Public Class View

        ''' <summary>
        ''' Supplies the header labels, buttons, filter controls, grid and tab dock that the layout
        ''' places. Being ReadOnly, it stays the configuration the View was constructed with.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#Region "Construction & Destruction"
        ''' <summary>
        ''' Only stores the reference; no layout is built until CreateScreen runs. Nothing checks
        ''' for Nothing here, so a missing configuration first fails with a NullReferenceException
        ''' when Fields is read.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub
#End Region

#Region "Public Methods"
        ''' <summary>
        ''' Selects the tab keyed "Grid", the same key CreateScreen passes to AddTabToTabDock. This
        ''' method is therefore meant to run after CreateScreen has added that tab to the dock.
        ''' </summary>
        Public Sub Initialise()
            _cfg.Fields.Tabs.SelectTab("Grid")

        End Sub
#End Region

#Region "Create Screen"
        ''' <summary>
        ''' Builds two sections. Section 0 is the header and section 1 holds the filter and content
        ''' columns, with the filter and grid panels created through the helper methods. It returns
        ''' them wrapped in a LayoutPanel. The positional indexes used below (ViewColumns(0..2),
        ''' ViewRows(0..2)) follow the order of the Add calls, so inserting a column or row earlier
        ''' shifts every later index.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel

            ' The header height is fixed at 118. Its three rows of 32, 32 and 29 total 93, and the
            ' column's top and bottom padding of 10 each bring that to 113, which leaves 5 pixels
            ' spare. Taller rows or more padding would need this height raised.
            Dim sections As New List(Of ViewSection) From {
                New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118}}

            ' The header column takes its background and text colours from MAINFORMSV, as both
            ' filter columns do, so the three share one colour scheme.
            sections(0).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})

            ' First header row: the title cell is sized by percentage and the user info cell has a
            ' fixed 300-pixel width beside it.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})

            ' Second header row holds only the subtitle, sized at 100 percent.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

            ' Button row: two fixed 160-pixel buttons, each with 10 pixels of right padding to
            ' separate them.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.RefreshClientStockButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ExportReportButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            ' This empty cell has no size settings and sits after the two fixed-width buttons in
            ' the row.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell)

            ' The second section sets no height type or height, unlike the absolute 118 of the
            ' header above it.
            sections.Add(New ViewSection)

            ' The expanded filter column is fixed at 215 pixels wide, with 5 pixels of left
            ' padding and 10 of bottom padding.
            sections(1).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .WidthSizeType = SizeType.Absolute, .Width = 215, .Padding = New Padding(5, 0, 0, 10)})
            ' Title row of the expanded column, 41 pixels high: the expanded-filter label, then a
            ' 30-pixel collapse button.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Padding = New Padding(0, 0, 2, 0), .HeightSizeType = SizeType.Absolute, .Height = 41,
                                                  .ViewCells = New List(Of ViewCell) From {
                                                      New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel},
                                                      New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = SizeType.Absolute, .Width = 30}}})
            ' The filter panel row sets no height, unlike the fixed rows around it, and it carries
            ' the FILTER_PANEL id. GetFilterPanel is called here, so the filter Panel is created
            ' during CreateScreen.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Id = CloudStreet.WinForms.Constants.View.FILTER_PANEL,
                                                  .ViewCells = New List(Of ViewCell) From {
                                                      New ViewCell With {.Control = GetFilterPanel()}}})
            ' A 22-pixel row below the filters holds the filter validation label.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 22,
                                                  .ViewCells = New List(Of ViewCell) From {
                                                      New ViewCell With {.Control = _cfg.Fields.Filter_ValidationLabel}}})
            ' Action row, 39 pixels high: the clear and filter buttons sit on either side of an
            ' empty 10-pixel spacer cell, with 5 pixels of padding on the left and 10 on the
            ' right.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Padding = New Padding(5, 0, 10, 0), .HeightSizeType = SizeType.Absolute, .Height = 39,
                                                  .ViewCells = New List(Of ViewCell) From {
                                                      New ViewCell With {.Control = _cfg.Fields.FilterPanelClearButton},
                                                      New ViewCell With {.WidthSizeType = SizeType.Absolute, .Width = 10},
                                                      New ViewCell With {.Control = _cfg.Fields.FilterPanelFilterButton}}})

            ' The collapsed filter column is created with an absolute width of 0, so it takes no
            ' horizontal space when the screen is first built, while the 215-pixel expanded column
            ' is visible.
            sections(1).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.COLLAPSED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor,
                                                           .Padding = New Padding(5, 0, 2, 10), .WidthSizeType = SizeType.Absolute, .Width = 0})
            ' Top row of the collapsed column: a 30-pixel expand button followed by an empty cell.
            ' Its 41-pixel height matches the expanded column's title row.
            sections(1).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 41,
                                                  .ViewCells = New List(Of ViewCell) From {
                                                      New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = SizeType.Absolute, .Width = 30},
                                                      New ViewCell}})
            ' A 100-pixel-high row holds the collapsed-filter label in a 36-pixel-wide cell.
            sections(1).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 100,
                                                  .ViewCells = New List(Of ViewCell) From {
                                                      New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = SizeType.Absolute, .Width = 36}}})

            ' The content column is added third, so it is ViewColumns(2). It sets no width, unlike
            ' the two fixed filter columns.
            sections(1).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})

            ' Registers the grid panel under the "Grid" key before the TabDock is placed in the
            ' layout. Initialise selects the tab by this same key, so the two strings must stay
            ' identical.
            _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())

            ' The only row of the content column holds the tab dock itself, which carries the grid
            ' tab added above.
            sections(1).ViewColumns(2).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {
                                                      New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}})

            ' The root panel is built from both sections and tagged with the SCREEN_PANEL id. The
            ' second constructor argument is Nothing here.
            Return New LayoutPanel(sections, Nothing) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}

        End Function

        ''' <summary>
        ''' Wraps the grid in a single-cell layout that fills its parent by percentage. The
        ''' resulting Panel is then treated as a Telerik RadScrollablePanel so that a minimum scroll
        ''' size can be set.
        ''' </summary>
        Private Function GetGridPanel() As Panel

            ' One section, 100 percent high, so the grid area follows the height of whatever hosts
            ' the panel.
            Dim sections As New List(Of ViewSection) From {
                New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}}

            ' A single full-width column with 10 pixels of padding on every side frames the grid.
            sections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            ' The grid cell fills the row, with 6 pixels of bottom padding.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            Dim pnl As Panel
            ' Both extra constructor arguments are Nothing, whereas GetFilterPanel passes a number
            ' as the second one.
            pnl = New Panel(sections, Nothing, Nothing)

            ' DirectCast raises an InvalidCastException at runtime unless this Panel really is a
            ' RadScrollablePanel. With AutoScroll on, scroll bars appear once the visible area
            ' falls below 935 by 200 pixels, instead of the grid being squeezed further.
            DirectCast(pnl, Telerik.WinControls.UI.RadScrollablePanel).AutoScrollMinSize = New Size(935, 200)
            DirectCast(pnl, Telerik.WinControls.UI.RadScrollablePanel).AutoScroll = True

            Return pnl

        End Function

        ''' <summary>
        ''' Stacks every filter control in a single column. Text boxes, combo boxes and selectors
        ''' follow a label row of 23, a control row of 29 and a 12-pixel spacer, 64 pixels per
        ''' filter. Checkboxes take a 29-pixel row and a 12-pixel spacer, 41 per filter. The 13
        ''' labelled filters (832) and 11 checkboxes (451) total 1283 pixels of fixed rows, plus 20
        ''' pixels of top padding on the section.
        ''' </summary>
        Private Function GetFilterPanel() As Panel

            ' A 20-pixel top padding separates the first filter label from the title row of the
            ' expanded column.
            Dim sections As New List(Of ViewSection) From {
                New ViewSection With {.Padding = New Padding(0, 20, 0, 0)}}

            ' A 5-pixel right padding keeps the controls off the right edge of the 215-pixel
            ' sidebar.
            sections(0).AddViewColumn(New ViewColumn With {.Padding = New Padding(0, 0, 5, 0)})

            ' First filter group, a free-text search box. It sets the label, control and spacer
            ' pattern that each labelled filter below repeats.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.DBSearchTextFilterTextBox_Label}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.DBSearchTextFilterTextBox}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.LocationIDFilterComboBox_Label}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.LocationIDFilterComboBox}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ClientIDFilterSelector_Label}}})
            ' Selector rows pair the selector, with 3 pixels of right padding, with a fixed
            ' 28-pixel button that has 6 pixels of bottom padding. This layout differs from the
            ' single-cell combo box rows.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.ClientIDFilterSelector, .Padding = New Padding(0, 0, 3, 0)},
                    New ViewCell With {.Control = _cfg.Fields.ClientIDFilterSelector_Button, .WidthSizeType = SizeType.Absolute, .Width = 28, .Padding = New Padding(0, 0, 0, 6)}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProductIDFilterSelector_Label}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.ProductIDFilterSelector, .Padding = New Padding(0, 0, 3, 0)},
                    New ViewCell With {.Control = _cfg.Fields.ProductIDFilterSelector_Button, .WidthSizeType = SizeType.Absolute, .Width = 28, .Padding = New Padding(0, 0, 0, 6)}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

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

            ' Checkbox rows put the label first with no width set, and the checkbox last in a
            ' fixed 13-pixel cell, so the boxes line up on the right.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.IsOrganicFilterCheckBox_Label},
                    New ViewCell With {.Control = _cfg.Fields.IsOrganicFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.IsBiodynamicFilterCheckBox_Label},
                    New ViewCell With {.Control = _cfg.Fields.IsBiodynamicFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.IsFineWineFilterCheckBox_Label},
                    New ViewCell With {.Control = _cfg.Fields.IsFineWineFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.IsSparklingFilterCheckBox_Label},
                    New ViewCell With {.Control = _cfg.Fields.IsSparklingFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.IsVegetarianFilterCheckBox_Label},
                    New ViewCell With {.Control = _cfg.Fields.IsVegetarianFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.IsVeganFilterCheckBox_Label},
                    New ViewCell With {.Control = _cfg.Fields.IsVeganFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProducerIDFilterComboBox_Label}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProducerIDFilterComboBox}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterRegionIDFilterComboBox_Label}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterRegionIDFilterComboBox}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterVarietyIDFilterComboBox_Label}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterVarietyIDFilterComboBox}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ColourIDFilterComboBox_Label}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ColourIDFilterComboBox}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.SalesOrderNoFilterTextBox_Label}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.SalesOrderNoFilterTextBox}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.PurchaseOrderNoFilterTextBox_Label}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.PurchaseOrderNoFilterTextBox}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            ' Each agency and its "not" counterpart get two separate checkbox rows. Nothing in
            ' this layout links the two, so any rule between them lives elsewhere.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.IsWWAgencyFilterCheckBox_Label},
                    New ViewCell With {.Control = _cfg.Fields.IsWWAgencyFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.IsNotWWAgencyFilterCheckBox_Label},
                    New ViewCell With {.Control = _cfg.Fields.IsNotWWAgencyFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.IsWooCommerceFilterCheckBox_Label},
                    New ViewCell With {.Control = _cfg.Fields.IsWooCommerceFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.IsNotWooCommerceFilterCheckBox_Label},
                    New ViewCell With {.Control = _cfg.Fields.IsNotWooCommerceFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            ' The stock checkbox is the last filter, and it is followed by a final 12-pixel spacer
            ' like every other group.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.IsNonZeroStockFilterCheckBox_Label},
                    New ViewCell With {.Control = _cfg.Fields.IsNonZeroStockFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            ' A row added with AddRow and no explicit size comes after the last fixed-height
            ' spacer.
            sections(0).ViewColumns(0).AddRow()

            ' Unlike the grid panel, this Panel gets 1295 as its second constructor argument. The
            ' row heights and filter groups above are what determine the fixed content the panel
            ' holds.
            Return New Panel(sections, 1295, Nothing)

        End Function


#End Region


    End Class

End Namespace
