' Builds the editor screen's layout tree for a supplier quote from controls held by the
' Configuration passed in, without creating most of those controls itself. CreateScreen makes the
' outer screen: a fixed-height coloured header with title and subtitle, then a content section
' whose single cell holds the panel returned by GetMainPanel. GetMainPanel lays out the labelled
' input rows and the row of action buttons. Each level is a list of ViewSection objects, with
' columns, rows and cells added in order and then handed to a LayoutPanel or Panel constructor.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Layout.Views
Imports CloudStreet.WinForms.Layout.Panels

Namespace SupplierQuote.Editor
Public Class View

#Region " Constructor "

    ''' <summary>
    ''' Source of every field control and button placed in the layout; set once in the constructor
    ''' and only read afterwards.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

#End Region

#Region " CreateMainPanel "

    ''' <summary>
    ''' Returns the top-level layout panel tagged with the screen panel id; the nested main panel is
    ''' built during this call, so the field controls must already exist in _cfg.Fields.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel

        Dim allSections As New List(Of ViewSection)
        allSections.Add(New ViewSection())
        ' The header height is 88 pixels: two 32-pixel title rows plus 10 pixels of column padding
        ' above and below (32 + 32 + 10 + 10 = 88).
        allSections(0).Height = 88
        allSections(0).HeightSizeType = SizeType.Absolute
        'BACKGROUND HEADER PANEL
        allSections(0).AddViewColumn(New ViewColumn() With {.Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
        'TITLES
        allSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.Height = 32, .HeightSizeType = SizeType.Absolute})
        ' ViewRows(0) only exists because AddViewRow was called just before, so each row index
        ' here must match the number of rows added so far.
        allSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .Width = 100, .WidthSizeType = SizeType.Percent})
        allSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.Height = 32, .HeightSizeType = SizeType.Absolute})
        allSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .Width = 100, .WidthSizeType = SizeType.Percent})
        'CONTENT PANEL
        allSections.Add(New ViewSection())
        ' No height is set on this section, unlike the header, so its size comes from the
        ' section's own defaults.
        allSections(1).AddViewColumn(New ViewColumn() With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})
        ' The whole editor body sits in one cell with 5 pixels of padding on the left and right.
        allSections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {
                            New ViewCell() With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}
                        }})
        Return New LayoutPanel(allSections) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}
    End Function

#End Region

#Region " GetMainPanel "

    ''' <summary>
    ''' Builds the body as two fixed-height sections: the labelled fields, then a separator and the
    ''' action buttons.
    ''' </summary>
    Private Function GetMainPanel() As Panel

        Dim allSections As New List(Of ViewSection)
        allSections.Add(New ViewSection())
        ' 165 pixels holds five 29-pixel rows plus the column's 10-pixel top and bottom padding (5
        ' × 29 + 20 = 165).
        allSections(0).Height = 165
        allSections(0).HeightSizeType = SizeType.Absolute
        'FIELDS  - LEFT
        allSections(0).AddViewColumn(New ViewColumn() With {.Width = 500, .WidthSizeType = SizeType.Absolute, .Padding = New Padding(10, 10, 10, 10)})
        ' Each field row follows the same pattern: a 150-pixel label cell, then the input at 100
        ' percent of the width that is left, with 6 pixels of bottom padding as spacing between
        ' rows.
        allSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.Height = 29, .HeightSizeType = SizeType.Absolute})
        allSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StockTypeIDComboBox_Label, .Width = 150, .WidthSizeType = SizeType.Absolute, .Padding = New Padding(0, 0, 0, 6)})
        allSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StockTypeIDComboBox, .Width = 100, .WidthSizeType = SizeType.Percent, .Padding = New Padding(0, 0, 0, 6)})
        allSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.Height = 29, .HeightSizeType = SizeType.Absolute})
        allSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SupplierIDSelector_Label, .Width = 150, .WidthSizeType = SizeType.Absolute, .Padding = New Padding(0, 0, 0, 6)})
        allSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SupplierIDSelector, .Width = 100, .WidthSizeType = SizeType.Percent, .Padding = New Padding(0, 0, 0, 6)})
        ' The supplier row takes a third, 37-pixel cell for its button, so its selector gets less
        ' of the 500-pixel column than the inputs in the other rows.
        allSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SupplierIDSelector_Button, .Width = 37, .WidthSizeType = SizeType.Absolute, .Padding = New Padding(6, 0, 0, 6)})
        allSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.Height = 29, .HeightSizeType = SizeType.Absolute})
        allSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CurrencyCodeTextBox_Label, .Width = 150, .WidthSizeType = SizeType.Absolute, .Padding = New Padding(0, 0, 0, 6)})
        allSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CurrencyCodeTextBox, .Width = 100, .WidthSizeType = SizeType.Percent, .Padding = New Padding(0, 0, 0, 6)})
        allSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.Height = 29, .HeightSizeType = SizeType.Absolute})
        allSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SupplierQuoteNameTextBox_Label, .Width = 150, .WidthSizeType = SizeType.Absolute, .Padding = New Padding(0, 0, 0, 6)})
        allSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SupplierQuoteNameTextBox, .Width = 100, .WidthSizeType = SizeType.Percent, .Padding = New Padding(0, 0, 0, 6)})
        allSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.Height = 29, .HeightSizeType = SizeType.Absolute})
        allSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsActiveCheckBox_Label, .Width = 150, .WidthSizeType = SizeType.Absolute, .Padding = New Padding(0, 0, 0, 6)})
        allSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsActiveCheckBox, .Width = 100, .WidthSizeType = SizeType.Percent, .Padding = New Padding(0, 0, 0, 6)})
        'MAIN BUTTONS
        allSections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 55})
        ' The section height of 55 matches the 5-pixel separator row plus the 40-pixel button row
        ' plus the column's 10-pixel bottom padding.
        allSections(1).AddViewColumn(New ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})
        allSections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 5})
        ' The separator is the only control this class creates itself; all the others come from
        ' the configuration.
        allSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = New CloudStreet.WinForms.Controls.Separators.Separator})
        allSections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 40})
        ' This cell holds no control and has no width setting, so it comes before the three fixed
        ' 100-pixel button cells in the row.
        allSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())
        ' The button order across the row is delete, cancel, save; the first two get 10 pixels of
        ' right padding as a gap, and save, being last, has none.
        allSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainDeleteButton, .Width = 100, .WidthSizeType = SizeType.Absolute, .Padding = New Padding(0, 10, 10, 0)})
        allSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .Width = 100, .WidthSizeType = SizeType.Absolute, .Padding = New Padding(0, 10, 10, 0)})
        allSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .Width = 100, .WidthSizeType = SizeType.Absolute, .Padding = New Padding(0, 10, 0, 0)})

        ' Unlike CreateScreen, this returns a plain Panel with no id set.
        Return New Panel(allSections)

    End Function

#End Region

End Class
End Namespace
