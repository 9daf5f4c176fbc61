' Builds the stock totals list screen as a nested layout description of sections, columns, rows
' and cells, and hands it to the layout library's LayoutPanel and Panel types. Every placed
' control comes from the configuration's Fields, and View only arranges them. CreateScreen stacks
' a fixed-height header band over a body section of three side-by-side columns: an expanded filter
' column, a collapsed filter column and a content column. It calls GetFilterPanel to fill the
' middle row of the expanded column and GetGridPanel to fill a tab named "Grid" in the tab dock.
' Initialise selects that same tab, so it expects CreateScreen to have added it.
Imports QUAVIRA.Common
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Layout
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views

Namespace Stock_Total.List
''' <summary>
''' Holds no state other than the configuration, so all controls it places belong to that
''' configuration and are shared with whatever else reads its Fields.
''' </summary>
Public Class View

  ''' <summary>
  ''' Source of every control placed on the screen and of the tab dock that receives the grid tab;
  ''' set once in the constructor.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  ''' <summary>
  ''' Stores the configuration for later use; nothing is built until CreateScreen is called.
  ''' </summary>
  Public Sub New(config As Configuration)
    _cfg = config
  End Sub

  ''' <summary>
  ''' Selects the tab that CreateScreen registers under the same "Grid" key, so the two strings must
  ''' stay identical and CreateScreen must have run first.
  ''' </summary>
  Public Sub Initialise()
    _cfg.Fields.Tabs.SelectTab("Grid")
  End Sub

  ''' <summary>
  ''' Builds the full screen description in order and returns it wrapped in a LayoutPanel tagged
  ''' with the screen panel Id. Rows and columns are reached by position (ViewColumns(0),
  ''' ViewRows(2) and so on), so each Add must happen in the order shown: inserting a row or column
  ''' earlier shifts every later index and places controls in the wrong slot.
  ''' </summary>
  Public Function CreateScreen() As LayoutPanel

    ' Index 0 of this list is the header band and index 1 is the body, matching the layout(0) and
    ' layout(1) references below.
    Dim layout As New List(Of ViewSection)
    ' The header section has an absolute height of 118. Its three rows add up to 93 (32 + 32 +
    ' 29), and with the column's 10-pixel top and bottom padding that comes to 113 of the 118.
    layout.Add(New ViewSection With {
               .HeightSizeType=Windows.Forms.SizeType.Absolute,
               .Height=118
               })
    ' The single header column is tagged with the header panel Id and takes its back and fore
    ' colours from MAINFORMSV, the same values used by both filter columns below.
    layout(0).AddViewColumn(New ViewColumn With {
                            .Id=CloudStreet.WinForms.Constants.View.HEADER_PANEL,
                            .BackColor = MAINFORMSV.ApplicationColor,
                            .ForeColor = MAINFORMSV.ForeColor,
                            .Padding = New Windows.Forms.Padding(10, 10, 10, 10)
                            })
    ' First header row, 32 high: the title label and the user info label side by side.
    layout(0).ViewColumns(0).AddViewRow(
      New ViewRow With {
                  .HeightSizeType = Windows.Forms.SizeType.Absolute,
                  .Height = 32
                  })
    ' The title takes 100 percent width, and the user info label beside it has a fixed 300 pixels.
    ' The percent cell therefore shares only what remains after those 300.
    layout(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
                  New ViewCell With {
                    .Control = _cfg.Fields.HeaderPanelTitleLabel,
                    .WidthSizeType = Windows.Forms.SizeType.Percent,
                    .Width = 100
                    })
    layout(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
                  New ViewCell With {
                    .Control = _cfg.Fields.HeaderPanelUserInfoLabel,
                    .WidthSizeType = Windows.Forms.SizeType.Absolute,
                    .Width = 300
                    })
    ' Second header row, also 32 high, holding only the subtitle across the full width.
    layout(0).ViewColumns(0).AddViewRow(
        New ViewRow With {
                  .HeightSizeType = Windows.Forms.SizeType.Absolute,
                  .Height = 32
                  })
    layout(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
                  New ViewCell With {
                    .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                    .WidthSizeType = Windows.Forms.SizeType.Percent,
                    .Width = 100
                    })
    ' Third header row, 29 high, for the action buttons; it becomes ViewRows(2) only because it is
    ' the third row added to this column.
    layout(0).ViewColumns(0).AddViewRow(
        New ViewRow With {
                  .HeightSizeType = Windows.Forms.SizeType.Absolute,
                  .Height = 29
                  })
    ' The three buttons have fixed widths of 172, 160 and 160, 492 pixels in all. Each has a
    ' 10-pixel right padding, which separates it from the next.
    layout(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
                  New ViewCell With {
                    .Control = _cfg.Fields.AddPurchaseOrderButton,
                    .WidthSizeType = Windows.Forms.SizeType.Absolute,
                    .Width = 172,
                    .Padding = New Windows.Forms.Padding(0, 0, 10, 0)
                    })
    layout(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
                  New ViewCell With {
                    .Control = _cfg.Fields.RefreshCurrentStockButton,
                    .WidthSizeType = Windows.Forms.SizeType.Absolute,
                    .Width = 160,
                    .Padding = New Windows.Forms.Padding(0, 0, 10, 0)
                    })
    layout(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
                  New ViewCell With {
                    .Control = _cfg.Fields.ExportReportButton,
                    .WidthSizeType = Windows.Forms.SizeType.Absolute,
                    .Width = 160,
                    .Padding = New Windows.Forms.Padding(0, 0, 10, 0)
                    })
    ' An empty cell with default settings closes the button row after the 492 pixels of
    ' fixed-width buttons.
    layout(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())

    ' The body section is created with no size settings, unlike the header's absolute 118.
    layout.Add(New ViewSection())
    ' First body column (ViewColumns(0)): the expanded filter column, fixed at 215 pixels wide,
    ' with 5 pixels of left padding and 10 of bottom padding.
    layout(1).AddViewColumn(
        New ViewColumn With {
        .Id=CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL,
        .BackColor = MAINFORMSV.ApplicationColor,
        .ForeColor = MAINFORMSV.ForeColor,
        .WidthSizeType=Windows.Forms.SizeType.Absolute,
        .Width=215,
        .Padding = New Windows.Forms.Padding(5,0,0,10)
        })
    ' Top row, 41 high: the expanded filter label in a default-width cell, with the collapse
    ' button fixed at 30 pixels to its right.
    layout(1).ViewColumns(0).AddViewRow(
        New ViewRow With {
          .Padding = New Windows.Forms.Padding(0,0,2,0),
          .HeightSizeType = Windows.Forms.SizeType.Absolute,
          .Height = 41,
          .ViewCells =
          New List(Of ViewCell) From {
                  New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel},
                  New ViewCell With {
                    .Control = _cfg.Fields.FilterPanelCollapseButton,
                    .WidthSizeType = Windows.Forms.SizeType.Absolute,
                    .Width = 30
                    }
                  }})
    ' The only row in this column without a fixed height. It holds the nested panel from
    ' GetFilterPanel and is tagged with the filter panel Id, while the rows around it are fixed at
    ' 41, 22 and 39 (102 in all).
    layout(1).ViewColumns(0).AddViewRow(
        New ViewRow With {
         .Id = CloudStreet.WinForms.Constants.View.FILTER_PANEL,
         .ViewCells = New List(Of ViewCell) From {
                  New ViewCell With {.Control = GetFilterPanel()}
         }})
    ' Validation label row, 22 high, placed between the filter controls and the action buttons.
    layout(1).ViewColumns(0).AddViewRow(
        New ViewRow With {
          .HeightSizeType = Windows.Forms.SizeType.Absolute,
          .Height = 22,
          .ViewCells =
          New List(Of ViewCell) From {
                  New ViewCell With {.Control = _cfg.Fields.Filter_ValidationLabel}
                  }})
    ' Clear and filter buttons, 39 high, split by an empty 10-pixel spacer cell. The row has 5
    ' pixels of left padding and 10 of right.
    layout(1).ViewColumns(0).AddViewRow(
        New ViewRow With {
          .Padding = New Windows.Forms.Padding(5,0,10,0),
          .HeightSizeType = Windows.Forms.SizeType.Absolute,
          .Height = 39,
          .ViewCells =
          New List(Of ViewCell) From {
                  New ViewCell With {.Control = _cfg.Fields.FilterPanelClearButton},
                  New ViewCell With {.WidthSizeType=Windows.Forms.SizeType.Absolute, .Width=10},
                  New ViewCell With {.Control = _cfg.Fields.FilterPanelFilterButton}
          }})
    ' Second body column (ViewColumns(1)): the collapsed filter column. It is tagged with its own
    ' Id and declared with an absolute width of 0, next to the 215-pixel expanded column.
    layout(1).AddViewColumn(
      New ViewColumn With {
        .Id=CloudStreet.WinForms.Constants.View.COLLAPSED_FILTER_PANEL,
        .BackColor = MAINFORMSV.ApplicationColor,
        .ForeColor = MAINFORMSV.ForeColor,
        .Padding = New Windows.Forms.Padding(5, 0, 2, 10),
        .WidthSizeType=Windows.Forms.SizeType.Absolute,
        .Width=0
      })
    ' A 41-high row matching the expanded column's top row: the expand button fixed at 30 pixels,
    ' followed by an empty default cell.
    layout(1).ViewColumns(1).AddViewRow(
      New ViewRow With {
      .HeightSizeType = Windows.Forms.SizeType.Absolute,
      .Height = 41,
      .ViewCells = New List(Of ViewCell) From {
                New ViewCell With {
                    .Control = _cfg.Fields.FilterPanelExpandButton,
                    .WidthSizeType = Windows.Forms.SizeType.Absolute,
                    .Width=30
                    },
                    New ViewCell()}})
    ' A 100-high row whose only cell, fixed at 36 pixels wide, holds the collapsed filter label.
    layout(1).ViewColumns(1).AddViewRow(
      New ViewRow With {
      .HeightSizeType = Windows.Forms.SizeType.Absolute,
      .Height = 100,
      .ViewCells = New List(Of ViewCell) From {
                New ViewCell With {
                    .Control = _cfg.Fields.FilterPanelCollapsedFilterLabel,
                    .WidthSizeType = Windows.Forms.SizeType.Absolute,
                    .Width=36
                    }}})
    ' Third body column (ViewColumns(2)): the content column. It has no width settings, unlike the
    ' two fixed-width filter columns.
    layout(1).AddViewColumn(
      New ViewColumn With {
        .Id =CloudStreet.WinForms.Constants.View.CONTENT_PANEL
                })
    ' Registers the grid panel as the "Grid" tab before the tab dock is placed in the layout, so
    ' the dock already holds that tab. It also changes the configuration's Tabs during
    ' CreateScreen, which is the tab Initialise later selects by the same key.
    _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())
    ' The content column's single row holds the tab dock control itself, not the grid directly, so
    ' the grid shows only through its tab.
    layout(1).ViewColumns(2).AddViewRow(
      New ViewRow With {
        .ViewCells =
          New List(Of ViewCell) From {
                  New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}
          } _
      })
    ' The second constructor argument is passed as Nothing, and the Id set here tags the whole
    ' screen.
    Return New LayoutPanel(layout, Nothing) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}
  End Function

  ''' <summary>
  ''' Builds a one-section, one-column, one-row layout that holds only the grid, for use as the
  ''' content of the "Grid" tab.
  ''' </summary>
  Private Function GetGridPanel() As Panel
    Dim layout As New List(Of ViewSection)
    ' Section, column, row and cell are each sized at 100 percent, so the grid fills whatever
    ' space the tab gives it, less the column's 10-pixel padding on every side.
    layout.Add(New ViewSection With {
      .HeightSizeType=Windows.Forms.SizeType.Percent,
      .Height=100
      })
    layout(0).AddViewColumn(New ViewColumn With {
      .WidthSizeType=Windows.Forms.SizeType.Percent,
      .Width=100,
      .Padding = New Windows.Forms.Padding(10, 10, 10, 10)
      })
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With {
        .HeightSizeType=Windows.Forms.SizeType.Percent,
        .Height=100
      })
    ' The 6-pixel bottom padding on the grid cell adds to the column's 10, so the grid sits 16
    ' pixels above the panel's bottom edge.
    layout(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                              .Control = _cfg.Fields.Grid,
                                              .WidthSizeType=Windows.Forms.SizeType.Percent,
                                              .Width=100,
                                              .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
                                              })
    ' With AutoScroll on, AutoScrollMinSize of 935 by 200 gives the panel scroll bars once its
    ' visible area is smaller than that, and the grid stops shrinking with it.
    Return New Panel(layout, Nothing, Nothing) With {
      .AutoScrollMinSize = New Size(935, 200),
      .AutoScroll = True
      }
  End Function

  ''' <summary>
  ''' Lays out every filter control in one column. Each text, combo or selector filter uses a
  ''' 23-high label row followed by a 29-high input row, and each checkbox filter uses a single
  ''' 29-high row. A 12-high spacer row follows every filter. The fixed rows total 1132 pixels:
  ''' seven label-and-input groups at 64 (448), eight checkbox groups at 41 (328), three more
  ''' label-and-input groups (192) and four more checkbox groups (164). The section adds 20 pixels
  ''' of top padding.
  ''' </summary>
  Private Function GetFilterPanel() As Panel
    Dim layout As New List(Of ViewSection)
    ' A 20-pixel gap at the top of the section separates the first filter from the validation area
    ' above in the expanded column's header row.
    layout.Add(New ViewSection With{.Padding = New Windows.Forms.Padding(0, 20, 0, 0)})
    ' 5 pixels of right padding keep the inputs clear of the column edge.
    layout(0).AddViewColumn(New ViewColumn With {
      .Padding = New Windows.Forms.Padding(0,0,5,0)
      })
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
      .HeightSizeType=Windows.Forms.SizeType.Absolute,
      .Height=23,
      .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With { .Control = _cfg.Fields.DBSearchTextFilterTextBox_Label}
                    }
      })
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
      .HeightSizeType=Windows.Forms.SizeType.Absolute,
      .Height=29,
      .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With { .Control = _cfg.Fields.DBSearchTextFilterTextBox}
                    }
      })
    ' A spacer row with no cells; the same 12-high spacer repeats after every filter, so keep the
    ' pairing when adding or removing a filter.
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
       .HeightSizeType=Windows.Forms.SizeType.Absolute,
       .Height=12
       })
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
     .HeightSizeType=Windows.Forms.SizeType.Absolute,
     .Height=23,
     .ViewCells = New List(Of ViewCell) From {
                   New ViewCell With { .Control = _cfg.Fields.FilterSupplierIDFilterSelector_Label}
                   }
     })
    ' Selector rows hold the selector and its button side by side. The selector has 3 pixels of
    ' right padding and fills the width left after the button's fixed 28 pixels, and the button's
    ' 6-pixel bottom padding lifts it within the 29-high row.
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
        .HeightSizeType=Windows.Forms.SizeType.Absolute,
        .Height=29,
        .ViewCells = New List(Of ViewCell) From {
                      New ViewCell With { .Control = _cfg.Fields.FilterSupplierIDFilterSelector, .Padding = New Windows.Forms.Padding(0, 0, 3, 0)},
                      New ViewCell With { .Control = _cfg.Fields.FilterSupplierIDFilterSelector_Button, .WidthSizeType=Windows.Forms.SizeType.Absolute, .Width=28, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)}
                      }
        })
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
      .HeightSizeType=Windows.Forms.SizeType.Absolute,
      .Height=12})
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
     .HeightSizeType=Windows.Forms.SizeType.Absolute,
     .Height=23,
     .ViewCells = New List(Of ViewCell) From {
                   New ViewCell With { .Control = _cfg.Fields.FilterSupplierQuoteIDFilterComboBox_Label}
                   }
     })
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
     .HeightSizeType=Windows.Forms.SizeType.Absolute,
     .Height=29,
     .ViewCells = New List(Of ViewCell) From {
                   New ViewCell With { .Control = _cfg.Fields.FilterSupplierQuoteIDFilterComboBox}
                   }
     })
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
       .HeightSizeType=Windows.Forms.SizeType.Absolute,
       .Height=12})
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
     .HeightSizeType=Windows.Forms.SizeType.Absolute,
     .Height=23,
     .ViewCells = New List(Of ViewCell) From {
                   New ViewCell With { .Control = _cfg.Fields.ProductTypeIDFilterComboBox_Label}
                   }
     })
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
     .HeightSizeType=Windows.Forms.SizeType.Absolute,
     .Height=29,
     .ViewCells = New List(Of ViewCell) From {
                   New ViewCell With { .Control = _cfg.Fields.ProductTypeIDFilterComboBox}
                   }
     })
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
      .HeightSizeType=Windows.Forms.SizeType.Absolute,
      .Height=12})
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
     .HeightSizeType=Windows.Forms.SizeType.Absolute,
     .Height=23,
     .ViewCells = New List(Of ViewCell) From {
                   New ViewCell With { .Control = _cfg.Fields.ProductCategoryIDFilterComboBox_Label}
                   }
     })
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
     .HeightSizeType=Windows.Forms.SizeType.Absolute,
     .Height=29,
     .ViewCells = New List(Of ViewCell) From {
                   New ViewCell With { .Control = _cfg.Fields.ProductCategoryIDFilterComboBox}
                   }
     })
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
       .HeightSizeType=Windows.Forms.SizeType.Absolute,
       .Height=12})
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
      .HeightSizeType=Windows.Forms.SizeType.Absolute,
      .Height=23,
      .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With { .Control = _cfg.Fields.ProductSubCategoryIDFilterComboBox_Label}
                    }
      })
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
      .HeightSizeType=Windows.Forms.SizeType.Absolute,
      .Height=29,
      .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With { .Control = _cfg.Fields.ProductSubCategoryIDFilterComboBox}
                    }
      })
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
        .HeightSizeType=Windows.Forms.SizeType.Absolute,
        .Height=12})
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
      .HeightSizeType=Windows.Forms.SizeType.Absolute,
      .Height=23,
      .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With { .Control = _cfg.Fields.ProductTagIDFilterComboBox_Label}
                    }
      })
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
     .HeightSizeType=Windows.Forms.SizeType.Absolute,
     .Height=29,
     .ViewCells = New List(Of ViewCell) From {
                   New ViewCell With { .Control = _cfg.Fields.ProductTagIDFilterComboBox}
                   }
     })
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
       .HeightSizeType=Windows.Forms.SizeType.Absolute,
       .Height=12})
    ' Checkbox rows put the label in a default-width cell and the checkbox in a fixed 13-pixel
    ' cell on the right, so the label takes the remaining width and every checkbox lines up in the
    ' same column.
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
      .HeightSizeType=Windows.Forms.SizeType.Absolute,
      .Height=29,
      .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With { .Control = _cfg.Fields.IsOrganicFilterCheckBox_Label},
                    New ViewCell With { .Control = _cfg.Fields.IsOrganicFilterCheckBox, .WidthSizeType=Windows.Forms.SizeType.Absolute, .Width=13}
                    }
      })
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
        .HeightSizeType=Windows.Forms.SizeType.Absolute,
        .Height=12})
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
       .HeightSizeType=Windows.Forms.SizeType.Absolute,
       .Height=29,
       .ViewCells = New List(Of ViewCell) From {
                     New ViewCell With { .Control = _cfg.Fields.IsBiodynamicFilterCheckBox_Label},
                     New ViewCell With { .Control = _cfg.Fields.IsBiodynamicFilterCheckBox, .WidthSizeType=Windows.Forms.SizeType.Absolute, .Width=13}
                     }
       })
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
        .HeightSizeType=Windows.Forms.SizeType.Absolute,
        .Height=12})
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
       .HeightSizeType=Windows.Forms.SizeType.Absolute,
       .Height=29,
       .ViewCells = New List(Of ViewCell) From {
                     New ViewCell With { .Control = _cfg.Fields.IsFineWineFilterCheckBox_Label},
                     New ViewCell With { .Control = _cfg.Fields.IsFineWineFilterCheckBox, .WidthSizeType=Windows.Forms.SizeType.Absolute, .Width=13}
                     }
       })
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
       .HeightSizeType=Windows.Forms.SizeType.Absolute,
       .Height=12})
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
      .HeightSizeType=Windows.Forms.SizeType.Absolute,
      .Height=29,
      .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With { .Control = _cfg.Fields.IsSparklingFilterCheckBox_Label},
                    New ViewCell With { .Control = _cfg.Fields.IsSparklingFilterCheckBox, .WidthSizeType=Windows.Forms.SizeType.Absolute, .Width=13}
                    }
      })
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
     .HeightSizeType=Windows.Forms.SizeType.Absolute,
     .Height=12})
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
      .HeightSizeType=Windows.Forms.SizeType.Absolute,
      .Height=29,
      .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With { .Control = _cfg.Fields.IsVegetarianFilterCheckBox_Label},
                    New ViewCell With { .Control = _cfg.Fields.IsVegetarianFilterCheckBox, .WidthSizeType=Windows.Forms.SizeType.Absolute, .Width=13}
                    }
      })
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
        .HeightSizeType=Windows.Forms.SizeType.Absolute,
        .Height=12})
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
       .HeightSizeType=Windows.Forms.SizeType.Absolute,
       .Height=29,
       .ViewCells = New List(Of ViewCell) From {
                     New ViewCell With { .Control = _cfg.Fields.IsVeganFilterCheckBox_Label},
                     New ViewCell With { .Control = _cfg.Fields.IsVeganFilterCheckBox, .WidthSizeType=Windows.Forms.SizeType.Absolute, .Width=13}
                     }
       })
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
       .HeightSizeType=Windows.Forms.SizeType.Absolute,
       .Height=12})
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
      .HeightSizeType=Windows.Forms.SizeType.Absolute,
      .Height=29,
      .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With { .Control = _cfg.Fields.IsAgencyFilterCheckBox_Label},
                    New ViewCell With { .Control = _cfg.Fields.IsAgencyFilterCheckBox, .WidthSizeType=Windows.Forms.SizeType.Absolute, .Width=13}
                    }
      })
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
        .HeightSizeType=Windows.Forms.SizeType.Absolute,
        .Height=12})
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
       .HeightSizeType=Windows.Forms.SizeType.Absolute,
       .Height=29,
       .ViewCells = New List(Of ViewCell) From {
                     New ViewCell With { .Control = _cfg.Fields.IsVindiesFilterCheckBox_Label},
                     New ViewCell With { .Control = _cfg.Fields.IsVindiesFilterCheckBox, .WidthSizeType=Windows.Forms.SizeType.Absolute, .Width=13}
                     }
       })
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
       .HeightSizeType=Windows.Forms.SizeType.Absolute,
       .Height=12})
    ' From here the label-and-input pattern resumes for producer, product and vintage before the
    ' last group of checkboxes.
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
     .HeightSizeType=Windows.Forms.SizeType.Absolute,
     .Height=23,
     .ViewCells = New List(Of ViewCell) From {
                   New ViewCell With { .Control = _cfg.Fields.ProducerIDFilterComboBox_Label}
                   }
     })
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
      .HeightSizeType=Windows.Forms.SizeType.Absolute,
      .Height=29,
      .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With { .Control = _cfg.Fields.ProducerIDFilterComboBox}
                    }
      })
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
      .HeightSizeType=Windows.Forms.SizeType.Absolute,
      .Height=12})
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
      .HeightSizeType=Windows.Forms.SizeType.Absolute,
      .Height=23,
      .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With { .Control = _cfg.Fields.ProductIDFilterSelector_Label}
                    }
      })
    ' Same selector-and-button arrangement as the supplier selector: 3 pixels of padding after the
    ' selector, and a 28-pixel button with 6 pixels of bottom padding.
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
      .HeightSizeType=Windows.Forms.SizeType.Absolute,
      .Height=29,
      .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With { .Control = _cfg.Fields.ProductIDFilterSelector, .Padding = New Windows.Forms.Padding(0, 0, 3, 0)},
                    New ViewCell With { .Control = _cfg.Fields.ProductIDFilterSelector_Button, .WidthSizeType=Windows.Forms.SizeType.Absolute, .Width=28, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)}
                    }
      })
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
        .HeightSizeType=Windows.Forms.SizeType.Absolute,
        .Height=12})
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
      .HeightSizeType=Windows.Forms.SizeType.Absolute,
      .Height=23,
      .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With { .Control = _cfg.Fields.VintageFilterTextBox_Label}
                    }
      })
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
     .HeightSizeType=Windows.Forms.SizeType.Absolute,
     .Height=29,
     .ViewCells = New List(Of ViewCell) From {
                   New ViewCell With { .Control = _cfg.Fields.VintageFilterTextBox}
                   }
     })
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
      .HeightSizeType=Windows.Forms.SizeType.Absolute,
      .Height=12})
    ' The last four filters are checkboxes, laid out the same way as the earlier group: a
    ' default-width label and a 13-pixel checkbox cell in a 29-high row.
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
      .HeightSizeType=Windows.Forms.SizeType.Absolute,
      .Height=29,
      .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With { .Control = _cfg.Fields.IsDutyPaidStockRequiredFilterCheckBox_Label},
                    New ViewCell With { .Control = _cfg.Fields.IsDutyPaidStockRequiredFilterCheckBox, .WidthSizeType=Windows.Forms.SizeType.Absolute, .Width=13}
                    }
      })
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
           .HeightSizeType=Windows.Forms.SizeType.Absolute,
           .Height=12})
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
     .HeightSizeType=Windows.Forms.SizeType.Absolute,
     .Height=29,
     .ViewCells = New List(Of ViewCell) From {
                   New ViewCell With { .Control = _cfg.Fields.HasDutyPaidStockFilterCheckBox_Label},
                   New ViewCell With { .Control = _cfg.Fields.HasDutyPaidStockFilterCheckBox, .WidthSizeType=Windows.Forms.SizeType.Absolute, .Width=13}
                   }
     })
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
      .HeightSizeType=Windows.Forms.SizeType.Absolute,
      .Height=12})
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
     .HeightSizeType=Windows.Forms.SizeType.Absolute,
     .Height=29,
     .ViewCells = New List(Of ViewCell) From {
                   New ViewCell With { .Control = _cfg.Fields.IsRecentLowDutyPaidStockFilterCheckBox_Label},
                   New ViewCell With { .Control = _cfg.Fields.IsRecentLowDutyPaidStockFilterCheckBox, .WidthSizeType=Windows.Forms.SizeType.Absolute, .Width=13}
                   }
     })
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
       .HeightSizeType=Windows.Forms.SizeType.Absolute,
       .Height=12})
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
     .HeightSizeType=Windows.Forms.SizeType.Absolute,
     .Height=29,
     .ViewCells = New List(Of ViewCell) From {
                   New ViewCell With { .Control = _cfg.Fields.IsActiveFilterCheckBox_Label},
                   New ViewCell With { .Control = _cfg.Fields.IsActiveFilterCheckBox, .WidthSizeType=Windows.Forms.SizeType.Absolute, .Width=13}
                   }
     })
    layout(0).ViewColumns(0).AddViewRow(New ViewRow With{
       .HeightSizeType=Windows.Forms.SizeType.Absolute,
       .Height=12})
    ' Closes the column with a row built by AddRow with no settings given, unlike every other row
    ' here, which sets an absolute height.
    layout(0).ViewColumns(0).AddRow()

    ' The second argument is 1144 here, while the grid panel passes Nothing in the same position;
    ' the third argument is Nothing in both.
    Return New Panel(layout, 1144, Nothing)
  End Function

End Class
End Namespace
