' Builds a screen layout by describing it as nested sections, columns, rows and cells from the
' CloudStreet layout library, and fills the cells with controls read from the Configuration's
' Fields. CreateScreen is the entry point: it builds a fixed-height header section and a body
' section with three columns: an expanded filter column, a collapsed filter column that starts at
' zero width, and a content column. It calls GetFilterPanel for the stacked filter inputs and
' GetMainPanel for the grid, which it registers as the "Main" tab of the tab dock. Initialise then
' selects that tab, so it belongs after CreateScreen. The view only arranges controls; it creates
' none of them.
Namespace SalesOrderLine_TradingComparison.List
''' <summary>
''' Holds no state of its own beyond the configuration, so each call to CreateScreen describes a new
''' layout tree around the same control instances.
''' </summary>
Public Class View
    ''' <summary>
    ''' Source of every control placed by this class, through its Fields member. It is set once in
    ''' the constructor and only read afterwards.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Stores the configuration without checking it. A Nothing argument is accepted here and only
    ''' fails with a NullReferenceException when a method later reads _cfg.Fields.
    ''' </summary>
    Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Selects the tab keyed "Main", which is the key CreateScreen uses to add the grid panel to
    ''' the tab dock. Calling this before CreateScreen would ask for a tab this class has not yet
    ''' added.
    ''' </summary>
    Sub Initialise()
        _cfg.Fields.Tabs.SelectTab("Main")
    End Sub

    ''' <summary>
    ''' Describes the whole screen as two sections and hands the description to a LayoutPanel. Cells
    ''' are reached by position, so the order of the Add calls below fixes every index used later.
    ''' For example, ViewColumns(2) means the third column added to section 1, and ViewRows(2) means
    ''' the third row added to the header column. Inserting a column or row earlier in the sequence
    ''' shifts those indexes and moves controls into the wrong cells.
    ''' </summary>
    Public Function CreateScreen() As CloudStreet.WinForms.Layout.Panels.LayoutPanel

		' The header section has a fixed height of 118 pixels. Its three rows total 32 + 32 + 29 =
		' 93 pixels, and the header column adds 10 pixels of padding at the top and the bottom,
		' giving 113 pixels, which fits inside 118. Raising a row height means checking this sum
		' again.
		Dim viewDesign As New List(Of CloudStreet.WinForms.Layout.Views.ViewSection) From {
			New CloudStreet.WinForms.Layout.Views.ViewSection With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 118
			}
		}

		' Every .Item(n) inside this block indexes into viewDesign, so .Item(0) is the header
		' section created above and .Item(1) only exists after the .Add of the second section
		' further down.
		With viewDesign
			'sticky header
			.Item(0).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn() With {
				.Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL,
				.BackColor = MAINFORMSV.ApplicationColor,
				.ForeColor = MAINFORMSV.ForeColor,
				.Padding = New Padding(10, 10, 10, 10)})

			'Title and UserInfo
			.Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 32})
			' The first row pairs a title cell sized in percent with a user info cell fixed at 300
			' pixels, so only the title's width depends on the window width.
			.Item(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
				New CloudStreet.WinForms.Layout.Views.ViewCell() With {
					.Control = _cfg.Fields.HeaderPanelTitleLabel,
					.WidthSizeType = SizeType.Percent,
					.Width = 100})
			' The user info label is added second, which places it to the right of the title in
			' the same row.
			.Item(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
				New CloudStreet.WinForms.Layout.Views.ViewCell() With {
					.Control = _cfg.Fields.HeaderPanelUserInfoLabel,
					.WidthSizeType = SizeType.Absolute,
					.Width = 300})

			'Subtitle
			.Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 32})
			' ViewRows(1) is the subtitle row, because it was the second AddViewRow call on the
			' header column.
			.Item(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
				New CloudStreet.WinForms.Layout.Views.ViewCell() With {
					.Control = _cfg.Fields.HeaderPanelSubTitleLabel,
					.WidthSizeType = SizeType.Percent,
					.Width = 100})

			'Headers
			.Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 29})
			' ViewRows(2) is the 29 pixel button row. Each export button is 160 pixels wide with
			' 10 pixels of right padding, so the two buttons use 340 pixels from the left edge.
			.Item(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
				New CloudStreet.WinForms.Layout.Views.ViewCell() With {
					.Control = _cfg.Fields.ExportExcelReportButton,
					.WidthSizeType = SizeType.Absolute,
					.Width = 160,
					.Padding = New Padding(0, 0, 10, 0)})
			' The second export button sits directly after the first and uses the same width and
			' padding, so the two line up as a pair.
			.Item(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
				New CloudStreet.WinForms.Layout.Views.ViewCell() With {
					.Control = _cfg.Fields.ExportReportButton,
					.WidthSizeType = SizeType.Absolute,
					.Width = 160,
					.Padding = New Padding(0, 0, 10, 0)})
			' A cell with no control follows the two buttons, holding the space after them in that
			' row empty.
			.Item(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
				New CloudStreet.WinForms.Layout.Views.ViewCell())

			' The body section is added with no size settings, unlike the header's absolute 118.
			' It becomes index 1 and holds the filter and content columns.
			.Add(New CloudStreet.WinForms.Layout.Views.ViewSection)

			' The expanded filter column has a fixed width of 215 pixels and shares the header's
			' application colours. The filter panel built by GetFilterPanel has to fit this width.
			.Item(1).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn With {
				.Id = CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL,
				.BackColor = MAINFORMSV.ApplicationColor,
				.ForeColor = MAINFORMSV.ForeColor,
				.WidthSizeType = SizeType.Absolute,
				.Width = 215,
				.Padding = New Padding(5, 0, 0, 10)}) 'Filter panel

			' The top row of the expanded column is 41 pixels high. The filter label takes the
			' row's width left over by the 30 pixel collapse button.
			.Item(1).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
				.Padding = New Padding(0, 0, 2, 0),
				.HeightSizeType = SizeType.Absolute,
				.Height = 41,
				.ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
					New CloudStreet.WinForms.Layout.Views.ViewCell With {
						.Control = _cfg.Fields.FilterPanelExpandedFilterLabel
					},
					New CloudStreet.WinForms.Layout.Views.ViewCell() With {
						.Control = _cfg.Fields.FilterPanelCollapseButton,
						.WidthSizeType = SizeType.Absolute,
						.Width = 30}
				}})

			' This row has no height setting, unlike its fixed neighbours, and is tagged with the
			' FILTER_PANEL id. GetFilterPanel runs here, during CreateScreen, so each CreateScreen
			' call builds a new filter panel around the same field controls.
			.Item(1).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
				.Id = CloudStreet.WinForms.Constants.View.FILTER_PANEL,
				.ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
					New CloudStreet.WinForms.Layout.Views.ViewCell With {
						.Control = GetFilterPanel()
					}
				}})

			' A 22 pixel row reserved for the filter validation label, placed between the filter
			' inputs and the action buttons.
			.Item(1).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 22,
				.ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
					New CloudStreet.WinForms.Layout.Views.ViewCell With {
						.Control = _cfg.Fields.Filter_ValidationLabel
					}
				}})

			' Clear and Filter buttons with a control-less 10 pixel cell between them as a gap.
			' The row's padding of 5 left and 10 right narrows the space the two buttons share.
			.Item(1).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
				.Padding = New Windows.Forms.Padding(5, 0, 10, 0),
				.HeightSizeType = SizeType.Absolute,
				.Height = 39,
				.ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
					New CloudStreet.WinForms.Layout.Views.ViewCell With {
						.Control = _cfg.Fields.FilterPanelClearButton
					},
					New CloudStreet.WinForms.Layout.Views.ViewCell With {
						.WidthSizeType = SizeType.Absolute,
						.Width = 10},
					New CloudStreet.WinForms.Layout.Views.ViewCell With {
						.Control = _cfg.Fields.FilterPanelFilterButton
					}
				}})

			' The collapsed filter column is added with width 0, so as built it takes no
			' horizontal space and only the expanded column shows. It is the second column, which
			' is why the rows below use ViewColumns(1).
			.Item(1).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn With {
				.Id = CloudStreet.WinForms.Constants.View.COLLAPSED_FILTER_PANEL,
				.BackColor = MAINFORMSV.ApplicationColor,
				.ForeColor = MAINFORMSV.ForeColor,
				.Padding = New Padding(5, 0, 2, 10),
				.WidthSizeType = SizeType.Absolute,
				.Width = 0}) 'Collapsed filter panel

			' The expand button is fixed at 30 pixels, matching the collapse button in the
			' expanded column. The trailing empty cell takes the rest of the 41 pixel row.
			.Item(1).ViewColumns(1).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 41,
				.ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
					New CloudStreet.WinForms.Layout.Views.ViewCell With {
						.Control = _cfg.Fields.FilterPanelExpandButton,
						.WidthSizeType = SizeType.Absolute,
						.Width = 30},
					New CloudStreet.WinForms.Layout.Views.ViewCell()
				}})

			' The collapsed label cell is 36 pixels wide in a 100 pixel row, although its column
			' starts at 0 width. This row only has room to show once that column is given a width.
			.Item(1).ViewColumns(1).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 100,
				.ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
					New CloudStreet.WinForms.Layout.Views.ViewCell With {
						.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel,
						.WidthSizeType = SizeType.Absolute,
						.Width = 36
					}
				}})

			'Content Panel
			.Item(1).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn With {
				.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL
				})

			' The grid panel is added to the tab dock under "Main" before the TabDock control is
			' placed in the content column. Initialise relies on this key to select the tab.
			_cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel())

			' ViewColumns(2) is the content column, the third column added to section 1. Its
			' single row has no height setting and holds the whole tab dock.
			.Item(1).ViewColumns(2).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
				.ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
					New CloudStreet.WinForms.Layout.Views.ViewCell With {
						.Control = _cfg.Fields.Tabs.TabDock
					}
				}})
		End With

        ' Wraps both sections in one LayoutPanel tagged SCREEN_PANEL. A new LayoutPanel is built
        ' each call, but the controls inside it come from the same _cfg.Fields.
        Return New CloudStreet.WinForms.Layout.Panels.LayoutPanel(viewDesign) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}
    End Function

    ''' <summary>
    ''' Builds the panel shown in the "Main" tab: one section, one column and one row, each set to
    ''' 100 percent, with the grid as the only control.
    ''' </summary>
    Private Function GetMainPanel() As CloudStreet.WinForms.Layout.Panels.Panel

        ' Sizing the section at 100 percent lets it fill the tab's height, instead of using a
        ' fixed size like the header section in CreateScreen.
        Dim viewDesign As New List(Of CloudStreet.WinForms.Layout.Views.ViewSection) From {
            New CloudStreet.WinForms.Layout.Views.ViewSection With {
                .HeightSizeType = SizeType.Percent,
                .Height = 100
            }
        }

        With viewDesign
            ' A 10 pixel padding on every side keeps the grid away from the tab's edges.
            .Item(0).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn With {
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(10, 10, 10, 10)})

            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
                .HeightSizeType = SizeType.Percent,
                .Height = 100
                })
            ' The grid fills the row's width. Its extra 6 pixels of bottom padding add to the
            ' column's own 10 pixels below it.
            .Item(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
                New CloudStreet.WinForms.Layout.Views.ViewCell() With {
                    .Control = _cfg.Fields.Grid,
                    .WidthSizeType = SizeType.Percent,
                    .Width = 100,
                    .Padding = New Padding(0, 0, 0, 6)})

        End With

		' AutoScroll is switched on with a minimum scroll size of 935 by 200. When the tab area is
		' smaller than that, the panel scrolls rather than squeezing the grid below this size.
		Return New CloudStreet.WinForms.Layout.Panels.Panel(viewDesign) With {
			.AutoScrollMinSize = New System.Drawing.Size(935, 200),
			.AutoScroll = True}

	End Function

    ''' <summary>
    ''' Builds the scrollable stack of filter inputs for the expanded filter column: a single column
    ''' of fixed-height rows, each holding a label, an input, or a label with a checkbox, with 12
    ''' pixel spacer rows between groups.
    ''' </summary>
    Private Function GetFilterPanel() As CloudStreet.WinForms.Layout.Panels.Panel
        ' The 20 pixel top padding puts space between the filter header row in CreateScreen and
        ' the first date label.
        Dim viewDesign As New List(Of CloudStreet.WinForms.Layout.Views.ViewSection) From {
            New CloudStreet.WinForms.Layout.Views.ViewSection With {
                .Padding = New Padding(0, 20, 0, 0)}
        }

        With viewDesign
            ' The 5 pixel right padding keeps the inputs off the right edge of the 215 pixel
            ' filter column.
            .Item(0).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn With {
                 .Padding = New Padding(0, 0, 5, 0)
                 })

            ' Most filters follow one three-row pattern: a 23 pixel label row, a 29 pixel input
            ' row and a 12 pixel spacer, giving 64 pixels per filter. Each extra filter in this
            ' pattern adds 64 pixels to the stack.
            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 23,
            .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.FromDate1FilterDatePicker_Label
                }
            }})

            ' This date picker row and the other input rows are 29 pixels high, 6 more than their
            ' label rows.
            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29,
            .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.FromDate1FilterDatePicker
                }
            }})

            ' Spacer rows have a height but no cells, so they only add vertical gap.
            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 12
            })

            ' The second date picker pair repeats the same label, input and spacer heights.
            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 23,
            .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.ToDate1FilterDatePicker_Label
                }
            }})

            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29,
            .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.ToDate1FilterDatePicker
                }
            }})

            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
           .HeightSizeType = SizeType.Absolute,
           .Height = 12
           })

            ' The second set of from and to date pickers uses the same 64 pixel pattern as the
            ' first set.
            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 23,
            .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.FromDate2FilterDatePicker_Label
                }
            }})

            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29,
            .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.FromDate2FilterDatePicker
                }
            }})

            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
           .HeightSizeType = SizeType.Absolute,
           .Height = 12
           })

            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 23,
            .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.ToDate2FilterDatePicker_Label
                }
            }})

            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29,
            .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.ToDate2FilterDatePicker
                }
            }})

            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
           .HeightSizeType = SizeType.Absolute,
           .Height = 12
           })

            ' The client type filter uses the same label, input and spacer pattern.
            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 23,
            .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.ClientTypeIDFilterComboBox_Label
                }
            }})

            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29,
            .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.ClientTypeIDFilterComboBox
                }
            }})

            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
           .HeightSizeType = SizeType.Absolute,
           .Height = 12
           })

            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 23,
            .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.ClientIDFilterSelector_Label
                }
            }})

            ' Selector rows split the 29 pixel row between the selector and a 28 pixel button. The
            ' selector takes the remaining width and gets 3 pixels of right padding, and the
            ' button's 6 pixel bottom padding makes it shorter than the selector.
            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29,
            .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.ClientIDFilterSelector,
                    .Padding = New Padding(0, 0, 3, 0)
                },
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.ClientIDFilterSelector_Button,
                    .WidthSizeType = SizeType.Absolute,
                    .Width = 28,
                    .Padding = New Padding(0, 0, 0, 6)
                }
            }})

            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
           .HeightSizeType = SizeType.Absolute,
           .Height = 12
           })

            ' The account manager, sale location, product type, category and subcategory filters
            ' below all repeat the 64 pixel pattern.
            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 23,
            .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.AccountManagerUIDFilterComboBox_Label
                }
            }})

            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29,
            .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.AccountManagerUIDFilterComboBox
                }
            }})

            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
           .HeightSizeType = SizeType.Absolute,
           .Height = 12
           })

            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 23,
            .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.FilterSaleLocationIDFilterComboBox_Label
                }
            }})

            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29,
            .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.FilterSaleLocationIDFilterComboBox
                }
            }})

            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
           .HeightSizeType = SizeType.Absolute,
           .Height = 12
           })

            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 23,
            .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.ProductTypeIDFilterComboBox_Label
                }
            }})

            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29,
            .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.ProductTypeIDFilterComboBox
                }
            }})

            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
           .HeightSizeType = SizeType.Absolute,
           .Height = 12
           })

            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 23,
            .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.ProductCategoryIDFilterComboBox_Label
                }
            }})

            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29,
            .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.ProductCategoryIDFilterComboBox
                }
            }})

            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
           .HeightSizeType = SizeType.Absolute,
           .Height = 12
           })

            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 23,
            .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.ProductSubCategoryIDFilterComboBox_Label
                }
            }})

            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29,
            .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.ProductSubCategoryIDFilterComboBox
                }
            }})

            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
           .HeightSizeType = SizeType.Absolute,
           .Height = 12
           })

            ' Checkbox filters use a different two-row pattern: a single 29 pixel row with the
            ' label cell taking the spare width beside a 13 pixel checkbox, then a 12 pixel
            ' spacer, giving 41 pixels each. The label therefore sits to the left of its box.
            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29,
            .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.IsOrganicFilterCheckBox_Label
                },
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.IsOrganicFilterCheckBox,
                    .WidthSizeType = SizeType.Absolute,
                    .Width = 13
                }
            }})

            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
           .HeightSizeType = SizeType.Absolute,
           .Height = 12
           })

            ' Each of the ten checkbox filters from here down to the last one repeats the 29 pixel
            ' row and 12 pixel spacer, adding 410 pixels to the stack in all.
            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29,
            .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.IsBiodynamicFilterCheckBox_Label
                },
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.IsBiodynamicFilterCheckBox,
                    .WidthSizeType = SizeType.Absolute,
                    .Width = 13
                }
            }})

            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
           .HeightSizeType = SizeType.Absolute,
           .Height = 12
           })

            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29,
            .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.IsFineWineFilterCheckBox_Label
                },
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.IsFineWineFilterCheckBox,
                    .WidthSizeType = SizeType.Absolute,
                    .Width = 13
                }
            }})

            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
           .HeightSizeType = SizeType.Absolute,
           .Height = 12
           })

            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29,
            .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.IsSparklingFilterCheckBox_Label
                },
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.IsSparklingFilterCheckBox,
                    .WidthSizeType = SizeType.Absolute,
                    .Width = 13
                }
            }})

            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
           .HeightSizeType = SizeType.Absolute,
           .Height = 12
           })

            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29,
            .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.IsVegetarianFilterCheckBox_Label
                },
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.IsVegetarianFilterCheckBox,
                    .WidthSizeType = SizeType.Absolute,
                    .Width = 13
                }
            }})

            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
           .HeightSizeType = SizeType.Absolute,
           .Height = 12
           })

            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29,
            .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.IsVeganFilterCheckBox_Label
                },
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.IsVeganFilterCheckBox,
                    .WidthSizeType = SizeType.Absolute,
                    .Width = 13
                }
            }})

            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
           .HeightSizeType = SizeType.Absolute,
           .Height = 12
           })

            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29,
            .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.IsAgencyFilterCheckBox_Label
                },
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.IsAgencyFilterCheckBox,
                    .WidthSizeType = SizeType.Absolute,
                    .Width = 13
                }
            }})

            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
           .HeightSizeType = SizeType.Absolute,
           .Height = 12
           })

            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29,
            .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.IsVindiesFilterCheckBox_Label
                },
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.IsVindiesFilterCheckBox,
                    .WidthSizeType = SizeType.Absolute,
                    .Width = 13
                }
            }})

            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
           .HeightSizeType = SizeType.Absolute,
           .Height = 12
           })

            ' This checkbox and the next one are laid out exactly like the single flag checkboxes
            ' above them, with the same 13 pixel box width.
            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29,
            .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.IsAgencyOrVindiesFilterCheckBox_Label
                },
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.IsAgencyOrVindiesFilterCheckBox,
                    .WidthSizeType = SizeType.Absolute,
                    .Width = 13
                }
            }})

            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
           .HeightSizeType = SizeType.Absolute,
           .Height = 12
           })

            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29,
            .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.IsNotAgencyAndNotVindiesFilterCheckBox_Label
                },
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.IsNotAgencyAndNotVindiesFilterCheckBox,
                    .WidthSizeType = SizeType.Absolute,
                    .Width = 13
                }
            }})

            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
           .HeightSizeType = SizeType.Absolute,
           .Height = 12
           })

            ' After the checkboxes the stack returns to the 64 pixel label, input and spacer
            ' pattern for the tag and producer filters.
            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 23,
            .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.ProductTagIDFilterComboBox_Label
                }
            }})

            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29,
            .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.ProductTagIDFilterComboBox
                }
            }})

            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
           .HeightSizeType = SizeType.Absolute,
           .Height = 12
           })

            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 23,
            .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.ProducerIDFilterComboBox_Label
                }
            }})

            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29,
            .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.ProducerIDFilterComboBox
                }
            }})

            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
           .HeightSizeType = SizeType.Absolute,
           .Height = 12
           })

            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 23,
            .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.ProductIDFilterSelector_Label
                }
            }})

            ' The product selector repeats the client selector's layout, with the same 3 pixel gap
            ' and 28 pixel button.
            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29,
            .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.ProductIDFilterSelector,
                    .Padding = New Padding(0, 0, 3, 0)
                },
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.ProductIDFilterSelector_Button,
                    .WidthSizeType = SizeType.Absolute,
                    .Width = 28,
                    .Padding = New Padding(0, 0, 0, 6)
                }
            }})

            .Item(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
           .HeightSizeType = SizeType.Absolute,
           .Height = 12
           })

            ' A final row is added with no settings, after all the fixed rows. Those fixed rows
            ' total 1306 pixels: eleven 64 pixel groups before the checkboxes make 704, the ten
            ' checkbox groups make 410, and three more 64 pixel groups make 192. The section's 20
            ' pixel top padding comes on top of that.
            .Item(0).ViewColumns(0).AddRow()

        End With

        ' Returns the panel that CreateScreen places in the FILTER_PANEL row. The second
        ' constructor argument is passed as it stands.
        Return New CloudStreet.WinForms.Layout.Panels.Panel(viewDesign, 1318)
    End Function
End Class
End Namespace
