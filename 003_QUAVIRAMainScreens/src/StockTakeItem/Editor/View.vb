' Builds the control layout for the stock-take item editor screen as a tree of sections, columns,
' rows and cells. The root has a fixed-height header, with the title and subtitle labels, above a
' content section that holds the panel built by GetMainPanel. That panel stacks a data section of
' three label/input rows over a button section with a separator and the cancel and save buttons.
' Every control placed comes from the Configuration's Fields, so those fields must be ready before
' CreateScreen runs. Each row and cell is reached by its index right after it is added, so the
' order of the Add calls decides what each index refers to.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls.Separators
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views
Imports QUAVIRA.Main.Screens.StockTakeItem.Editor


Namespace StockTakeItem.Editor
    Public Class View
        ''' <summary>
        ''' Configuration whose Fields supply every control placed by this view; it is set once, in
        ''' the constructor.
        ''' </summary>
        Private ReadOnly _cfg As Configuration


        Public Sub New(config As Configuration)
            _cfg = config
        End Sub


        ''' <summary>
        ''' Returns the root layout panel. GetMainPanel is called on every call, so each call builds
        ''' a new section tree.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel
            Dim sections = New List(Of ViewSection) From {
                New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 88}
            }


            ' Header section.
            sections(0).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
            ' The 88-pixel header holds two 32-pixel rows plus 10 pixels of padding at the top and
            ' at the bottom: 32 + 32 + 10 + 10 = 84, which leaves 4 pixels spare.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            ' A 100 percent width lets the title label span the whole header row. The subtitle row
            ' below uses the same setting.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

            ' Content.
            sections.Add(New ViewSection())
            ' The content section is created without the absolute height given to the header.
            sections(1).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})
            ' The whole main panel sits in one cell, with 5 pixels of padding on the left and
            ' right.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}})


            Return New LayoutPanel(sections, Nothing) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        Private Function GetMainPanel() As Panel
            ' The first section's 107-pixel height is reached in the data column below: three
            ' 29-pixel rows plus 10 pixels of padding at the top and bottom, so 3 × 29 + 20 = 107.
            Dim mainPanel = New Panel(New List(Of ViewSection) From {
                    New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 107}
                }, Nothing, Nothing)


            ' Data view.
            mainPanel.ViewSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 500, .Padding = New Padding(10, 10, 10, 10)})
            mainPanel.ViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Each data row pairs a fixed 150-pixel label with an input set to 100 percent width.
            ' Both cells have 6 pixels of bottom padding, which spaces the rows apart.
            mainPanel.ViewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockLocationIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            mainPanel.ViewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockLocationIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            mainPanel.ViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            mainPanel.ViewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ProductIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            mainPanel.ViewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ProductIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            mainPanel.ViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            mainPanel.ViewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ActualItemQtyTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            mainPanel.ViewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ActualItemQtyTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})


            ' Button section.
            mainPanel.ViewSections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 55})
            ' The 55-pixel button section is a 5-pixel separator row plus a 40-pixel button row
            ' plus this column's 10 pixels of bottom padding: 5 + 40 + 10 = 55.
            mainPanel.ViewSections(1).AddViewColumn(New ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})
            mainPanel.ViewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})
            mainPanel.ViewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New Separator()})
            mainPanel.ViewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})
            ' An empty cell goes ahead of the buttons, so cancel and save are the second and third
            ' cells of this row.
            mainPanel.ViewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell)
            ' The 10-pixel right padding on cancel leaves a gap between it and the save button.
            mainPanel.ViewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
            mainPanel.ViewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})


            Return mainPanel
        End Function
    End Class
End Namespace
