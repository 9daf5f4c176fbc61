Imports CloudStreet.WinForms.Constants.View
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views

Namespace DirectDebitScheduleType.List
''' <summary>
''' Lays out the dd schedule types list: the header, then the grid tab across the whole screen.
''' </summary>
Public Class View

	Private ReadOnly _cfg As Configuration

	Public Sub New(ByVal config As Configuration)
		_cfg = config
	End Sub

	''' <summary>
	''' The name must match the one passed to AddTabToTabDock in CreateScreen, so the Grid tab has
	''' to be added before this runs.
	''' </summary>
	Public Sub Initialise()
		_cfg.Fields.Tabs.SelectTab("Grid")
	End Sub

	Public Function CreateScreen() As LayoutPanel
		' The first section is the 88-pixel header. Two 32-pixel rows plus 10 pixels of padding
		' above and below take 32 + 32 + 10 + 10 = 84 of it.
		Dim sections As New List(Of ViewSection) From {
				New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 88}
			}

		'HEADER
		sections(0).AddViewColumn(New ViewColumn() With {.Id = HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
		sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
		' The user info label keeps a fixed 300 pixels. The title's 100 percent cell in the same
		' row takes whatever width is left.
		sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
		sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

		'BODY
		sections.Add(New ViewSection)
		sections(1).AddViewColumn(New ViewColumn() With {.Id = CONTENT_PANEL})
		' GetGridPanel builds the grid panel here, and it is registered under the tab name Grid
		' that Initialise selects.
		_cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel)
		' The body's only cell holds the tab dock, not the grid itself, so the grid is reached
		' through the Grid tab.
		sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.Tabs.TabDock}}})

		Return New LayoutPanel(sections) With {.Id = SCREEN_PANEL}
	End Function

	Private Function GetGridPanel() As Panel
		Dim sections As New List(Of ViewSection) From {
				New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100}
			}
		sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
		' The 6 pixels of bottom padding leave a gap between the grid and the panel's lower
		' padding.
		sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
		' With AutoScroll on and a 600 by 200 minimum, the panel scrolls once it is smaller than
		' that, instead of shrinking the grid further.
		Return New Panel(sections) With {.AutoScrollMinSize = New System.Drawing.Size(600, 200), .AutoScroll = True}
	End Function

End Class

End Namespace
