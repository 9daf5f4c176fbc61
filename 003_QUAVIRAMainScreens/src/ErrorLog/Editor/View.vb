Imports CloudStreet.WinForms.Layout.Views
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Controls.Separators

Namespace ErrorLog.Editor
''' <summary>
''' Lays out the read-only error log dialog: the logged values one per row, then Close.
''' </summary>
Public Class View

    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Builds the whole dialog as two sections: the 88-pixel header with title and subtitle, then
    ''' the content section holding the main panel. Configuration.GetScreenView calls this.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel
        ' Despite its name, this list holds ViewSections: the header first, then the content.
        Dim columns = New List(Of ViewSection)
        columns.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 88})
        ' The 10 pixels of padding on each side of the 88-pixel header leave 68 pixels, and the
        ' two 32-pixel rows below use 64 of them.
        columns(0).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
        columns(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        ' Unlike the list screen's header, this one has no user info cell, so the title and the
        ' subtitle each fill their whole row.
        columns(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        columns(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        columns(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

        ' Configuration sets the dialog 730 pixels high. Below the 88-pixel header, the main
        ' panel's two sections need 577 + 55 = 632 pixels.
        columns.Add(New ViewSection)
        columns(1).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})
        ' The cell's 5 pixels of side padding add to the inner column's own 10 pixels.
        columns(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {
                                                                                   New ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}
                                                                               })

        Return New LayoutPanel(columns) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}
    End Function

    ''' <summary>
    ''' Builds two sections: the fields area of label and box rows, then a button bar with a
    ''' separator and Close.
    ''' </summary>
    Private Function GetMainPanel() As Panel
        Dim columns = New List(Of ViewSection)
        ' 577 is the sum of the rows below. Seven 35-pixel rows make 245, the 186 and 126 rows for
        ' the multi-line boxes bring it to 557, and 10 pixels of padding above and below make 577.
        columns.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 577})
        ' Width 680 plus the outer cell's 5-pixel side padding makes 690, within Configuration's
        ' DialogWidth of 700. Inside the 10-pixel padding, 660 remain: 110 for labels and 550 for
        ' boxes.
        columns(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 680, .Padding = New Padding(10, 10, 10, 10)})
        ' ViewRows(n) exists only after the matching AddViewRow has run. To add a field, add its
        ' row in order and move every later index up by one.
        columns(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 35})
        ' Each row pairs a fixed 110-pixel label cell with a 100 percent box cell that takes the
        ' rest. The 6 pixels of bottom padding space the rows apart.
        columns(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ErrorTypeNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
        columns(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ErrorTypeNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        columns(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 35})
        columns(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ErrorNoTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
        columns(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ErrorNoTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        columns(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 35})
        columns(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AddedDateTimeTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
        columns(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AddedDateTimeTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        columns(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 35})
        columns(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.EventNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
        columns(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.EventNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        columns(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 35})
        columns(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.UserNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
        columns(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.UserNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        columns(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 35})
        columns(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.WebUserNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
        columns(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.WebUserNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        columns(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 35})
        columns(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.VersionTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
        columns(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.VersionTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        ' This taller row holds the multi-line error text box.
        columns(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 186})
        columns(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ErrorTextTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
        columns(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ErrorTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        ' This 126-pixel row holds the multi-line parameter text box.
        columns(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 126})
        columns(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ParameterTextTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
        columns(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ParameterTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        ' The 55-pixel button bar holds the 5-pixel separator row and the 40-pixel button row, 45
        ' in all, plus the column's 10 pixels of bottom padding.
        columns.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})
        columns(1).AddViewColumn(New ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})
        columns(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})
        ' A new Separator is created each time this panel is built.
        columns(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New Separator})
        columns(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})
        columns(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell) 'Push button to right
        ' Close keeps a fixed 100 pixels. Its 10 pixels of top padding plus its 29-pixel height in
        ' Fields come to 39 of the 40-pixel row.
        columns(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

        ' Unlike the list screen's grid panel, this panel sets no AutoScroll or minimum size.
        Return New Panel(columns)
    End Function

End Class

End Namespace
