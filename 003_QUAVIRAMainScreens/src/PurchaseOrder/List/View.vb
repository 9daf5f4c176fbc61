' Builds the purchase order list screen as a tree of CloudStreet layout objects (sections,
' columns, rows and cells) around input controls it takes from the configuration's Fields rather
' than creating. CreateScreen makes a fixed-height header band above a body band. The body is
' split into an expanded filter column, a zero-width collapsed filter column and a content column.
' It calls GetFilterPanel for the stacked filter inputs and GetGridPanel for the grid, which it
' registers as the "Grid" tab before placing the tab dock. Initialise selects that tab by the same
' name, so it relies on CreateScreen having added it first.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Layout.Views
Imports CloudStreet.WinForms.Layout.Panels

Namespace PurchaseOrder.List
Public Class View

    ''' <summary>
    ''' Source of every placed input control and of the tab container; assigned once in the
    ''' constructor and only read afterwards.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Selects the tab that CreateScreen registers under the key "Grid", so the two strings must
    ''' match and the tab must already have been added when this runs.
    ''' </summary>
    Sub Initialise()
        _cfg.Fields.Tabs.SelectTab("Grid")
    End Sub

    ''' <summary>
    ''' Builds the screen as two sections: index 0 is the header band and index 1 the body. Columns,
    ''' rows and cells are reached by index straight after being added, so each index reference
    ''' assumes the exact add order above it. Inserting a row or column earlier shifts every later
    ''' reference. The result is tagged with the SCREEN_PANEL Id.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel

        ' The header section is fixed at 118 pixels. Its three rows add up to 32 + 32 + 29 = 93,
        ' and with the column's 10-pixel top and bottom padding that comes to 113, which fits
        ' inside the band.
        Dim sections = New List(Of ViewSection) From {
            New ViewSection With {
               .HeightSizeType = SizeType.Absolute,
               .Height = 118
           }
        }

        ' The header column takes its back and fore colours from MAINFORMSV, the same source as
        ' both filter columns in section 1, so the header and the side panel share one colour
        ' scheme.
        sections(0).AddViewColumn(New ViewColumn With {
            .Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL,
            .BackColor = MAINFORMSV.ApplicationColor,
            .ForeColor = MAINFORMSV.ForeColor,
            .Padding = New Padding(10, 10, 10, 10)
        })

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 32
        })

        ' The title cell is percent-sized while the cell after it is fixed at 300, so a change in
        ' window width changes only the title's share of the row.
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
            New ViewCell With {
                .Control = _cfg.Fields.HeaderPanelTitleLabel,
                .WidthSizeType = SizeType.Percent,
                .Width = 100
            }
        )

        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
            New ViewCell With {
                .Control = _cfg.Fields.HeaderPanelUserInfoLabel,
                .WidthSizeType = SizeType.Absolute,
                .Width = 300
            }
        )

        ' Second header row holds only the subtitle, which spans the row at 100 percent.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 32
        })

        sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
            New ViewCell With {
                .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                .WidthSizeType = SizeType.Percent,
                .Width = 100
            }
        )

        ' Action row is 29 high, three pixels shorter than the two label rows above it.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
        })

        ' Both buttons are fixed at 160 wide with 10 pixels of right padding, which keeps a gap
        ' between them and after the export button.
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
            New ViewCell With {
                .Control = _cfg.Fields.AddPurchaseOrderButton,
                .WidthSizeType = SizeType.Absolute,
                .Width = 160,
                .Padding = New Padding(0, 0, 10, 0)
            }
        )

        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
            New ViewCell With {
                .Control = _cfg.Fields.ExportReportButton,
                .WidthSizeType = SizeType.Absolute,
                .Width = 160,
                .Padding = New Padding(0, 0, 10, 0)
            }
        )

        ' A cell with no control, so whatever width it receives stays blank beside the two
        ' buttons.
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
            New ViewCell
        )

        ' The body section sets no height, so it uses the section default instead of the header's
        ' fixed 118.
        sections.Add(
               New ViewSection
           )

        ' Expanded filter column, fixed at 215 wide. Its Id is what tells it apart from the
        ' collapsed column added later, which uses the same colours.
        sections(1).AddViewColumn(New ViewColumn With {
            .Id = CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL,
            .BackColor = MAINFORMSV.ApplicationColor,
            .ForeColor = MAINFORMSV.ForeColor,
            .WidthSizeType = SizeType.Absolute,
            .Width = 215,
            .Padding = New Padding(5, 0, 0, 10)
        })

        ' Title row of the expanded column: the label takes the width beside the 30-pixel collapse
        ' button. The row's 2-pixel right padding puts the button the same 2 pixels from the edge
        ' as the collapsed column's own right padding.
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

        ' The inputs from GetFilterPanel go in a row tagged FILTER_PANEL that sets no height. It
        ' is the only row in this column without an absolute size; the fixed rows around it total
        ' 41 + 22 + 39 = 102.
        sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                   .Id = CloudStreet.WinForms.Constants.View.FILTER_PANEL,
                   .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {
                            .Control = GetFilterPanel()
                        }
                    }
               })

        ' Fixed 22-pixel strip for Filter_ValidationLabel, between the filter inputs and the
        ' action buttons.
        sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                   .HeightSizeType = SizeType.Absolute,
                   .Height = 22,
                   .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {
                            .Control = _cfg.Fields.Filter_ValidationLabel
                        }
                    }
               })

        ' Clear and Filter buttons share the row with a 10-pixel empty cell between them. The
        ' button cells set no width, while the spacer is absolute, so only the buttons take up any
        ' change in column width.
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

        ' Collapsed filter column starts at width 0, so on first layout it occupies no space and
        ' only the expanded column shows. Its contents are still built now under the
        ' COLLAPSED_FILTER_PANEL Id.
        sections(1).AddViewColumn(New ViewColumn With {
            .Id = CloudStreet.WinForms.Constants.View.COLLAPSED_FILTER_PANEL,
            .BackColor = MAINFORMSV.ApplicationColor,
            .ForeColor = MAINFORMSV.ForeColor,
            .Padding = New Padding(5, 0, 2, 10),
            .WidthSizeType = SizeType.Absolute,
            .Width = 0
        })

        ' The expand button is 30 wide, matching the collapse button in the expanded column's
        ' title row. Both rows are 41 high, so the two buttons sit at the same height in either
        ' state. The trailing empty cell holds no control.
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

        ' Collapsed label row is 100 high while its cell is only 36 wide, giving a tall, narrow
        ' slot for the label.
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

        ' Content column sets no width, unlike the two filter columns at 215 and 0.
        sections(1).AddViewColumn(New ViewColumn With {
           .Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL
        })

        ' The grid panel is registered as the "Grid" tab before TabDock is placed in the content
        ' column below; Initialise later selects it by that name.
        _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())

        sections(1).ViewColumns(2).AddViewRow(New ViewRow With {
            .ViewCells = New List(Of ViewCell) From {
                New ViewCell With {
                    .Control = _cfg.Fields.Tabs.TabDock
                }
            }
        })

        Return New LayoutPanel(sections) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}
    End Function

    ''' <summary>
    ''' Wraps the grid in a Panel whose section, column, row and cell are all sized at 100 percent,
    ''' so the grid fills the tab. The column adds 10 pixels of padding on every side, and the grid
    ''' cell adds 6 more underneath.
    ''' </summary>
    Private Function GetGridPanel() As Panel

        Dim tmp As Panel
        Dim Sections As New List(Of ViewSection) From {
        New ViewSection() With {
            .HeightSizeType = SizeType.Percent,
            .Height = 100
        }
    }

        Sections(0).AddViewColumn(New ViewColumn With {
                                  .WidthSizeType = SizeType.Percent,
                                  .Width = 100,
                                  .Padding = New Padding(10, 10, 10, 10)
                                  })


        Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                             .HeightSizeType = SizeType.Percent,
                             .Height = 100
                             })

        Sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                            .Control = _cfg.Fields.Grid,
                                                             .WidthSizeType = SizeType.Percent,
                                                            .Width = 100,
                                                            .Padding = New Padding(0, 0, 0, 6)
                                                            })

        ' AutoScroll is on with a 935 by 200 minimum scroll size, so once the visible area is
        ' narrower than 935 or shorter than 200 the panel scrolls instead of shrinking the grid
        ' further.
        tmp = New Panel(Sections) With {
        .AutoScrollMinSize = New Size(935, 200),
        .AutoScroll = True
    }

        Return tmp

    End Function

    ''' <summary>
    ''' Stacks the filter inputs in one column using a repeating pattern: a 23-pixel label row, a
    ''' 29-pixel input row, then a 12-pixel gap row. Fourteen filters follow that pattern at 64
    ''' pixels each, 896 in all. The delivery check-in filter uses one 29-pixel row plus its gap,
    ''' 41, bringing the fixed rows to 937 before the section's 20-pixel top padding. Adding a
    ''' filter means adding all three rows in this order.
    ''' </summary>
    Private Function GetFilterPanel() As Panel

        Dim sections = New List(Of ViewSection) From
    {
        New ViewSection() With
        {
            .Padding = New Padding(0, 20, 0, 0)
        }
    }
        ' The single column's 5-pixel right padding keeps every input, selector button and
        ' checkbox the same distance from the column's right edge.
        sections(0).AddViewColumn(
            New ViewColumn With
                    {
                        .Padding = New Padding(0, 0, 5, 0)
                    }
        )

        ' Each label sits in its own row above its input rather than beside it, so every input
        ' gets the column's full width.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                         .HeightSizeType = SizeType.Absolute,
                         .Height = 23,
                         .ViewCells = New List(Of ViewCell) From {
                              New ViewCell With {
                                  .Control = _cfg.Fields.PurchaseOrderNoFilterTextBox_Label
                              }
            }
       })

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                   .HeightSizeType = SizeType.Absolute,
                   .Height = 29,
                   .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {
                            .Control = _cfg.Fields.PurchaseOrderNoFilterTextBox
                        }
            }
       })

        'Gap
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                  .HeightSizeType = SizeType.Absolute,
                  .Height = 12
                             })

        ' The gap rows carry no cells and only add 12 pixels between one filter group and the
        ' next.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                         .HeightSizeType = SizeType.Absolute,
                         .Height = 23,
                         .ViewCells = New List(Of ViewCell) From {
                              New ViewCell With {
                                  .Control = _cfg.Fields.DeliveryLocationIDFilterComboBox_Label
                              }
            }
       })

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                   .HeightSizeType = SizeType.Absolute,
                   .Height = 29,
                   .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {
                            .Control = _cfg.Fields.DeliveryLocationIDFilterComboBox
                        }
            }
       })

        'Gap
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                  .HeightSizeType = SizeType.Absolute,
                  .Height = 12
                             })

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                         .HeightSizeType = SizeType.Absolute,
                         .Height = 23,
                         .ViewCells = New List(Of ViewCell) From {
                              New ViewCell With {
                                  .Control = _cfg.Fields.SupplierIDFilterSelector_Label
                              }
            }
       })

        ' Selector rows pair the selector with a 28-pixel button. The selector's 3-pixel right
        ' padding separates the two, and the button's 6-pixel bottom padding trims its slot below
        ' the 29-pixel row height.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                   .HeightSizeType = SizeType.Absolute,
                   .Height = 29,
                   .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {
                            .Control = _cfg.Fields.SupplierIDFilterSelector,
                            .Padding = New Padding(0, 0, 3, 0)
                        },
                        New ViewCell With {
                            .Control = _cfg.Fields.SupplierIDFilterSelector_Button,
                            .WidthSizeType = SizeType.Absolute,
                            .Width = 28,
                            .Padding = New Padding(0, 0, 0, 6)
                        }
            }
       })

        'Gap
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                  .HeightSizeType = SizeType.Absolute,
                  .Height = 12
                             })

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                         .HeightSizeType = SizeType.Absolute,
                         .Height = 23,
                         .ViewCells = New List(Of ViewCell) From {
                              New ViewCell With {
                                  .Control = _cfg.Fields.CurrencyIDFilterComboBox_Label
                              }
            }
       })

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                   .HeightSizeType = SizeType.Absolute,
                   .Height = 29,
                   .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {
                            .Control = _cfg.Fields.CurrencyIDFilterComboBox
                        }
            }
       })

        'Gap
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                              .HeightSizeType = SizeType.Absolute,
                              .Height = 12
                         })

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                         .HeightSizeType = SizeType.Absolute,
                         .Height = 23,
                         .ViewCells = New List(Of ViewCell) From {
                              New ViewCell With {
                                  .Control = _cfg.Fields.PurchaseByUIDFilterComboBox_Label
                              }
            }
       })

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                   .HeightSizeType = SizeType.Absolute,
                   .Height = 29,
                   .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {
                            .Control = _cfg.Fields.PurchaseByUIDFilterComboBox
                        }
            }
       })

        'Gap
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                      .HeightSizeType = SizeType.Absolute,
                                      .Height = 12
                                 })

        ' Stock type and order status follow the same label, input and gap pattern as the filters
        ' above despite the Filter prefix on their field names.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                     .HeightSizeType = SizeType.Absolute,
                     .Height = 23,
                     .ViewCells = New List(Of ViewCell) From {
                          New ViewCell With {
                              .Control = _cfg.Fields.FilterStockTypeIDFilterComboBox_Label
                          }
        }
   })

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
               .HeightSizeType = SizeType.Absolute,
               .Height = 29,
               .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.FilterStockTypeIDFilterComboBox
                    }
        }
   })

        'Gap
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                  .HeightSizeType = SizeType.Absolute,
                  .Height = 12
             })

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of ViewCell) From {
                     New ViewCell With {
                         .Control = _cfg.Fields.FilterOrderStatusIDFilterComboBox_Label
                     }
    }
})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29,
            .ViewCells = New List(Of ViewCell) From {
                 New ViewCell With {
                     .Control = _cfg.Fields.FilterOrderStatusIDFilterComboBox
                 }
    }
})
        'Gap
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 12
                             })

        ' The check-in filter breaks the pattern. It has no separate label row; the label fills
        ' this row and the checkbox sits in a fixed 13-pixel cell after it. That makes the group
        ' 29 + 12 = 41 pixels instead of 64.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                  .HeightSizeType = SizeType.Absolute,
                                  .Height = 29,
                                  .ViewCells = New List(Of ViewCell) From {
                                       New ViewCell With {
                                           .Control = _cfg.Fields.IsDeliveryCheckInFilterCheckBox_Label
                                       },
                                       New ViewCell With {
                                           .Control = _cfg.Fields.IsDeliveryCheckInFilterCheckBox,
                                           .WidthSizeType = SizeType.Absolute,
                                           .Width = 13
                                       }
                             }
                            })

        'Gap
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 12
        })

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                      .HeightSizeType = SizeType.Absolute,
                      .Height = 23,
                      .ViewCells = New List(Of ViewCell) From {
                           New ViewCell With {
                               .Control = _cfg.Fields.RelatedPurchaseOrderNoFilterTextBox_Label
                           }
                         }
                   })

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                       .HeightSizeType = SizeType.Absolute,
                       .Height = 29,
                       .ViewCells = New List(Of ViewCell) From {
                            New ViewCell With {
                                .Control = _cfg.Fields.RelatedPurchaseOrderNoFilterTextBox
                            }
                     }
                })

        'Gap
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                  .HeightSizeType = SizeType.Absolute,
                  .Height = 12
             })

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                 .HeightSizeType = SizeType.Absolute,
                 .Height = 23,
                 .ViewCells = New List(Of ViewCell) From {
                      New ViewCell With {
                          .Control = _cfg.Fields.RelatedPurchaseOrderLineIDFilterSelector_Label
                      }
                    }
            })

        ' Same selector-and-button arrangement as the supplier filter, with identical widths and
        ' padding, so both buttons line up in the column.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                 .HeightSizeType = SizeType.Absolute,
                 .Height = 29,
                 .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {
                            .Control = _cfg.Fields.RelatedPurchaseOrderLineIDFilterSelector,
                            .Padding = New Padding(0, 0, 3, 0)
                        },
                        New ViewCell With {
                            .Control = _cfg.Fields.RelatedPurchaseOrderLineIDFilterSelector_Button,
                            .WidthSizeType = SizeType.Absolute,
                            .Width = 28,
                            .Padding = New Padding(0, 0, 0, 6)
                        }
                    }
               })

        'Gap
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                  .HeightSizeType = SizeType.Absolute,
                  .Height = 12
             })

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                      .HeightSizeType = SizeType.Absolute,
                      .Height = 23,
                      .ViewCells = New List(Of ViewCell) From {
                           New ViewCell With {
                               .Control = _cfg.Fields.RelatedSalesOrderNoFilterTextBox_Label
                           }
                     }
                })

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                       .HeightSizeType = SizeType.Absolute,
                       .Height = 29,
                       .ViewCells = New List(Of ViewCell) From {
                            New ViewCell With {
                                .Control = _cfg.Fields.RelatedSalesOrderNoFilterTextBox
                            }
                     }
                })
        'Gap
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                  .HeightSizeType = SizeType.Absolute,
                  .Height = 12
             })

        ' Date pickers come as two from/to pairs, order dates first and delivery dates after. Each
        ' picker is an ordinary label, input and gap group.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of ViewCell) From {
                     New ViewCell With {
                         .Control = _cfg.Fields.OrderFromDateFilterDatePicker_Label
                     }
        }
    })

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
               .HeightSizeType = SizeType.Absolute,
               .Height = 29,
               .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.OrderFromDateFilterDatePicker
                    }
        }
   })

        'Gap
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                        .HeightSizeType = SizeType.Absolute,
                        .Height = 12
                   })

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                   .HeightSizeType = SizeType.Absolute,
                   .Height = 23,
                   .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {
                            .Control = _cfg.Fields.OrderToDateFilterDatePicker_Label
                        }
            }
       })

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
               .HeightSizeType = SizeType.Absolute,
               .Height = 29,
               .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.OrderToDateFilterDatePicker
                    }
        }
   })

        'Gap
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                       .HeightSizeType = SizeType.Absolute,
                       .Height = 12
                  })

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                  .HeightSizeType = SizeType.Absolute,
                  .Height = 23,
                  .ViewCells = New List(Of ViewCell) From {
                       New ViewCell With {
                           .Control = _cfg.Fields.DeliveryFromDateFilterDatePicker_Label
                       }
        }
   })

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                  .HeightSizeType = SizeType.Absolute,
                  .Height = 29,
                  .ViewCells = New List(Of ViewCell) From {
                       New ViewCell With {
                           .Control = _cfg.Fields.DeliveryFromDateFilterDatePicker
                       }
        }
   })

        'Gap
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 12
               })

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                   .HeightSizeType = SizeType.Absolute,
                   .Height = 23,
                   .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {
                            .Control = _cfg.Fields.DeliveryToDateFilterDatePicker_Label
                        }
             }
        })

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29,
            .ViewCells = New List(Of ViewCell) From {
                 New ViewCell With {
                     .Control = _cfg.Fields.DeliveryToDateFilterDatePicker
                 }
         }
    })

        'Gap
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                   .HeightSizeType = SizeType.Absolute,
                   .Height = 12
              })

        ' AddRow with no arguments appends a last row after the final gap. It holds no control,
        ' and every row above it has an absolute height, so it is the only row left on default
        ' sizing.
        sections(0).ViewColumns(0).AddRow()

        ' The filter Panel is built with 949 and Nothing passed alongside the sections. The grid
        ' panel, by contrast, is built from its sections alone and then configured through
        ' properties.
        Return New Panel(sections, 949, Nothing)
    End Function
End Class
End Namespace
