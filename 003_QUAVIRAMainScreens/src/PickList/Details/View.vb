' Builds the Windows Forms layout for the pick list details screen out of nested sections,
' columns, rows and cells. The controls come from the shared `_cfg.Fields`. `CreateScreen`
' assembles the whole screen from top to bottom: a fixed-height header, then a body with an
' expanded filter column, a collapsed filter column and a content column. The content column hosts
' the tab dock, and `CreateScreen` registers the Main and Notes tabs on it. `GetMainPanel`,
' `GetNotesPanel` and `GetFilterPanel` each build one sub-panel for `CreateScreen`. `Initialise`
' and `DisplayPickListItemReportReportPanel` only act on that tab dock, so they depend on
' `CreateScreen` having set it up.
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views
Imports QUAVIRA.Main.Constants

Namespace PickList.Details
''' <summary>
''' Holds no layout state of its own: every panel is rebuilt from scratch on each call, and only the
''' controls inside `_cfg.Fields` are shared between builds.
''' </summary>
Public Class View

   ''' <summary>
   ''' Source of every control placed on the screen, including the `Tabs` object that owns the tab
   ''' dock; set once in the constructor and never replaced.
   ''' </summary>
   Private ReadOnly _cfg As Configuration

   ''' <summary>
   ''' Only stores the configuration; no controls are touched until `CreateScreen` or another method
   ''' runs.
   ''' </summary>
   Public Sub New(config As Configuration)
      _cfg = config
   End Sub

   ''' <summary>
   ''' Selects the tab that `CreateScreen` registers under the name "Main", so it belongs after
   ''' `CreateScreen` in the startup order.
   ''' </summary>
   Public Sub Initialise()
      _cfg.Fields.Tabs.SelectTab("Main")
   End Sub

#Region "Report panels"

   ''' <summary>
   ''' Builds a fresh report panel on every call and docks it as a new tab named
   ''' "PickListItemReport", rather than reusing a previously built panel.
   ''' </summary>
   Public Sub DisplayPickListItemReportReportPanel()
      _cfg.Fields.Tabs.AddTabToTabDock("PickListItemReport", GetPickListItemReportReportPanel)
   End Sub

#End Region

#Region "Screen panels"

   ''' <summary>
   ''' Row indexes below such as `ViewRows(2)` and `ViewColumns(1)` follow the order of the
   ''' `AddViewRow` and `AddViewColumn` calls. Inserting a row or column earlier shifts every later
   ''' index, so the controls would land in the wrong place. The header section is 118 high: its
   ''' three rows are 32 + 32 + 29 = 93, plus 10 top and 10 bottom padding gives 113, which fits
   ''' inside it.
   ''' </summary>
   Public Function CreateScreen() As LayoutPanel
      '
      '  Create header panel
      '
      Dim rows As New List(Of ViewSection) From {
            New ViewSection() With {
               .HeightSizeType = SizeType.Absolute,
               .Height = 118}
            }
      '
      '  Add the header panel info
      '
      rows(0).AddViewColumn(
         New ViewColumn() With {
            .Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL,
            .BackColor = MAINFORMSV.ApplicationColor,
            .ForeColor = MAINFORMSV.ForeColor,
            .Padding = New Padding(10, 10, 10, 10)
         })

      ' First header row, 32 high: the title and the user info share it.
      rows(0).ViewColumns(0).AddViewRow(New ViewRow() With {
         .HeightSizeType = SizeType.Absolute,
         .Height = 32
         })

      ' The title cell is sized by percent while the user info cell beside it is a fixed 300 wide.
      ' With the usual `SizeType` meaning, the title takes whatever width is left after the 300.
      rows(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
         New ViewCell With {
            .Control = _cfg.Fields.HeaderPanelTitleLabel,
            .WidthSizeType = SizeType.Percent,
            .Width = 100
            })
      rows(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
         New ViewCell With {
            .Control = _cfg.Fields.HeaderPanelUserInfoLabel,
            .WidthSizeType = SizeType.Absolute,
            .Width = 300
            })
      ' Second header row, also 32 high, holds only the subtitle across the full width.
      rows(0).ViewColumns(0).AddViewRow(New ViewRow() With {
         .HeightSizeType = SizeType.Absolute,
         .Height = 32
         })

      rows(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
         New ViewCell With {
            .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
            .WidthSizeType = SizeType.Percent,
            .Width = 100
            })
      rows(0).ViewColumns(0).AddViewRow(New ViewRow() With {
         .HeightSizeType = SizeType.Absolute,
         .Height = 29
         })

      ' Third header row, 29 high, carries the action buttons. Each is 160 wide with 10 of right
      ' padding, so the three together take 3 × 170 = 510 before the trailing empty cell.
      rows(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
         New ViewCell With {
            .Control = _cfg.Fields.ConfirmPickListButton,
            .WidthSizeType = SizeType.Absolute,
            .Width = 160,
            .Padding = New Padding(0, 0, 10, 0)
            })
      rows(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
         New ViewCell With {
            .Control = _cfg.Fields.DiscardPickListButton,
            .WidthSizeType = SizeType.Absolute,
            .Width = 160,
            .Padding = New Padding(0, 0, 10, 0)
            })
      rows(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
         New ViewCell With {
            .Control = _cfg.Fields.ViewStock_MovementButton,
            .WidthSizeType = SizeType.Absolute,
            .Width = 160,
            .Padding = New Padding(0, 0, 10, 0)
            })
      ' An empty cell with no control and no size set closes the button row after the three
      ' fixed-width buttons.
      rows(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())

      ' Second section, the body, has no height settings, unlike the 118-high header above it.
      rows.Add(New ViewSection())

      ' Expanded filter column, fixed at 215 wide. Its four rows, in order, are: title with
      ' collapse button, filter fields, validation message, and Clear/Filter buttons.
      rows(1).AddViewColumn(
         New ViewColumn() With {
            .Id = CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL,
            .BackColor = MAINFORMSV.ApplicationColor,
            .ForeColor = MAINFORMSV.ForeColor,
            .WidthSizeType = SizeType.Absolute,
            .Width = 215,
            .Padding = New Padding(5, 0, 0, 10)
         })

      ' The label cell has no width set, and the collapse button beside it is a fixed 30 wide; 2
      ' of right padding is applied to the row.
      rows(1).ViewColumns(0).AddViewRow(New ViewRow() With {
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

      ' The filter fields row has no height set, unlike the fixed 41, 22 and 39 rows around it. It
      ' holds the panel from `GetFilterPanel` and carries the `FILTER_PANEL` id.
      rows(1).ViewColumns(0).AddViewRow(New ViewRow() With {
         .Id = CloudStreet.WinForms.Constants.View.FILTER_PANEL,
         .ViewCells = New List(Of ViewCell) From {
            New ViewCell With {
               .Control = GetFilterPanel()
               }
            }
         })

      ' A 22-high row is reserved for the filter validation label below the fields.
      rows(1).ViewColumns(0).AddViewRow(New ViewRow() With {
         .HeightSizeType = SizeType.Absolute,
         .Height = 22,
         .ViewCells = New List(Of ViewCell) From {
            New ViewCell With {
               .Control = _cfg.Fields.Filter_ValidationLabel
               }
            }
         })

      ' Clear and Filter buttons sit on either side of a 10-wide empty spacer cell. Neither button
      ' cell sets a width, so only the spacer is fixed.
      rows(1).ViewColumns(0).AddViewRow(New ViewRow() With {
         .Padding = New Padding(5, 0, 10, 0),
         .HeightSizeType = SizeType.Absolute,
         .Height = 39,
         .ViewCells = New List(Of ViewCell) From {
            New ViewCell With {.Control = _cfg.Fields.FilterPanelClearButton},
            New ViewCell With {.WidthSizeType = SizeType.Absolute, .Width = 10},
            New ViewCell With {.Control = _cfg.Fields.FilterPanelFilterButton}
            }
         })

      ' Collapsed filter column, starting at width 0, so on first layout only the 215-wide
      ' expanded column takes space. Its colours match the expanded column.
      rows(1).AddViewColumn(
         New ViewColumn() With {
            .Id = CloudStreet.WinForms.Constants.View.COLLAPSED_FILTER_PANEL,
            .BackColor = MAINFORMSV.ApplicationColor,
            .ForeColor = MAINFORMSV.ForeColor,
            .Padding = New Padding(5, 0, 2, 10),
            .WidthSizeType = SizeType.Absolute,
            .Width = 0
            })

      ' The expand button is fixed at 30 wide, followed by an empty cell, in a 41-high row that
      ' matches the height of the expanded column's header row.
      rows(1).ViewColumns(1).AddViewRow(New ViewRow() With {
         .HeightSizeType = SizeType.Absolute,
         .Height = 41,
         .ViewCells = New List(Of ViewCell) From {
            New ViewCell With {
               .Control = _cfg.Fields.FilterPanelExpandButton,
               .WidthSizeType = SizeType.Absolute,
               .Width = 30
               },
            New ViewCell()
            }
         })

      ' The collapsed label cell is 36 wide in a 100-high row, a narrow strip beneath the expand
      ' button.
      rows(1).ViewColumns(1).AddViewRow(New ViewRow() With {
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
      '
      '  Content panel
      '
      rows(1).AddViewColumn(New ViewColumn() With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})

      '  Add the business form panels
      '
      _cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel)
      _cfg.Fields.Tabs.AddTabToTabDock("Notes", GetNotesPanel)
      ' `ViewColumns(2)` is the content column, the third added after the expanded (0) and
      ' collapsed (1) filter columns. The Main and Notes tabs are registered on `Tabs` first, and
      ' then the tab dock control itself is placed as the single cell here.
      rows(1).ViewColumns(2).AddViewRow(New ViewRow With {
         .ViewCells = New List(Of ViewCell) From {
            New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}
            }
         })
      '
      '  Create and return panel
      '
      Return New LayoutPanel(rows) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}
   End Function

   ''' <summary>
   ''' Two sections: a percent-sized one filling the height with the grid, then a fixed 35-high
   ''' strip with a 30-high row for the Cancel and Save buttons.
   ''' </summary>
   Private Function GetMainPanel() As Panel
      Dim rows As New List(Of ViewSection) From {
            New ViewSection() With {
               .HeightSizeType = SizeType.Percent,
               .Height = 100}
            }

      rows(0).AddViewColumn(
         New ViewColumn() With {
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(10, 10, 10, 10)
         })

      rows(0).ViewColumns(0).AddViewRow(
         New ViewRow() With {
            .HeightSizeType = SizeType.Percent,
            .Height = 100}
         )

      ' The grid spans 100 percent of the row width, and its 6 bottom padding separates it from
      ' the button strip.
      rows(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
         New ViewCell() With {
            .Control = _cfg.Fields.Grid,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)
         })

      ' The bottom strip is fixed at 35 high, so it keeps its size however tall the tab is.
      rows.Add(
         New ViewSection() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 35}
            )
      rows(1).AddViewColumn(
         New ViewColumn()
         )
      rows(1).ViewColumns(0).AddViewRow(
         New ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 30}
         )

      ' An empty cell is added before the two buttons, each 100 wide with 10 of right padding, so
      ' the buttons follow it in the row.
      rows(1).ViewColumns(0).ViewRows(0).ViewCells.Add(
         New ViewCell())
      rows(1).ViewColumns(0).ViewRows(0).ViewCells.Add(
         New ViewCell() With {
            .Control = _cfg.Fields.MainCancelButton,
            .WidthSizeType = SizeType.Absolute,
            .Width = 100,
            .Padding = New Padding(0, 0, 10, 0)
            })
      rows(1).ViewColumns(0).ViewRows(0).ViewCells.Add(
         New ViewCell() With {
            .Control = _cfg.Fields.MainSaveButton,
            .WidthSizeType = SizeType.Absolute,
            .Width = 100,
            .Padding = New Padding(0, 0, 10, 0)
            })

      ' With `AutoScroll` on, scroll bars appear once the visible area is smaller than 935 wide or
      ' 240 high, rather than the grid being squeezed further.
      Return New Panel(rows) With {.AutoScrollMinSize = New Size(935, 240), .AutoScroll = True}
   End Function

   ''' <summary>
   ''' Same two-section shape as `GetMainPanel`: a content section filling the height and a 35-high
   ''' button strip. Here the content is a label and a text box instead of the grid.
   ''' </summary>
   Private Function GetNotesPanel() As Panel
      Dim rows As New List(Of ViewSection) From {
            New ViewSection() With {
               .HeightSizeType = SizeType.Percent,
               .Height = 100}
            }

      rows(0).AddViewColumn(
         New ViewColumn() With {
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(10, 10, 10, 10)
         })

      rows(0).ViewColumns(0).AddViewRow(
         New ViewRow() With {
            .HeightSizeType = SizeType.Percent,
            .Height = 100}
         )

      ' The label is a fixed 55 wide and the notes text box beside it is sized by percent, taking
      ' the width to its right.
      rows(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
         New ViewCell() With {
            .Control = _cfg.Fields.NotesTextBox_Label,
            .WidthSizeType = SizeType.Absolute,
            .Width = 55,
            .Padding = New Padding(0, 0, 0, 6)
            })
      rows(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
         New ViewCell() With {
            .Control = _cfg.Fields.NotesTextBox,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)
            })

      rows.Add(
         New ViewSection() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 35}
            )
      rows(1).AddViewColumn(
         New ViewColumn()
         )
      rows(1).ViewColumns(0).AddViewRow(
         New ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 30}
         )

      rows(1).ViewColumns(0).ViewRows(0).ViewCells.Add(
         New ViewCell())
      ' Mirrors the Main tab's button strip: an empty leading cell, then Cancel and Save, each 100
      ' wide with 10 of right padding.
      rows(1).ViewColumns(0).ViewRows(0).ViewCells.Add(
         New ViewCell() With {
            .Control = _cfg.Fields.NotesCancelButton,
            .WidthSizeType = SizeType.Absolute,
            .Width = 100,
            .Padding = New Padding(0, 0, 10, 0)
            })
      rows(1).ViewColumns(0).ViewRows(0).ViewCells.Add(
         New ViewCell() With {
            .Control = _cfg.Fields.NotesSaveButton,
            .WidthSizeType = SizeType.Absolute,
            .Width = 100,
            .Padding = New Padding(0, 0, 10, 0)
            })

      ' The minimum scroll size here is 935 × 447, taller than the Main tab's 240. Below 447 high,
      ' the panel scrolls instead of shrinking the notes area.
      Return New Panel(rows) With {.AutoScrollMinSize = New Size(935, 447), .AutoScroll = True}
   End Function

   ''' <summary>
   ''' A single column of filter fields, 20 down from the top through the section padding. Each
   ''' dropdown or text filter is a 23-high label row followed by a 29-high input row. Each checkbox
   ''' is one 29-high row. A 12-high empty row separates each group.
   ''' </summary>
   Private Function GetFilterPanel() As Panel
      ' The fixed heights total 648: five label rows of 23 (115), five input rows of 29 (145),
      ' eight checkbox rows of 29 (232) and thirteen spacers of 12 (156). Adding or removing a
      ' filter changes this total.
      Dim rows As New List(Of ViewSection) From {
            New ViewSection() With {.Padding = New Padding(0, 20, 0, 0)}
         }
      rows(0).AddViewColumn(New ViewColumn() With {.Padding = New Padding(0, 0, 5, 0)})

      ' The search text filter comes first and takes the full column width, with no side-by-side
      ' cells.
      rows(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23,
         .ViewCells = New List(Of ViewCell) From {
            New ViewCell With {
               .Control = _cfg.Fields.DBSearchTextFilterTextBox_Label
               }
            }
         })
      rows(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29,
         .ViewCells = New List(Of ViewCell) From {
            New ViewCell With {
               .Control = _cfg.Fields.DBSearchTextFilterTextBox
               }
            }
         })

      ' Empty 12-high spacer rows like this carry no cells and only separate one filter group from
      ' the next.
      rows(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
      rows(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23,
         .ViewCells = New List(Of ViewCell) From {
            New ViewCell With {
               .Control = _cfg.Fields.ProductIDFilterSelector_Label
               }
            }
         })
      ' The product selector has no width set, so it shares the row with its fixed 28-wide button.
      ' The selector's 3 of right padding keeps it off the button.
      rows(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29,
         .ViewCells = New List(Of ViewCell) From {
            New ViewCell With {
               .Control = _cfg.Fields.ProductIDFilterSelector,
               .Padding = New Padding(0, 0, 3, 0)
               },
            New ViewCell With {
               .Control = _cfg.Fields.ProductIDFilterSelector_Button,
               .WidthSizeType = SizeType.Absolute,
               .Width = 28,
               .Padding = New Padding(0, 0, 0, 6)
               }
            }
         })

      rows(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
      rows(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23,
         .ViewCells = New List(Of ViewCell) From {
            New ViewCell With {
               .Control = _cfg.Fields.ProductTypeIDFilterComboBox_Label
               }
            }
         })
      rows(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29,
         .ViewCells = New List(Of ViewCell) From {
            New ViewCell With {
               .Control = _cfg.Fields.ProductTypeIDFilterComboBox
               }
            }
         })

      rows(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
      rows(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23,
         .ViewCells = New List(Of ViewCell) From {
            New ViewCell With {
               .Control = _cfg.Fields.ProductCategoryIDFilterComboBox_Label
               }
            }
         })
      rows(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29,
         .ViewCells = New List(Of ViewCell) From {
            New ViewCell With {
               .Control = _cfg.Fields.ProductCategoryIDFilterComboBox
               }
            }
         })

      rows(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
      rows(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23,
         .ViewCells = New List(Of ViewCell) From {
            New ViewCell With {
               .Control = _cfg.Fields.ProductSubCategoryIDFilterComboBox_Label
               }
            }
         })
      rows(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29,
         .ViewCells = New List(Of ViewCell) From {
            New ViewCell With {
               .Control = _cfg.Fields.ProductSubCategoryIDFilterComboBox
               }
            }
         })

      rows(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
      ' Checkbox rows put the label first, with no width set, and the checkbox in a fixed 13-wide
      ' cell after it. All eight checkbox rows below follow this pattern.
      rows(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29,
         .ViewCells = New List(Of ViewCell) From {
               New ViewCell With {
                  .Control = _cfg.Fields.IsOrganicFilterCheckBox_Label
                  },
                New ViewCell With {
                  .Control = _cfg.Fields.IsOrganicFilterCheckBox,
                  .WidthSizeType = SizeType.Absolute,
                  .Width = 13
                  }
            }
         })

      rows(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
      rows(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29,
         .ViewCells = New List(Of ViewCell) From {
            New ViewCell With {
               .Control = _cfg.Fields.IsBiodynamicFilterCheckBox_Label
               },
            New ViewCell With {
               .Control = _cfg.Fields.IsBiodynamicFilterCheckBox,
               .WidthSizeType = SizeType.Absolute,
               .Width = 13
               }
            }
         })

      rows(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
      rows(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29,
         .ViewCells = New List(Of ViewCell) From {
            New ViewCell With {
               .Control = _cfg.Fields.IsFineWineFilterCheckBox_Label
               },
            New ViewCell With {
               .Control = _cfg.Fields.IsFineWineFilterCheckBox,
               .WidthSizeType = SizeType.Absolute,
               .Width = 13
               }
            }
         })
      rows(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
      rows(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29,
         .ViewCells = New List(Of ViewCell) From {
            New ViewCell With {
               .Control = _cfg.Fields.IsSparklingFilterCheckBox_Label
               },
            New ViewCell With {
               .Control = _cfg.Fields.IsSparklingFilterCheckBox,
               .WidthSizeType = SizeType.Absolute,
               .Width = 13
               }
            }
         })
      rows(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
      rows(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29,
         .ViewCells = New List(Of ViewCell) From {
               New ViewCell With {
                  .Control = _cfg.Fields.IsVegetarianFilterCheckBox_Label
                  },
                New ViewCell With {
                  .Control = _cfg.Fields.IsVegetarianFilterCheckBox,
                  .WidthSizeType = SizeType.Absolute,
                  .Width = 13
                  }
            }
         })
      rows(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
      rows(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29,
         .ViewCells = New List(Of ViewCell) From {
            New ViewCell With {
               .Control = _cfg.Fields.IsVeganFilterCheckBox_Label
               },
            New ViewCell With {
               .Control = _cfg.Fields.IsVeganFilterCheckBox,
               .WidthSizeType = SizeType.Absolute,
               .Width = 13
               }
            }
         })

      rows(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
      rows(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29,
         .ViewCells = New List(Of ViewCell) From {
            New ViewCell With {
               .Control = _cfg.Fields.HasStockFilterCheckBox_Label
               },
            New ViewCell With {
               .Control = _cfg.Fields.HasStockFilterCheckBox,
               .WidthSizeType = SizeType.Absolute,
               .Width = 13
               }
            }
         })

      rows(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
      rows(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29,
         .ViewCells = New List(Of ViewCell) From {
            New ViewCell With {
               .Control = _cfg.Fields.IsNotZeroFilterCheckBox_Label
               },
            New ViewCell With {
               .Control = _cfg.Fields.IsNotZeroFilterCheckBox,
               .WidthSizeType = SizeType.Absolute,
               .Width = 13
               }
            }
         })

      ' A last 12-high spacer follows the final checkbox, like after every other group.
      rows(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
      ' The column closes with a row added through `AddRow`, the only row in this panel without an
      ' explicit 23, 29 or 12 height.
      rows(0).ViewColumns(0).AddRow()

      ' The panel is built from the section list together with 654, the only panel in this class
      ' given a second constructor argument.
      Return New Panel(rows, 654)

   End Function

#End Region

#Region "Reports"

   ''' <summary>
   ''' One section, one column and one row holding a single cell. The cell sets `Report` instead of
   ''' `Control`, so the report tab fills the panel.
   ''' </summary>
   Private Function GetPickListItemReportReportPanel() As Panel
      Dim rows As New List(Of ViewSection) From {
            New ViewSection()
         }
      rows(0).AddViewColumn(New ViewColumn())

      rows(0).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {
         New ViewCell With {.Report = _cfg.Fields.PickListItemReport_TabReport}
         }})
      Return New Panel(rows)
   End Function

#End Region

End Class
End Namespace
