' Arranges the controls of a sales-order generation editor into a nested section, column, row and
' cell layout without creating most of them. The only controls made here are a Separator and an
' empty spacer cell; every other control comes from the Fields of the Configuration given to the
' constructor. CreateScreen builds a two-row header band and a content section, and calls
' GetMainPanel to fill that content section with a form and a button footer. Rows are fetched by
' position right after being added, so each AddViewRow must come before the ViewRows index that
' refers to it.
Imports CloudStreet.WinForms.Constants.View
Imports CloudStreet.WinForms.Layout
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views
Imports CloudStreet.WinForms.Controls.Separators

Namespace SalesOrder_Generate.Editor
    Public Class View

        ''' <summary>
        ''' Supplies every labelled field and button placed by both builders, so any control to be
        ''' shown must exist on its Fields.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Builds the whole screen: a fixed-height header over a content section whose only cell is
        ''' the panel from GetMainPanel.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel

            Dim sections As New List(Of ViewSection)

            ' Header band of 88 pixels holding two 32-pixel rows, title above subtitle, each cell
            ' at 100 percent of the padded width.
            sections.Add(New ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 88})
            sections(0).AddViewColumn(New ViewColumn With {.Id = HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})

            ' No height is set on the content section, so its size is left to the ViewSection
            ' default rather than fixed like the header.
            sections.Add(New ViewSection)
            sections(1).AddViewColumn(New ViewColumn With {.Id = CONTENT_PANEL})
            ' GetMainPanel runs on every CreateScreen call, so each screen gets a new Panel built
            ' around the same Configuration controls.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .ViewCells = New List(Of ViewCell) From {
                                                  New ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}
                                                  }
                                                  })

            ' The root panel is tagged SCREEN_PANEL, while the two sections carry HEADER_PANEL and
            ' CONTENT_PANEL ids on their columns.
            Return New LayoutPanel(sections) With {.Id = SCREEN_PANEL}

        End Function

        ''' <summary>
        ''' Builds the editor body as two sections: a form of four label-and-input rows, then a
        ''' separator and a Cancel/Save button row.
        ''' </summary>
        Private Function GetMainPanel() As Panel

            Dim sections As New List(Of ViewSection)

            ' The 136-pixel height matches the 500-wide column's content: 10 top padding + 4 rows
            ' × 29 + 10 bottom padding = 136.
            sections.Add(New ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 136})
            sections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 500, .Padding = New Padding(10, 10, 10, 10)})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' Each row uses a fixed 120-pixel label cell and a 100 percent input cell. In this
            ' first row the input also gives up space to a fixed 37-pixel button cell.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientIDSelector_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientIDSelector, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientIDSelector_Button, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 37, .Padding = New Padding(6, 0, 0, 6)})

            ' The remaining three rows repeat the same 120-pixel label / 100 percent input pattern
            ' without a button, so labels line up in one column.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SaleByUIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SaleByUIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SaleLocationIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SaleLocationIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DispatchLocationIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DispatchLocationIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' Footer height 55 covers a 5-pixel separator row, a 40-pixel button row and the
            ' column's 10-pixel bottom padding: 5 + 40 + 10 = 55.
            sections.Add(New ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 55})
            sections(1).AddViewColumn(New ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})

            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 5})
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New Separator})

            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 40})
            ' A cell with no control and no fixed width takes the space before the two fixed
            ' 100-pixel buttons, placing Cancel to the left of Save.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell)
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

            ' Unlike CreateScreen, the result is a plain Panel with no Id.
            Return New Panel(sections)

        End Function

    End Class

End Namespace
