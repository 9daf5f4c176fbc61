Namespace Stock_Location.List
    ''' <summary>
    ''' Lays out the stock-by-location list screen. It creates no controls of its own: every control
    ''' comes from _cfg.Fields, and this class only places them in sections, columns, rows and
    ''' cells.
    ''' </summary>
    Public Class View

        ''' <summary>
        ''' Set once in the constructor; every layout method reads its controls from it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' config is not checked. Nothing here fails with a NullReferenceException at the first
        ''' _cfg.Fields access in Initialise or CreateScreen.
        ''' </summary>
        Public Sub New(config As Configuration)
            ' Keeps the reference exactly as passed. The field is ReadOnly, so one View always
            ' lays out the controls of the one Configuration it was built with, and calling
            ' CreateScreen again on the same instance places those same controls again.
            _cfg = config
        End Sub

        ''' <summary>
        ''' SelectTab("Grid") can only find the tab after CreateScreen has registered it under the
        ''' same name. Call this after CreateScreen and keep the two strings identical.
        ''' </summary>
        Public Sub Initialise()
            ' Tabs is looked up through _cfg.Fields at the moment of this call, so it acts on
            ' whatever Tabs object Fields holds now. That must be the same object CreateScreen
            ' called AddTabToTabDock on, or no tab named Grid will be registered there.
            _cfg.Fields.Tabs.SelectTab("Grid")
        End Sub

        ''' <summary>
        ''' Builds the whole screen: a fixed-height header section and a body section with the two
        ''' filter columns and the tab content. Each call wraps the same control instances from
        ''' _cfg.Fields in new panels rather than creating new controls.
        ''' </summary>
        Public Function CreateScreen() As CloudStreet.WinForms.Layout.Panels.LayoutPanel

            ' Index 0 is the header and index 1 the body. Every sections(0) and sections(1) call
            ' below relies on this order.
            Dim sections As New List(Of CloudStreet.WinForms.Layout.Views.ViewSection)

            'Header Panel
            sections.Add(New CloudStreet.WinForms.Layout.Views.ViewSection With {
                             .HeightSizeType = System.Windows.Forms.SizeType.Absolute,
                             .Height = 118
                         })
            ' Header height 118 has to hold the three rows below, 32 + 32 + 29 = 93, plus this
            ' column's 10 top and 10 bottom padding, 113 in all. Raise it if a row is added or
            ' made taller.
            sections(0).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn With {
                                          .Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL,
                                          .BackColor = MAINFORMSV.ApplicationColor,
                                          .ForeColor = MAINFORMSV.ForeColor,
                                          .Padding = New Windows.Forms.Padding(10, 10, 10, 10)
                                      })
            ' The header rows are reached by position, ViewRows(0) to ViewRows(2), in the order
            ' they are added here.
            sections(0).ViewColumns(0).AddViewRow(
                New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 32
                }
            )
            ' First cell of header row 0, ViewCells index 0. It is the row's only Percent-sized
            ' cell, set to 100, beside the fixed 300-wide user-info label. Under the WinForms
            ' SizeType rule that fixed sizes are taken first and percentages share the rest, a row
            ' with 1000 of usable width gives the label 300 and leaves 700 for the title.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.HeaderPanelTitleLabel,
                    .WidthSizeType = SizeType.Percent,
                    .Width = 100
                }
            )
            ' Second cell of row 0, added after the title, so the user-info label sits at the
            ' right end of the header. Its width is fixed at 300 and does not follow the window
            ' width, so text wider than that gets no more room from this cell.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.HeaderPanelUserInfoLabel,
                    .WidthSizeType = SizeType.Absolute,
                    .Width = 300
                }
            )

            ' Adds the second header row. It is 32 high like row 0, and because rows are indexed
            ' in the order they are added it becomes ViewRows(1), which the next statement fills.
            sections(0).ViewColumns(0).AddViewRow(
                New CloudStreet.WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 32
                }
            )
            ' Row 1 holds a single cell, the subtitle label, at 100 percent. Unlike the title in
            ' row 0 it has no fixed-width neighbour, so it has the full row width to itself.
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                     .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                    .WidthSizeType = SizeType.Percent,
                    .Width = 100
                })

            ' Third and last header row, 29 high, which is 3 less than rows 0 and 1. The buttons
            ' placed in it therefore get a shorter row than the labels above them.
            sections(0).ViewColumns(0).AddViewRow(
                New CloudStreet.WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
                }
            )
            ' Row 2 holds the two 160-wide action buttons, each with 10 right padding before the
            ' next cell, followed by an empty cell with no control.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                     .Control = _cfg.Fields.RefreshCurrentStockButton,
                    .WidthSizeType = SizeType.Absolute,
                    .Width = 160,
                    .Padding = New Windows.Forms.Padding(0, 0, 10, 0)
                })

            ' The export button is cell index 1, so it is drawn to the right of the refresh
            ' button, and swapping the two Add calls swaps their places on screen. Together the
            ' two fixed widths claim 320 of the row.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.ExportReportButton,
                    .WidthSizeType = SizeType.Absolute,
                    .Width = 160,
                    .Padding = New Windows.Forms.Padding(0, 0, 10, 0)
                })

            ' Cell index 2, built with the parameterless constructor. It sets no Control and no
            ' width or size type, so whatever fills the rest of row 2 beside the two buttons comes
            ' from the ViewCell defaults.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
                New CloudStreet.WinForms.Layout.Views.ViewCell()
            )

            ' This is the body section. Its columns are added in a fixed order: 0 is the expanded
            ' filter, 1 the collapsed filter and 2 the content. The code below reaches them as
            ' ViewColumns(0), (1) and (2), so inserting or reordering a column shifts every later
            ' index.
            sections.Add(New CloudStreet.WinForms.Layout.Views.ViewSection)

            'Filter Panel
            sections(1).AddViewColumn(
                New CloudStreet.WinForms.Layout.Views.ViewColumn With {
                    .Id = CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL,
                    .BackColor = MAINFORMSV.ApplicationColor,
                    .ForeColor = MAINFORMSV.ForeColor,
                .WidthSizeType = SizeType.Absolute,
                .Width = 215,
                    .Padding = New Windows.Forms.Padding(5, 0, 0, 10)
            })

            ' Height 41 matches the first row of the collapsed column. The collapse button here
            ' and the expand button there therefore sit in rows of the same height, both 30 wide,
            ' so change the two together.
            sections(1).ViewColumns(0).AddViewRow(
                New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .Padding = New Windows.Forms.Padding(0, 0, 2, 0),
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 41,
                    .ViewCells =
                        New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                                .Control = _cfg.Fields.FilterPanelExpandedFilterLabel
                            },
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                                .Control = _cfg.Fields.FilterPanelCollapseButton,
                                .WidthSizeType = SizeType.Absolute,
                                .Width = 30
                            }
                        }
                }
            )

            ' This is the only row in the column without a fixed height; the other three take 41 +
            ' 22 + 39 = 102. It holds the panel built by GetFilterPanel.
            sections(1).ViewColumns(0).AddViewRow(
                New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .Id = CloudStreet.WinForms.Constants.View.FILTER_PANEL,
                    .ViewCells =
                        New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                                .Control = GetFilterPanel()
                            }
                        }
                }
            )

            ' Third row of the expanded column, index 2. GetFilterPanel has already run by now,
            ' called while the previous row's initializer was evaluated. The filter controls are
            ' therefore placed before this row is created. The validation label's cell gives no
            ' width and is the row's only cell.
            sections(1).ViewColumns(0).AddViewRow(
                New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 22,
                    .ViewCells =
                        New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                        New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.Filter_ValidationLabel}
                        }
                }
            )

            ' The Clear and Filter buttons are separated by a 10-wide empty spacer cell.
            sections(1).ViewColumns(0).AddViewRow(
                New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .Padding = New Windows.Forms.Padding(5, 0, 10, 0),
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 39,
                    .ViewCells =
                        New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                                .Control = _cfg.Fields.FilterPanelClearButton
                            },
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                                .WidthSizeType = SizeType.Absolute,
                                .Width = 10
                            },
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                                .Control = _cfg.Fields.FilterPanelFilterButton
                            }
                        }
                }
            )


            'collapsed filter
            sections(1).AddViewColumn(
                New CloudStreet.WinForms.Layout.Views.ViewColumn With {
                    .Id = CloudStreet.WinForms.Constants.View.COLLAPSED_FILTER_PANEL,
                    .BackColor = MAINFORMSV.ApplicationColor,
                    .ForeColor = MAINFORMSV.ForeColor,
                    .Padding = New Windows.Forms.Padding(5, 0, 2, 10),
                .WidthSizeType = SizeType.Absolute,
                .Width = 0
            })
            ' The collapsed column is created with Width 0, so when the screen opens only the
            ' 215-wide expanded column shows. This first row is 41 high, the same as the header
            ' row of the expanded column.
            sections(1).ViewColumns(1).AddViewRow(
                New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 41,
                    .ViewCells =
                    New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                         New CloudStreet.WinForms.Layout.Views.ViewCell With {
                             .Control = _cfg.Fields.FilterPanelExpandButton,
                             .WidthSizeType = SizeType.Absolute,
                             .Width = 30
                         },
                         New CloudStreet.WinForms.Layout.Views.ViewCell()
                     }
                }
            )

            ' Second row of the collapsed column, index 1, 100 high. Its one cell holds the
            ' collapsed-filter label at a fixed 36 of width, while the column's own Width is 0 at
            ' creation. Nothing in this class changes that Width, so this label only shows once
            ' the column is given width from elsewhere.
            sections(1).ViewColumns(1).AddViewRow(
                New CloudStreet.WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 100,
                .ViewCells =
                    New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                        New CloudStreet.WinForms.Layout.Views.ViewCell With {
                            .Control = _cfg.Fields.FilterPanelCollapsedFilterLabel,
                    .WidthSizeType = SizeType.Absolute,
                    .Width = 36
                        }
                    }
            }
            )

            'followed content containing viewcolumn for each tab
            sections(1).AddViewColumn(
                New CloudStreet.WinForms.Layout.Views.ViewColumn With {
                    .Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL
                })

            'grid tab
            _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel)

            'tabs with specific column index
            sections(1).ViewColumns(2).AddViewRow(
                    New CloudStreet.WinForms.Layout.Views.ViewRow With {
                        .ViewCells =
                            New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                                    .Control = _cfg.Fields.Tabs.TabDock
                                }
                            }
                    }
                )

            ' The Grid tab is registered and its panel built before this return. GetGridPanel in
            ' the AddTabToTabDock call runs on the spot, because VB calls a parameterless function
            ' named without parentheses; passing it as a delegate would need AddressOf. The tab
            ' dock fills the single row of content column 2.
            Return New CloudStreet.WinForms.Layout.Panels.LayoutPanel(sections) With {
                .Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL
            }

        End Function

        ''' <summary>
        ''' Content of the Grid tab: the grid alone, in one cell sized 100% by 100% inside a column
        ''' with 10 padding on every side.
        ''' </summary>
        Private Function GetGridPanel() As CloudStreet.WinForms.Layout.Panels.Panel

            ' This is a new list local to this call, separate from CreateScreen's. Each call
            ' builds new layout objects around the same Grid control from _cfg.Fields.
            Dim sections As New List(Of CloudStreet.WinForms.Layout.Views.ViewSection)

            'Content
            sections.Add(
                New CloudStreet.WinForms.Layout.Views.ViewSection With {
                .HeightSizeType = SizeType.Percent,
                .Height = 100
                }
            )
            ' This is the section's only column, so ViewColumns(0) below always refers to it. It
            ' sets 100 percent width, which puts the whole width of the tab content into this
            ' single column.
            sections(0).AddViewColumn(
                New CloudStreet.WinForms.Layout.Views.ViewColumn With {
                    .WidthSizeType = SizeType.Percent,
                    .Width = 100,
                    .Padding = New Windows.Forms.Padding(10, 10, 10, 10)
                }
            )
            ' This is the column's only row, ViewRows(0), at 100 percent height inside a section
            ' that is also 100 percent high. The grid row is therefore the only claimant on the
            ' column's height.
            sections(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {
                            .HeightSizeType = SizeType.Percent,
                            .Height = 100
                        }
                    )
            ' The grid cell adds 6 of bottom padding to the column's 10, so below the grid the
            ' combined padding is 10 + 6 = 16, against 10 on the top and on both sides.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
                New CloudStreet.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.Grid,
                    .WidthSizeType = SizeType.Percent,
                    .Width = 100,
                    .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
                }
            )
            ' With AutoScroll on, this panel shows scroll bars once its visible area is narrower
            ' than 935 or shorter than 200, instead of shrinking the grid further.
            Return New CloudStreet.WinForms.Layout.Panels.Panel(sections) With {
                .AutoScrollMinSize = New Size(935, 200),
                .AutoScroll = True
            }

        End Function

        ''' <summary>
        ''' Builds the filter list as one column of rows, with each input under or beside its label.
        ''' A dropdown or selector field takes three rows: label 23 + input 29 + spacer 12 = 64. A
        ''' check box takes two: 29 + 12 = 41. Twelve of each give 12 × 64 + 12 × 41 = 1260 of fixed
        ''' row height, plus 20 of section top padding. Rows appear top to bottom in the order
        ''' added, so moving a field means moving its label, input and spacer rows together.
        ''' </summary>
        Private Function GetFilterPanel() As CloudStreet.WinForms.Layout.Panels.Panel

            ' Unlike CreateScreen, this method puts every filter row into one section and one
            ' column. The only index used is sections(0).ViewColumns(0), and rows are never
            ' reached by index, only appended, so their order on screen is simply the order of the
            ' AddViewRow calls.
            Dim sections As New List(Of CloudStreet.WinForms.Layout.Views.ViewSection)

            'Content
            sections.Add(
                New CloudStreet.WinForms.Layout.Views.ViewSection With {
                    .Padding = New Windows.Forms.Padding(0, 20, 0, 0)
                }
            )
            ' This column's 5 right padding sits inside the expanded filter column, which
            ' CreateScreen gives a 215 width and 5 left padding. If both paddings come out of that
            ' width, the controls here have 215 - 5 - 5 = 205 to use.
            sections(0).AddViewColumn(
                New CloudStreet.WinForms.Layout.Views.ViewColumn With {
                    .Padding = New Windows.Forms.Padding(0, 0, 5, 0)
                    }
            )
            ' Row index 0 holds the search text box label, the first of the twelve three-row
            ' fields. No rows sit above it, so it starts directly under the section's 20 top
            ' padding.
            sections(0).ViewColumns(0).AddViewRow(
                New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 23,
                    .ViewCells =
                        New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                                .Control = _cfg.Fields.DBSearchTextFilterTextBox_Label
                            }
                        }
                    }
            )
            ' Row 1 is the search text box itself, 29 high, in one cell with no width given. The
            ' rows above it total 23.
            sections(0).ViewColumns(0).AddViewRow(
                New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells =
                        New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                                .Control = _cfg.Fields.DBSearchTextFilterTextBox
                            }
                        }
                    }
            )
            ' Row 2 is the first 12-high spacer. Spacer rows are given no ViewCells, so each adds
            ' only its height. Removing one closes the gap between two fields and moves every
            ' later row up by 12.
            sections(0).ViewColumns(0).AddViewRow(
                    New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 12
                    }
             )
            ' Row 3 starts the location field. The rows above total 23 + 29 + 12 = 64, exactly one
            ' three-row field.
            sections(0).ViewColumns(0).AddViewRow(
                New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 23,
                    .ViewCells =
                        New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                                .Control = _cfg.Fields.LocationIDFilterComboBox_Label
                            }
                        }
                    }
            )
            ' Row 4 is the location combo box, with 87 of rows above. Every dropdown input gets 29
            ' of height, 6 more than its 23-high label.
            sections(0).ViewColumns(0).AddViewRow(
                New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells =
                        New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                                .Control = _cfg.Fields.LocationIDFilterComboBox
                            }
                        }
                    }
            )
            ' Row 5 is a spacer, with 116 above. Each field's spacer is what makes its block 64
            ' high instead of 52.
            sections(0).ViewColumns(0).AddViewRow(
                    New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 12
                    }
             )
            ' Row 6 is the product type label, at 128 of rows above: two full fields of 64.
            sections(0).ViewColumns(0).AddViewRow(
                New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 23,
                    .ViewCells =
                        New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                                .Control = _cfg.Fields.ProductTypeIDFilterComboBox_Label
                            }
                        }
                    }
            )
            ' Row 7 is the product type combo box, with 151 of rows above.
            sections(0).ViewColumns(0).AddViewRow(
                New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells =
                        New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                                .Control = _cfg.Fields.ProductTypeIDFilterComboBox
                            }
                        }
                    }
            )
            ' Row 8 is a spacer, with 180 above.
            sections(0).ViewColumns(0).AddViewRow(
                    New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 12
                    }
             )
            ' Row 9 is the product category label. Three fields of 64 give 192 above it.
            sections(0).ViewColumns(0).AddViewRow(
                New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 23,
                    .ViewCells =
                        New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                                .Control = _cfg.Fields.ProductCategoryIDFilterComboBox_Label
                            }
                        }
                    }
            )
            ' Row 10 is the product category combo box, with 215 of rows above.
            sections(0).ViewColumns(0).AddViewRow(
                New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells =
                        New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                                .Control = _cfg.Fields.ProductCategoryIDFilterComboBox
                            }
                        }
                    }
            )
            ' Row 11 is a spacer, with 244 above.
            sections(0).ViewColumns(0).AddViewRow(
                    New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                     .Height = 12
                    }
             )
            ' Row 12 is the product sub-category label, with 4 × 64 = 256 of rows above.
            sections(0).ViewColumns(0).AddViewRow(
                New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 23,
                    .ViewCells =
                        New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                                .Control = _cfg.Fields.ProductSubCategoryIDFilterComboBox_Label
                            }
                        }
                    }
            )
            ' Row 13 is the sub-category combo box, with 279 above.
            sections(0).ViewColumns(0).AddViewRow(
                New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells =
                        New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                                .Control = _cfg.Fields.ProductSubCategoryIDFilterComboBox
                            }
                        }
                    }
            )
            ' Row 14 is a spacer, with 308 above.
            sections(0).ViewColumns(0).AddViewRow(
                    New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 12
                    }
             )
            ' Row 15 is the product tag label, with 5 × 64 = 320 above.
            sections(0).ViewColumns(0).AddViewRow(
                New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 23,
                    .ViewCells =
                        New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                                .Control = _cfg.Fields.ProductTagIDFilterComboBox_Label
                            }
                        }
                    }
            )
            ' Row 16 is the product tag combo box, with 343 above.
            sections(0).ViewColumns(0).AddViewRow(
                New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells =
                        New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                                .Control = _cfg.Fields.ProductTagIDFilterComboBox
                            }
                        }
                    }
            )
            ' Row 17 is a spacer, with 372 above. It closes the first run of six three-row fields,
            ' the search text box included. The organic check box row that follows is row 18 and
            ' starts at 6 × 64 = 384.
            sections(0).ViewColumns(0).AddViewRow(
                    New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 12
                    }
             )
            ' Check box rows put the label cell first and a 13-wide cell for the box second, both
            ' in a single 29-high row.
            sections(0).ViewColumns(0).AddViewRow(
                New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells =
                        New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                                .Control = _cfg.Fields.IsOrganicFilterCheckBox_Label
                            },
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                            .Control = _cfg.Fields.IsOrganicFilterCheckBox,
                            .WidthSizeType = SizeType.Absolute,
                            .Width = 13
                        }
                    }
                }
            )
            ' Row 19 is the spacer after the organic check box, with 384 + 29 = 413 of rows above.
            sections(0).ViewColumns(0).AddViewRow(
                    New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 12
                    }
             )
            ' Row 20 is the biodynamic check box, with 425 above. As in every check box row, the
            ' box cell is fixed at 13 wide and the label cell is the one without a fixed width.
            sections(0).ViewColumns(0).AddViewRow(
                New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells =
                        New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                                .Control = _cfg.Fields.IsBiodynamicFilterCheckBox_Label
                            },
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                            .Control = _cfg.Fields.IsBiodynamicFilterCheckBox,
                            .WidthSizeType = SizeType.Absolute,
                            .Width = 13
                        }
                    }
                }
            )
            ' Row 21 is a spacer, with 454 above.
            sections(0).ViewColumns(0).AddViewRow(
                    New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 12
                    }
             )
            ' Row 22 is the fine wine check box, with 466 above.
            sections(0).ViewColumns(0).AddViewRow(
                New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells =
                        New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                                .Control = _cfg.Fields.IsFineWineFilterCheckBox_Label
                            },
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                            .Control = _cfg.Fields.IsFineWineFilterCheckBox,
                            .WidthSizeType = SizeType.Absolute,
                            .Width = 13
                        }
                    }
             }
            )
            ' Row 23 is a spacer, with 495 above.
            sections(0).ViewColumns(0).AddViewRow(
                New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 12
                }
             )
            ' Row 24 is the sparkling check box, with 507 above.
            sections(0).ViewColumns(0).AddViewRow(
                New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells =
                        New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                                .Control = _cfg.Fields.IsSparklingFilterCheckBox_Label
                            },
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                            .Control = _cfg.Fields.IsSparklingFilterCheckBox,
                            .WidthSizeType = SizeType.Absolute,
                            .Width = 13
                        }
                    }
                }
            )
            ' Row 25 is a spacer, with 536 above.
            sections(0).ViewColumns(0).AddViewRow(
                    New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 12
                    }
             )
            ' Row 26 is the vegetarian check box, with 548 above.
            sections(0).ViewColumns(0).AddViewRow(
                New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells =
                        New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                                .Control = _cfg.Fields.IsVegetarianFilterCheckBox_Label
                            },
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                            .Control = _cfg.Fields.IsVegetarianFilterCheckBox,
                            .WidthSizeType = SizeType.Absolute,
                            .Width = 13
                        }
                    }
            }
            )
            ' Row 27 is a spacer, with 577 above.
            sections(0).ViewColumns(0).AddViewRow(
                   New CloudStreet.WinForms.Layout.Views.ViewRow With {
                   .HeightSizeType = SizeType.Absolute,
                   .Height = 12
                   }
            )
            ' Row 28 is the vegan check box, with 589 above. The six check boxes from organic to
            ' vegan, each with its spacer, take 6 × 41 = 246, running from 384 to 630.
            sections(0).ViewColumns(0).AddViewRow(
                New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells =
                        New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                                .Control = _cfg.Fields.IsVeganFilterCheckBox_Label
                            },
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                            .Control = _cfg.Fields.IsVeganFilterCheckBox,
                            .WidthSizeType = SizeType.Absolute,
                            .Width = 13
                        }
                    }
            }
            )
            ' Row 29 is a spacer, with 618 above. With it the first check box run ends at 630.
            sections(0).ViewColumns(0).AddViewRow(
                   New CloudStreet.WinForms.Layout.Views.ViewRow With {
                   .HeightSizeType = SizeType.Absolute,
                   .Height = 12
                   }
            )
            ' Row 30 is the product selector label, with 630 above. Selector fields keep the same
            ' label 23, input 29 and spacer 12 shape as the dropdowns, so they also take 64 each.
            ' The selector row itself is row 31 and starts at 653.
            sections(0).ViewColumns(0).AddViewRow(
                New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 23,
                    .ViewCells =
                        New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                                .Control = _cfg.Fields.ProductIDFilterSelector_Label
                            }
                        }
                }
            )
            ' Selector fields pair the selector with a 28-wide button cell. The selector's 3 right
            ' padding and the button's 6 bottom padding are repeated in the supplier row, so keep
            ' the two rows in step.
            sections(0).ViewColumns(0).AddViewRow(
                New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells =
                        New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                                .Control = _cfg.Fields.ProductIDFilterSelector,
                                .Padding = New Windows.Forms.Padding(0, 0, 3, 0)
                            },
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                                .Control = _cfg.Fields.ProductIDFilterSelector_Button,
                                .WidthSizeType = SizeType.Absolute,
                                .Width = 28,
                                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
                            }
                        }
                }
            )
            ' Row 32 is the spacer after the product selector row, with 682 above.
            sections(0).ViewColumns(0).AddViewRow(
                    New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 12
                    }
             )
            ' Row 33 is the producer label, with 694 above.
            sections(0).ViewColumns(0).AddViewRow(
                New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 23,
                    .ViewCells =
                        New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                                .Control = _cfg.Fields.ProducerIDFilterComboBox_Label
                            }
                        }
                    }
            )
            ' Row 34 is the producer combo box, with 717 above. This is a plain dropdown cell with
            ' no companion button, unlike the selector rows around it.
            sections(0).ViewColumns(0).AddViewRow(
                New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells =
                        New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                                .Control = _cfg.Fields.ProducerIDFilterComboBox
                            }
                        }
                    }
            )
            ' Row 35 is a spacer, with 746 above.
            sections(0).ViewColumns(0).AddViewRow(
                    New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 12
                    }
             )
            ' Row 36 is the region label, with 758 above.
            sections(0).ViewColumns(0).AddViewRow(
                New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 23,
                    .ViewCells =
                        New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                                .Control = _cfg.Fields.RegionIDFilterComboBox_Label
                            }
                        }
                    }
            )
            ' Row 37 is the region combo box, with 781 above.
            sections(0).ViewColumns(0).AddViewRow(
                New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells =
                        New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                                .Control = _cfg.Fields.RegionIDFilterComboBox
                            }
                        }
                    }
            )
            ' Row 38 is a spacer, with 810 above.
            sections(0).ViewColumns(0).AddViewRow(
                    New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 12
                    }
             )
            ' Row 39 is the supplier selector label, with 822 above. Its selector row, row 40,
            ' starts at 845.
            sections(0).ViewColumns(0).AddViewRow(
                New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 23,
                    .ViewCells =
                        New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                                .Control = _cfg.Fields.SupplierIDFilterSelector_Label
                            }
                        }
                    }
            )
            ' Same selector-plus-button layout as the product row above.
            sections(0).ViewColumns(0).AddViewRow(
                New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells =
                        New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                                .Control = _cfg.Fields.SupplierIDFilterSelector,
                                .Padding = New Windows.Forms.Padding(0, 0, 3, 0)
                            },
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                                .Control = _cfg.Fields.SupplierIDFilterSelector_Button,
                                .WidthSizeType = SizeType.Absolute,
                                .Width = 28,
                                .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
                            }
                        }
                }
            )
            ' Row 41 is a spacer, with 874 above.
            sections(0).ViewColumns(0).AddViewRow(
                    New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 12
                    }
             )
            ' Row 42 is the agency check box, with 886 above. It opens a second check box run of
            ' four boxes with their spacers, 4 × 41 = 164 high.
            sections(0).ViewColumns(0).AddViewRow(
                New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells =
                        New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                                .Control = _cfg.Fields.IsAgencyFilterCheckBox_Label
                            },
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                            .Control = _cfg.Fields.IsAgencyFilterCheckBox,
                            .WidthSizeType = SizeType.Absolute,
                            .Width = 13
                        }
                    }
                }
            )
            ' Row 43 is a spacer, with 915 above.
            sections(0).ViewColumns(0).AddViewRow(
                    New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 12
                    }
             )
            ' Row 44 is the Vindies check box, with 927 above.
            sections(0).ViewColumns(0).AddViewRow(
                New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells =
                        New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                                .Control = _cfg.Fields.IsVindiesFilterCheckBox_Label
                            },
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                            .Control = _cfg.Fields.IsVindiesFilterCheckBox,
                            .WidthSizeType = SizeType.Absolute,
                            .Width = 13
                        }
                    }
             }
            )
            ' Row 45 is a spacer, with 956 above.
            sections(0).ViewColumns(0).AddViewRow(
                   New CloudStreet.WinForms.Layout.Views.ViewRow With {
                   .HeightSizeType = SizeType.Absolute,
                   .Height = 12
                   }
            )
            ' Row 46 is the agency-or-Vindies check box, with 968 above. Only its placement is set
            ' here, laid out exactly like the two single boxes above it; nothing in this method
            ' links the values of these boxes.
            sections(0).ViewColumns(0).AddViewRow(
                New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells =
                        New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                                .Control = _cfg.Fields.IsAgencyOrVindiesFilterCheckBox_Label
                            },
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                            .Control = _cfg.Fields.IsAgencyOrVindiesFilterCheckBox,
                            .WidthSizeType = SizeType.Absolute,
                            .Width = 13
                        }
                    }
             }
            )
            ' Row 47 is a spacer, with 997 above.
            sections(0).ViewColumns(0).AddViewRow(
                    New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 12
                    }
             )
            ' Row 48 is the not-agency-and-not-Vindies check box, with 1009 above. Together with
            ' its spacer it closes the 164-high run at 886 + 164 = 1050.
            sections(0).ViewColumns(0).AddViewRow(
                New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells =
                        New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                                .Control = _cfg.Fields.IsNotAgencyAndNotVindiesFilterCheckBox_Label
                            },
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                            .Control = _cfg.Fields.IsNotAgencyAndNotVindiesFilterCheckBox,
                            .WidthSizeType = SizeType.Absolute,
                            .Width = 13
                        }
                    }
             }
            )
            ' Row 49 is a spacer, with 1038 above.
            sections(0).ViewColumns(0).AddViewRow(
                   New CloudStreet.WinForms.Layout.Views.ViewRow With {
                   .HeightSizeType = SizeType.Absolute,
                   .Height = 12
                   }
            )
            ' Row 50 is the product variety label, with 1050 above.
            sections(0).ViewColumns(0).AddViewRow(
                New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 23,
                    .ViewCells =
                        New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                                .Control = _cfg.Fields.ProductVarietyIDFilterComboBox_Label
                            }
                        }
            }
            )
            ' Row 51 is the variety combo box, with 1073 above.
            sections(0).ViewColumns(0).AddViewRow(
                New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells =
                        New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                                .Control = _cfg.Fields.ProductVarietyIDFilterComboBox
                            }
                        }
            }
            )
            ' Row 52 is a spacer, with 1102 above.
            sections(0).ViewColumns(0).AddViewRow(
                   New CloudStreet.WinForms.Layout.Views.ViewRow With {
                   .HeightSizeType = SizeType.Absolute,
                   .Height = 12
            }
            )
            ' Row 53 is the colour label, with 1114 above.
            sections(0).ViewColumns(0).AddViewRow(
                New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 23,
                    .ViewCells =
                        New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                                .Control = _cfg.Fields.ColourIDFilterComboBox_Label
                            }
                        }
            }
            )
            ' Row 54 is the colour combo box, with 1137 above. Colour is the twelfth and last
            ' three-row field.
            sections(0).ViewColumns(0).AddViewRow(
                New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells =
                        New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                                .Control = _cfg.Fields.ColourIDFilterComboBox
                            }
                        }
            }
            )
            ' Row 55 is a spacer, with 1166 above.
            sections(0).ViewColumns(0).AddViewRow(
                   New CloudStreet.WinForms.Layout.Views.ViewRow With {
                   .HeightSizeType = SizeType.Absolute,
                   .Height = 12
            }
            )
            ' Row 56 is the has-stock check box, with 1178 above.
            sections(0).ViewColumns(0).AddViewRow(
                New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells =
                        New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                                .Control = _cfg.Fields.HasStockFilterCheckBox_Label
                            },
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                            .Control = _cfg.Fields.HasStockFilterCheckBox,
                            .WidthSizeType = SizeType.Absolute,
                            .Width = 13
                        }
                    }
             }
            )
            ' Row 57 is a spacer, with 1207 above.
            sections(0).ViewColumns(0).AddViewRow(
                    New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 12
                    }
             )
            ' Row 58 is the active check box, with 1219 above. It is the twelfth check box row.
            sections(0).ViewColumns(0).AddViewRow(
                New CloudStreet.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells =
                        New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                                .Control = _cfg.Fields.IsActiveFilterCheckBox_Label
                            },
                            New CloudStreet.WinForms.Layout.Views.ViewCell With {
                            .Control = _cfg.Fields.IsActiveFilterCheckBox,
                            .WidthSizeType = SizeType.Absolute,
                            .Width = 13
                        }
                    }
                }
            )

            ' Row 59 is the last spacer, with 1248 above. With it the fixed rows reach 1260, and
            ' the AddRow call that follows becomes row 60, the 61st and final row.
            sections(0).ViewColumns(0).AddViewRow(
                   New CloudStreet.WinForms.Layout.Views.ViewRow With {
                   .HeightSizeType = SizeType.Absolute,
                   .Height = 12
                   }
            )

            ' Unlike every row above it, this one is added without a fixed height.
            sections(0).ViewColumns(0).AddRow() 'Force scrollbar to right if necessary

            ' Wraps the one section in a Panel and passes 1272 as the second constructor argument.
            ' The returned panel is what CreateScreen puts into the single cell of its
            ' FILTER_PANEL row, so this whole column of filters appears inside the expanded filter
            ' column.
            Return New CloudStreet.WinForms.Layout.Panels.Panel(sections, 1272)

        End Function

    End Class
End Namespace
