' Builds the WinForms layout for a client invoice summary screen from CloudStreet layout objects:
' sections hold columns, columns hold rows, and rows hold cells that each wrap one control or
' report. Every control placed comes from the shared configuration's Fields, so this class only
' arranges controls that already exist and does not create them. CreateScreen assembles a header
' band above a band with three side-by-side columns: an expanded filter column, a collapsed filter
' column and a content column. The content column holds a tab dock whose "Main" tab shows the
' grid. Initialise selects that tab by name, so it is meant to run after CreateScreen has added
' it. DisplayClientInvoiceSummaryReportReportPanel later adds a second tab that holds the report.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views
Imports Telerik.WinControls.UI
Imports CloudStreet.WinForms.Controls

Namespace ClientInvoiceSummary.Details
    Public Class View
        ''' <summary>
        ''' Shared configuration whose Fields supply every control, label, the grid, the tab dock
        ''' and the report used below; it is set once in the constructor.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Stores the configuration only; no layout is built until CreateScreen is called.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Looks up the tab named "Main", which exists only after CreateScreen has called
        ''' AddTabToTabDock with that name.
        ''' </summary>
        Public Sub Initialise()
            _cfg.Fields.Tabs.SelectTab("Main")
        End Sub

        ''' <summary>
        ''' Builds a new report panel on each call and hands it to the tab dock under the name
        ''' "ClientInvoiceSummaryReport"; what happens to an existing tab of that name is decided by
        ''' AddTabToTabDock, not here.
        ''' </summary>
        Public Sub DisplayClientInvoiceSummaryReportReportPanel()
            _cfg.Fields.Tabs.AddTabToTabDock("ClientInvoiceSummaryReport", GetClientInvoiceSummaryReportReportPanel())
        End Sub

        ''' <summary>
        ''' Returns the whole screen as one LayoutPanel with two sections: a fixed-height header and
        ''' a body band that takes the remaining height.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel
            Dim sections As New List(Of ViewSection)
            ' The header band is fixed at 118 pixels; its three rows below take 32 + 32 + 29 = 93
            ' of them.
            sections.Add(New ViewSection With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 118})

            ' Header column with 10-pixel padding on every side, coloured from MAINFORMSV so it
            ' matches the application colours.
            sections(0).AddViewColumn(New ViewColumn With {
                .Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL,
                .BackColor = MAINFORMSV.ApplicationColor,
                .ForeColor = MAINFORMSV.ForeColor,
                .Padding = New Padding(10, 10, 10, 10)})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 32})

            ' The first header row splits into a title cell at 100 percent width and a user info
            ' cell fixed at 300 pixels, which keeps the user info a constant width at the right
            ' while the title takes the rest.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.HeaderPanelTitleLabel,
                .WidthSizeType = SizeType.Percent,
                .Width = 100})

            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.HeaderPanelUserInfoLabel,
                .WidthSizeType = SizeType.Absolute,
                .Width = 300})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 32})

            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                .WidthSizeType = SizeType.Percent,
                .Width = 100})

            ' The third header row holds an empty cell, so its 29 pixels only reserve space below
            ' the subtitle.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell)

            ' The body section sets no height type, unlike the header, so its sizing is left to
            ' the ViewSection defaults.
            sections.Add(New ViewSection)
            ' Expanded filter column, fixed at 215 pixels wide; it is the first of three columns
            ' in the body, and the index order 0, 1, 2 used below depends on the order in which
            ' the columns are added.
            sections(1).AddViewColumn(New ViewColumn With {
                .Id = CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL,
                .BackColor = MAINFORMSV.ApplicationColor,
                .ForeColor = MAINFORMSV.ForeColor,
                .WidthSizeType = SizeType.Absolute,
                .Width = 215,
                .Padding = New Padding(5, 0, 0, 10)})

            ' Top row of the expanded column: the filter caption fills the space left over by the
            ' 30-pixel collapse button.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                .Padding = New Padding(0, 0, 2, 0),
                .HeightSizeType = SizeType.Absolute,
                .Height = 41,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.FilterPanelExpandedFilterLabel
                    },
                    New ViewCell With {
                        .Control = _cfg.Fields.FilterPanelCollapseButton,
                        .WidthSizeType = SizeType.Absolute,
                        .Width = 30
                    }
                }
            })
            ' The filter fields sit in a row with no fixed height, tagged with the FILTER_PANEL
            ' id. GetFilterPanel is called here, so a new filter panel is built each time
            ' CreateScreen runs.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                .Id = CloudStreet.WinForms.Constants.View.FILTER_PANEL,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = GetFilterPanel
                    }
                }
            })

            ' A 22-pixel row under the filters reserved for the validation label.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 22,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.Filter_ValidationLabel
                    }
                }
            })

            ' Clear and Filter buttons are separated by a 10-pixel empty cell, with 5 pixels of
            ' padding on the left and 10 on the right.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                .Padding = New Padding(5, 0, 10, 0),
                .HeightSizeType = SizeType.Absolute,
                .Height = 39,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.FilterPanelClearButton
                    },
                    New ViewCell With {
                        .WidthSizeType = SizeType.Absolute,
                        .Width = 10
                    },
                    New ViewCell With {
                        .Control = _cfg.Fields.FilterPanelFilterButton
                    }
                }
            })

            ' Collapsed filter column, added with an absolute width of 0, so the body starts with
            ' only the expanded filter column and the content column taking space.
            sections(1).AddViewColumn(New ViewColumn With {
                .Id = CloudStreet.WinForms.Constants.View.COLLAPSED_FILTER_PANEL,
                .BackColor = MAINFORMSV.ApplicationColor,
                .ForeColor = MAINFORMSV.ForeColor,
                .Padding = New Padding(5, 0, 2, 10),
                .WidthSizeType = SizeType.Absolute,
                .Width = 0})

            ' The expand button sits in a 30-pixel cell, and an empty cell fills the rest of the
            ' 41-pixel row. This matches the row height and button width of the collapse row in
            ' the expanded column.
            sections(1).ViewColumns(1).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 41,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.FilterPanelExpandButton,
                        .WidthSizeType = SizeType.Absolute,
                        .Width = 30
                    },
                    New ViewCell
                }
            })

            ' The collapsed caption gets a 36-pixel-wide cell in a 100-pixel-tall row.
            sections(1).ViewColumns(1).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 100,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.FilterPanelCollapsedFilterLabel,
                        .WidthSizeType = SizeType.Absolute,
                        .Width = 36
                    }
                }
            })

            ' Content column with no width settings; it is the third column and holds the tab
            ' dock.
            sections(1).AddViewColumn(New ViewColumn With {
                .Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL
            })
            ' The "Main" tab must be added before the dock is placed in its cell, and before
            ' Initialise selects it by name.
            _cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel)
            sections(1).ViewColumns(2).AddViewRow(New ViewRow With {
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.Tabs.TabDock
                    }
                }
            })

            ' The screen is tagged with the SCREEN_PANEL id, alongside the HEADER_PANEL, filter
            ' and CONTENT_PANEL ids set on its parts.
            Return New LayoutPanel(sections) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        ''' <summary>
        ''' Builds the content of the "Main" tab: a single section, column, row and cell, each at
        ''' 100 percent, so the grid fills the tab apart from the padding.
        ''' </summary>
        Private Function GetMainPanel() As Panel
            Dim sections As New List(Of ViewSection)
            sections.Add(New ViewSection With {
                .HeightSizeType = SizeType.Percent,
                .Height = 100})

            sections(0).AddViewColumn(New ViewColumn With {
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(10, 10, 10, 10)
            })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Percent,
                .Height = 100})

            ' The 6-pixel bottom padding on the grid cell adds to the column's 10-pixel padding on
            ' that side.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.Grid,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
                })

            ' With AutoScroll on and a minimum scroll size of 935 by 200, the panel shows
            ' scrollbars when it is smaller than that instead of shrinking the grid further.
            Return New Panel(sections) With {.AutoScrollMinSize = New Size(935, 200), .AutoScroll = True}
        End Function

        ''' <summary>
        ''' Builds the stacked filter fields as one column. Each text-style filter uses a 23-pixel
        ''' label row, a 29-pixel input row and a 12-pixel spacer row. Each checkbox filter uses one
        ''' 29-pixel row with the label beside a 13-pixel checkbox, followed by a 12-pixel spacer.
        ''' </summary>
        Private Function GetFilterPanel() As Panel
            Dim sections As New List(Of ViewSection)
            ' A 20-pixel top padding separates the first filter label from the caption row above
            ' it in the expanded column.
            sections.Add(New ViewSection With {
                .Padding = New Padding(0, 20, 0, 0)
            })

            sections(0).AddViewColumn(New ViewColumn With {
                .Padding = New Padding(0, 0, 5, 0)
            })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.ClientIDFilterSelector_Label
                    }
                }
            })


            ' The client selector shares its row with a 28-pixel button cell; the 3-pixel right
            ' padding keeps the selector from touching the button.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.ClientIDFilterSelector,
                        .Padding = New Padding(0, 0, 3, 0)
                    },
                    New ViewCell With {
                        .Control = _cfg.Fields.ClientIDFilterSelector_Button,
                        .WidthSizeType = SizeType.Absolute,
                        .Width = 28,
                        .Padding = New Padding(0, 0, 0, 6)
                    }
                }
            })

            ' Spacer rows such as this one carry no cells, only height.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 12
            })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.SaleByUIDFilterComboBox_Label
                    }
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.SaleByUIDFilterComboBox
                    }
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 12})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.SalesOrderNoFilterTextBox_Label
                    }
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.SalesOrderNoFilterTextBox
                    }
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 12})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.StatementDateFromFilterDatePicker_Label
                    }
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.StatementDateFromFilterDatePicker
                    }
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 12})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.StatementDateToFilterDatePicker_Label
                    }
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.StatementDateToFilterDatePicker
                    }
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 12})

            ' In the checkbox rows the label comes first and fills the width, which places the
            ' 13-pixel checkbox at the right edge.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.IsWWAgencyFilterCheckBox_Label
                    },
                    New ViewCell With {
                        .Control = _cfg.Fields.IsWWAgencyFilterCheckBox,
                        .WidthSizeType = SizeType.Absolute,
                        .Width = 13
                    }
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 12})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.IsNotWWAgencyFilterCheckBox_Label
                    },
                    New ViewCell With {
                        .Control = _cfg.Fields.IsNotWWAgencyFilterCheckBox,
                        .WidthSizeType = SizeType.Absolute,
                        .Width = 13
                    }
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 12})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.IsNotSentFilterCheckBox_Label
                    },
                    New ViewCell With {
                        .Control = _cfg.Fields.IsNotSentFilterCheckBox,
                        .WidthSizeType = SizeType.Absolute,
                        .Width = 13
                    }
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 12})

            ' Adds one final row through AddRow rather than AddViewRow, with no height or cells
            ' set here, after the last spacer.
            sections(0).ViewColumns(0).AddRow
            ' Unlike the other panels built here, this one passes 449 as a second argument to the
            ' Panel constructor.
            Return New Panel(sections, 449)
        End Function

        ''' <summary>
        ''' Wraps the report from Fields in a single-cell panel. The cell sets Report rather than
        ''' Control, and no sizes are given, so the layout defaults apply.
        ''' </summary>
        Private Function GetClientInvoiceSummaryReportReportPanel() As Panel
            Dim sections As New List(Of ViewSection)

            sections.Add(New ViewSection)
            sections(0).AddViewColumn(New ViewColumn)
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Report = _cfg.Fields.ClientInvoiceSummaryReport_TabReport
                    }
                }
            })

            ' A new Panel is returned on every call, while the report object inside it comes from
            ' Fields each time.
            Return New Panel(sections)
        End Function
    End Class
End Namespace
