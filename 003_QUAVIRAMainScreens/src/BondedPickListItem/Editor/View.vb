' Builds the bonded pick-list item editor screen as a nested tree of layout sections, columns,
' rows and cells, filled with controls read from the configuration's Fields. CreateScreen makes
' the outer layout: a fixed-height header holding a title and subtitle, then a content section
' whose only cell holds the panel that GetMainPanel returns. GetMainPanel lays out nine
' label-and-input rows, then a footer with a separator and Cancel and Save buttons. Apart from the
' separator, the view creates no controls of its own; it only reads them from _cfg.Fields while
' the screen is being built.
Namespace BondedPickListItem.Editor

    Public Class View

        ''' <summary>
        ''' Set once by the constructor and read on every build; each control placed in a cell comes
        ''' from its Fields, except the separator.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Stores the configuration without checks, so a Nothing config only fails later, when
        ''' CreateScreen or GetMainPanel reads _cfg.Fields.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Each call builds a fresh tree of layout objects and calls GetMainPanel again, but the
        ''' controls it places are whatever _cfg.Fields holds at that moment.
        ''' </summary>
        Public Function CreateScreen() As CloudStreet.WinForms.Layout.Panels.LayoutPanel

            ' The header is 88 pixels tall: two 32-pixel rows (64) plus 10 pixels of top and
            ' bottom column padding (20) gives 84, which fits in 88.
            Dim vs As New List(Of CloudStreet.WinForms.Layout.Views.ViewSection) From {
            New CloudStreet.WinForms.Layout.Views.ViewSection With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 88
                }
            }

            ' Tagged HEADER_PANEL and colored from MainFormSv, so the header follows the
            ' application's colors rather than fixed ones.
            vs(0).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL,
                                                                                       .BackColor = MainFormSv.ApplicationColor,
                                                                                       .ForeColor = MainFormSv.ForeColor,
                                                                                       .Padding = New Padding(10, 10, 10, 10)})
            ' Rows are added with AddViewRow and then reached by position, so ViewRows(0) and
            ' ViewRows(1) depend on this call order; swapping the two AddViewRow calls would swap
            ' the title and subtitle.
            vs(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
            vs(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
            vs(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
            vs(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})

            ' This content section sets no height, unlike the fixed 88-pixel header above it.
            vs.Add(New CloudStreet.WinForms.Layout.Views.ViewSection())
            vs(1).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn With {
                               .Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL
                               })
            ' This row gets its ViewCells list set inline instead of through AddViewRow and then
            ' ViewCells.Add; its single cell holds the editor panel with 5 pixels of padding on
            ' the left and right.
            vs(1).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {
                                         .ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                                         New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}
                                         })

            ' The whole tree is wrapped in a LayoutPanel tagged SCREEN_PANEL, which is what
            ' callers receive.
            Return New CloudStreet.WinForms.Layout.Panels.LayoutPanel(vs) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}

        End Function

        ''' <summary>
        ''' Returns a plain Panel, not a LayoutPanel, built from two sections: the field grid and
        ''' the button footer.
        ''' </summary>
        Private Function GetMainPanel() As CloudStreet.WinForms.Layout.Panels.Panel

            ' 281 is exact: nine rows of 29 pixels make 261, and the column's 10-pixel top and
            ' bottom padding add 20.
            Dim vs As New List(Of CloudStreet.WinForms.Layout.Views.ViewSection) From {
            New CloudStreet.WinForms.Layout.Views.ViewSection With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 281
                }
            }

            ' The fixed 600-pixel width minus 10 pixels of padding on each side leaves 580 pixels,
            ' of which each 150-pixel label cell takes a fixed share.
            vs(0).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 600,
                                                                                       .Padding = New Padding(10, 10, 10, 10)})
            ' Every field row follows the same pattern: a 29-pixel row, a 150-pixel label cell,
            ' then a 100-percent input cell, each with 6 pixels of bottom padding. Indexes 0 to 8
            ' in ViewRows follow the order of the AddViewRow calls.
            vs(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            vs(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ProductFullNameTextBox_Label, .Width = 150, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Padding = New Padding(0, 0, 0, 6)})
            vs(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ProductFullNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            vs(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            vs(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FromRotationNoTextBox_Label, .Width = 150, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Padding = New Padding(0, 0, 0, 6)})
            vs(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FromRotationNoTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            vs(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            vs(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.PurchaseOrderLineNoTextTextBox_Label, .Width = 150, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Padding = New Padding(0, 0, 0, 6)})
            vs(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.PurchaseOrderLineNoTextTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            vs(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' This row differs from the others because it has a third cell for the selector's
            ' button. The fixed parts are 150 for the label and 37 for the button, 187 pixels in
            ' total.
            vs(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ToProductIDSelector_Label, .Width = 150, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Padding = New Padding(0, 0, 0, 6)})
            vs(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ToProductIDSelector, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            ' The 6-pixel left padding separates the button from the selector; the bottom padding
            ' of 6 matches the other cells in the row.
            vs(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ToProductIDSelector_Button, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 37, .Padding = New Padding(6, 0, 0, 6)})
            vs(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            vs(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ToItemQtyTextBox_Label, .Width = 150, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Padding = New Padding(0, 0, 0, 6)})
            vs(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ToItemQtyTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            vs(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            vs(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ToRotationNoTextBox_Label, .Width = 150, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Padding = New Padding(0, 0, 0, 6)})
            vs(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ToRotationNoTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            vs(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            vs(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.BottlingCostExcVATTextBox_Label, .Width = 150, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Padding = New Padding(0, 0, 0, 6)})
            vs(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.BottlingCostExcVATTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            vs(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            vs(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.MiscCostExcVATTextBox_Label, .Width = 150, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Padding = New Padding(0, 0, 0, 6)})
            vs(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.MiscCostExcVATTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            vs(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' The notes field gets the same 29-pixel row as the single-line fields, so it has no
            ' extra height here.
            vs(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.NotesTextBox_Label, .Width = 150, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Padding = New Padding(0, 0, 0, 6)})
            vs(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.NotesTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' The footer's 55 pixels come from a 5-pixel separator row and a 40-pixel button row
            ' (45), plus the column's 10-pixel bottom padding.
            vs.Add(New CloudStreet.WinForms.Layout.Views.ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 55})
            vs(1).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})
            vs(1).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 5})
            ' This separator is the only control the view creates itself; it is new on every call
            ' instead of coming from _cfg.Fields.
            vs(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = New CloudStreet.WinForms.Controls.Separators.Separator})
            vs(1).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 40})
            ' This cell holds no control and sets no width; it comes before the two 100-pixel
            ' button cells in the row.
            vs(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell())
            ' Cancel sits before Save; its 10-pixel right padding is the gap between the two
            ' buttons, and both have 10 pixels of top padding within the 40-pixel row.
            vs(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
            vs(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

            ' Both sections go into one Panel, which CreateScreen places in the content cell.
            Return New CloudStreet.WinForms.Layout.Panels.Panel(vs)

        End Function

    End Class

End Namespace
