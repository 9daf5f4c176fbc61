' Builds the purchase-order editor screen as a nested layout of sections, columns, rows and cells,
' placing controls that come from the Configuration given to the constructor. CreateScreen puts a
' fixed-height header with title and subtitle labels above a content area, and calls GetMainPanel
' to build that content: a 600-wide form column of label and input rows, then a strip holding a
' separator and the Cancel and Save buttons. Each row is filled by position right after its
' AddViewRow call, so every ViewRows(n) and sections(n) index depends on the order in which rows
' and sections are added. Apart from one Separator, the view creates no controls; it only arranges
' the ones the configuration supplies.
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Separators
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views

Namespace PurchaseOrder.Editor
    ''' <summary>
    ''' Holds no state besides the configuration, so every CreateScreen call builds a fresh layout
    ''' tree around the same configured controls.
    ''' </summary>
    Public Class View
        ''' <summary>
        ''' Source of every field, label and button placed on the screen; read through its Fields
        ''' member each time a cell is built.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Only stores the configuration; no layout work happens until CreateScreen is called.
        ''' </summary>
        Public Sub New(config As Configuration)
            Me._cfg = config
        End Sub

        ''' <summary>
        ''' Returns the whole screen as a LayoutPanel of two sections: the header first, then the
        ''' content section whose single cell holds the panel from GetMainPanel.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel
            ' Header height 88 covers the column padding of 10 at top and bottom plus two 32-high
            ' rows: 10 + 32 + 32 + 10 = 84, leaving 4 spare.
            Dim sections = New List(Of ViewSection) From {
                New ViewSection With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 88
                }
            }

            ' The header column takes its back and fore colors from MAINFORMSV and is tagged with
            ' the library's header-panel Id.
            sections(0).AddViewColumn(New ViewColumn With {
                .Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL,
                .BackColor = MAINFORMSV.ApplicationColor,
                .ForeColor = MAINFORMSV.ForeColor,
                .Padding = New Padding(10, 10, 10, 10)
            })

            ' Row 0 must be added before ViewRows(0) is read on the next statement; the same
            ' add-then-index order holds for every row below.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 32
            })
            ' Title label spans the full row width as a percent-sized cell.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                .Control = Me._cfg.Fields.HeaderPanelTitleLabel,
                .WidthSizeType = SizeType.Percent,
                .Width = 100
            })

            ' Second header row; it becomes ViewRows(1) only because exactly one row was added
            ' before it.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 32
            })
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                .Control = Me._cfg.Fields.HeaderPanelSubTitleLabel,
                .WidthSizeType = SizeType.Percent,
                .Width = 100
            })

            ' Unlike the header, the content section sets no height type or height.
            sections.Add(New ViewSection())
            sections(1).AddViewColumn(New ViewColumn With {
                .Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL
            })
            ' The row is built with its cell list inline instead of by a later index lookup, so
            ' GetMainPanel runs once per CreateScreen call.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = GetMainPanel(),
                        .Padding = New Padding(5, 0, 5, 0)
                    }
                }
            })

            ' The screen panel gets the library's screen-panel Id, next to the header and content
            ' Ids set above.
            Return New LayoutPanel(sections) With {
                .Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL
            }
        End Function

        ''' <summary>
        ''' Builds the editor body as two sections: a form of nine label and input rows, then a
        ''' button strip.
        ''' </summary>
        Private Function GetMainPanel() As CloudStreet.WinForms.Layout.Panels.Panel
            ' 281 is the column padding plus nine rows: 10 + 9 × 29 + 10 = 281, so adding or
            ' removing a row means changing this height too.
            Dim sections = New List(Of ViewSection) From {
                New ViewSection With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 281
                }
            }

            ' Fixed 600-wide column keeps every row the same width, so the 150-wide labels line
            ' up.
            sections(0).AddViewColumn(New ViewColumn With {
                .WidthSizeType = SizeType.Absolute,
                .Width = 600,
                .Padding = New Padding(10, 10, 10, 10)
            })

            ' Every form row follows one pattern: a 150-wide absolute label cell, then a
            ' percent-sized input cell, both with 6 of bottom padding inside the 29-high row.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            })
            ' With 6 of bottom padding, 23 of the 29-high row is left for the label.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                .Control = Me._cfg.Fields.PurchaseByUIDComboBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 150,
                .Padding = New Padding(0, 0, 0, 6)
            })
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                .Control = Me._cfg.Fields.PurchaseByUIDComboBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            })
            ' Row 1 breaks the two-cell pattern by adding a third, fixed-width button cell after
            ' the selector.
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                .Control = Me._cfg.Fields.SupplierIDSelector_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 150,
                .Padding = New Padding(0, 0, 0, 6)
            })
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                .Control = Me._cfg.Fields.SupplierIDSelector,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })
            ' The 37-wide button cell has 6 of left padding so it sits apart from the selector;
            ' its fixed width leaves the selector as the row's only percent-sized cell.
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                .Control = Me._cfg.Fields.SupplierIDSelector_Button,
                .WidthSizeType = SizeType.Absolute,
                .Width = 37,
                .Padding = New Padding(6, 0, 0, 6)
            })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            })
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
                .Control = Me._cfg.Fields.CurrencyCodeTextBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 150,
                .Padding = New Padding(0, 0, 0, 6)
            })
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
                .Control = Me._cfg.Fields.CurrencyCodeTextBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            })
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {
                .Control = Me._cfg.Fields.StockTypeIDComboBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 150,
                .Padding = New Padding(0, 0, 0, 6)
            })
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {
                .Control = Me._cfg.Fields.StockTypeIDComboBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            })
            ' Checkbox rows use the same 150 + percent layout as the combo rows, so every input
            ' starts at the same offset.
            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {
                .Control = Me._cfg.Fields.InBondDeliveryCheckBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 150,
                .Padding = New Padding(0, 0, 0, 6)
            })
            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {
                .Control = Me._cfg.Fields.InBondDeliveryCheckBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            })
            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {
                .Control = Me._cfg.Fields.DeliveryLocationIDComboBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 150,
                .Padding = New Padding(0, 0, 0, 6)
            })
            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {
                .Control = Me._cfg.Fields.DeliveryLocationIDComboBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            })
            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {
                .Control = Me._cfg.Fields.ScheduledDeliveryDateDatePicker_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 150,
                .Padding = New Padding(0, 0, 0, 6)
            })
            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {
                .Control = Me._cfg.Fields.ScheduledDeliveryDateDatePicker,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            })
            sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {
                .Control = Me._cfg.Fields.GenerateItemsCheckBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 150,
                .Padding = New Padding(0, 0, 0, 6)
            })
            sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {
                .Control = Me._cfg.Fields.GenerateItemsCheckBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            })
            ' Last form row, ViewRows(8), the ninth counted in the section height of 281.
            sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {
                .Control = Me._cfg.Fields.SupplierQuoteIDComboBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 150,
                .Padding = New Padding(0, 0, 0, 6)
            })
            sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {
                .Control = Me._cfg.Fields.SupplierQuoteIDComboBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            ' 55 is the strip's content plus its bottom padding: 5 for the separator row, 40 for
            ' the button row, 10 of padding.
            sections.Add(New ViewSection With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 55
            })

            ' Padding of 5 at left and right and 10 at the bottom; the top padding of 0 keeps the
            ' separator directly under the form.
            sections(1).AddViewColumn(New ViewColumn With {
                .Padding = New Padding(5, 0, 5, 10)
            })

            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 5
            })
            ' The separator is the one control this view creates itself instead of reading from
            ' the configuration.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                .Control = New Separator
            })

            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 40
            })
            ' This cell holds no control and sets no size; it comes before the two fixed-width
            ' buttons in the row.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())
            ' Cancel has 10 of top padding inside the 40-high row and 10 of right padding, which
            ' is the gap before Save.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                .Control = Me._cfg.Fields.MainCancelButton,
                .WidthSizeType = SizeType.Absolute,
                .Width = 100,
                .Padding = New Padding(0, 10, 10, 0)
            })
            ' Save is the last cell in the row, with only the same 10 of top padding as Cancel.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                .Control = Me._cfg.Fields.MainSaveButton,
                .WidthSizeType = SizeType.Absolute,
                .Width = 100,
                .Padding = New Padding(0, 10, 0, 0)
            })

            ' Unlike CreateScreen, this panel gets no Id; it is reached only through the content
            ' cell that holds it.
            Return New CloudStreet.WinForms.Layout.Panels.Panel(sections)
        End Function

    End Class
End Namespace
