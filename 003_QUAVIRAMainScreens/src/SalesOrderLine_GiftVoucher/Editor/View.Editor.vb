' Builds the layout tree for a record editor screen and returns it as one panel. It has a coloured
' header with a title and subtitle. Its content area holds an inner panel of label-and-field rows,
' a separator and a row of delete, cancel and save buttons. CreateScreen assembles the outer
' sections and calls GetMainPanel for the inner panel, and both take their controls from the
' configuration given to the constructor. Each section, column and row is reached by list index
' right after it is added, so the order of the Add calls is what ties every cell to its row.
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Layout.Views
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Controls

Namespace SalesOrderLine_GiftVoucher.Editor

    ''' <summary>
    ''' Keeps no layout between calls; each CreateScreen call builds new section, column, row and
    ''' cell objects, and only the configuration is held.
    ''' </summary>
    Public Class View
        ''' <summary>
        ''' Source of every label, field and button placed in the layout; set once in the
        ''' constructor and never replaced.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Stores the configuration without checking it; a null one only fails later, when
        ''' CreateScreen reads its Fields.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub


        ''' <summary>
        ''' Returns the whole screen tagged with the screen-panel id, with section 0 as the header
        ''' and section 1 as the content, in the order they are added below.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel
            ' The header is fixed at 88 high; its two 32-high rows plus the column's 10 top and 10
            ' bottom padding use 84 of that.
            Dim section As New List(Of ViewSection) From {
                                New ViewSection() With {
                                    .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                    .Height = 88
                                }}


            ' The single header column carries the header-panel id, and its colours are read from
            ' MAINFORMSV each time a screen is built.
            section(0).AddViewColumn(New ViewColumn() With {
                        .Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL,
                        .BackColor = MAINFORMSV.ApplicationColor,
                        .ForeColor = MAINFORMSV.ForeColor,
                        .Padding = New Padding(10, 10, 10, 10)
                    })

            ' ViewRows(0) on the next line is valid only because this is the first row added to
            ' the column.
            section(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                .Height = 32
                                            })

            ' One cell at 100 percent, so the title label has the row to itself.
            section(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel,
                                                                                    .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                                                    .Width = 100})

            ' The subtitle cell is reached as ViewRows(1), so a row inserted above this one would
            ' move the subtitle into the wrong row.
            section(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                    .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                    .Height = 32
                                                })

            section(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                                                                                    .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                                                    .Width = 100})

            'Main Panel
            section.Add(New ViewSection()) 'main section

            ' Unlike the header, the content section sets no height, so its size is left to the
            ' section's defaults.
            section(1).AddViewColumn(New ViewColumn() With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})


            ' GetMainPanel runs on every CreateScreen call, so each screen gets its own inner
            ' panel; the 5 left and right padding insets it from the content column.
            section(1).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From
                             {
                                 New ViewCell() With {.Control = GetMainPanel,
                                                      .Padding = New Padding(5, 0, 5, 0)}
                             }
            })


            ' The outer section list goes straight into the panel; the view keeps no reference to
            ' it afterwards.
            Return New LayoutPanel(section) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}

        End Function


        ''' <summary>
        ''' Builds the inner panel as two sections: a 294-high form of labelled fields and a 55-high
        ''' strip with a separator and the action buttons.
        ''' </summary>
        Private Function GetMainPanel() As Panel
            ' 294 is the form column's full height: six 29-high rows and one 100-high notes row
            ' make 274, plus the column's 10 top and 10 bottom padding.
            Dim viewsection As New List(Of ViewSection) From
            {
                New ViewSection() With {
                    .HeightSizeType = Windows.Forms.SizeType.Absolute,
                    .Height = 294}
                    }
            'MAIN DATA
            viewsection(0).AddViewColumn(New ViewColumn() With {
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 540,
                .Padding = New Padding(10, 10, 10, 10)
            })

            ' Every field row follows one pattern: a 29-high row with a 150-wide label cell and a
            ' 100 percent field cell, both with 6 bottom padding (Padding is left, top, right,
            ' bottom), which leaves 23 of the 29 for the controls.
            viewsection(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                        .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                        .Height = 29
                                })

            ' Fixed 150-wide labels make every field start at the same place, 160 from the column
            ' edge; if the percent cell takes what is left, it spans 540 − 10 − 150 − 10 = 370.
            viewsection(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                            .Control = _cfg.Fields.SaleByUserDisplayNameTextBox_Label,
                                            .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                            .Width = 150, .Padding = New Padding(0, 0, 0, 6)
                                            })

            viewsection(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                            .Control = _cfg.Fields.SaleByUserDisplayNameTextBox,
                                            .WidthSizeType = Windows.Forms.SizeType.Percent,
                                            .Width = 100, .Padding = New Padding(0, 0, 0, 6)
                                            })

            ' Rows are numbered 0 to 6 in the order AddViewRow is called, and each ViewRows(n)
            ' below must match the row just added, or its cells land in another row.
            viewsection(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                       .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                       .Height = 29
                               })

            viewsection(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
                                        .Control = _cfg.Fields.ProductFullNameTextBox_Label,
                                        .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                        .Width = 150, .Padding = New Padding(0, 0, 0, 6)
                                        })

            viewsection(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
                                            .Control = _cfg.Fields.ProductFullNameTextBox,
                                            .WidthSizeType = Windows.Forms.SizeType.Percent,
                                            .Width = 100, .Padding = New Padding(0, 0, 0, 6)
                                            })


            ' Row 2; the voucher number label and field are both added by index 2.
            viewsection(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                       .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                       .Height = 29
                               })

            viewsection(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {
                                        .Control = _cfg.Fields.VoucherNoTextBox_Label,
                                        .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                        .Width = 150, .Padding = New Padding(0, 0, 0, 6)
                                        })

            viewsection(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {
                                            .Control = _cfg.Fields.VoucherNoTextBox,
                                            .WidthSizeType = Windows.Forms.SizeType.Percent,
                                            .Width = 100, .Padding = New Padding(0, 0, 0, 6)
                                            })


            ' Row 3, holding the second voucher number pair.
            viewsection(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                       .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                       .Height = 29
                               })

            viewsection(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {
                                        .Control = _cfg.Fields.WooCommerceVoucherNoTextBox_Label,
                                        .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                        .Width = 150, .Padding = New Padding(0, 0, 0, 6)
                                        })

            viewsection(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {
                                            .Control = _cfg.Fields.WooCommerceVoucherNoTextBox,
                                            .WidthSizeType = Windows.Forms.SizeType.Percent,
                                            .Width = 100, .Padding = New Padding(0, 0, 0, 6)
                                            })


            ' Row 4; the on-screen order of the fields is just the order of these AddViewRow
            ' calls.
            viewsection(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                       .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                       .Height = 29
                               })

            viewsection(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {
                                        .Control = _cfg.Fields.DispatchLocationNameTextBox_Label,
                                        .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                        .Width = 150, .Padding = New Padding(0, 0, 0, 6)
                                        })

            viewsection(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {
                                            .Control = _cfg.Fields.DispatchLocationNameTextBox,
                                            .WidthSizeType = Windows.Forms.SizeType.Percent,
                                            .Width = 100, .Padding = New Padding(0, 0, 0, 6)
                                            })

            ' Row 5, for the price pair, keeps the same 29 height as the rows above.
            viewsection(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                       .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                       .Height = 29
                               })

            viewsection(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell() With {
                                        .Control = _cfg.Fields.ItemPriceTextBox_Label,
                                        .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                        .Width = 150, .Padding = New Padding(0, 0, 0, 6)
                                        })

            viewsection(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell() With {
                                            .Control = _cfg.Fields.ItemPriceTextBox,
                                            .WidthSizeType = Windows.Forms.SizeType.Percent,
                                            .Width = 100, .Padding = New Padding(0, 0, 0, 6)
                                            })


            ' The notes row is 100 high instead of 29, leaving its field 94 after the 6 bottom
            ' padding; it is the largest part of the 294 section height.
            viewsection(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                       .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                       .Height = 100
                               })

            viewsection(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell() With {
                                        .Control = _cfg.Fields.NotesTextBox_Label,
                                        .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                        .Width = 150, .Padding = New Padding(0, 0, 0, 6)
                                        })

            viewsection(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell() With {
                                            .Control = _cfg.Fields.NotesTextBox,
                                            .WidthSizeType = Windows.Forms.SizeType.Percent,
                                            .Width = 100,
                                            .Padding = New Padding(0, 0, 0, 6)
                                            })

            'Separator
            viewsection.Add(New ViewSection() With
                                {
                                    .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                    .Height = 55
                                })

            ' The strip section is 55 high: 5 for the separator row and 40 for the button row,
            ' plus this column's 10 bottom padding.
            viewsection(1).AddViewColumn(New ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})

            viewsection(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 5})

            ' A new Separator is made on every call, while every other control here comes from the
            ' configuration.
            viewsection(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = New Separators.Separator()})

            viewsection(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 40})

            ' An empty cell with no control and no width goes first, so the three 100-wide buttons
            ' follow whatever space it takes.
            viewsection(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())
            ' Delete and cancel have 10 right padding as the gap to the next button; all three
            ' have 10 top padding, which leaves 30 of the 40-high row for each button.
            viewsection(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainDeleteButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
            viewsection(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
            ' Save comes last with no right padding, so it ends against the column's 5 right
            ' padding.
            viewsection(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

            ' The panel gets both sections in list order: the form first, then the button strip.
            Return New Panel(viewsection)
        End Function

    End Class

End Namespace
