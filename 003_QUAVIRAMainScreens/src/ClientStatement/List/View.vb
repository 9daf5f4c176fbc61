' Builds the client statement list screen as nested sections, columns, rows and cells, filling
' each cell with a control taken from the configuration's Fields. CreateScreen returns a
' fixed-height header section and a body section with three columns: an expanded filter column, a
' collapsed filter column that starts at zero width, and a content column holding a tab dock. The
' filter stack comes from GetFilterPanel, and the grid comes from GetGridPanel, which is
' registered as the "Grid" tab. Initialise selects the tab by that same name, so the two strings
' must stay identical.
Imports CloudStreet.WinForms.Constants.View
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views

Namespace ClientStatement.List
Public Class View

	''' <summary>
	''' Source of every control this view places; it is set once in the constructor and is only read
	''' afterwards.
	''' </summary>
	Private ReadOnly _cfg As Configuration

	''' <summary>
	''' There is no check for Nothing here, so a missing configuration only fails later, when a
	''' method reads _cfg.Fields.
	''' </summary>
	Public Sub New(ByVal config As Configuration)
		_cfg = config
	End Sub

	Public Sub Initialise()
		' The name must match the one passed to AddTabToTabDock in CreateScreen, or the grid tab
		' will not be the one selected.
		_cfg.Fields.Tabs.SelectTab("Grid")
	End Sub

	''' <summary>
	''' Each call builds new sections and calls AddTabToTabDock again, so the same Fields controls
	''' are placed once more on every call.
	''' </summary>
	Public Function CreateScreen() As LayoutPanel
		' The header is 118 px tall. Its three rows take 32 + 32 + 29 = 93 px, and the column adds
		' 10 px of top and bottom padding, giving 113 px and leaving 5 px spare.
		Dim sections As New List(Of ViewSection) From {
				New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 118}
			}

		'HEADER
		sections(0).AddViewColumn(New ViewColumn() With {.Id = HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
		' Rows are reached by index in the order they were added, so inserting a row earlier
		' shifts ViewRows(1) and ViewRows(2) onto the wrong rows.
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
		' The title takes the percent-sized width, while the user info label is held at a fixed
		' 300 px.
		sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
		sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
		sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
		' Each of the four buttons has a fixed width (160, 172, 160 and 179) plus 10 px of right
		' padding, so together they need 711 px.
		sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.AddClientStatementButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
		sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.GenerateAllStatementsButton, .WidthSizeType = SizeType.Absolute, .Width = 172, .Padding = New Padding(0, 0, 10, 0)})
		sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.AddClientStatement_ProcessButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
		sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ExportClientStatementListButton, .WidthSizeType = SizeType.Absolute, .Width = 179, .Padding = New Padding(0, 0, 10, 0)})
		' This final cell has no control and default sizing, and it follows the four fixed-width
		' buttons.
		sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())

		'BODY
		sections.Add(New ViewSection)

		'FILTERS
		'Expanded Filter Panel
		sections(1).AddViewColumn(New ViewColumn() With {.Id = EXPANDED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .WidthSizeType = SizeType.Absolute, .Width = 215, .Padding = New Padding(5, 0, 0, 10)})
		' The expanded filter column added just above is 215 px wide. Its first row is 41 px and
		' holds the heading label beside a 30 px collapse button.
		sections(1).ViewColumns(0).AddViewRow(
			New ViewRow() With {.Padding = New Padding(0, 0, 2, 0), .HeightSizeType = SizeType.Absolute, .Height = 41,
				.ViewCells = New List(Of ViewCell) From {
					New ViewCell() With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel},
					New ViewCell() With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = SizeType.Absolute, .Width = 30}
				}
			})
		' This is the only row in the expanded column without a fixed height, unlike the 41, 22
		' and 39 px rows around it. It carries the FILTER_PANEL Id and hosts the stack built by
		' GetFilterPanel.
		sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.Id = FILTER_PANEL, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = GetFilterPanel()}}})
		' The validation label gets its own 22 px row between the filter stack and the action
		' buttons.
		sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 22, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.Filter_ValidationLabel}}})
		' An empty 10 px cell keeps the clear and filter buttons apart, and neither button is
		' given a width.
		sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.Padding = New Padding(5, 0, 10, 0), .HeightSizeType = SizeType.Absolute, .Height = 39,
				.ViewCells = New List(Of ViewCell) From {
					New ViewCell() With {.Control = _cfg.Fields.FilterPanelClearButton},
					New ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 10},
					New ViewCell() With {.Control = _cfg.Fields.FilterPanelFilterButton}
				}
			})

		'Collapsed Filter Panel
		sections(1).AddViewColumn(New ViewColumn() With {.Id = COLLAPSED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(5, 0, 2, 10), .WidthSizeType = SizeType.Absolute, .Width = 0})
		' The collapsed column added above has width 0, so it takes no space when the screen is
		' first built. Its Id, not its contents, is what distinguishes it from the expanded
		' column.
		sections(1).ViewColumns(1).AddViewRow(
			New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 41,
				.ViewCells = New List(Of ViewCell) From {
					New ViewCell() With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = SizeType.Absolute, .Width = 30},
					New ViewCell()
				}
			})
		' The collapsed label sits in a 100 px tall row and is held to 36 px wide.
		sections(1).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 100, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = SizeType.Absolute, .Width = 36}}})

		'View Panel
		sections(1).AddViewColumn(New ViewColumn() With {.Id = CONTENT_PANEL})
		' GetGridPanel is called here without AddressOf, so the grid panel is built now and is
		' handed to the tab dock as a finished panel.
		_cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel)
		' The content column holds the tab dock rather than the grid itself, so the grid only
		' reaches the screen as a tab.
		sections(1).ViewColumns(2).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.Tabs.TabDock}}})

		' SCREEN_PANEL identifies the outer panel, in the same way the header, filter and content
		' columns carry their own Ids.
		Return New LayoutPanel(sections) With {.Id = SCREEN_PANEL}
	End Function

	''' <summary>
	''' Builds a single full-size cell around the grid, with 10 px column padding and 6 px below the
	''' grid. AutoScroll with a 935 by 200 px minimum scroll size lets the panel scroll once it is
	''' smaller than that.
	''' </summary>
	Private Function GetGridPanel() As Panel
		Dim sections As New List(Of ViewSection) From {
				New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100}
			}
		sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
		sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
		Return New Panel(sections) With {.AutoScrollMinSize = New System.Drawing.Size(935, 200), .AutoScroll = True}
	End Function

	''' <summary>
	''' Stacks eight label, input and spacer groups of 23 + 29 + 12 = 64 px, then four 29 px
	''' checkbox rows each followed by a 12 px spacer. That is 512 + 164 = 676 px of fixed rows,
	''' below 20 px of section top padding.
	''' </summary>
	Private Function GetFilterPanel() As Panel
		Dim sections As New List(Of ViewSection) From {
				New ViewSection() With {.Padding = New Padding(0, 20, 0, 0)}
			}
		' The 5 px right padding on the column keeps the inputs off the edge of the 215 px filter
		' column.
		sections(0).AddViewColumn(New ViewColumn() With {.Padding = New Padding(0, 0, 5, 0)})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23,
				.ViewCells = New List(Of ViewCell) From {
					New ViewCell() With {.Control = _cfg.Fields.DBSearchTextFilterTextBox_Label}
				}
			})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29,
				.ViewCells = New List(Of ViewCell) From {
					New ViewCell() With {.Control = _cfg.Fields.DBSearchTextFilterTextBox}
				}
			})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23,
				.ViewCells = New List(Of ViewCell) From {
					New ViewCell() With {.Control = _cfg.Fields.ClientTypeIDFilterComboBox_Label}
				}
			})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29,
				.ViewCells = New List(Of ViewCell) From {
					New ViewCell() With {.Control = _cfg.Fields.ClientTypeIDFilterComboBox}
				}
			})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23,
				.ViewCells = New List(Of ViewCell) From {
					New ViewCell() With {.Control = _cfg.Fields.ClientIDFilterSelector_Label}
				}
			})
		' The selector is given 3 px of right padding, so it does not touch the 28 px button next
		' to it.
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29,
				.ViewCells = New List(Of ViewCell) From {
					New ViewCell() With {.Control = _cfg.Fields.ClientIDFilterSelector, .Padding = New Padding(0, 0, 3, 0)},
					New ViewCell() With {.Control = _cfg.Fields.ClientIDFilterSelector_Button, .WidthSizeType = SizeType.Absolute, .Width = 28, .Padding = New Padding(0, 0, 0, 6)}
				}
			})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23,
				.ViewCells = New List(Of ViewCell) From {
					New ViewCell() With {.Control = _cfg.Fields.AccountManagerUIDFilterComboBox_Label}
				}
			})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29,
				.ViewCells = New List(Of ViewCell) From {
					New ViewCell() With {.Control = _cfg.Fields.AccountManagerUIDFilterComboBox}
				}
			})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23,
				.ViewCells = New List(Of ViewCell) From {
					New ViewCell() With {.Control = _cfg.Fields.LastSaleLocationIDFilterComboBox_Label}
				}
			})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29,
				.ViewCells = New List(Of ViewCell) From {
					New ViewCell() With {.Control = _cfg.Fields.LastSaleLocationIDFilterComboBox}
				}
			})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23,
				.ViewCells = New List(Of ViewCell) From {
					New ViewCell() With {.Control = _cfg.Fields.FilterDirectDebitScheduleTypeIDFilterComboBox_Label}
				}
			})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29,
				.ViewCells = New List(Of ViewCell) From {
					New ViewCell() With {.Control = _cfg.Fields.FilterDirectDebitScheduleTypeIDFilterComboBox}
				}
			})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23,
				.ViewCells = New List(Of ViewCell) From {
					New ViewCell() With {.Control = _cfg.Fields.FromDateFilterDatePicker_Label}
				}
			})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29,
				.ViewCells = New List(Of ViewCell) From {
					New ViewCell() With {.Control = _cfg.Fields.FromDateFilterDatePicker}
				}
			})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23,
				.ViewCells = New List(Of ViewCell) From {
					New ViewCell() With {.Control = _cfg.Fields.ToDateFilterDatePicker_Label}
				}
			})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29,
				.ViewCells = New List(Of ViewCell) From {
					New ViewCell() With {.Control = _cfg.Fields.ToDateFilterDatePicker}
				}
			})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
		' Checkbox rows reverse the usual order: the label comes first and takes the flexible
		' width, and the checkbox is held at 13 px on the right.
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29,
				.ViewCells = New List(Of ViewCell) From {
					New ViewCell() With {.Control = _cfg.Fields.HasPositiveStatementBalanceFilterCheckBox_Label},
					New ViewCell() With {.Control = _cfg.Fields.HasPositiveStatementBalanceFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}
				}
			})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29,
				.ViewCells = New List(Of ViewCell) From {
					New ViewCell() With {.Control = _cfg.Fields.IsWWAgencyFilterCheckBox_Label},
					New ViewCell() With {.Control = _cfg.Fields.IsWWAgencyFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}
				}
			})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29,
				.ViewCells = New List(Of ViewCell) From {
					New ViewCell() With {.Control = _cfg.Fields.IsNotWWAgencyFilterCheckBox_Label},
					New ViewCell() With {.Control = _cfg.Fields.IsNotWWAgencyFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}
				}
			})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29,
				.ViewCells = New List(Of ViewCell) From {
					New ViewCell() With {.Control = _cfg.Fields.IsNotSentFilterCheckBox_Label},
					New ViewCell() With {.Control = _cfg.Fields.IsNotSentFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}
				}
			})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
		' AddRow with no arguments appends one more row with default sizing after the last 12 px
		' spacer.
		sections(0).ViewColumns(0).AddRow()
		Return New Panel(sections, 682)
	End Function

End Class
End Namespace
