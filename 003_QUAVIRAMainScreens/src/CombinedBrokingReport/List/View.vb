Imports CloudStreet.WinForms.Constants.View
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views

Namespace CombinedBrokingReport.List
''' <summary>
''' Lays out the screen: a header with the action buttons, a filter column that can be expanded or
''' collapsed, and the tabbed content area.
''' </summary>
Public Class View

	''' <summary>
	''' Supplies every control placed on the screen, through its Fields and Tabs.
	''' </summary>
	Private ReadOnly _cfg As Configuration

	Public Sub New(ByVal config As Configuration)
		_cfg = config
	End Sub

	''' <summary>
	''' Opens on the Grid tab; the name has to match the one CreateScreen passes to AddTabToTabDock.
	''' </summary>
	Public Sub Initialise()
		_cfg.Fields.Tabs.SelectTab("Grid")
	End Sub

	Public Function CreateScreen() As LayoutPanel
		' The header rows below total 32 + 32 + 29 = 93, and the column's 10 of top and bottom
		' padding bring that to 113, which fits inside this 118-high section.
		Dim sections As New List(Of ViewSection) From {
				New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 118}
			}

		'HEADER
		sections(0).AddViewColumn(New ViewColumn() With {.Id = HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
		sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
		' The title cell takes whatever width is left once the user info label has its fixed 300.
		sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
		sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
		' The third header row carries the export button at a fixed 160, and its right padding of
		' 10 leaves a gap before the empty cell that follows it.
		sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ExportReportButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
		sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())

		'BODY
		sections.Add(New ViewSection)

		'Expanded Filter Panel
		sections(1).AddViewColumn(New ViewColumn() With {.Id = EXPANDED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .WidthSizeType = SizeType.Absolute, .Width = 215, .Padding = New Padding(5, 0, 0, 10)})
		' The expanded filter column, created just above at 215 wide with the
		' EXPANDED_FILTER_PANEL Id, opens with a 41-high row holding the filter caption and a
		' 30-wide collapse button.
		sections(1).ViewColumns(0).AddViewRow(
			New ViewRow() With {.Padding = New Padding(0, 0, 2, 0), .HeightSizeType = SizeType.Absolute, .Height = 41,
				.ViewCells = New List(Of ViewCell) From {
					New ViewCell() With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel},
					New ViewCell() With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = SizeType.Absolute, .Width = 30}
				}
			})
		' Of the four rows in this column, only this one sets no height; it holds the panel built
		' by GetFilterPanel and carries the FILTER_PANEL Id.
		sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.Id = FILTER_PANEL, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = GetFilterPanel()}}})
		' A 22-high strip for the filter validation label sits between the filters and their
		' buttons.
		sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 22, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.Filter_ValidationLabel}}})
		' Clear and Filter share this 39-high row, kept apart by an empty 10-wide cell.
		sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.Padding = New Padding(5, 0, 10, 0), .HeightSizeType = SizeType.Absolute, .Height = 39,
				.ViewCells = New List(Of ViewCell) From {
					New ViewCell() With {.Control = _cfg.Fields.FilterPanelClearButton},
					New ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 10},
					New ViewCell() With {.Control = _cfg.Fields.FilterPanelFilterButton}
				}
			})

		'Collapsed Filter Panel
		sections(1).AddViewColumn(New ViewColumn() With {.Id = COLLAPSED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(5, 0, 2, 10), .WidthSizeType = SizeType.Absolute, .Width = 0})
		' The collapsed filter column is created with width 0, so when the screen is first built
		' only the expanded column takes space. Its first row is 41 high like the expanded
		' column's, and holds the 30-wide expand button.
		sections(1).ViewColumns(1).AddViewRow(
			New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 41,
				.ViewCells = New List(Of ViewCell) From {
					New ViewCell() With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = SizeType.Absolute, .Width = 30},
					New ViewCell()
				}
			})
		' Below the expand button, a 100-high row holds the collapsed caption in a 36-wide cell.
		sections(1).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 100, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = SizeType.Absolute, .Width = 36}}})

		'View Panel
		sections(1).AddViewColumn(New ViewColumn() With {.Id = CONTENT_PANEL})
		' GetGridPanel is called here, because Visual Basic lets the empty parentheses be left
		' off. Its panel becomes the Grid tab before the TabDock is placed in the third body
		' column.
		_cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel)
		sections(1).ViewColumns(2).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.Tabs.TabDock}}})

		Return New LayoutPanel(sections) With {.Id = SCREEN_PANEL}
	End Function

	''' <summary>
	''' The Grid tab's content is the grid alone, filling the tab, with no button row.
	''' </summary>
	Private Function GetGridPanel() As Panel
		Dim sections As New List(Of ViewSection) From {
				New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100}
			}
		sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
		sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
		' AutoScroll with a minimum of 935 by 200, so below that size the panel scrolls instead of
		' squeezing the grid further.
		Return New Panel(sections) With {.AutoScrollMinSize = New System.Drawing.Size(935, 200), .AutoScroll = True}
	End Function

	''' <summary>
	''' Stacks five filters, each made of a 23-high label row, a 29-high input row and a 12-high
	''' gap: 5 × (23 + 29 + 12) = 320. Adding the section's top padding of 20 gives the 340 passed
	''' to the Panel at the end.
	''' </summary>
	Private Function GetFilterPanel() As Panel
		Dim sections As New List(Of ViewSection) From {
				New ViewSection() With {.Padding = New Padding(0, 20, 0, 0)}
			}
		sections(0).AddViewColumn(New ViewColumn() With {.Padding = New Padding(0, 0, 5, 0)})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23,
				.ViewCells = New List(Of ViewCell) From {
					New ViewCell() With {.Control = _cfg.Fields.ClientIDFilterSelector_Label}
				}
			})
		' The client and product selectors each share their row with a 28-wide button and have 3
		' of right padding; the location, vintage and region inputs fill their rows alone.
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29,
				.ViewCells = New List(Of ViewCell) From {
					New ViewCell() With {.Control = _cfg.Fields.ClientIDFilterSelector, .Padding = New Padding(0, 0, 3, 0)},
					New ViewCell() With {.Control = _cfg.Fields.ClientIDFilterSelector_Button, .WidthSizeType = SizeType.Absolute, .Width = 28, .Padding = New Padding(0, 0, 0, 6)}
				}
			})
		' Each filter is a label row, an input row and this kind of spacer, so adding a filter
		' means adding all three rows.
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23,
				.ViewCells = New List(Of ViewCell) From {
					New ViewCell() With {.Control = _cfg.Fields.ProductIDFilterSelector_Label}
				}
			})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29,
				.ViewCells = New List(Of ViewCell) From {
					New ViewCell() With {.Control = _cfg.Fields.ProductIDFilterSelector, .Padding = New Padding(0, 0, 3, 0)},
					New ViewCell() With {.Control = _cfg.Fields.ProductIDFilterSelector_Button, .WidthSizeType = SizeType.Absolute, .Width = 28, .Padding = New Padding(0, 0, 0, 6)}
				}
			})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23,
				.ViewCells = New List(Of ViewCell) From {
					New ViewCell() With {.Control = _cfg.Fields.LocationIDFilterComboBox_Label}
				}
			})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29,
				.ViewCells = New List(Of ViewCell) From {
					New ViewCell() With {.Control = _cfg.Fields.LocationIDFilterComboBox}
				}
			})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23,
				.ViewCells = New List(Of ViewCell) From {
					New ViewCell() With {.Control = _cfg.Fields.VintageFilterTextBox_Label}
				}
			})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29,
				.ViewCells = New List(Of ViewCell) From {
					New ViewCell() With {.Control = _cfg.Fields.VintageFilterTextBox}
				}
			})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23,
				.ViewCells = New List(Of ViewCell) From {
					New ViewCell() With {.Control = _cfg.Fields.FilterRegionIDFilterComboBox_Label}
				}
			})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29,
				.ViewCells = New List(Of ViewCell) From {
					New ViewCell() With {.Control = _cfg.Fields.FilterRegionIDFilterComboBox}
				}
			})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
		' An extra row, added with AddRow and given no height or cells here, ends the stack.
		sections(0).ViewColumns(0).AddRow()
		Return New Panel(sections, 340)
	End Function

End Class
End Namespace

