Imports CloudStreet.WinForms.Layout.Views
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Controls.Separators

Namespace PurchaseOrderLine.Selector
    ''' <summary>
    ''' Lays out the screen from the controls that Fields creates.
    ''' </summary>
    Public Class View

        ''' <summary>
        ''' Builds the selector dialog's layout as nested sections, columns, rows and cells that
        ''' hold controls already created by Fields. Configuration builds this class last and
        ''' returns CreateScreen's result from GetScreenView, so every Fields control read here must
        ''' exist by then. CreateScreen sets up the coloured header and a content area. GetMainPanel
        ''' fills that area with the search row, the grid and the button bar.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Header height 88 covers the 10 + 10 padding plus two 32-high rows for title and
        ''' subtitle, 84 in all. The content section has no height set and holds the main panel with
        ''' 5 padding on each side.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel
            Dim sections As New List(Of ViewSection) From {New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 88}}
            sections(0).AddViewColumn(New ViewColumn() With {.Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100}}})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100}}})
            sections.Add(New ViewSection)
            sections(1).AddViewColumn(New ViewColumn() With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}})
            Return New LayoutPanel(sections) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        ''' <summary>
        ''' Fixed heights are 49 + 270 + 55 = 374, which with the 88 header gives 462 against the
        ''' 476 DialogHeight set in Configuration. The 900 column plus the 5 + 5 content padding is
        ''' 910, inside the 920 DialogWidth.
        ''' </summary>
        Private Function GetMainPanel() As Panel
            Dim sections As New List(Of ViewSection) From {New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 49}}
            sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 900, .Padding = New Padding(10, 10, 10, 10)})
            ' Search row: 49 = 10 + 29 + 10 padding. The label is fixed at 170 and the box is
            ' sized by percent beside it.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.SearchTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)}, New ViewCell() With {.Control = _cfg.Fields.SearchTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})
            ' Second column added with no settings next to the fixed 900 column.
            sections(0).AddViewColumn(New ViewColumn())
            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 270})
            sections(1).AddViewColumn(New ViewColumn() With {.Padding = New Padding(10, 0, 10, 10)})
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100}}})
            ' 55 = separator row 5 + button row 40 + bottom padding 10.
            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 55})
            sections(2).AddViewColumn(New ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})
            sections(2).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 5, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = New Separator}}})
            ' The first cell has no control or width set. Clear and Cancel are 100 wide each, with
            ' the 10 gap between them coming from Clear's right padding.
            sections(2).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 40, .ViewCells = New List(Of ViewCell) From {New ViewCell(), New ViewCell() With {.Control = _cfg.Fields.MainClearButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)}, New ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)}}})
            Return New Panel(sections)
        End Function

    End Class

End Namespace
