' Builds the layout tree for a sales order line editor screen out of sections, columns, rows and
' cells, and hands it to the layout library to render. CreateScreen stacks a fixed-height coloured
' header with a title and subtitle above a content section whose only cell holds the panel from
' GetMainPanel. That panel lays out a label and field grid, a separator, a tall notes row and a
' footer of Delete, Cancel and Save buttons. Every field, label and button comes ready-made from
' the Configuration's Fields; this class only creates Separator controls and one empty cell and
' decides where everything goes. Rows are reached by position after being added, so the order of
' AddViewRow calls fixes every ViewRows(n) index below it.
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views
Imports CloudStreet.WinForms.Controls.Separators
Imports System.Windows.Forms
Imports ViewConstants = CloudStreet.WinForms.Constants.View

Namespace SalesOrderLine_DutyPaid.Editor
  Public Class View

    ''' <summary>
    ''' Supplies every field, label and button placed on the screen; each method reads _cfg.Fields,
    ''' so a Nothing configuration fails on the first such access rather than in the constructor.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Only stores the reference; the Fields are read later, when CreateScreen runs.
    ''' </summary>
    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

    ''' <summary>
    ''' Returns the whole screen: section 0 is the header and section 1 wraps the main panel, with
    ''' the outer LayoutPanel tagged SCREEN_PANEL.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel

      ' The 88-pixel header fits two 32-pixel rows plus 10 pixels of top and bottom column
      ' padding: 32 + 32 + 20 = 84, which leaves 4 pixels spare.
      Dim viewSections As New List(Of ViewSection) From {
        New ViewSection With {
          .HeightSizeType = SizeType.Absolute,
          .Height = 88
        }
      }
      ' The header takes its colours from MAINFORMSV, so it follows the application colour instead
      ' of a fixed one.
      viewSections(0).AddViewColumn(New ViewColumn With {
        .Id = ViewConstants.HEADER_PANEL,
        .BackColor = MAINFORMSV.ApplicationColor,
        .ForeColor = MAINFORMSV.ForeColor,
        .Padding = New Padding(10, 10, 10, 10)
      })
      ' Row 0 of the header holds the title label across the full width.
      viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
        .HeightSizeType = SizeType.Absolute,
        .Height = 32
      })

      ' ViewRows(0) exists only because of the AddViewRow call just above; swapping these steps
      ' would index an empty list.
      viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
        .Control = _cfg.Fields.HeaderPanelTitleLabel,
        .WidthSizeType = SizeType.Percent,
        .Width = 100
      })

      ' Row 1 of the header holds the subtitle and must be added before it is indexed below.
      viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
        .HeightSizeType = SizeType.Absolute,
        .Height = 32
        })


      viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
          .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
          .WidthSizeType = SizeType.Percent,
          .Width = 100
        })

      ' Section 1 is added with no height settings, so its sizing is left to the ViewSection
      ' defaults.
      viewSections.Add(New ViewSection)
      viewSections(1).AddViewColumn(New ViewColumn With {.Id = ViewConstants.CONTENT_PANEL})
      ' This row sets its cell list directly instead of calling ViewCells.Add; the main panel is
      ' built at this point, once per CreateScreen call, with 5 pixels of side padding.
      viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {
        .ViewCells = New List(Of ViewCell) From {
          New ViewCell With {
            .Control = GetMainPanel(),
            .Padding = New Padding(5, 0, 5, 0)
            }
          }
        }
      )
      Return New LayoutPanel(viewSections, Nothing) With {.Id = ViewConstants.SCREEN_PANEL}

    End Function

    ''' <summary>
    ''' Builds the editable part of the screen: a 455-pixel form section over a 55-pixel button
    ''' footer, both in a local list whose indices are separate from CreateScreen's.
    ''' </summary>
    Private Function GetMainPanel() As CloudStreet.WinForms.Layout.Panels.Panel
      ' 455 is exactly eleven 29-pixel rows (319) plus the 116-pixel notes row (435) plus 10 top
      ' and 10 bottom padding.
      Dim viewSections As New List(Of ViewSection) From {
        New ViewSection With {
          .HeightSizeType = SizeType.Absolute,
          .Height = 455
        }
      }
      ' The 600-pixel column leaves 580 pixels inside its 10-pixel padding; each row spends 150 of
      ' them on a fixed-width label and gives the rest to percent-width cells.
      viewSections(0).AddViewColumn(New ViewColumn With {
        .WidthSizeType = SizeType.Absolute,
        .Width = 600,
        .Padding = New Padding(10, 10, 10, 10)
      })

      ' Each standard row is 29 pixels, and each cell in it has 6 pixels of bottom padding,
      ' leaving 23 for the control.
      viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
        .HeightSizeType = SizeType.Absolute,
        .Height = 29
       })

      viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
        .Control = _cfg.Fields.ProductIDComboBox_Label,
        .WidthSizeType = SizeType.Absolute,
        .Width = 150,
        .Padding = New Padding(0, 0, 0, 6)
      })
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
      .Control = _cfg.Fields.ProductIDComboBox,
        .WidthSizeType = SizeType.Percent,
        .Width = 100,
        .Padding = New Padding(0, 0, 0, 6)
      })

      viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
        .HeightSizeType = SizeType.Absolute,
        .Height = 29
      })

      viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
        .Control = _cfg.Fields.SaleByUserDisplayNameTextBox_Label,
        .WidthSizeType = SizeType.Absolute,
        .Width = 150,
        .Padding = New Padding(0, 0, 0, 6)
      })
        viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
    .Control = _cfg.Fields.SaleByUserDisplayNameTextBox,
        .WidthSizeType = SizeType.Percent,
        .Width = 100,
        .Padding = New Padding(0, 0, 0, 6)
      })


      viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
        .HeightSizeType = SizeType.Absolute,
        .Height = 29
      })

      viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
        .Control = _cfg.Fields.DispatchLocationNameTextBox_Label,
        .WidthSizeType = SizeType.Absolute,
        .Width = 150,
        .Padding = New Padding(0, 0, 0, 6)
      })
        viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
        .Control = _cfg.Fields.DispatchLocationNameTextBox,
        .WidthSizeType = SizeType.Percent,
        .Width = 100,
        .Padding = New Padding(0, 0, 0, 6)
        })


      viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
        .HeightSizeType = SizeType.Absolute,
        .Height = 29
        })

      viewSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {
        .Control = _cfg.Fields.DispatchRotationNoTextBox_Label,
        .WidthSizeType = SizeType.Absolute,
        .Width = 150,
        .Padding = New Padding(0, 0, 0, 6)
        })
        viewSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {
        .Control = _cfg.Fields.DispatchRotationNoTextBox,
        .WidthSizeType = SizeType.Percent,
        .Width = 100,
        .Padding = New Padding(0, 0, 0, 6)
        })
        ' A 37-pixel fixed button with 6 pixels of left padding sits after the rotation field in
        ' row 3, so that row has 187 fixed pixels and the field takes what is left.
        viewSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {
        .Control = _cfg.Fields.Main_EditPurchaseOrderLine_RotationNoButton,
        .WidthSizeType = SizeType.Absolute,
        .Width = 37,
        .Padding = New Padding(6, 0, 0, 6)
        })
        ' Row 4 holds only a Separator and is added before the quantity rows, so every later
        ' ViewRows index counts it.
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
        .HeightSizeType = SizeType.Absolute,
        .Height = 29
        })

        viewSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {
        .Control = New Separator,
        .WidthSizeType = SizeType.Percent,
        .Width = 100,
        .Padding = New Padding(0, 0, 0, 6)})

      viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
        .HeightSizeType = SizeType.Absolute,
        .Height = 29
      })

      viewSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {
        .Control = _cfg.Fields.StockQtyTextBox_Label,
        .WidthSizeType = SizeType.Absolute,
        .Width = 150,
        .Padding = New Padding(0, 0, 0, 6)
          })
        viewSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {
        .Control = _cfg.Fields.StockQtyTextBox,
        .WidthSizeType = SizeType.Percent,
        .Width = 100,
        .Padding = New Padding(0, 0, 0, 6)
          })
        ' A second label and field pair shares row 5; its label gets 15 pixels of left padding to
        ' set it apart from the first field. With two 150-pixel labels, 300 of the 580 pixels are
        ' fixed.
        viewSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {
        .Control = _cfg.Fields.TotalOutstandingQtyTextBox_Label,
        .WidthSizeType = SizeType.Absolute,
        .Width = 150,
        .Padding = New Padding(15, 0, 0, 6)
      })
        viewSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {
        .Control = _cfg.Fields.TotalOutstandingQtyTextBox,
        .WidthSizeType = SizeType.Percent,
        .Width = 100,
        .Padding = New Padding(0, 0, 0, 6)
        })

      viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
        .HeightSizeType = SizeType.Absolute,
        .Height = 29
      })

      viewSections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {
        .Control = _cfg.Fields.ItemListPriceTextBox_Label,
        .WidthSizeType = SizeType.Absolute,
        .Width = 150,
        .Padding = New Padding(0, 0, 0, 6)
      })
        viewSections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {
        .Control = _cfg.Fields.ItemListPriceTextBox,
        .WidthSizeType = SizeType.Percent,
        .Width = 100,
        .Padding = New Padding(0, 0, 0, 6)
      })

      viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
        .HeightSizeType = SizeType.Absolute,
        .Height = 29
      })

      viewSections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {
        .Control = _cfg.Fields.ItemPriceTextBox_Label,
        .WidthSizeType = SizeType.Absolute,
        .Width = 150,
        .Padding = New Padding(0, 0, 0, 6)
          })

        viewSections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {
        .Control = _cfg.Fields.ItemPriceTextBox,
        .WidthSizeType = SizeType.Percent,
        .Width = 100,
        .Padding = New Padding(0, 0, 0, 6)
})


      ' Row 7 repeats the two-pair pattern: price on the left and discount percent on the right,
      ' with the same 15-pixel gap.
      viewSections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {
        .Control = _cfg.Fields.DiscPercentTextBox_Label,
        .WidthSizeType = SizeType.Absolute,
        .Width = 150,
        .Padding = New Padding(15, 0, 0, 6)
          })
        viewSections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {
        .Control = _cfg.Fields.DiscPercentTextBox,
        .WidthSizeType = SizeType.Percent,
        .Width = 100,
        .Padding = New Padding(0, 0, 0, 6)
    })

      viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
        .HeightSizeType = SizeType.Absolute,
        .Height = 29
          })


      viewSections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {
        .Control = _cfg.Fields.BatchQtyTextBox_Label,
        .WidthSizeType = SizeType.Absolute,
        .Width = 150,
        .Padding = New Padding(0, 0, 0, 6)
      })
      viewSections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {
        .Control = _cfg.Fields.BatchQtyTextBox,
        .WidthSizeType = SizeType.Percent,
        .Width = 100,
        .Padding = New Padding(0, 0, 0, 6)
        })
      ' Row 8 pairs batch quantity with extra quantity in the same way.
      viewSections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {
        .Control = _cfg.Fields.ExtraQtyTextBox_Label,
        .WidthSizeType = SizeType.Absolute,
        .Width = 150,
        .Padding = New Padding(15, 0, 0, 6)
      })
        viewSections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {
        .Control = _cfg.Fields.ExtraQtyTextBox,
        .WidthSizeType = SizeType.Percent,
        .Width = 100,
        .Padding = New Padding(0, 0, 0, 6)
          })

      viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
        .HeightSizeType = SizeType.Absolute,
        .Height = 29
     })

      viewSections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {
        .Control = _cfg.Fields.ItemQtyTextBox_Label,
        .WidthSizeType = SizeType.Absolute,
        .Width = 150,
        .Padding = New Padding(0, 0, 0, 6)
          })

        viewSections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {
        .Control = _cfg.Fields.ItemQtyTextBox,
        .WidthSizeType = SizeType.Percent,
        .Width = 100,
        .Padding = New Padding(0, 0, 0, 6)
    })


      ' Row 9 pairs item quantity with requested quantity.
      viewSections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {
        .Control = _cfg.Fields.RequestedQtyTextBox_Label,
        .WidthSizeType = SizeType.Absolute,
        .Width = 150,
        .Padding = New Padding(15, 0, 0, 6)
     })
          viewSections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.RequestedQtyTextBox,
        .WidthSizeType = SizeType.Percent,
        .Width = 100,
        .Padding = New Padding(0, 0, 0, 6)
        })

      viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
        .HeightSizeType = SizeType.Absolute,
        .Height = 29
          })

      viewSections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {
        .Control = _cfg.Fields.LinePriceTextBox_Label,
        .WidthSizeType = SizeType.Absolute,
        .Width = 150,
        .Padding = New Padding(0, 0, 0, 6)
      })
          viewSections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.LinePriceTextBox,
        .WidthSizeType = SizeType.Percent,
        .Width = 100,
        .Padding = New Padding(0, 0, 0, 6)
       })
      ' Row 10 pairs line price with MagicNoTextBox, the last of the two-pair rows.
      viewSections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {
        .Control = _cfg.Fields.MagicNoTextBox_Label,
        .WidthSizeType = SizeType.Absolute,
        .Width = 150,
        .Padding = New Padding(15, 0, 0, 6)
          })

        viewSections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {
        .Control = _cfg.Fields.MagicNoTextBox,
        .WidthSizeType = SizeType.Percent,
        .Width = 100,
        .Padding = New Padding(0, 0, 0, 6)
        })

      ' The notes row is 116 pixels, four times a standard 29-pixel row, so the notes field gets
      ' more height than the other fields.
      viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {
        .HeightSizeType = SizeType.Absolute,
        .Height = 116
        })

      viewSections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell With {
        .Control = _cfg.Fields.NotesTextBox_Label,
        .WidthSizeType = SizeType.Absolute,
        .Width = 150,
        .Padding = New Padding(0, 0, 0, 6)
      })
      viewSections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell With {
        .Control = _cfg.Fields.NotesTextBox,
        .WidthSizeType = SizeType.Percent,
        .Width = 100,
        .Padding = New Padding(0, 0, 0, 6)
        })

      ' This viewSections(1) is the footer in GetMainPanel's own list. Its 55 pixels cover the
      ' 5-pixel separator row, the 40-pixel button row and 10 pixels of bottom padding.
      viewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})
      viewSections(1).AddViewColumn(New ViewColumn With {
            .Padding = New Padding(5, 0, 5, 10)
      })

      ' A thin 5-pixel row that holds only a separator line above the buttons.
      viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {
        .HeightSizeType = SizeType.Absolute,
        .Height = 5
    })

      viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
        .Control = New Separator
      })

      viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {
        .HeightSizeType = SizeType.Absolute,
        .Height = 40
            })

      ' An empty cell with no control and no size settings comes first in the button row, so the
      ' three buttons are placed after it; its width follows the ViewCell defaults.
      viewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())


      ' Each button is 100 pixels wide with 10 pixels of top padding. Delete and Cancel also have
      ' 10 pixels of right padding to space the buttons apart.
      viewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
        .Control = _cfg.Fields.MainDeleteButton,
        .WidthSizeType = SizeType.Absolute,
        .Width = 100,
        .Padding = New Padding(0, 10, 10, 0)
          })
        viewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
        .Control = _cfg.Fields.MainCancelButton,
        .WidthSizeType = SizeType.Absolute,
        .Width = 100,
        .Padding = New Padding(0, 10, 10, 0)
            })

      ' Save is the last cell and has no right padding, so the row ends flush with the column's
      ' 5-pixel side padding.
      viewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
        .Control = _cfg.Fields.MainSaveButton,
        .WidthSizeType = SizeType.Absolute,
        .Width = 100,
        .Padding = New Padding(0, 10, 0, 0)
          })

      ' Returns a plain Panel with no Id, unlike CreateScreen's LayoutPanel; it is reached only as
      ' the control of CreateScreen's content cell.
      Return New CloudStreet.WinForms.Layout.Panels.Panel(viewSections)

    End Function

  End Class
End Namespace
