' Builds the product price import details screen as nested sections, columns, rows and cells,
' filled with controls taken from the configuration's Fields. CreateScreen lays out a fixed-height
' header with titles, user info and three action buttons, then a content section holding a tab
' dock. The valid and invalid import grids each get their own scrolling panel, registered as tabs
' under their list item text before the dock is placed. Initialise selects the valid import tab by
' that same text, so it relies on CreateScreen having added that tab.
Imports CloudStreet.WinForms.Layout
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views

Namespace ProductPriceImport.Details
Public Class View

	''' <summary>
	''' Source of every control placed on the screen; set only by the constructor.
	''' </summary>
	Private ReadOnly _cfg As Configuration

	Public Sub New(config As Configuration)
		_cfg = config
	End Sub

	Public Sub Initialise()
		_cfg.Fields.Tabs.SelectTab(listItemText:="ProductPrice_ValidImport")
	End Sub

	Public Function CreateScreen() As LayoutPanel
		' The header height of 118 fits its three absolute rows (32 + 32 + 29 = 93) plus the
		' column's 10 top and 10 bottom padding, leaving 5 to spare.
		Dim sections As New List(Of ViewSection) From {
			New ViewSection() With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 118
			}
		}

		sections(0).AddViewColumn(New ViewColumn() With {
				.Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL,
				.BackColor = MainFormSV.ApplicationColor,
				.ForeColor = MainFormSV.ForeColor,
				.Padding = New Padding(10, 10, 10, 10)}
		)

		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 32}
		)

		sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
		sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})

		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 32}
		)

		sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 29}
		)

		' Each button cell is 160 wide with 10 of right padding, which spaces the three buttons
		' along the bottom header row.
		sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.EditExcelImport_ProductPriceButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
		sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CommitImportedRecordsButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
		sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ProductPriceImport_DeleteButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
		' The empty cell after the buttons holds no control and keeps ViewCell's default sizing.
		sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())

		' The content section must be added after the header so that it sits at index 1.
		sections.Add(New ViewSection())
		sections(1).AddViewColumn(New ViewColumn() With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})

		' Both tabs are registered here, before the TabDock control is placed in the content row.
		_cfg.Fields.Tabs.AddTabToTabDock(listItemText:="ProductPrice_ValidImport",
										 layoutPanel:=GetProductPrice_ValidImportPanel())

		_cfg.Fields.Tabs.AddTabToTabDock(listItemText:="ProductPrice_InvalidImport",
										 layoutPanel:=GetProductPrice_InvalidImportPanel())

		sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {
			New ViewCell() With {
				.Control = _cfg.Fields.Tabs.TabDock
				}
			}
		})

		Return New LayoutPanel(sections, Nothing) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}
	End Function

	''' <summary>
	''' Wraps the valid import grid in a single cell set to 100 percent, inside 10 of column padding
	''' and with 6 below the grid.
	''' </summary>
	Private Function GetProductPrice_ValidImportPanel() As Panels.Panel
		Dim sections As New List(Of ViewSection) From {New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}}
		sections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
		sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ProductPrice_ValidImportGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
		' AutoScroll with a minimum of 1150 by 200 lets the panel scroll instead of squeezing the
		' grid below that size.
		Return New Panels.Panel((sections)) With {.AutoScrollMinSize = New Size(1150, 200), .AutoScroll = True}

	End Function

	''' <summary>
	''' Same layout as the valid import panel; the only difference is that it holds the invalid
	''' import grid.
	''' </summary>
	Private Function GetProductPrice_InvalidImportPanel() As Panels.Panel
		Dim sections As New List(Of ViewSection) From {New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}}
		sections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
		sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ProductPrice_InvalidImportGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
		Return New Panels.Panel((sections)) With {.AutoScrollMinSize = New Size(1150, 200), .AutoScroll = True}

	End Function

End Class

End Namespace
