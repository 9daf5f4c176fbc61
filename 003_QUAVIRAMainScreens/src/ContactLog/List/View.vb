' Builds the contact log list screen as a nested description of sections, columns, rows and cells,
' then hands that description to a LayoutPanel. CreateScreen lays out a fixed-height header above
' a second section with three side-by-side columns: an expanded filter column, a collapsed filter
' column that starts at zero width, and a content column holding the tab dock. The two private
' builders supply the inner pieces. GetFilterPanel stacks the filter labels and inputs, and
' GetGridPanel wraps the grid that CreateScreen adds as the "Grid" tab. Every control placed comes
' from the configuration's Fields, which this class only arranges. Initialise selects that "Grid"
' tab by name.
Imports CloudStreet.WinForms.Layout.Views
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Constants

Namespace ContactLog.List
''' <summary>
''' Keeps no layout state between calls. Each CreateScreen call builds fresh section, column, row
''' and cell objects and reads the controls out of _cfg again.
''' </summary>
Public Class View

#Region " Private Fields "

    ''' <summary>
    ''' The only state. Its Fields supply every header label, button, filter input, the grid and the
    ''' tab control that the layout refers to. It is set once in the constructor and is read-only
    ''' afterwards.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
#End Region

#Region " Constructors "

    ''' <summary>
    ''' Stores the configuration as given, with no check. A Nothing config only shows up later, as a
    ''' NullReferenceException when Initialise or CreateScreen reads _cfg.Fields.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub
#End Region

#Region " Public Methods"

    ''' <summary>
    ''' Picks the tab by its name string. The only place in this class that adds a tab called "Grid"
    ''' is CreateScreen, so run CreateScreen before this for the name to refer to the grid tab. The
    ''' two strings must stay identical if either is renamed.
    ''' </summary>
    Public Sub Initialise()
        ' Select a particular tab
        _cfg.Fields.Tabs.SelectTab("Grid")
    End Sub


    ''' <summary>
    ''' Assembles the whole screen in two sections. Section 0 is the 118 px header. Section 1 holds
    ''' the 215 px expanded filter column, the collapsed filter column that starts at 0 px, and the
    ''' content column with the tab dock. Besides returning the layout, it has a side effect: the
    ''' grid panel is added to the configuration's tab control as a "Grid" tab while the content
    ''' column is built.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel


        ' section creation

        Dim sections As List(Of ViewSection)
        ' The header section has an Absolute height of 118 px. Its column's three rows add up to
        ' 32 + 32 + 29 = 93 px, and with the column's 10 px top and bottom padding that is 113 px,
        ' inside the 118.
        sections = New List(Of ViewSection) From {
            New ViewSection() With
            {
                .HeightSizeType = SizeType.Absolute,
                .Height = 118
            }
        }

        '/*********************************
        '  *   Section 1
        '  *********************************/

        '   Column creation
        sections(0).AddViewColumn(New ViewColumn() With {
                             .Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL,
                             .BackColor = MAINFORMSV.ApplicationColor,
                             .ForeColor = MAINFORMSV.ForeColor,
                             .Padding = New Padding(10, 10, 10, 10)
                            })


        '******************************************************
        '  *   Column 1 Rows - Breakdown the fields further
        '  *******************************************************/
        ' Breaking each field further into rows or columns will allow you to ...
        ' - space items easily
        ' - choose whether or not an item is displayed
        ' - setting the padding on a label

        ' Column creation - primary column spanning whole screen
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 32
        })
        ' Rows are reached by index, so ViewRows(0) is the row just added. The indices 0, 1 and 2
        ' used below depend on the rows being added in that order, and inserting a row earlier
        ' would shift every later index. The title cell asks for 100 percent beside a fixed 300 px
        ' cell, so under SizeType sizing the title takes the width left after the 300 px.
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
        .Control = _cfg.Fields.HeaderPanelTitleLabel,
        .WidthSizeType = SizeType.Percent,
        .Width = 100
    })
        ' The user info label comes after the title in the same row at a fixed 300 px, so it keeps
        ' that width whatever the window size.
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
        .Control = _cfg.Fields.HeaderPanelUserInfoLabel,
        .WidthSizeType = SizeType.Absolute,
        .Width = 300
    })


        ' Second header row, 32 px, holds only the subtitle. It is added before its cells so that
        ' ViewRows(1) below refers to it.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
        .HeightSizeType = SizeType.Absolute,
        .Height = 32
    })
        ' As the only cell in its row at 100 percent, the subtitle gets the full row width.
        sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
        .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
        .WidthSizeType = SizeType.Percent,
        .Width = 100
    })

        ' Third header row is 29 px, 3 px shorter than the two label rows, and holds the two add
        ' buttons.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
        .HeightSizeType = SizeType.Absolute,
        .Height = 29
    })
        ' Each add button is a fixed 160 px cell with 10 px of right padding. That padding keeps a
        ' gap between the client and supplier buttons and after the supplier button.
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {
            .Control = _cfg.Fields.AddContactLog_ClientButton,
            .WidthSizeType = SizeType.Absolute,
            .Width = 160,
            .Padding = New Padding(0, 0, 10, 0)
        })
        ' Same width and padding as the client button, so the pair stay equal in size.
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {
            .Control = _cfg.Fields.AddContactLog_SupplierButton,
            .WidthSizeType = SizeType.Absolute,
            .Width = 160,
            .Padding = New Padding(0, 0, 10, 0)
        })

        ' A trailing cell with no control and no size settings. It fills the row after the two
        ' fixed-width buttons without showing anything.
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())


        '/*********************************
        '  *   Section 2
        '  *********************************/
        sections.Add(New ViewSection) ' panel with fields


        ' Expanded filter column, fixed at 215 px wide in the application colours, with 5 px left
        ' and 10 px bottom padding. It is added first in section 1, so it is ViewColumns(0) there.
        ' Its four rows are the title bar, the filter panel, the validation label and the clear
        ' and filter buttons.
        sections(1).AddViewColumn(New ViewColumn() With {
                                 .Id = CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL,
                                 .BackColor = MAINFORMSV.ApplicationColor,
                                 .ForeColor = MAINFORMSV.ForeColor,
                                 .WidthSizeType = SizeType.Absolute,
                                 .Width = 215,
                                 .Padding = New Padding(5, 0, 0, 10)
                                 })

        ' Title bar of the expanded column, 41 px high. Only the 30 px collapse button sets a
        ' width, and the label cell beside it gives none. The next row, tagged FILTER_PANEL,
        ' carries the panel built by GetFilterPanel and is the only row in this column with no
        ' height set. After it come the 22 px validation label and a 39 px row with the clear
        ' button, a 10 px empty spacer cell and the filter button.
        sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {
                                             .Padding = New Padding(0, 0, 2, 0),
                                             .HeightSizeType = SizeType.Absolute,
                                             .Height = 41,
                                             .ViewCells = New List(Of ViewCell) From {
                                                              New ViewCell() With {
                                                                              .Control = _cfg.Fields.FilterPanelExpandedFilterLabel
                                                                },
                                                              New ViewCell() With {
                                                                              .Control = _cfg.Fields.FilterPanelCollapseButton,
                                                                              .WidthSizeType = SizeType.Absolute,
                                                                              .Width = 30
                                                                }
                                            }
                                         })

        ' Add filter panel
        sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.Id = CloudStreet.WinForms.Constants.View.FILTER_PANEL,
                                                .ViewCells = New List(Of ViewCell) From {
                                                             New ViewCell() With {
                                                                          .Control = GetFilterPanel()
                                                             }
                                                            }
                                          })

        ' add validation label
        sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {
                                             .HeightSizeType = SizeType.Absolute,
                                             .Height = 22,
                                             .ViewCells = New List(Of ViewCell) From {
                                                                     New ViewCell() With {
                                                                                     .Control = _cfg.Fields.Filter_ValidationLabel
                                                                         }
                                                                 }
                                              })

        'add the row for the clear and filter
        sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {
                                         .Padding = New Padding(5, 0, 10, 0),
                                         .HeightSizeType = SizeType.Absolute,
                                         .Height = 39,
                                         .ViewCells = New List(Of ViewCell) From {
                                                                      New ViewCell() With {
                                                                          .Control = _cfg.Fields.FilterPanelClearButton
                                                                      },
                                                                      New ViewCell() With {
                                                                          .WidthSizeType = SizeType.Absolute,
                                                                          .Width = 10
                                                                      },
                                                                      New ViewCell() With {
                                                                          .Control = _cfg.Fields.FilterPanelFilterButton
                                                              }
                                                           }
                                            })

        ' Collapsed filter column in the same colours, added second, so it is ViewColumns(1). It
        ' is created with an Absolute width of 0, so at first only the expanded column takes space
        ' in section 1. Nothing in this class changes either column's width afterwards.
        sections(1).AddViewColumn(New ViewColumn() With {
                                 .Id = CloudStreet.WinForms.Constants.View.COLLAPSED_FILTER_PANEL,
                                 .BackColor = MAINFORMSV.ApplicationColor,
                                 .ForeColor = MAINFORMSV.ForeColor,
                                 .Padding = New Padding(5, 0, 2, 10),
                                 .WidthSizeType = SizeType.Absolute,
                                 .Width = 0
                                 })


        ' Top row of the collapsed strip is 41 px, the same height as the expanded column's title
        ' bar. It holds the 30 px expand button followed by an empty cell.
        sections(1).ViewColumns(1).AddViewRow(New ViewRow() With {
                                                .HeightSizeType = SizeType.Absolute,
                                                .Height = 41,
                                                .ViewCells = New List(Of ViewCell) From {
                                                                             New ViewCell() With {
                                                                                 .Control = _cfg.Fields.FilterPanelExpandButton,
                                                                                         .WidthSizeType = SizeType.Absolute,
                                                                                 .Width = 30},
                                                                             New ViewCell()
                                                                        }
                                              })

        ' A 100 px tall, 36 px wide cell for the collapsed label, inside the column's 5 px left
        ' and 2 px right padding.
        sections(1).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute,
                                                                    .Height = 100,
                                                        .ViewCells = New List(Of ViewCell) From {
                                                                             New ViewCell() With {
                                                                                 .Control = _cfg.Fields.FilterPanelCollapsedFilterLabel,
                                                                                 .WidthSizeType = SizeType.Absolute,
                                                                                 .Width = 36
                                                                             }
                                                                        }
                                                         })

        ' The third column of section 1 gets only an id and no width. It is referred to as
        ' ViewColumns(2) below, so it must stay the third column added to this section. Before its
        ' row is filled, GetGridPanel's panel is added to the tab control under the name "Grid",
        ' the same name Initialise selects.
        sections(1).AddViewColumn(New ViewColumn() With {
                                                      .Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL
                                  })

        ' Add grid screen to the Grid Tab
        _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())

        '******************************************************
        '  *   Column 3 - Tab Panel/Detail Panel Container
        '  *******************************************************/
        sections(1).ViewColumns(2).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {
                                                                        New ViewCell() _
                                                                                    With {.Control = _cfg.Fields.Tabs.TabDock}
                              }})

        ' The returned panel is the only output. The "Grid" tab added to _cfg.Fields.Tabs earlier
        ' is a change made on the configuration's tab control, and it stays there whether or not
        ' this panel is used.
        Return New LayoutPanel(sections) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}

    End Function

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Wraps the grid in a layout with one section, one column and one row. The section, row and
    ''' cell are all 100 percent, so the grid fills the tab apart from the column padding.
    ''' CreateScreen calls this once per screen build and puts the result into the "Grid" tab.
    ''' </summary>
    Private Function GetGridPanel() As Panel

        '/*********************************
        '  *   Section 1 
        '  *********************************/
        Dim sections As List(Of ViewSection)
        ' The height is Percent 100 here, unlike the Absolute heights of the header, so the
        ' section follows the height of whatever holds the panel.
        sections = New List(Of ViewSection) From {
            New ViewSection() With
                {
                    .HeightSizeType = SizeType.Percent,
                    .Height = 100
                }
        }

        '   Column creation
        sections(0).AddViewColumn(New ViewColumn() With {.Padding = New Padding(10, 10, 10, 10),
                                  .WidthSizeType = SizeType.Percent,
                                  .Width = 100
                                  })


        '******************************************************
        '  *   Grid 
        '  *******************************************************/

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
           .HeightSizeType = SizeType.Percent,
           .Height = 100
       })

        ' The grid cell's 6 px bottom padding adds to the column's 10 px, leaving 16 px below the
        ' grid against 10 px on the other sides.
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                .Control = _cfg.Fields.Grid,
                                                                .Padding = New Padding(0, 0, 0, 6),
                                                                .WidthSizeType = SizeType.Percent,
                                                                .Width = 100
                                                            })
        ' AutoScroll with a minimum scroll size of 935 x 200 means that once the panel is smaller
        ' than that, it scrolls instead of squeezing the grid below that size.
        Return New Panel(sections) With {
            .AutoScrollMinSize = New Drawing.Size(935, 200),
            .AutoScroll = True
        }

    End Function

    ''' <summary>
    ''' Stacks the filter inputs into one column in a repeating pattern: a 23 px label row, a 29 px
    ''' input row and a 12 px gap row. There are nine such groups: the two added dates, search text,
    ''' added by, account manager, client, supplier, status and action by. CreateScreen places the
    ''' result in the FILTER_PANEL row of the expanded filter column.
    ''' </summary>
    Private Function GetFilterPanel() As Panel

        '/*********************************
        '  *   Section 1 
        '  *********************************/
        Dim sections As List(Of ViewSection)

        ' The section's 20 px top padding leaves space above the first label, and the column adds
        ' 5 px on the right.
        sections = New List(Of ViewSection) From
                        {
                            New ViewSection() With
                            {
                                .Padding = New Padding(0, 20, 0, 0)
                            }
                        }

        '   Column creation
        sections(0).AddViewColumn(New ViewColumn() With
                                 {
                                    .Padding = New Padding(0, 0, 5, 0)
                                 }
                                 )

        '  *   Labels + Date controls
        '*******************************************/
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 23,
            .ViewCells = New List(Of ViewCell) From {
                    New ViewCell() With {
                            .Control = _cfg.Fields.AddedDateFromFilterDatePicker_Label
                            }
                }
                })


        ' Input row for the from date, 29 px high and 6 px taller than its label row.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29,
            .ViewCells = New List(Of ViewCell) From {
                                        New ViewCell() With
                                            {
                                                .Control = _cfg.Fields.AddedDateFromFilterDatePicker
                                            }
                                       }
                                })

        ' A 12 px row with no cells that separates this filter group from the next. The same gap
        ' follows every group, including the last.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With
                                             {
                                                 .HeightSizeType = SizeType.Absolute,
                                                 .Height = 12
                                             })


        ' The to-date group repeats the same 23, 29 and 12 px pattern as the from-date group
        ' above.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                             .HeightSizeType = SizeType.Absolute,
                                             .Height = 23,
                                             .ViewCells = New List(Of ViewCell) From {
                                                     New ViewCell() With
                                                     {
                                                         .Control = _cfg.Fields.AddedDateToFilterDatePicker_Label
                                                     }
                                                }
                                                 })


        ' Both date pickers sit alone in single cells that set no width, so each is sized the same
        ' way within the 215 px column.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                 .HeightSizeType = SizeType.Absolute,
                                                 .Height = 29,
                                             .ViewCells = New List(Of ViewCell) From {
                                                    New ViewCell() With
                                                         {
                                                             .Control = _cfg.Fields.AddedDateToFilterDatePicker
                                                         }
                                                }
                                                 })

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With
                                             {
                                                 .HeightSizeType = SizeType.Absolute,
                                                 .Height = 12})

        ' Label for the search text box, at the same 23 px as every other filter label.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With
                                                 {
                                                     .HeightSizeType = SizeType.Absolute,
                                                     .Height = 23,
                                             .ViewCells = New List(Of ViewCell) From {
                                                    New ViewCell() With
                                                        {
                                                         .Control = _cfg.Fields.DBSearchTextFilterTextBox_Label
                                                        }
                                                }
                                                 })


        ' The search text box row is 29 px, like the date picker rows.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                     .HeightSizeType = SizeType.Absolute,
                                                     .Height = 29,
                                             .ViewCells = New List(Of ViewCell) From {
                                                    New ViewCell() With
                                                         {
                                                             .Control = _cfg.Fields.DBSearchTextFilterTextBox
                                                         }
                                                }
                                                    })

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With
                                                 {
                                                     .HeightSizeType = SizeType.Absolute,
                                                     .Height = 12
                                                 })


        ' The combo box groups (added by, account manager, status and action by) each put one
        ' control in a single cell with no width set, following the same pattern as the dates.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                     .HeightSizeType = SizeType.Absolute,
                                                     .Height = 23,
                                             .ViewCells = New List(Of ViewCell) From {
                                                    New ViewCell() With
                                                        {
                                                         .Control = _cfg.Fields.AddedByUIDFilterComboBox_Label
                                                        }
                                                }
                                                 })

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                 .HeightSizeType = SizeType.Absolute,
                                                 .Height = 29,
                                             .ViewCells = New List(Of ViewCell) From {
                                                    New ViewCell() With
                                                     {
                                                         .Control = _cfg.Fields.AddedByUIDFilterComboBox
                                                     }
                                                }
                                                 })

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With
                                                 {
                                                 .HeightSizeType = SizeType.Absolute,
                                                 .Height = 12
                                                 })

        ' Account manager group, laid out the same as the added-by group above it.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                     .HeightSizeType = SizeType.Absolute,
                                                     .Height = 23,
                                             .ViewCells = New List(Of ViewCell) From {
                                                    New ViewCell() With
                                                        {
                                                         .Control = _cfg.Fields.AccountManagerUIDFilterComboBox_Label
                                                        }
                                                }
                                                 })

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                 .HeightSizeType = SizeType.Absolute,
                                                 .Height = 29,
                                             .ViewCells = New List(Of ViewCell) From {
                                                    New ViewCell() With
                                                     {
                                                         .Control = _cfg.Fields.AccountManagerUIDFilterComboBox
                                                     }
                                                }
                                                 })

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With
                                                {
                                                 .HeightSizeType = SizeType.Absolute,
                                                 .Height = 12
                                                 })

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                     .HeightSizeType = SizeType.Absolute,
                                                     .Height = 23,
                                             .ViewCells = New List(Of ViewCell) From {
                                                    New ViewCell() With
                                                        {
                                                         .Control = _cfg.Fields.ClientIDFilterSelector_Label
                                                        }
                                                }
                                                 })

        ' The client row is the first with two cells. The selector gets 3 px of right padding, and
        ' beside it sits a 28 px button with 6 px of bottom padding inside the 29 px row.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                 .HeightSizeType = SizeType.Absolute,
                                                 .Height = 29,
                                             .ViewCells = New List(Of ViewCell) From {
                                                    New ViewCell() With
                                                     {
                                                         .Control = _cfg.Fields.ClientIDFilterSelector,
                                                         .Padding = New Padding(0, 0, 3, 0)
                                                     },
                                                     New ViewCell() With
                                                         {
                                                             .Control = _cfg.Fields.ClientIDFilterSelector_Button,
                                                             .WidthSizeType = SizeType.Absolute,
                                                             .Width = 28,
                                                             .Padding = New Padding(0, 0, 0, 6)
                                                         }
                                                }
                                                 })

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With
                                                 {
                                                 .HeightSizeType = SizeType.Absolute,
                                                 .Height = 12
                                                 })

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                     .HeightSizeType = SizeType.Absolute,
                                                     .Height = 23,
                                             .ViewCells = New List(Of ViewCell) From {
                                                    New ViewCell() With
                                                        {
                                                         .Control = _cfg.Fields.SupplierIDFilterSelector_Label
                                                        }
                                                }
                                                 })

        ' The supplier row copies the client row's layout: a selector with 3 px of right padding
        ' and a 28 px button with 6 px of bottom padding. Changing one without the other makes the
        ' two lookup rows differ.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                 .HeightSizeType = SizeType.Absolute,
                                                 .Height = 29,
                                             .ViewCells = New List(Of ViewCell) From {
                                                    New ViewCell() With
                                                        {
                                                         .Control = _cfg.Fields.SupplierIDFilterSelector,
                                                         .Padding = New Padding(0, 0, 3, 0)
                                                     },
                                                     New ViewCell() With
                                                         {
                                                             .Control = _cfg.Fields.SupplierIDFilterSelector_Button,
                                                             .WidthSizeType = SizeType.Absolute,
                                                             .Width = 28,
                                                             .Padding = New Padding(0, 0, 0, 6)
                                                         }
                                                }
                                                 })

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With
                                                 {
                                                 .HeightSizeType = SizeType.Absolute,
                                                 .Height = 12
                                                 })

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                     .HeightSizeType = SizeType.Absolute,
                                                     .Height = 23,
                                             .ViewCells = New List(Of ViewCell) From {
                                                    New ViewCell() With
                                                        {
                                                         .Control = _cfg.Fields.ContactLogStatusIDFilterComboBox_Label
                                                        }
                                                }
                                                 })

        ' The status combo box row, 29 px like the other input rows.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                 .HeightSizeType = SizeType.Absolute,
                                                 .Height = 29,
                                             .ViewCells = New List(Of ViewCell) From {
                                                    New ViewCell() With
                                                     {
                                                         .Control = _cfg.Fields.ContactLogStatusIDFilterComboBox
                                                     }
                                                }
                                                 })

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With
                                                 {
                                                 .HeightSizeType = SizeType.Absolute,
                                                 .Height = 12
                                                 })

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                     .HeightSizeType = SizeType.Absolute,
                                                     .Height = 23,
                                             .ViewCells = New List(Of ViewCell) From {
                                                    New ViewCell() With
                                                        {
                                                         .Control = _cfg.Fields.ActionByUIDFilterComboBox_Label
                                                        }
                                                }
                                                 })

        ' The action by combo box is the last input in the stack.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                 .HeightSizeType = SizeType.Absolute,
                                                 .Height = 29,
                                             .ViewCells = New List(Of ViewCell) From {
                                                    New ViewCell() With
                                                     {
                                                         .Control = _cfg.Fields.ActionByUIDFilterComboBox
                                                     }
                                                }
                                                 })

        ' The gap after the last group is kept as well, so every group ends with the same 12 px
        ' before the final row.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With
                                                 {
                                                 .HeightSizeType = SizeType.Absolute,
                                                 .Height = 12
                                                 })

        ' Unlike the rows above, this one is added through AddRow with no size or cells. That
        ' makes it the only row in the column without an Absolute height.
        sections(0).ViewColumns(0).AddRow()

        ' The fixed rows are nine groups of 23 + 29 + 12 = 64 px, which is 576 px. With the
        ' section's 20 px top padding that comes to 596 px. Adding or removing a filter group
        ' changes the fixed total by 64 px.
        Return New Panel(sections, 588)

    End Function
#End Region

End Class

End Namespace
