' Builds the WinForms layout for a list screen with a header band, a filter column that has
' expanded and collapsed forms, and a content area. The content area holds a tab dock whose "Grid"
' tab contains the data grid and its Cancel and Save buttons. Every control comes from the Fields
' of the Configuration passed to the constructor; View only arranges those controls into nested
' CloudStreet sections, columns, rows and cells. CreateScreen builds the outer tree and calls
' GetFilterPanel and GetGridPanel for the nested panels. Initialise selects the tab by the same
' "Grid" name that CreateScreen registers.
Namespace Product_Flag.List
    Public Class View
        ''' <summary>
        ''' The Configuration is set once in the constructor and read by every builder method. Each
        ''' layout therefore places the same control instances from _cfg.Fields, and no method
        ''' creates controls of its own. A Nothing config is not rejected here; it only fails when a
        ''' method first reads _cfg.Fields.
        ''' </summary>
        Private ReadOnly _cfg As Configuration


#Region "Constructors"
        ''' <summary>
        ''' Only stores the configuration, so building a View has no side effects. No layout exists
        ''' until CreateScreen is called.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub
#End Region

        ''' <summary>
        ''' Selects the tab by the literal "Grid". That string must match the key passed to
        ''' AddTabToTabDock in CreateScreen, because the two are linked only by name, and renaming
        ''' one without the other breaks the link.
        ''' </summary>
        Public Sub Initialise()
            _cfg.Fields.Tabs.SelectTab("Grid")
        End Sub
        ''' <summary>
        ''' Returns a two-section layout. Section 0 is the fixed-height header, and section 1 holds
        ''' three side-by-side columns: expanded filter, collapsed filter and content. Section 1 is
        ''' created with no height settings, so its sizing comes from ViewSection defaults. Each
        ''' call builds a new section tree and new nested filter and grid panels, but it reuses the
        ''' same controls from _cfg.Fields and adds a "Grid" tab to the same TabDock.
        ''' </summary>
        Public Function CreateScreen() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
            Dim s As New List(Of CloudStreet.WinForms.Layout.Views.ViewSection)
            ' The header is fixed at 118. Its three rows total 32 + 32 + 29 = 93, and with the
            ' column's 10 top and 10 bottom padding that comes to 113, which fits within the
            ' section.
            s.Add(New CloudStreet.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118})
            ' The header column is tagged with the HEADER_PANEL id and takes its background and
            ' text colours from MAINFORMSV, the same colours the filter columns use.
            s(0).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New System.Windows.Forms.Padding(10, 10, 10, 10)})
            ' Rows are reached later through ViewRows(0), ViewRows(1) and ViewRows(2), so these
            ' indexes depend on the order of the AddViewRow calls. Inserting a row earlier would
            ' shift every later index.
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            ' The title cell takes the percent share of the row, and the user-info label next to
            ' it is fixed at 300, so only the title's width changes as the header resizes.
            s(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            s(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            ' The subtitle cell is the only control in the second header row and spans it at 100
            ' percent.
            s(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Adds a cell with no control, leaving the 29-high third header row empty.
            s(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell())

            ' Section 1's columns are added in a fixed order: expanded filter at index 0,
            ' collapsed filter at index 1 and content at index 2. Later lines address them through
            ' ViewColumns(0), (1) and (2), so reordering the AddViewColumn calls would place rows
            ' in the wrong column.
            s.Add(New CloudStreet.WinForms.Layout.Views.ViewSection)
            ' The expanded filter column is fixed at 215 wide and tagged with
            ' EXPANDED_FILTER_PANEL. Its padding is 5 on the left and 10 at the bottom, with none
            ' on the right.
            s(1).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .WidthSizeType = SizeType.Absolute, .Width = 215, .Padding = New System.Windows.Forms.Padding(5, 0, 0, 10)})
            ' The heading row pairs the expanded-filter label, which has no size set, with a
            ' 30-wide collapse button. The row's right padding of 2 keeps the button off the
            ' column edge.
            s(1).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.Padding = New System.Windows.Forms.Padding(0, 0, 2, 0), .HeightSizeType = SizeType.Absolute, .Height = 41, .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel}, New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = SizeType.Absolute, .Width = 30}}})
            ' This row has no height set and holds the panel built by GetFilterPanel. The row is
            ' tagged with the FILTER_PANEL id. GetFilterPanel is called at this point, so the
            ' filter controls are arranged during CreateScreen.
            s(1).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.Id = CloudStreet.WinForms.Constants.View.FILTER_PANEL, .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = GetFilterPanel}}})
            ' A 22-high row under the filter panel holds Filter_ValidationLabel, which sits
            ' between the filter inputs and the action buttons.
            s(1).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 22, .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.Filter_ValidationLabel}}})
            ' The Clear and Filter buttons are separated by an empty cell fixed at 10. Row padding
            ' of 5 on the left and 10 on the right insets the pair within the 215-wide column.
            s(1).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.Padding = New System.Windows.Forms.Padding(5, 0, 10, 0), .HeightSizeType = SizeType.Absolute, .Height = 39, .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterPanelClearButton}, New CloudStreet.WinForms.Layout.Views.ViewCell With {.WidthSizeType = SizeType.Absolute, .Width = 10}, New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterPanelFilterButton}}})

            ' The collapsed filter column starts at width 0, so it takes no horizontal space when
            ' the layout is first built. It is tagged with COLLAPSED_FILTER_PANEL and shares the
            ' header colours.
            s(1).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.COLLAPSED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New System.Windows.Forms.Padding(5, 0, 2, 10), .WidthSizeType = SizeType.Absolute, .Width = 0})
            ' The 30-wide expand button is followed by an empty cell with no size set, which takes
            ' the rest of the 41-high row.
            s(1).ViewColumns(1).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 41, .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = SizeType.Absolute, .Width = 30}, New CloudStreet.WinForms.Layout.Views.ViewCell()}})
            ' The collapsed-filter label gets a 36-wide cell in a 100-high row.
            s(1).ViewColumns(1).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 100, .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = SizeType.Absolute, .Width = 36}}})

            ' The content column has no width settings, so its sizing comes from ViewColumn
            ' defaults, unlike the two filter columns, which are fixed at 215 and 0.
            s(1).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})

            ' The grid panel is registered as the "Grid" tab before the TabDock is placed in the
            ' content cell below. Initialise looks up this same name. GetGridPanel is called here,
            ' so each CreateScreen call adds a newly built grid panel to the dock.
            _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel)

            ' The content column has one row whose single cell holds the TabDock, so the grid tab
            ' fills the whole content area.
            s(1).ViewColumns(2).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}})

            ' Wraps both sections in the outer LayoutPanel and tags it with SCREEN_PANEL.
            Return New CloudStreet.WinForms.Layout.Panels.LayoutPanel(s) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}

        End Function

        ''' <summary>
        ''' Builds the grid tab's content in two sections. The first takes 100 percent of the height
        ''' and holds the grid. The second is a fixed 35-high bar with the Cancel and Save buttons.
        ''' Because only the button bar is absolute, the grid section gets whatever height is left.
        ''' </summary>
        Private Function GetGridPanel() As CloudStreet.WinForms.Layout.Panels.Panel
            Dim s As New List(Of CloudStreet.WinForms.Layout.Views.ViewSection)
            s.Add(New CloudStreet.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100})
            ' The grid column is inset by 10 on every side, so the grid does not touch the tab
            ' edges.
            s(0).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(10, 10, 10, 10)})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            ' The 6 bottom padding on the grid cell leaves a gap between the grid and the button
            ' bar below it.
            s(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            ' The button section is 35 high but holds a single 30-high row, which leaves 5
            ' unassigned in the section.
            s.Add(New CloudStreet.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 35})
            ' The button column is added with no size settings, and its only row is reached below
            ' as ViewRows(0).
            s(1).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn)
            s(1).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 30})
            ' An empty cell with no size set comes first in the row, ahead of two buttons fixed at
            ' 100 each. In cell order, Cancel follows this empty cell and Save comes last.
            s(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell)
            ' The Cancel and Save cells each have right padding of 10, which separates the two
            ' buttons and keeps Save away from the panel edge.
            s(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.GridCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
            s(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.GridSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

            ' AutoScroll with a minimum size of 935 by 240 means that, as with WinForms scrollable
            ' controls, scroll bars appear when the tab is smaller than 935 by 240 instead of the
            ' layout shrinking further.
            Return New CloudStreet.WinForms.Layout.Panels.Panel(s) With {.AutoScrollMinSize = New Size(935, 240), .AutoScroll = True}
        End Function
        ''' <summary>
        ''' Stacks every filter control in one column of fixed-height rows. Text and combo filters
        ''' use a 23-high label row followed by a 29-high input row. Check-box filters use a single
        ''' 29-high row that pairs a label with a 13-wide check box. A 12-high empty row separates
        ''' each filter from the next, so adding a filter means adding its rows plus a spacer to
        ''' keep the rhythm.
        ''' </summary>
        Private Function GetFilterPanel() As CloudStreet.WinForms.Layout.Panels.Panel
            Dim s As New List(Of CloudStreet.WinForms.Layout.Views.ViewSection)
            ' The section's 20 top padding leaves space between the panel's top and the first
            ' filter label. The column's 5 right padding keeps inputs off the right edge.
            s.Add(New CloudStreet.WinForms.Layout.Views.ViewSection With {.Padding = New Windows.Forms.Padding(0, 20, 0, 0)})
            s(0).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn With {.Padding = New Windows.Forms.Padding(0, 0, 5, 0)})

            ' Each label row and the input row after it are separate rows. Reordering filters
            ' means moving both lines together, along with the 12-high spacer that follows them.
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.DBSearchTextFilterTextBox_Label}}})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.DBSearchTextFilterTextBox}}})
            ' Spacer rows carry no cells; their only job is the 12-high gap between one filter
            ' group and the next.
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ProductTypeIDFilterComboBox_Label}}})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ProductTypeIDFilterComboBox}}})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ProductCategoryIDFilterComboBox_Label}}})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ProductCategoryIDFilterComboBox}}})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ProductSubCategoryIDFilterComboBox_Label}}})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ProductSubCategoryIDFilterComboBox}}})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            ' In check-box rows the label cell has no size set and the check box is fixed at 13
            ' wide, so the label gets the rest of the row width.
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.IsOrganicFilterCheckBox_Label}, New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.IsOrganicFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.IsBiodynamicFilterCheckBox_Label}, New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.IsBiodynamicFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.IsFineWineFilterCheckBox_Label}, New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.IsFineWineFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.IsSparklingFilterCheckBox_Label}, New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.IsSparklingFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.IsVegetarianFilterCheckBox_Label}, New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.IsVegetarianFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.IsVeganFilterCheckBox_Label}, New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.IsVeganFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ProducerIDFilterComboBox_Label}}})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ProducerIDFilterComboBox}}})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SearchRegionIDFilterComboBox_Label}}})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SearchRegionIDFilterComboBox}}})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SupplierIDFilterSelector_Label}}})
            ' The supplier filter pairs the selector with a 28-wide button in one row. The
            ' selector's 3 right padding separates the two, and the button's 6 bottom padding
            ' shortens it within the 29-high row.
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SupplierIDFilterSelector, .Padding = New Padding(0, 0, 3, 0)}, New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SupplierIDFilterSelector_Button, .WidthSizeType = SizeType.Absolute, .Width = 28, .Padding = New Padding(0, 0, 0, 6)}}})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.IsAgencyFilterCheckBox_Label}, New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.IsAgencyFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.IsVindiesFilterCheckBox_Label}, New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.IsVindiesFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            ' The combined agency/vindies check box and the "not agency and not vindies" check box
            ' are laid out as separate filters right after the individual agency and vindies check
            ' boxes. Each is a separate control with its own label.
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.IsAgencyOrVindiesFilterCheckBox_Label}, New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.IsAgencyOrVindiesFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.IsNotAgencyAndNotVindiesFilterCheckBox_Label}, New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.IsNotAgencyAndNotVindiesFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ProductTagIDFilterComboBox_Label}}})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ProductTagIDFilterComboBox}}})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ProductVarietyIDFilterComboBox_Label}}})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ProductVarietyIDFilterComboBox}}})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ColourIDFilterComboBox_Label}}})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ColourIDFilterComboBox}}})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.VintageFilterTextBox_Label}}})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.VintageFilterTextBox}}})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ExciseCodeIDFilterComboBox_Label}}})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ExciseCodeIDFilterComboBox}}})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            ' The added-date filter uses the same label-and-input pair as the combo boxes, with
            ' the date picker in the 29-high row.
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AddedDateFromFilterDatePicker_Label}}})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AddedDateFromFilterDatePicker}}})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.IsPendingFilterCheckBox_Label}, New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.IsPendingFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.IsWebAlwaysFilterCheckBox_Label}, New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.IsWebAlwaysFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.IsWebIfStockFilterCheckBox_Label}, New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.IsWebIfStockFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.IsWebBondedFilterCheckBox_Label}, New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.IsWebBondedFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.IsWebDutyPaidFilterCheckBox_Label}, New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.IsWebDutyPaidFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HasStockFilterCheckBox_Label}, New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HasStockFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})

            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            ' IsActive is the last filter and is placed after HasStock, following the blank line
            ' that separates it from the web and stock check boxes.
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.IsActiveFilterCheckBox_Label}, New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.IsActiveFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})
            s(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            ' AddRow is called with no arguments after the final 12-high spacer, so the closing
            ' row takes ViewRow defaults rather than a fixed height.
            s(0).ViewColumns(0).AddRow()

            ' The fixed rows above add up to 1529: thirteen label/input pairs at 52 each (676),
            ' seventeen check-box rows at 29 (493) and thirty spacers at 12 (360). The 1535 passed
            ' here is a literal, not calculated from those rows, so adding, removing or resizing
            ' rows leaves it unchanged.
            Return New CloudStreet.WinForms.Layout.Panels.Panel(s, 1535)
        End Function
    End Class
End Namespace
