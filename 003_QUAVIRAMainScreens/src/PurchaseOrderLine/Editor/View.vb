' Builds the layout of a purchase order line editor screen as a nested description of sections,
' columns, rows and cells, then hands that description to the layout library's panel types.
' CreateScreen assembles a fixed-height header and a content section, and the content section's
' only cell is the panel returned by GetMainPanel. GetMainPanel places label and input controls
' from the configuration's Fields into two side-by-side form columns. Below them comes a footer
' with a separator and the delete, cancel and save buttons. Every control shown comes from the
' configuration passed to the constructor, except the separator, which is created here.
Imports CloudStreet
Imports CloudStreet.WinForms.Layout
Imports CloudStreet.WinForms.Layout.Views
Imports CloudStreet.WinForms.Widgets
Imports CloudStreet.WinForms.Layout.Panels

Namespace PurchaseOrderLine.Editor
''' <summary>
''' Holds no state other than the configuration, so each call to CreateScreen builds a new layout
''' description around the same field controls.
''' </summary>
Public Class View
#Region "PRIVATE: Variables"
  ''' <summary>
  ''' Source of every placed control except the separator; set once in the constructor and read by
  ''' both CreateScreen and GetMainPanel.
  ''' </summary>
  Private ReadOnly _cfg As Configuration
#End Region

#Region "PUBLIC: Constructors"
  ''' <summary>
  ''' The argument is stored without a check, so a Nothing configuration is accepted here and only
  ''' fails with a NullReferenceException when CreateScreen first reads _cfg.Fields.
  ''' </summary>
  Public Sub New(config As Configuration)
    _cfg = config
  End Sub
#End Region

  ''' <summary>
  ''' Returns the outer panel: section 0 is the 88-pixel header with title and subtitle, and section
  ''' 1 holds the form built by GetMainPanel. Later steps address parts by position (Item(0),
  ''' Item(1)), so each index relies on AddViewColumn, AddViewRow and ViewCells.Add appending in
  ''' call order.
  ''' </summary>
  Public Function CreateScreen() As Panels.LayoutPanel

    ' The header is fixed at 88 pixels. Its content is two 32-pixel rows plus 10 pixels of top and
    ' bottom padding, 32 + 32 + 20 = 84, leaving 4 pixels spare.
    Dim myView As New List(Of ViewSection) From {
        New ViewSection() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 88
        }
    }

    ' The single header column takes its back and fore colours from MAINFORMSV and carries the
    ' HEADER_PANEL id.
    myView.Item(0).AddViewColumn(
        New ViewColumn() With {
            .Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL,
            .BackColor = MAINFORMSV.ApplicationColor,
            .ForeColor = MAINFORMSV.ForeColor,
            .Padding = New Padding(10, 10, 10, 10)
            }
    )

    ' Row 0 of the header holds the title label in one cell at 100 percent width.
    myView.Item(0).ViewColumns.Item(0).AddViewRow(
       New ViewRow() With {
           .HeightSizeType = SizeType.Absolute,
           .Height = 32
           }
           )

    myView.Item(0).ViewColumns.Item(0).ViewRows.Item(0).ViewCells.Add(
       New ViewCell() With {
           .Control = _cfg.Fields.HeaderPanelTitleLabel,
           .WidthSizeType = SizeType.Percent,
           .Width = 100
           })

    ' Row 1 is added before its cell so that ViewRows.Item(1) below refers to it; swapping these
    ' calls would make the index point at a row that does not yet exist.
    myView.Item(0).ViewColumns.Item(0).AddViewRow(
       New ViewRow() With {
           .HeightSizeType = SizeType.Absolute,
           .Height = 32
           }
           )

    myView.Item(0).ViewColumns.Item(0).ViewRows.Item(1).ViewCells.Add(
       New ViewCell() With {
           .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
           .WidthSizeType = SizeType.Percent,
           .Width = 100
           })

    ' The content section sets no height, so its size is left to the section's defaults rather
    ' than fixed like the header's.
    myView.Add(New ViewSection())
    myView.Item(1).AddViewColumn(
        New ViewColumn() With {
            .Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL}
    )

    ' GetMainPanel is called while this row is being built, so a new form panel is produced on
    ' every CreateScreen call. The 5-pixel left and right padding insets it from the screen edges.
    myView.Item(1).ViewColumns.Item(0).AddViewRow(
        New ViewRow() With {
            .ViewCells = New List(Of ViewCell) From {
                New ViewCell() With {
                    .Control = GetMainPanel(),
                    .Padding = New Padding(5, 0, 5, 0)}
                }
            }
    )

    ' The returned panel carries the SCREEN_PANEL id, alongside the HEADER_PANEL and CONTENT_PANEL
    ' ids given to the two columns.
    Return New Panels.LayoutPanel(myView) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}

  End Function

  ''' <summary>
  ''' Builds the editor form as a panel of two sections. Section 0 has two 420-pixel columns of
  ''' label/input rows, and section 1 is the 55-pixel footer with the action buttons. Each column's
  ''' rows must fit the section height, as the sums below show.
  ''' </summary>
  Private Function GetMainPanel() As Panels.Panel

    ' 252 pixels is the exact height of both columns. The left has eight 29-pixel rows, 8 × 29 =
    ' 232. The right has five 29-pixel rows plus one 87-pixel row, 145 + 87 = 232. Each then adds
    ' 10 + 10 padding for 252, so adding a row to either column without raising this height
    ' overruns the section.
    Dim myView As New List(Of ViewSection) From {
       New ViewSection() With {
           .HeightSizeType = SizeType.Absolute,
           .Height = 252
       }
    }

    ' Left column. Each row in it pairs a 150-pixel absolute label cell with a 100 percent input
    ' cell, both with 6 pixels of bottom padding that spaces consecutive 29-pixel rows.
    myView.Item(0).AddViewColumn(
       New ViewColumn() With {
           .WidthSizeType = SizeType.Absolute,
           .Width = 420,
           .Padding = New Padding(10, 10, 10, 10)
           }
    )

    ' Rows are referenced by index straight after being added, so row n here is the n-th
    ' AddViewRow call on this column. Inserting a field means renumbering every later
    ' ViewRows.Item index in this column.
    myView.Item(0).ViewColumns.Item(0).AddViewRow(
      New ViewRow() With {
          .HeightSizeType = SizeType.Absolute,
          .Height = 29
          }
    )

    myView.Item(0).ViewColumns.Item(0).ViewRows.Item(0).ViewCells.Add(
        New ViewCell() With {
            .Control = _cfg.Fields.SupplierNameTextBox_Label,
            .WidthSizeType = SizeType.Absolute,
            .Width = 150,
            .Padding = New Padding(0, 0, 0, 6)}
            )

    myView.Item(0).ViewColumns.Item(0).ViewRows.Item(0).ViewCells.Add(
        New ViewCell() With {
            .Control = _cfg.Fields.SupplierNameTextBox,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)}
            )

    myView.Item(0).ViewColumns.Item(0).AddViewRow(
      New ViewRow() With {
          .HeightSizeType = SizeType.Absolute,
          .Height = 29
          }
    )

    myView.Item(0).ViewColumns.Item(0).ViewRows.Item(1).ViewCells.Add(
        New ViewCell() With {
            .Control = _cfg.Fields.OrderDateTimeTextBox_Label,
            .WidthSizeType = SizeType.Absolute,
            .Width = 150,
            .Padding = New Padding(0, 0, 0, 6)}
            )

    myView.Item(0).ViewColumns.Item(0).ViewRows.Item(1).ViewCells.Add(
        New ViewCell() With {
            .Control = _cfg.Fields.OrderDateTimeTextBox,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)}
            )

    myView.Item(0).ViewColumns.Item(0).AddViewRow(
       New ViewRow() With {
           .HeightSizeType = SizeType.Absolute,
           .Height = 29
           }
    )

    myView.Item(0).ViewColumns.Item(0).ViewRows.Item(2).ViewCells.Add(
        New ViewCell() With {
            .Control = _cfg.Fields.PurchaseOrderLineNoTextTextBox_Label,
            .WidthSizeType = SizeType.Absolute,
            .Width = 150,
            .Padding = New Padding(0, 0, 0, 6)}
            )

    myView.Item(0).ViewColumns.Item(0).ViewRows.Item(2).ViewCells.Add(
        New ViewCell() With {
            .Control = _cfg.Fields.PurchaseOrderLineNoTextTextBox,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)}
            )

    myView.Item(0).ViewColumns.Item(0).AddViewRow(
        New ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29
            }
            )

    myView.Item(0).ViewColumns.Item(0).ViewRows.Item(3).ViewCells.Add(
        New ViewCell() With {
            .Control = _cfg.Fields.StockTypeNameTextBox_Label,
            .WidthSizeType = SizeType.Absolute,
            .Width = 150,
            .Padding = New Padding(0, 0, 0, 6)}
            )

    myView.Item(0).ViewColumns.Item(0).ViewRows.Item(3).ViewCells.Add(
        New ViewCell() With {
            .Control = _cfg.Fields.StockTypeNameTextBox,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)}
            )

    myView.Item(0).ViewColumns.Item(0).AddViewRow(
      New ViewRow() With {
          .HeightSizeType = SizeType.Absolute,
          .Height = 29}
          )

    myView.Item(0).ViewColumns.Item(0).ViewRows.Item(4).ViewCells.Add(
        New ViewCell() With {
            .Control = _cfg.Fields.ProductIDComboBox_Label,
            .WidthSizeType = SizeType.Absolute,
            .Width = 150,
            .Padding = New Padding(0, 0, 0, 6)}
            )

    myView.Item(0).ViewColumns.Item(0).ViewRows.Item(4).ViewCells.Add(
        New ViewCell() With {
            .Control = _cfg.Fields.ProductIDComboBox,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)}
            )

    myView.Item(0).ViewColumns.Item(0).AddViewRow(
        New ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29}
            )

    myView.Item(0).ViewColumns.Item(0).ViewRows.Item(5).ViewCells.Add(
        New ViewCell() With {
            .Control = _cfg.Fields.DeliveryLocationNameTextBox_Label,
            .WidthSizeType = SizeType.Absolute,
            .Width = 150,
            .Padding = New Padding(0, 0, 0, 6)}
            )

    myView.Item(0).ViewColumns.Item(0).ViewRows.Item(5).ViewCells.Add(
        New ViewCell() With {
            .Control = _cfg.Fields.DeliveryLocationNameTextBox,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)}
            )

    myView.Item(0).ViewColumns.Item(0).AddViewRow(
     New ViewRow() With {
         .HeightSizeType = SizeType.Absolute,
         .Height = 29}
         )

    myView.Item(0).ViewColumns.Item(0).ViewRows.Item(6).ViewCells.Add(
        New ViewCell() With {
            .Control = _cfg.Fields.DeliveryRotationNoTextBox_Label,
            .WidthSizeType = SizeType.Absolute,
            .Width = 150,
            .Padding = New Padding(0, 0, 0, 6)}
            )

    myView.Item(0).ViewColumns.Item(0).ViewRows.Item(6).ViewCells.Add(
        New ViewCell() With {
            .Control = _cfg.Fields.DeliveryRotationNoTextBox,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)}
            )

    myView.Item(0).ViewColumns.Item(0).AddViewRow(
     New ViewRow() With {
         .HeightSizeType = SizeType.Absolute,
         .Height = 29}
         )

    ' Row index 7 is the eighth and last left-column row; with the seven before it, it fills the
    ' 232 pixels counted at the section height.
    myView.Item(0).ViewColumns.Item(0).ViewRows.Item(7).ViewCells.Add(
        New ViewCell() With {
            .Control = _cfg.Fields.SupplierQuoteIDComboBox_Label,
            .WidthSizeType = SizeType.Absolute,
            .Width = 150,
            .Padding = New Padding(0, 0, 0, 6)}
            )

    myView.Item(0).ViewColumns.Item(0).ViewRows.Item(7).ViewCells.Add(
        New ViewCell() With {
            .Control = _cfg.Fields.SupplierQuoteIDComboBox,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)}
            )

    ' Right column, with the same width and padding as the left, addressed as ViewColumns.Item(1)
    ' because it is the second column added to section 0.
    myView.Item(0).AddViewColumn(
      New ViewColumn() With {
          .WidthSizeType = SizeType.Absolute,
          .Width = 420,
          .Padding = New Padding(10, 10, 10, 10)
          }
    )

    ' Right-column rows follow the same label/input pattern and the same index-after-add rule as
    ' the left column, but rows 1 and 2 carry four cells instead of two.
    myView.Item(0).ViewColumns.Item(1).AddViewRow(
        New ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29}
            )

    myView.Item(0).ViewColumns.Item(1).ViewRows.Item(0).ViewCells.Add(
        New ViewCell() With {
            .Control = _cfg.Fields.BatchSizeTextBox_Label,
            .WidthSizeType = SizeType.Absolute,
            .Width = 150,
            .Padding = New Padding(0, 0, 0, 6)}
            )

    myView.Item(0).ViewColumns.Item(1).ViewRows.Item(0).ViewCells.Add(
        New ViewCell() With {
            .Control = _cfg.Fields.BatchSizeTextBox,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)}
            )

    myView.Item(0).ViewColumns.Item(1).AddViewRow(
     New ViewRow() With {
         .HeightSizeType = SizeType.Absolute,
         .Height = 29}
         )

    myView.Item(0).ViewColumns.Item(1).ViewRows.Item(1).ViewCells.Add(
        New ViewCell() With {
            .Control = _cfg.Fields.CurrencyCodeTextBox_Label,
            .WidthSizeType = SizeType.Absolute,
            .Width = 150,
            .Padding = New Padding(0, 0, 0, 6)}
            )

    myView.Item(0).ViewColumns.Item(1).ViewRows.Item(1).ViewCells.Add(
       New ViewCell() With {
           .Control = _cfg.Fields.CurrencyCodeTextBox,
           .WidthSizeType = SizeType.Percent,
           .Width = 100,
           .Padding = New Padding(0, 0, 0, 6)
           })

    ' Row 1 holds four cells: currency label, currency input, this 10-pixel cell with no control
    ' acting as a gap, then the batch price input. Two percent-width cells therefore share this
    ' row.
    myView.Item(0).ViewColumns.Item(1).ViewRows.Item(1).ViewCells.Add(
        New ViewCell() With {
            .WidthSizeType = SizeType.Absolute,
            .Width = 10}
            )

    ' BatchPriceTextBox has no label cell in this layout; it sits beside the currency input in the
    ' same row.
    myView.Item(0).ViewColumns.Item(1).ViewRows.Item(1).ViewCells.Add(
           New ViewCell() With {
            .Control = _cfg.Fields.BatchPriceTextBox,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)}
            )

    myView.Item(0).ViewColumns.Item(1).AddViewRow(
        New ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29
            }
            )

    myView.Item(0).ViewColumns.Item(1).ViewRows.Item(2).ViewCells.Add(
      New ViewCell() With {
          .Control = _cfg.Fields.BatchQtyTextBox_Label,
          .WidthSizeType = SizeType.Absolute,
          .Width = 150,
          .Padding = New Padding(0, 0, 0, 6)}
            )

    myView.Item(0).ViewColumns.Item(1).ViewRows.Item(2).ViewCells.Add(
          New ViewCell() With {
              .Control = _cfg.Fields.BatchQtyTextBox,
              .WidthSizeType = SizeType.Percent,
              .Width = 100,
              .Padding = New Padding(0, 0, 0, 6)}
              )

    ' Row 2 also holds two fields. The extra quantity label is only 100 pixels wide and has 15
    ' pixels of left padding, which separates it from the batch quantity input before it.
    myView.Item(0).ViewColumns.Item(1).ViewRows.Item(2).ViewCells.Add(
     New ViewCell() With {
         .Control = _cfg.Fields.ExtraQtyTextBox_Label,
         .WidthSizeType = SizeType.Absolute,
         .Width = 100,
         .Padding = New Padding(15, 0, 0, 6)}
            )

    myView.Item(0).ViewColumns.Item(1).ViewRows.Item(2).ViewCells.Add(
    New ViewCell() With {
        .Control = _cfg.Fields.ExtraQtyTextBox,
        .WidthSizeType = SizeType.Percent,
        .Width = 100,
        .Padding = New Padding(0, 0, 0, 6)}
           )

    myView.Item(0).ViewColumns.Item(1).AddViewRow(
       New ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29
            }
            )

    myView.Item(0).ViewColumns.Item(1).ViewRows.Item(3).ViewCells.Add(
   New ViewCell() With {
       .Control = _cfg.Fields.ItemQtyTextBox_Label,
       .WidthSizeType = SizeType.Absolute,
       .Width = 150,
       .Padding = New Padding(0, 0, 0, 6)}
            )

    myView.Item(0).ViewColumns.Item(1).ViewRows.Item(3).ViewCells.Add(
            New ViewCell() With {
                .Control = _cfg.Fields.ItemQtyTextBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)}
            )

    myView.Item(0).ViewColumns.Item(1).AddViewRow(
      New ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29
            }
            )

    myView.Item(0).ViewColumns.Item(1).ViewRows.Item(4).ViewCells.Add(
 New ViewCell() With {
     .Control = _cfg.Fields.LinePriceTextBox_Label,
     .WidthSizeType = SizeType.Absolute,
     .Width = 150,
     .Padding = New Padding(0, 0, 0, 6)}
            )

    myView.Item(0).ViewColumns.Item(1).ViewRows.Item(4).ViewCells.Add(
       New ViewCell() With {
           .Control = _cfg.Fields.LinePriceTextBox,
           .WidthSizeType = SizeType.Percent,
           .Width = 100,
           .Padding = New Padding(0, 0, 0, 6)}
            )

    ' The notes row is 87 pixels, three times the standard 29, giving the notes box the height of
    ' three ordinary rows within the 232-pixel budget.
    myView.Item(0).ViewColumns.Item(1).AddViewRow(
         New ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 87
            }
            )

    myView.Item(0).ViewColumns.Item(1).ViewRows.Item(5).ViewCells.Add(
 New ViewCell() With {
     .Control = _cfg.Fields.NotesTextBox_Label,
     .WidthSizeType = SizeType.Absolute,
     .Width = 150,
     .Padding = New Padding(0, 0, 0, 6)}
            )

    myView.Item(0).ViewColumns.Item(1).ViewRows.Item(5).ViewCells.Add(
       New ViewCell() With {
          .Control = _cfg.Fields.NotesTextBox,
          .WidthSizeType = SizeType.Percent,
          .Width = 100,
          .Padding = New Padding(0, 0, 0, 6)}
            )

    ' The footer is 55 pixels: a 5-pixel separator row plus a 40-pixel button row is 45, plus the
    ' column's 10-pixel bottom padding, 55 exactly.
    myView.Add(
            New ViewSection() With {
               .HeightSizeType = SizeType.Absolute,
               .Height = 55
               }
               )

    ' The 5-pixel left and right padding matches the inset used for the form cell in CreateScreen.
    ' The 10 pixels at the bottom are counted in the 55-pixel footer height.
    myView.Item(1).AddViewColumn(
        New ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)}
    )

    myView.Item(1).ViewColumns.Item(0).AddViewRow(
        New ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 5
            }
    )

    ' The separator is the only control this class creates itself; all others come from
    ' _cfg.Fields.
    myView.Item(1).ViewColumns.Item(0).ViewRows.Item(0).ViewCells.Add(
      New ViewCell() With {
          .Control = New CloudStreet.WinForms.Controls.Separators.Separator
    }
    )

    myView.Item(1).ViewColumns.Item(0).AddViewRow(
       New ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 40
            }
            )

    ' An empty cell with no control and no size settings comes first, so the three 100-pixel
    ' buttons are placed after it in cell order.
    myView.Item(1).ViewColumns.Item(0).ViewRows.Item(1).ViewCells.Add(New ViewCell())

    ' Buttons run delete, cancel, save in cell order. Delete and cancel have 10 pixels of right
    ' padding to space them, while save, the last cell, has none.
    myView.Item(1).ViewColumns.Item(0).ViewRows.Item(1).ViewCells.Add(
       New ViewCell() With {
          .Control = _cfg.Fields.MainDeleteButton,
          .WidthSizeType = SizeType.Absolute,
          .Width = 100,
          .Padding = New Padding(0, 10, 10, 0)}
            )

    myView.Item(1).ViewColumns.Item(0).ViewRows.Item(1).ViewCells.Add(
    New ViewCell() With {
        .Control = _cfg.Fields.MainCancelButton,
        .WidthSizeType = SizeType.Absolute,
        .Width = 100,
        .Padding = New Padding(0, 10, 10, 0)}
            )

    myView.Item(1).ViewColumns.Item(0).ViewRows.Item(1).ViewCells.Add(
    New ViewCell() With {
        .Control = _cfg.Fields.MainSaveButton,
        .WidthSizeType = SizeType.Absolute,
        .Width = 100,
        .Padding = New Padding(0, 10, 0, 0)}
            )

    ' Returns a plain Panel rather than a LayoutPanel; CreateScreen places it as the content row's
    ' only control.
    Return New Panels.Panel(myView)

  End Function

End Class
End Namespace
