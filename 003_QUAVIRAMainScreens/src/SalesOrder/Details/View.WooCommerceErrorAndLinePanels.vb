' Builds three scrollable layout panels for the sales order details view: a WooCommerce error
' panel showing a label and message text box, a sales order line panel with two add buttons, a
' line grid and Cancel and Save buttons, and a credit line panel with one add button above a
' credit line grid. Each method builds a list of ViewSection objects stacked top to bottom. Each
' section holds ViewColumns side by side, each column holds ViewRows, and each row holds ViewCells
' that carry controls taken from _cfg.Fields. Because later steps reach elements by position, such
' as sections(0).ViewColumns(1).ViewRows(0), every element must be added before the index that
' refers to it is used. The _cfg fields must already exist when these functions run.
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views
Imports QUAVIRA.Main.Screens.SalesOrder.Details
Imports QUAVIRA.Main.Screens.SalesOrder.Details.Configuration
Imports QUAVIRA.Main.Screens.SalesOrder.Details.Presenter

Namespace SalesOrder.Details
    Partial Public Class View

        ''' <summary>
        ''' Builds one full-height section split into a fixed-width left column, holding the label
        ''' and the error text box on a single row, and a flexible right column that holds only an
        ''' empty cell.
        ''' </summary>
        Private Function GetWooCommerceErrorPanel() As Panel
            ' The single section uses 100 percent height, so it takes the panel's whole height.
            Dim sections As New List(Of ViewSection) From {
                New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}
            }
            ' A fixed 600-wide column with 10 padding on every side. Its contents get 600 - 10 -
            ' 10 = 580 across, so the 90-wide label leaves about 490 for the text box.
            sections(0).AddViewColumn(New ViewColumn With {
                                      .WidthSizeType = SizeType.Absolute,
                                      .Width = 600,
                                      .Padding = New Padding(10, 10, 10, 10)
                                      })
            ' A single 100-percent row, so the label and the text box sit side by side rather than
            ' stacked.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = SizeType.Percent,
                                                  .Height = 100
                                                  })
            ' The label comes first in the row, so it sits left of the text box. Its 6 bottom
            ' padding matches the text box cell.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.WooCommerceErrorMessageTextBox_Label,
                                                                 .WidthSizeType = SizeType.Absolute,
                                                                 .Width = 90,
                                                                 .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' Percent width 100 lets the text box take the row width left over after the label's
            ' fixed 90.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.WooCommerceErrorMessageTextBox,
                                                                 .WidthSizeType = SizeType.Percent,
                                                                 .Width = 100,
                                                                 .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' Added after column 0, so it becomes ViewColumns(1). Percent width lets it absorb
            ' whatever width the 600-wide column leaves.
            sections(0).AddViewColumn(New ViewColumn With {
                                      .WidthSizeType = SizeType.Percent,
                                      .Width = 100,
                                      .Padding = New Padding(10, 10, 10, 10)
                                      })
            sections(0).ViewColumns(1).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = SizeType.Percent,
                                                  .Height = 100
                                                  })
            ' A cell with no Control, so the right column shows only empty space.
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                                 .WidthSizeType = SizeType.Percent,
                                                                 .Width = 100
                                                                 })
            ' AutoScroll with a 1150 x 447 minimum scroll size covers this panel's content area.
            Return New Panel(sections) With {.AutoScrollMinSize = New Size(1150, 447), .AutoScroll = True}
        End Function

        ''' <summary>
        ''' Stacks three sections: a fixed-height strip with two add buttons, a flexible grid area,
        ''' and a fixed 35-high footer with Cancel and Save buttons.
        ''' </summary>
        Private Function GetSalesOrderLinePanel() As Panel
            ' Only two sections are created here. The footer is appended later, after the first
            ' two are filled.
            Dim sections As New List(Of ViewSection) From {
                New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 68},
                New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}
            }
            ' A fixed 200-wide column with 10 padding on each side, leaving 180 across, which fits
            ' the 160-wide buttons below it.
            sections(0).AddViewColumn(New ViewColumn With {
                                      .WidthSizeType = SizeType.Absolute,
                                      .Width = 200,
                                      .Padding = New Padding(10, 10, 10, 10)
                                      })
            ' The first of two fixed 29-high rows stacked in this column, one button per row.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                                  })
            ' The duty-paid add button goes in ViewRows(0), above the gift voucher button.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.SalesOrderLine_AddSalesOrderLine_DutyPaidButton,
                                                                 .WidthSizeType = SizeType.Absolute,
                                                                 .Width = 160,
                                                                 .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' Must be added before the next step, which reaches this row as ViewRows(1).
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                                  })
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.SalesOrderLine_AddSalesOrderLine_GiftVoucherButton,
                                                                 .WidthSizeType = SizeType.Absolute,
                                                                 .Width = 160,
                                                                 .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' A percent-width column that fills the rest of the button strip.
            sections(0).AddViewColumn(New ViewColumn With {
                                      .WidthSizeType = SizeType.Percent,
                                      .Width = 100,
                                      .Padding = New Padding(10, 10, 10, 10)
                                      })
            sections(0).ViewColumns(1).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                                  })
            ' An empty cell with no Control, so the right column shows blank space in the button
            ' strip.
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                                 .WidthSizeType = SizeType.Percent,
                                                                 .Width = 100
                                                                 })
            ' The second section is the 100-percent-height one, so the line grid gets the vertical
            ' space the fixed strips leave.
            sections(1).AddViewColumn(New ViewColumn With {
                                      .WidthSizeType = SizeType.Percent,
                                      .Width = 100,
                                      .Padding = New Padding(10, 10, 10, 10)
                                      })
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = SizeType.Percent,
                                                  .Height = 100
                                                  })
            ' The grid fills its cell at 100 percent width. Its 6 bottom padding separates it from
            ' the footer.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.SalesOrderLineGrid,
                                                                 .WidthSizeType = SizeType.Percent,
                                                                 .Width = 100,
                                                                 .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' Appended to a list that already holds two sections, so the new one is reached as
            ' sections(2).
            sections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 35})
            ' A ViewColumn built without explicit width or padding, so it uses the class's default
            ' settings.
            sections(2).AddViewColumn(New ViewColumn())
            sections(2).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 30
                                                  })
            ' An empty cell with default settings comes first in the row, ahead of the fixed-width
            ' Cancel and Save cells.
            sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
            ' Cancel is added before Save, so it sits to Save's left. Each button gets 10 right
            ' padding.
            sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.SalesOrderLineCancelButton,
                                                                 .WidthSizeType = SizeType.Absolute,
                                                                 .Width = 100,
                                                                 .Padding = New Padding(0, 0, 10, 0)
                                                                 })
            ' Save is the last cell, making it the rightmost control in the footer row.
            sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.SalesOrderLineSaveButton,
                                                                 .WidthSizeType = SizeType.Absolute,
                                                                 .Width = 100,
                                                                 .Padding = New Padding(0, 0, 10, 0)
                                                                 })
            ' A 1150 x 298 minimum scroll size is set for this panel with AutoScroll turned on.
            Return New Panel(sections) With {.AutoScrollMinSize = New Size(1150, 298), .AutoScroll = True}
        End Function

        ''' <summary>
        ''' Works like the sales order line panel but with a single add button and no footer, so
        ''' only two sections are built.
        ''' </summary>
        Private Function GetSalesOrderCreditLinePanel() As Panel
            ' The top section is 39 high instead of 68, because it holds one 29-high button row
            ' instead of two.
            Dim sections As New List(Of ViewSection) From {
                New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 39},
                New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}
            }
            ' The same 200-wide column with 10 padding as the line panel, leaving 180 for the
            ' 160-wide button.
            sections(0).AddViewColumn(New ViewColumn With {
                                      .WidthSizeType = SizeType.Absolute,
                                      .Width = 200,
                                      .Padding = New Padding(10, 10, 10, 10)
                                      })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                                  })
            ' The only button in the strip adds a credit line. It sits in ViewRows(0) of the left
            ' column.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.SalesOrderCreditLine_AddSalesOrderCreditLineButton,
                                                                 .WidthSizeType = SizeType.Absolute,
                                                                 .Width = 160,
                                                                 .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' A flexible right column that absorbs the width the 200-wide column leaves.
            sections(0).AddViewColumn(New ViewColumn With {
                                      .WidthSizeType = SizeType.Percent,
                                      .Width = 100,
                                      .Padding = New Padding(10, 10, 10, 10)
                                      })
            sections(0).ViewColumns(1).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                                  })
            ' An empty cell with no Control, so the right side of the button strip is blank.
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                                 .WidthSizeType = SizeType.Percent,
                                                                 .Width = 100
                                                                 })
            ' The 100-percent section gives the credit line grid the vertical space the 39-high
            ' strip leaves.
            sections(1).AddViewColumn(New ViewColumn With {
                                      .WidthSizeType = SizeType.Percent,
                                      .Width = 100,
                                      .Padding = New Padding(10, 10, 10, 10)
                                      })
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = SizeType.Percent,
                                                  .Height = 100
                                                  })
            ' The grid fills its cell at 100 percent width, with the same 6 bottom padding as the
            ' line grid.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.SalesOrderCreditLineGrid,
                                                                 .WidthSizeType = SizeType.Percent,
                                                                 .Width = 100,
                                                                 .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' A 1150 x 229 minimum scroll size is set with AutoScroll turned on, smaller than the
            ' line panel's 298 because this panel has no footer.
            Return New Panel(sections) With {.AutoScrollMinSize = New Size(1150, 229), .AutoScroll = True}
        End Function

    End Class
End Namespace
