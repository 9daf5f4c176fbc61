' Builds the WinForms layout for a sales-analysis screen out of nested sections, columns, rows and
' cells, placing controls read from the configuration's Fields. CreateScreen stacks a fixed-height
' header above a second section that holds three columns side by side: an expanded filter column,
' a zero-width collapsed filter column and a content column. CreateScreen calls GetFilterPanel to
' build the long filter list. It calls GetGridPanel and GetSalesAnalysis_EmailAddressPanel to
' build two tabs, which it registers on the shared Tabs object. Initialise selects the Grid tab by
' the same key CreateScreen uses to add it, and no other code in this class adds that key.
Imports CloudStreet.WinForms.Layout
Imports CloudStreet.WinForms.Layout.Views
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms

Namespace SalesOrderLine_SalesAnalysis.Details
	''' <summary>
	''' Holds only the configuration, and every layout method reads its controls through
	''' _cfg.Fields. The control instances placed in the panels built here are therefore the same
	''' ones the configuration exposes to the rest of the program.
	''' </summary>
	Public Class View

		''' <summary>
		''' Set once in the constructor and never reassigned. Every control put on screen is read
		''' from it at build time, including the Tabs helper and its TabDock.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		''' <summary>
		''' Only stores the configuration. No panel exists until CreateScreen is called.
		''' </summary>
		Public Sub New(ByVal config As Configuration)
			_cfg = config
		End Sub

		Public Sub Initialise()
			' Selects by the string key "Grid", the key CreateScreen uses when it adds the grid
			' panel to the tab dock. Renaming the key in one place without the other leaves this
			' call naming a tab that CreateScreen never adds.
			_cfg.Fields.Tabs.SelectTab("Grid")
		End Sub

		''' <summary>
		''' Assembles the screen as two sections stacked top to bottom: section 0 is the header, and
		''' section 1 holds the filter columns and the content column side by side. The helper
		''' panels are built during this call, so each call creates fresh filter and tab panels and
		''' calls AddTabToTabDock for both tabs.
		''' </summary>
		Public Function CreateScreen() As LayoutPanel

			' The header section is fixed at 118 px. Its three fixed rows below add up to 32 + 32
			' + 29 = 93 px. With the column's 10 px top and bottom padding, they take 113 px of
			' that height.
			Dim sections As New List(Of ViewSection) From {
					New ViewSection With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 118}
				}
			' Tags the header column with the library's HEADER_PANEL id and paints it in the
			' application colours from MAINFORMSV. The 10 px padding on every side insets all
			' three rows below.
			sections(0).AddViewColumn(
					New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)}
				)

			' Header row 0, 32 px high, with the title first and the user information after it.
			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 32})
			With sections(0).ViewColumns(0).ViewRows(0).ViewCells
				' Percent sizing at 100, under the SizeType meaning used by WinForms table
				' layouts, gives the title the width left after the fixed 300 px user-info cell.
				' Widening the user-info cell therefore narrows the title.
				.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100})
				' Absolute 300 px, so the user information keeps its width when the window is
				' resized.
				.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 300})
			End With

			' Header row 1 holds only the subtitle, which spans the column's inner width at 100 %.
			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 32})
			sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100})

			' Header row 2, 29 px high, holds the export buttons. The indices ViewRows(0), (1) and
			' (2) follow the order of the AddViewRow calls, so inserting a header row earlier
			' shifts every index after it.
			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
			With sections(0).ViewColumns(0).ViewRows(2).ViewCells
				' Fixed 206 px cell with 10 px right padding, which keeps a gap between this
				' button and the next.
				.Add(New ViewCell() With {.Control = _cfg.Fields.ExportSalesAnalysisButton, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 206, .Padding = New Padding(0, 0, 10, 0)})
				' Fixed 199 px with the same 10 px right padding. Together the two cells take 206
				' + 199 = 405 px from the left edge of the row.
				.Add(New ViewCell() With {.Control = _cfg.Fields.ExportEmailListButton, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 199, .Padding = New Padding(0, 0, 10, 0)})
			End With
			' Empty cell with no control and no width set, appended after the two fixed-width
			' buttons. It is the only cell in this row without an absolute width.
			sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())


			' Filter section
			sections.Add(New ViewSection())
			' Column 0 of section 1 is the expanded filter column, fixed at 215 px wide. It has 5
			' px left padding and none on the right, so its rows get 210 px. Its 10 px bottom
			' padding sits under the button row. Section 1 itself has no height set, unlike the
			' 118 px header.
			sections(1).AddViewColumn(
					New ViewColumn() With {.Id = CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 215, .Padding = New Padding(5, 0, 0, 10)}
				)

			' Filter heading row, 41 px high with 2 px right padding. The label cell has no width
			' set and sits beside a fixed 30 px collapse button. The first row of the collapsed
			' column is also 41 px, so the collapse and expand buttons line up vertically.
			sections(1).ViewColumns(0).AddViewRow(
					New ViewRow() With {.Padding = New Padding(0, 0, 2, 0), .HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 41,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel},
													 New ViewCell() With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 30}
											 }
					}
				)

			' Carries the FILTER_PANEL id. Unlike the rows around it, this row has no height set;
			' the other three take 41 + 22 + 39 = 102 px of the column. GetFilterPanel runs here,
			' inside CreateScreen, so its Panel is new on each call.
			sections(1).ViewColumns(0).AddViewRow(
					New ViewRow() With {.Id = CloudStreet.WinForms.Constants.View.FILTER_PANEL,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = GetFilterPanel()}
											 }
					}
				)

			' A 22 px row for the filter validation label, placed between the filter list and the
			' buttons, so its text shows just above the Clear and Filter buttons.
			sections(1).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 22,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.Filter_ValidationLabel}
											 }
					}
				)

			' Button row, 39 px high, padded 5 px left and 10 px right. From the column's 210 px,
			' that padding and the 10 px spacer cell leave 210 - 15 - 10 = 185 px for the Clear
			' and Filter buttons, neither of which has a width set.
			sections(1).ViewColumns(0).AddViewRow(
					New ViewRow() With {.Padding = New Padding(5, 0, 10, 0), .HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 39,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.FilterPanelClearButton},
													 New ViewCell() With {.WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 10},
													 New ViewCell() With {.Control = _cfg.Fields.FilterPanelFilterButton}
											 }
					}
			 )

			' Collapsed Filter section
			sections(1).AddViewColumn(
					New ViewColumn() With {.Id = CloudStreet.WinForms.Constants.View.COLLAPSED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(5, 0, 2, 10), .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 0}
				)

			' First row of the collapsed filter column, which is added just above with width 0 and
			' so takes no horizontal space as built. Fitting its content without clipping needs
			' the 5 + 2 px padding plus the widest cell: 5 + 30 + 2 = 37 px for the expand button,
			' or 5 + 36 + 2 = 43 px for the collapsed label below. The empty second cell follows
			' the fixed 30 px button.
			sections(1).ViewColumns(1).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 41,
										.ViewCells = New List(Of ViewCell) From {
													New ViewCell() With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 30},
													New ViewCell()
											 }
					}
				)
			' A 100 px row holding the collapsed filter label in a fixed 36 px cell. This is the
			' wider of the two fixed cells in the collapsed column.
			sections(1).ViewColumns(1).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 100,
										.ViewCells = New List(Of ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 36}
											 }
					}
				  )

			' Content section
			sections(1).AddViewColumn(
					New ViewColumn() With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL}
				)

			' Column 2, the content column, is added above with no width, so it is the only column
			' in section 1 without a fixed width (the others are 215 and 0). Both tab panels are
			' registered on the Tabs helper before its TabDock is placed in a cell. "Grid" is the
			' key Initialise selects.
			_cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())
			' Second tab, keyed "SalesAnalysis_EmailAddress" and holding the email address grid
			' panel. It is registered after the Grid tab.
			_cfg.Fields.Tabs.AddTabToTabDock("SalesAnalysis_EmailAddress", GetSalesAnalysis_EmailAddressPanel())
			' The tab dock goes into a single row of the content column, with no size set on the
			' row or the cell. Index 2 assumes the expanded, collapsed and content columns were
			' added in that order.
			sections(1).ViewColumns(2).AddViewRow(New ViewRow() With {
												.ViewCells = New List(Of ViewCell) From {
															  New ViewCell() With {.Control = _cfg.Fields.Tabs.TabDock}
													  }
					})


			' Wraps both sections in the outer LayoutPanel tagged SCREEN_PANEL. The header, filter
			' and content columns inside keep the ids set above.
			Return New LayoutPanel(sections) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}

		End Function

		''' <summary>
		''' Builds the Grid tab from one section, one column and one row, each sized at 100 %, so
		''' the grid control fills the tab apart from padding.
		''' </summary>
		Private Function GetGridPanel() As Panel
			Dim sections As New List(Of ViewSection) From {
					New ViewSection With {.HeightSizeType = System.Windows.Forms.SizeType.Percent, .Height = 100}
				}
			' 10 px padding on all sides around the grid, the same inset as the header column.
			sections(0).AddViewColumn(
					New ViewColumn With {.WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)}
				)
			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Percent, .Height = 100}
				)
			' The grid cell spans the full width and adds 6 px of padding at the bottom only.
			sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Grid, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
			' The Panel is created from the sections only after all rows and cells are in place.
			Dim GridPanel As New Panel(sections)
			' In WinForms scrollable controls, a minimum scroll size of 935 by 200 with AutoScroll
			' on shows scroll bars once the visible area drops below that size, instead of
			' squeezing the grid further.
			GridPanel.AutoScrollMinSize = New System.Drawing.Size(935, 200)
			GridPanel.AutoScroll = True

			Return GridPanel
		End Function

		''' <summary>
		''' Builds the email-address tab with the same single-cell 100 % layout, padding and 935 by
		''' 200 scroll minimum as GetGridPanel. The two methods differ only in the grid control they
		''' place, so a layout change meant for both tabs has to be made in each.
		''' </summary>
		Private Function GetSalesAnalysis_EmailAddressPanel() As Panel
			Dim sections As New List(Of ViewSection) From {
					New ViewSection With {.HeightSizeType = System.Windows.Forms.SizeType.Percent, .Height = 100}
				}
			sections(0).AddViewColumn(
					New ViewColumn With {.WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)}
				)
			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Percent, .Height = 100}
				)
			' Places the email address grid from the configuration, with the same 6 px bottom
			' padding as the main grid.
			sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SalesAnalysis_EmailAddressGrid, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
			Dim SalesAnalysis_EmailAddressPanel As New Panel(sections)
			' Same 935 by 200 scroll minimum as the Grid tab, so both tabs start scrolling at the
			' same size.
			SalesAnalysis_EmailAddressPanel.AutoScrollMinSize = New System.Drawing.Size(935, 200)
			SalesAnalysis_EmailAddressPanel.AutoScroll = True

			Return SalesAnalysis_EmailAddressPanel
		End Function

		''' <summary>
		''' Builds the filter list as one column of rows in a fixed rhythm. Each labelled field gets
		''' a 23 px label row, a 29 px control row and a 12 px spacer, making 64 px. Each flag gets
		''' one 29 px row holding its label and checkbox, plus a 12 px spacer, making 41 px. The 26
		''' labelled fields and 14 checkboxes add up to 1664 + 574 = 2238 px of fixed rows. Rows
		''' appear in the order they are added, so the call order here is the on-screen order.
		''' </summary>
		Private Function GetFilterPanel() As Panel

			' Top padding of 20 px, which pushes the first label down from the top of the filter
			' row.
			Dim sections As New List(Of ViewSection) From {
					New ViewSection With {.Padding = New Padding(0, 20, 0, 0)}
				}

			' 5 px right padding, which keeps controls off the right edge of the 215 px filter
			' column.
			sections(0).AddViewColumn(
					New ViewColumn With {.Padding = New Padding(0, 0, 5, 0)}
				)


			' Date-from label row, the first of the 23 px label rows. The fixed-row offsets given
			' below count from its top edge at 0.
			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 23,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.DateFromFilterDatePicker_Label}
											 }
					}
				)

			' 29 px control row for the from-date picker. The label and picker together end at 23
			' + 29 = 52 px.
			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.DateFromFilterDatePicker}
											 }
					}
				)

			' 12 px spacer with no cells. It closes the first labelled block at 64 px, and every
			' labelled block below repeats this 23 + 29 + 12 pattern.
			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 12}
				)

			' The date-to block starts at 64 px, directly under the date-from block, so the two
			' date pickers sit one above the other.
			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 23,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.DateToFilterDatePicker_Label}
											 }
					}
				)

			' The to-date picker row ends at 64 + 52 = 116 px; the spacer after it ends the block
			' at 128 px.
			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.DateToFilterDatePicker}
											 }
					}
				)

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 12}
				)

			' Free-text search block, running from 128 to 192 px.
			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 23,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.DBSearchTextFilterTextBox_Label}
											 }
					}
				)

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.DBSearchTextFilterTextBox}
											 }
					}
				)

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 12}
				)

			' Client selector block, starting at 192 px. Its control row has a different shape
			' from the plain combo rows.
			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 23,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.ClientIDFilterSelector_Label}
											 }
					}
			  )

			' Selector control row. The selector cell has no width set and 3 px right padding, and
			' the fixed 28 px button beside it has 6 px bottom padding, so the button shares the
			' selector's row. The product and supplier selectors further down use the same
			' two-cell shape.
			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.ClientIDFilterSelector, .Padding = New Padding(0, 0, 3, 0)},
													 New ViewCell() With {.Control = _cfg.Fields.ClientIDFilterSelector_Button, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 28, .Padding = New Padding(0, 0, 0, 6)}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 12}
				)

			' Client price group block, 256 to 320 px.
			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 23,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.ClientPriceGroupIDFilterComboBox_Label}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.ClientPriceGroupIDFilterComboBox}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 12}
				)

			' Sale location block, 320 to 384 px.
			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 23,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.FilterSaleLocationIDFilterComboBox_Label}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.FilterSaleLocationIDFilterComboBox}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 12}
				)

			' Dispatch location block, 384 to 448 px, the last labelled block before the first
			' checkbox row.
			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 23,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.DispatchLocationIDFilterComboBox_Label}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.DispatchLocationIDFilterComboBox}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 12}
				)

			' First checkbox row. The label cell comes first with no width set, followed by a
			' fixed 13 px checkbox, both in one 29 px row. With its spacer, this block runs from
			' 448 to 489 px, 23 px shorter than a labelled block because it has no separate label
			' row.
			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.IsTilburyDispatchFilterCheckBox_Label},
													 New ViewCell() With {.Control = _cfg.Fields.IsTilburyDispatchFilterCheckBox, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 13}
											 }
					}
			  )

			' Spacer after the Tilbury dispatch checkbox. The next labelled block starts at 489
			' px.
			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 12}
				)

			' Client type block, 489 to 553 px.
			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 23,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.ClientTypeIDFilterComboBox_Label}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.ClientTypeIDFilterComboBox}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 12}
				)

			' Delivery method block, 553 to 617 px.
			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 23,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.DeliveryMethodIDFilterComboBox_Label}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.DeliveryMethodIDFilterComboBox}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 12}
				)

			' Product block, 617 to 681 px, using the selector-and-button row shape.
			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 23,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.ProductIDFilterSelector_Label}
											 }
					}
			  )

			' Product selector with its 28 px button, padded the same way as the client selector
			' row.
			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.ProductIDFilterSelector, .Padding = New Padding(0, 0, 3, 0)},
													 New ViewCell() With {.Control = _cfg.Fields.ProductIDFilterSelector_Button, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 28, .Padding = New Padding(0, 0, 0, 6)}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 12}
				)

			' The product type, category and sub-category blocks follow one another from 681 to
			' 873 px, three labelled blocks of 64 px each.
			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 23,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.ProductTypeIDFilterComboBox_Label}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.ProductTypeIDFilterComboBox}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 12}
				)

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 23,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.ProductCategoryIDFilterComboBox_Label}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.ProductCategoryIDFilterComboBox}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 12}
				)

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 23,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.ProductSubCategoryIDFilterComboBox_Label}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.ProductSubCategoryIDFilterComboBox}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 12}
				)

			' Six consecutive checkbox rows start here, organic through vegan. At 41 px each, they
			' run from 873 to 873 + 6 × 41 = 1119 px.
			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.IsOrganicFilterCheckBox_Label},
													 New ViewCell() With {.Control = _cfg.Fields.IsOrganicFilterCheckBox, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 13}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 12}
				)

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.IsBiodynamicFilterCheckBox_Label},
													 New ViewCell() With {.Control = _cfg.Fields.IsBiodynamicFilterCheckBox, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 13}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 12}
				)

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.IsFineWineFilterCheckBox_Label},
													 New ViewCell() With {.Control = _cfg.Fields.IsFineWineFilterCheckBox, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 13}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 12}
				)

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.IsSparklingFilterCheckBox_Label},
													 New ViewCell() With {.Control = _cfg.Fields.IsSparklingFilterCheckBox, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 13}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 12}
				)

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.IsVegetarianFilterCheckBox_Label},
													 New ViewCell() With {.Control = _cfg.Fields.IsVegetarianFilterCheckBox, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 13}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 12}
				)

			' Vegan checkbox, the last of the six; with its spacer it ends at 1119 px.
			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.IsVeganFilterCheckBox_Label},
													 New ViewCell() With {.Control = _cfg.Fields.IsVeganFilterCheckBox, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 13}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 12}
				)

			' Product tag block, 1119 to 1183 px.
			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 23,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.ProductTagIDFilterComboBox_Label}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.ProductTagIDFilterComboBox}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 12}
				)

			' Region block, 1183 to 1247 px.
			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 23,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.RegionIDFilterComboBox_Label}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.RegionIDFilterComboBox}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 12}
				)

			' Producer block, 1247 to 1311 px.
			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 23,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.ProducerIDFilterComboBox_Label}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.ProducerIDFilterComboBox}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 12}
				)

			' Supplier block, 1311 to 1375 px.
			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 23,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.SupplierIDFilterSelector_Label}
											 }
					}
			  )

			' Third selector row. The supplier selector has 3 px right padding and its 28 px
			' button has 6 px bottom padding, matching the client and product selectors.
			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.SupplierIDFilterSelector, .Padding = New Padding(0, 0, 3, 0)},
													 New ViewCell() With {.Control = _cfg.Fields.SupplierIDFilterSelector_Button, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 28, .Padding = New Padding(0, 0, 0, 6)}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 12}
				)

			' Four checkbox rows follow: IsAgency, IsVindies, IsAgencyOrVindies and
			' IsNotAgencyAndNotVindies. Each has its own 29 px row and its own checkbox, and
			' together they run from 1375 to 1539 px.
			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.IsAgencyFilterCheckBox_Label},
													 New ViewCell() With {.Control = _cfg.Fields.IsAgencyFilterCheckBox, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 13}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 12}
				)

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.IsVindiesFilterCheckBox_Label},
													 New ViewCell() With {.Control = _cfg.Fields.IsVindiesFilterCheckBox, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 13}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 12}
				)

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.IsAgencyOrVindiesFilterCheckBox_Label},
													 New ViewCell() With {.Control = _cfg.Fields.IsAgencyOrVindiesFilterCheckBox, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 13}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 12}
				)

			' Last of the four agency-related rows. The layout gives it its own row and control
			' and links it to none of the three above.
			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.IsNotAgencyAndNotVindiesFilterCheckBox_Label},
													 New ViewCell() With {.Control = _cfg.Fields.IsNotAgencyAndNotVindiesFilterCheckBox, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 13}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 12}
				)

			' Stock type block, 1539 to 1603 px.
			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 23,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.StockTypeIDFilterComboBox_Label}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.StockTypeIDFilterComboBox}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 12}
				)

			' Variety block, 1603 to 1667 px.
			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 23,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.VarietyIDFilterComboBox_Label}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.VarietyIDFilterComboBox}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 12}
				)

			' Colour block, 1667 to 1731 px.
			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 23,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.ColourIDFilterComboBox_Label}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.ColourIDFilterComboBox}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 12}
				)

			' Minimum strength block, 1731 to 1795 px, whose control is a text box rather than a
			' combo.
			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 23,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.MinProductStrengthFilterTextBox_Label}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.MinProductStrengthFilterTextBox}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 12}
				)

			' Maximum strength block, directly after the minimum, 1795 to 1859 px, so the two
			' bounds sit next to each other.
			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 23,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.MaxProductStrengthFilterTextBox_Label}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.MaxProductStrengthFilterTextBox}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 12}
				)

			' Order status block, 1859 to 1923 px.
			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 23,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.FilterOrderStatusIDFilterComboBox_Label}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.FilterOrderStatusIDFilterComboBox}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 12}
				)

			' Account manager block, 1923 to 1987 px.
			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 23,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.AccountManagerUIDFilterComboBox_Label}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.AccountManagerUIDFilterComboBox}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 12}
				)

			' Sale-by block, 1987 to 2051 px.
			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 23,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.SaleByUIDFilterComboBox_Label}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.SaleByUIDFilterComboBox}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 12}
				)

			' Payment method block, 2051 to 2115 px, the last labelled field in the list.
			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 23,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.PaymentMethodIDFilterComboBox_Label}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.PaymentMethodIDFilterComboBox}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 12}
				)

			' Three closing checkbox rows, for not-delivery, delivery and credit, running from
			' 2115 to 2238 px.
			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.IsNotDeliveryFilterCheckBox_Label},
													 New ViewCell() With {.Control = _cfg.Fields.IsNotDeliveryFilterCheckBox, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 13}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 12}
				)

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.IsDeliveryFilterCheckBox_Label},
													 New ViewCell() With {.Control = _cfg.Fields.IsDeliveryFilterCheckBox, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 13}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 12}
				)

			' Credit checkbox, the last control in the list. The spacer after it ends the fixed
			' rows at 2238 px.
			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of Views.ViewCell) From {
													 New ViewCell() With {.Control = _cfg.Fields.IsCreditFilterCheckBox_Label},
													 New ViewCell() With {.Control = _cfg.Fields.IsCreditFilterCheckBox, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 13}
											 }
					}
			  )

			sections(0).ViewColumns(0).AddViewRow(
					New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 12}
				)

			' AddRow with no arguments appends one more row after the final spacer, with whatever
			' defaults the layout library gives it. It holds no control.
			sections(0).ViewColumns(0).AddRow()

			' Builds the Panel from the single section, with 2256 as the second constructor
			' argument. This value is a literal and is not computed from the row heights above, so
			' adding, removing or resizing rows here leaves it unchanged.
			Return New Panel(sections, 2256)

		End Function

	End Class
End Namespace
