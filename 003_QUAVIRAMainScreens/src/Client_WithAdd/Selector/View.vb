' Builds the selector screen's layout from the controls held in the Configuration's Fields.
' CreateScreen stacks an 88-pixel header section holding the title and subtitle over a content
' section. That section's single cell holds the panel returned by GetMainPanel. The inner panel
' has a search row with a label, a text box and the add button, then the grid, and then a footer
' with a separator and the Clear and Cancel buttons. Each section, column and row is reached by
' its position right after it is added, so the order of the Add calls must be kept.
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views
Imports CloudStreet.WinForms.Controls.Separators
Imports CloudStreet.WinForms.Constants

Namespace Client_WithAdd.Selector
    Public Class View
        ''' <summary>
        ''' Every control placed in the layout is read from _cfg.Fields when CreateScreen runs.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        Public Function CreateScreen() As LayoutPanel
            Dim viewSections As New List(Of ViewSection)
            viewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 88})

            viewSections(0).AddViewColumn(New ViewColumn With {
                                      .Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL,
                                      .BackColor = MAINFORMSV.ApplicationColor,
                                       .ForeColor = MAINFORMSV.ForeColor,
                                      .Padding = New Padding(10, 10, 10, 10)})
            ' ViewRows(0) and ViewRows(1) below refer to the rows in the order they are added
            ' here. Inserting a row earlier would shift which label lands where.
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

            ' The content section sets no height, unlike the fixed header above it.
            viewSections.Add(New ViewSection)
            viewSections(1).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})
            viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With
                                              {
                                                  .ViewCells = New List(Of ViewCell) From
                                                  {
                                                      New ViewCell With {.Control = GetMainPanel, .Padding = New Padding(5, 0, 5, 0)}
                                                  }
                                              })

            Return New LayoutPanel(viewSections) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        ''' <summary>
        ''' Builds two stacked sections: a fixed form area inside a 900-pixel column, and a 55-pixel
        ''' footer for the action buttons.
        ''' </summary>
        Private Function GetMainPanel() As Panel
            Dim viewSections As New List(Of ViewSection)
            ' 299 comes from 10 top padding, the 29 search row, the 250 grid row and 10 bottom
            ' padding (10 + 29 + 250 + 10 = 299). Changing a row height or the padding means
            ' adjusting this value.
            viewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 299})
            viewSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 900, .Padding = New Padding(10, 10, 10, 10)})

            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                                     .Control = _cfg.Fields.SearchTextBox_Label,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 50,
                                                                     .Padding = New Padding(0, 0, 0, 6)})
            ' The text box is the only percent-sized cell in this row, next to the fixed 50-pixel
            ' label and 160-pixel add button.
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SearchTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            ' The 6-pixel left padding separates the add button from the text box. The 6-pixel
            ' bottom padding matches the other cells in the row.
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Main_AddClientButton,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 160,
                                                                     .Padding = New Padding(6, 0, 0, 6)})

            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 250})
            viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})


            ' 55 comes from the 5-pixel separator row, the 40-pixel button row and the column's
            ' 10-pixel bottom padding (5 + 40 + 10 = 55).
            viewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})
            viewSections(1).AddViewColumn(New ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})

            viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})
            viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New Separator})

            viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})
            ' This cell has no control and comes first, so Clear and Cancel are the last two cells
            ' of the row.
            viewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell)
            ' The 10-pixel top padding lowers both buttons inside the 40-pixel row. Clear's
            ' 10-pixel right padding leaves a gap before Cancel.
            viewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainClearButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
            viewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})


            ' A new Panel is built on every call, so no layout objects are shared between screens.
            Return New Panel(viewSections)
        End Function


    End Class
End Namespace
