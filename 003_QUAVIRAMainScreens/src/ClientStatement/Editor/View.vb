' Builds the editor's layout as nested sections, columns, rows and cells that place the controls
' from the configuration's Fields. CreateScreen makes a header section with title and subtitle
' rows and a content section that holds the panel built by GetMainPanel. The main panel has a
' client selector row, then a footer with a separator and the Close and Save buttons. Each section
' and row is reached by index right after it is added, so the order of the Add and AddViewRow
' calls decides which index each following line targets.
Imports CloudStreet.WinForms.Layout.Views
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Controls.Separators

Namespace ClientStatement.Editor
Public Class View

    Private ReadOnly _cfg As Configuration

#Region "Constructor"
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub
#End Region

#Region "Public Methods"

    Public Function CreateScreen() As LayoutPanel
        Dim columns = New List(Of ViewSection)
        ' Two 32-pixel rows plus 10 pixels of padding at the top and bottom take 84 of these 88
        ' pixels.
        columns.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 88})
        columns(0).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
        columns(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        columns(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        columns(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        columns(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

        columns.Add(New ViewSection)
        columns(1).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})
        ' GetMainPanel builds a new panel on every CreateScreen call, but it always places the
        ' same control instances from Fields.
        columns(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {
                                                                                   New ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}
                                                                               })

        Return New LayoutPanel(columns) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}

    End Function

#End Region

#Region "Private menthods"
    Private Function GetMainPanel() As Panel

        Dim columns = New List(Of ViewSection)
        ' A 29-pixel row plus 10 pixels of padding at the top and bottom gives exactly this
        ' 49-pixel height.
        columns.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 49})

        ' The column is 500 pixels wide. Take away 20 for padding, 100 for the label and 37 for
        ' the button, and about 343 pixels are left for the percent-sized text box cell.
        columns(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 500, .Padding = New Padding(10, 10, 10, 10)})
        columns(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        columns(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientIDSelector_Label, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        columns(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientIDSelector, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        columns(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientIDSelector_Button, .WidthSizeType = SizeType.Absolute, .Width = 37, .Padding = New Padding(6, 0, 0, 6)})

        ' A 5-pixel separator row, a 40-pixel button row and 10 pixels of bottom padding add up to
        ' this 55-pixel height.
        columns.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})
        columns(1).AddViewColumn(New ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})

        columns(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})
        columns(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New Separator})
        columns(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})
        columns(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell) 'Push button to right
        ' Cancel is added before Save, so Save is the rightmost cell. The 10 pixels of right
        ' padding here keep the two buttons apart.
        columns(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
        columns(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

        Return New Panel(columns)

    End Function

#End Region

End Class

End Namespace
