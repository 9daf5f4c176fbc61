' Builds the layout for an order-line editor screen out of controls that the Configuration object
' already holds, so this class only places and sizes them. CreateScreen makes the outer tree: a
' fixed-height coloured header with a title row and a subtitle row, and a content section that
' holds the panel built by GetMainPanel. GetMainPanel lays out label-and-field rows in one
' fixed-width column, then a strip with a separator and the delete, cancel and save buttons.
' Sections, columns and rows are reached by their position in the order they were added, so every
' hard-coded index depends on the order of the Add calls above it.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Controls.Separators
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views

Namespace SalesOrderLine_Broking.Editor
Public Class View
  ''' <summary>
  ''' Set once by the constructor and read by both layout methods; every labelled control and button
  ''' placed here comes from its Fields member.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  Public Sub New(config As Configuration)
    _cfg = config
  End Sub

  ''' <summary>
  ''' Each call builds a new section tree and calls GetMainPanel again, but the controls it places
  ''' are the ones held by the configuration.
  ''' </summary>
  Public Function CreateScreen() As LayoutPanel
    ' The header height of 88 holds the two 32-pixel rows plus 10 pixels of padding above and
    ' below, which is 84, leaving 4 pixels spare.
    Dim screenSections As New List(Of ViewSection) From {
      New ViewSection() With {
        .HeightSizeType = SizeType.Absolute,
        .Height = 88
      }
    }

    ' The Id marks this column as the header panel, and its colours come from MAINFORMSV instead
    ' of from the configuration.
    screenSections(0).AddViewColumn(New ViewColumn() With {
        .Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL,
        .BackColor = MAINFORMSV.ApplicationColor,
        .ForeColor = MAINFORMSV.ForeColor,
      .Padding = New Padding(10, 10, 10, 10)
    })

    ' ViewRows(0) below refers to this row because it is the first row added to the column.
    screenSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
        .HeightSizeType = SizeType.Absolute,
        .Height = 32.0#
    })

    ' A single cell sized at 100 percent makes the title span the whole header width.
    screenSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
        .Control = _cfg.Fields.HeaderPanelTitleLabel,
        .WidthSizeType = SizeType.Percent,
        .Width = 100.0#
    })

    screenSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
        .HeightSizeType = SizeType.Absolute,
        .Height = 32.0#
    })

    screenSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
        .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
        .WidthSizeType = SizeType.Percent,
        .Width = 100.0#
    })

    ' Unlike the header, this section sets no height, so its size comes from ViewSection's
    ' defaults.
    screenSections.Add(New ViewSection())
    screenSections(1).AddViewColumn(New ViewColumn() With {
        .Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL
    })

    ' The row is built with its cell list already filled, so no index lookup is needed; the
    ' 5-pixel side padding keeps the main panel off the window edges.
    screenSections(1).ViewColumns(0).AddViewRow(New ViewRow() With {
         .ViewCells = New List(Of ViewCell) From {
            New ViewCell() With {
                .Control = GetMainPanel(),
                .Padding = New Padding(5, 0, 5, 0)
            }
        }
    })

    ' The returned root carries the SCREEN_PANEL Id, matching the HEADER_PANEL and CONTENT_PANEL
    ' Ids on its two columns.
    Return New LayoutPanel(screenSections) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}
  End Function

  ''' <summary>
  ''' Returns a Panel with two sections: a 513-pixel form area in a 600-pixel column, and a 55-pixel
  ''' button strip under it.
  ''' </summary>
  Private Function GetMainPanel() As Panel
    ' 513 is the twelve 29-pixel rows (348) plus the 145-pixel notes row, which is 493, plus 10
    ' pixels of column padding at the top and the bottom.
    Dim screenSections As New List(Of ViewSection) From {
      New ViewSection() With {
        .HeightSizeType = SizeType.Absolute,
        .Height = 513
      }
    }

    ' The 10-pixel padding leaves 580 pixels for cells, so in a one-pair row the 200-pixel label
    ' leaves 380 for the field sized by percent.
    screenSections(0).AddViewColumn(New ViewColumn() With {
        .WidthSizeType = SizeType.Absolute,
        .Width = 600,
        .Padding = New Padding(10, 10, 10, 10)
    })

    ' Each field cell has 6 pixels of bottom padding, so a control in a 29-pixel row gets 23
    ' pixels of height.
    screenSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
        .HeightSizeType = SizeType.Absolute,
        .Height = 29
    })

    ' Every first label has the same absolute width of 200, which keeps the field column aligned
    ' from row to row.
    screenSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
        .Control = _cfg.Fields.ProductIDComboBox_Label,
        .WidthSizeType = SizeType.Absolute,
        .Width = 200.0#,
        .Padding = New Padding(0, 0, 0, 6)
    })
    screenSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
        .Control = _cfg.Fields.ProductIDComboBox,
        .WidthSizeType = SizeType.Percent,
        .Width = 100.0#,
        .Padding = New Padding(0, 0, 0, 6)
    })

    ' This row becomes ViewRows(1); putting a new row in earlier would shift this index and every
    ' later one.
    screenSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
        .HeightSizeType = SizeType.Absolute,
        .Height = 29
    })

    screenSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
        .Control = _cfg.Fields.SaleByUserDisplayNameTextBox_Label,
        .WidthSizeType = SizeType.Absolute,
        .Width = 200.0#,
        .Padding = New Padding(0, 0, 0, 6)
    })
    screenSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
        .Control = _cfg.Fields.SaleByUserDisplayNameTextBox,
        .WidthSizeType = SizeType.Percent,
        .Width = 100.0#,
        .Padding = New Padding(0, 0, 0, 6)
    })

    screenSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
        .HeightSizeType = SizeType.Absolute,
        .Height = 29
    })

    screenSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {
        .Control = _cfg.Fields.DispatchLocationNameTextBox_Label,
        .WidthSizeType = SizeType.Absolute,
        .Width = 200.0#,
        .Padding = New Padding(0, 0, 0, 6)
    })
    screenSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {
        .Control = _cfg.Fields.DispatchLocationNameTextBox,
        .WidthSizeType = SizeType.Percent,
        .Width = 100.0#,
        .Padding = New Padding(0, 0, 0, 6)
    })

    screenSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
        .HeightSizeType = SizeType.Absolute,
        .Height = 29
    })

    ' Row 3 holds only a separator, which splits the product, user and location fields from the
    ' quantity and price fields below.
    screenSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {
        .Control = New Separator(),
        .WidthSizeType = SizeType.Percent,
        .Width = 100.0#,
        .Padding = New Padding(0, 0, 0, 6)
    })

    screenSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
        .HeightSizeType = SizeType.Absolute,
        .Height = 29
    })

    screenSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {
        .Control = _cfg.Fields.StockQtyTextBox_Label,
        .WidthSizeType = SizeType.Absolute,
        .Width = 200.0#,
        .Padding = New Padding(0, 0, 0, 6)
    })
    screenSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {
        .Control = _cfg.Fields.StockQtyTextBox,
        .WidthSizeType = SizeType.Percent,
        .Width = 100.0#,
        .Padding = New Padding(0, 0, 0, 6)
    })
    ' A second pair shares row 4: its label is narrower at 150 and has 15 pixels of left padding,
    ' which set it apart from the stock field before it.
    screenSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {
        .Control = _cfg.Fields.TotalOutstandingQtyTextBox_Label,
        .WidthSizeType = SizeType.Absolute,
        .Width = 150.0#,
        .Padding = New Padding(15, 0, 0, 6)
    })
    screenSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {
        .Control = _cfg.Fields.TotalOutstandingQtyTextBox,
        .WidthSizeType = SizeType.Percent,
        .Width = 100.0#,
        .Padding = New Padding(0, 0, 0, 6)
    })

    screenSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
        .HeightSizeType = SizeType.Absolute,
        .Height = 29
    })

    ' From here to row 11 the rows repeat the same 200-pixel-label and percent-field pattern; only
    ' the control changes.
    screenSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell() With {
        .Control = _cfg.Fields.ItemListPriceTextBox_Label,
        .WidthSizeType = SizeType.Absolute,
        .Width = 200.0#,
        .Padding = New Padding(0, 0, 0, 6)
    })
    screenSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell() With {
        .Control = _cfg.Fields.ItemListPriceTextBox,
        .WidthSizeType = SizeType.Percent,
        .Width = 100.0#,
        .Padding = New Padding(0, 0, 0, 6)
    })

    screenSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
        .HeightSizeType = SizeType.Absolute,
        .Height = 29
    })

    screenSections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell() With {
        .Control = _cfg.Fields.BrokingItemPriceTextBox_Label,
        .WidthSizeType = SizeType.Absolute,
        .Width = 200.0#,
        .Padding = New Padding(0, 0, 0, 6)
    })
    screenSections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell() With {
        .Control = _cfg.Fields.BrokingItemPriceTextBox,
        .WidthSizeType = SizeType.Percent,
        .Width = 100.0#,
        .Padding = New Padding(0, 0, 0, 6)
    })

    screenSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
        .HeightSizeType = SizeType.Absolute,
        .Height = 29
    })

    screenSections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell() With {
        .Control = _cfg.Fields.ItemPriceTextBox_Label,
        .WidthSizeType = SizeType.Absolute,
        .Width = 200.0#,
        .Padding = New Padding(0, 0, 0, 6)
    })
    screenSections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell() With {
        .Control = _cfg.Fields.ItemPriceTextBox,
        .WidthSizeType = SizeType.Percent,
        .Width = 100.0#,
        .Padding = New Padding(0, 0, 0, 6)
    })

    screenSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
        .HeightSizeType = SizeType.Absolute,
        .Height = 29
    })

    screenSections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell() With {
        .Control = _cfg.Fields.BatchQtyTextBox_Label,
        .WidthSizeType = SizeType.Absolute,
        .Width = 200.0#,
        .Padding = New Padding(0, 0, 0, 6)
    })
    screenSections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell() With {
        .Control = _cfg.Fields.BatchQtyTextBox,
        .WidthSizeType = SizeType.Percent,
        .Width = 100.0#,
        .Padding = New Padding(0, 0, 0, 6)
    })
    ' Row 8 repeats the two-pair layout of row 4, putting the extra quantity beside the batch
    ' quantity.
    screenSections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell() With {
        .Control = _cfg.Fields.ExtraQtyTextBox_Label,
        .WidthSizeType = SizeType.Absolute,
        .Width = 150.0#,
        .Padding = New Padding(15, 0, 0, 6)
    })
    screenSections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell() With {
        .Control = _cfg.Fields.ExtraQtyTextBox,
        .WidthSizeType = SizeType.Percent,
        .Width = 100.0#,
        .Padding = New Padding(0, 0, 0, 6)
    })

    screenSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
        .HeightSizeType = SizeType.Absolute,
        .Height = 29
    })

    screenSections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell() With {
        .Control = _cfg.Fields.ItemQtyTextBox_Label,
        .WidthSizeType = SizeType.Absolute,
        .Width = 200.0#,
        .Padding = New Padding(0, 0, 0, 6)
    })
    screenSections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell() With {
        .Control = _cfg.Fields.ItemQtyTextBox,
        .WidthSizeType = SizeType.Percent,
        .Width = 100.0#,
        .Padding = New Padding(0, 0, 0, 6)
    })

    screenSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
        .HeightSizeType = SizeType.Absolute,
        .Height = 29
    })

    screenSections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell() With {
        .Control = _cfg.Fields.BrokingLinePriceTextBox_Label,
        .WidthSizeType = SizeType.Absolute,
        .Width = 200.0#,
        .Padding = New Padding(0, 0, 0, 6)
    })
    screenSections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell() With {
        .Control = _cfg.Fields.BrokingLinePriceTextBox,
        .WidthSizeType = SizeType.Percent,
        .Width = 100.0#,
        .Padding = New Padding(0, 0, 0, 6)
    })

    screenSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
        .HeightSizeType = SizeType.Absolute,
        .Height = 29
    })

    screenSections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell() With {
        .Control = _cfg.Fields.LinePriceTextBox_Label,
        .WidthSizeType = SizeType.Absolute,
        .Width = 200.0#,
        .Padding = New Padding(0, 0, 0, 6)
    })
    screenSections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell() With {
        .Control = _cfg.Fields.LinePriceTextBox,
        .WidthSizeType = SizeType.Percent,
        .Width = 100.0#,
        .Padding = New Padding(0, 0, 0, 6)
    })

    ' The notes row is 145 pixels high, five times the 29 of the other rows, which gives the notes
    ' box more room.
    screenSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
        .HeightSizeType = SizeType.Absolute,
        .Height = 145
    })

    screenSections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New ViewCell() With {
        .Control = _cfg.Fields.NotesTextBox_Label,
        .WidthSizeType = SizeType.Absolute,
        .Width = 200.0#,
        .Padding = New Padding(0, 0, 0, 6)
    })
    screenSections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New ViewCell() With {
        .Control = _cfg.Fields.NotesTextBox,
        .WidthSizeType = SizeType.Percent,
        .Width = 100.0#,
        .Padding = New Padding(0, 0, 0, 6)
    })

    ' 55 is the 5-pixel separator row plus the 40-pixel button row plus the column's 10 pixels of
    ' bottom padding.
    screenSections.Add(New ViewSection() With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 55
    })

    ' ViewSection index 1 is the section just added; the 5-pixel side padding here matches the
    ' padding used around the main panel.
    screenSections(1).AddViewColumn(New ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})
    screenSections(1).ViewColumns(0).AddViewRow(New ViewRow() With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 5
    })

    screenSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
      .Control = New Separator()
    })

    screenSections(1).ViewColumns(0).AddViewRow(New ViewRow() With {
      .HeightSizeType = SizeType.Absolute,
      .Height = 40
    })

    ' This cell has no control and sets no width, so it stands in front of the three fixed-width
    ' buttons that follow.
    screenSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())

    ' Delete and Cancel keep 10 pixels of right padding as a gap between buttons, while Save has
    ' none, so the last button sits flush with the column's padding.
    screenSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainDeleteButton, .WidthSizeType = SizeType.Absolute, .Width = 100.0, .Padding = New Padding(0, 10, 10, 0)})
    screenSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100.0, .Padding = New Padding(0, 10, 10, 0)})
    screenSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100.0, .Padding = New Padding(0, 10, 0, 0)})

    ' Unlike CreateScreen, this returns a Panel with no Id, and CreateScreen places it as the only
    ' cell of the content column.
    Return New Panel(screenSections)
  End Function
End Class
End Namespace
