' Lays out the colour list screen from nested view sections, columns, rows and cells, each sized
' by absolute or percentage values. CreateScreen builds a fixed header band holding the title,
' user info and subtitle labels. Under the header, a content section holds the tab dock.
' GetGridPanel supplies the panel put into the dock's Grid tab. Initialise selects that tab; the
' grid keyboard shortcuts in BusinessLogic act only while it is selected.
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views
Imports CloudStreet.WinForms
Imports Telerik.WinControls.UI

Namespace Colour.List
	''' <summary>
	''' Builds the colour list screen: a fixed header band above a tab dock whose "Grid" tab
	''' holds the grid and its buttons.
	''' </summary>
	Public Class View

#Region " Constructor "
		''' <summary>
		''' Configuration supplying every control placed in the layout.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		Public Sub New(ByVal config As Configuration)
			_cfg = config
		End Sub
#End Region

#Region " Technical Methods "
		Public Sub Initialise()
			_cfg.Fields.Tabs.SelectTab("Grid")
		End Sub
#End Region

#Region " Create Screen "
		Public Function CreateScreen() As LayoutPanel
			Dim viewSections As New List(Of ViewSection) From {
				New ViewSection() With {
					.HeightSizeType = SizeType.Absolute,
					.Height = 118
				}
			}

			' Header rows total 32 + 32 + 29 = 93, plus 20 of vertical padding, which fits within
			' the 118 section height.
			viewSections(0).AddViewColumn(
				New ViewColumn() With {
					.Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL,
					.BackColor = MAINFORMSV.ApplicationColor,
					.ForeColor = MAINFORMSV.ForeColor,
					.Padding = New Padding(10, 10, 10, 10)
				}
			)
			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
													  .HeightSizeType = SizeType.Absolute,
													  .Height = 32
													  })
			viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
																	 .Control = _cfg.Fields.HeaderPanelTitleLabel,
																	 .WidthSizeType = SizeType.Percent,
																	 .Width = 100
																	 })
			' User info keeps a fixed 300 width beside the title's percentage-sized cell on the
			' same row.
			viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
																	 .Control = _cfg.Fields.HeaderPanelUserInfoLabel,
																	 .WidthSizeType = SizeType.Absolute,
																	 .Width = 300
																	 })
			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
													  .HeightSizeType = SizeType.Absolute,
													  .Height = 32
													  })
			viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
																	 .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
																	 .WidthSizeType = SizeType.Percent,
																	 .Width = 100
																	 })
			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
													  .HeightSizeType = SizeType.Absolute,
													  .Height = 26 + 3 'margin
													  })
			' An empty cell; this row only reserves its 26 + 3 height.
			viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())

			' The content section gets no size settings, unlike the fixed-height header above it.
			viewSections.Add(New ViewSection())
			viewSections(1).AddViewColumn(
				New ViewColumn() With {
					.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL
				}
			)

			' The tab is added before the dock is placed in a cell; its name must match the "Grid"
			' used by Initialise and the key handling.
			_cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())

			viewSections(1).ViewColumns(0).AddViewRow(New ViewRow() With {
													  .ViewCells = New List(Of ViewCell) From {
														  New ViewCell() With {.Control = _cfg.Fields.Tabs.TabDock}
													  }
													 })

			Return New LayoutPanel(viewSections) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}
		End Function
#End Region

#Region " Create Grid Panel "
		''' <summary>
		''' Builds the Grid tab content: the grid fills a percentage section with 6 of padding below
		''' it, and a 35-high band underneath holds a 30-high button row.
		''' </summary>
		Private Function GetGridPanel() As Panel
			Dim viewSections As New List(Of ViewSection) From {
				New ViewSection() With {
				.HeightSizeType = SizeType.Percent,
				.Height = 100}
			}

			'grid panel
			viewSections(0).AddViewColumn(
				New ViewColumn() With {
					.WidthSizeType = SizeType.Percent,
					.Width = 100,
					.Padding = New Padding(10, 10, 10, 10)
				}
			)
			viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
													  .HeightSizeType = SizeType.Percent,
													  .Height = 100
													  })
			viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
																	 .Control = _cfg.Fields.Grid,
																	 .WidthSizeType = SizeType.Percent,
																	 .Width = 100,
																	 .Padding = New Padding(0, 0, 0, 6)
																	 })

			viewSections.Add(New ViewSection() With {
				 .HeightSizeType = SizeType.Absolute,
				 .Height = 35
			 }
						)

			viewSections(1).AddViewColumn(New ViewColumn())
			viewSections(1).ViewColumns(0).AddViewRow(New ViewRow() With {
						.HeightSizeType = SizeType.Absolute,
						.Height = 30
						})
			' An empty cell comes first, then Cancel and Save at 100 wide each with 10 padding on
			' their right.
			viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
			viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
																	 .Control = _cfg.Fields.GridCancelButton,
																	 .WidthSizeType = SizeType.Absolute,
																	 .Width = 100,
																	 .Padding = New Padding(0, 0, 10, 0)
																	 })
			viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
																	 .Control = _cfg.Fields.GridSaveButton,
																	 .WidthSizeType = SizeType.Absolute,
																	 .Width = 100,
																	 .Padding = New Padding(0, 0, 10, 0)
																	 })

			' With AutoScroll on, the panel scrolls once its visible area is smaller than 1150 by
			' 240.
			Return New Panel(viewSections) With {.AutoScrollMinSize = New Size(1150, 240), .AutoScroll = True}

		End Function
#End Region

	End Class

End Namespace
