Imports CloudStreet.WinForms.Layout.Views
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Controls.Separators

Namespace SupplierInvoice.Editor
''' <summary>
''' Lays out the supplier invoice editor: a header with the title and subtitle, then a content
''' column with the input form and the button bar. It only places controls that already exist in the
''' configuration's Fields.
''' </summary>
Public Class View

    Private ReadOnly _cfg As Configuration

#Region "Constructor"
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub
#End Region

#Region "Public Methods"

    ''' <summary>
    ''' The header section is 88 high. Its two 32-high rows plus 10 of padding top and bottom take
    ''' 84 of that.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel
        ' Despite its name, this list holds view sections: the header first and the content
        ' second.
        Dim columns = New List(Of ViewSection)
        columns.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 88})
        columns(0).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
        columns(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        columns(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        columns(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        columns(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

        columns.Add(New ViewSection)
        columns(1).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})
        columns(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {
                                                                                   New ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}
                                                                               })

        Return New LayoutPanel(columns) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}

    End Function

#End Region

#Region "Private menthods"
    ''' <summary>
    ''' The form section is 290 high to fit its rows exactly. Seven 30-high rows and the 60-high
    ''' notes row make 270, and 10 of padding top and bottom brings that to 290. If a row height
    ''' changes, this section height has to change with it.
    ''' </summary>
    Private Function GetMainPanel() As Panel

        Dim columns = New List(Of ViewSection)
        columns.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 290})

        columns(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 600, .Padding = New Padding(10, 10, 10, 10)})
        With _cfg.Fields
            ' An input width of 0 makes the supplier selector fill the space left after the label.
            ' Its selector button follows in a 37-wide cell.
            AddInputRow(columns(0).ViewColumns(0), .SupplierIDSelector_Label, .SupplierIDSelector, 0, 30, .SupplierIDSelector_Button)
            ' Fixed-width inputs such as this 150-wide one get an empty cell after them. That cell
            ' keeps the input at its given width beside the label.
            AddInputRow(columns(0).ViewColumns(0), .CurrencyCodeTextBox_Label, .CurrencyCodeTextBox, 150, 30)
            AddInputRow(columns(0).ViewColumns(0), .InvoiceNoTextBox_Label, .InvoiceNoTextBox, 250, 30)
            AddInputRow(columns(0).ViewColumns(0), .InvoiceDateDatePicker_Label, .InvoiceDateDatePicker, 150, 30)
            AddInputRow(columns(0).ViewColumns(0), .TotalExcVATTextBox_Label, .TotalExcVATTextBox, 150, 30)
            AddInputRow(columns(0).ViewColumns(0), .TotalVATTextBox_Label, .TotalVATTextBox, 150, 30)
            AddInputRow(columns(0).ViewColumns(0), .TotalIncVATTextBox_Label, .TotalIncVATTextBox, 150, 30)
            ' Notes is the only 60-high row, and like the supplier selector it fills the rest of
            ' the row.
            AddInputRow(columns(0).ViewColumns(0), .NotesTextBox_Label, .NotesTextBox, 0, 60)
        End With

        ' The button section is 55 high, made up of the 5-high separator row, the 40-high button
        ' row and the 10 of bottom padding.
        columns.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})
        columns(1).AddViewColumn(New ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})

        columns(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})
        columns(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New Separator})
        columns(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})
        ' Delete sits on the left and the empty cell pushes the other buttons to the right.
        ' Cancel's 10 of right padding keeps it apart from Save.
        columns(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainDeleteButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})
        columns(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell) 'Push button to right
        columns(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
        columns(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

        Return New Panel(columns)

    End Function

    ' One row: the label in a fixed 180-pixel cell, then the input (fixed width when given, else
    ' the rest of the row), then the input's selector button when it has one.
    Private Sub AddInputRow(column As ViewColumn, label As Control, input As Control, inputWidth As Integer, height As Integer, Optional button As Control = Nothing)
        ' For example, with inputWidth 150 and no button the cells are label 180, input 150, then
        ' an empty filler. With inputWidth 0 and a button they are label 180, input at 100
        ' percent, then the 37-wide button. Any inputWidth of 0 or below takes the percentage
        ' branch.
        Dim row = New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = height}
        row.ViewCells.Add(New ViewCell With {.Control = label, .WidthSizeType = SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
        If inputWidth > 0 Then
            row.ViewCells.Add(New ViewCell With {.Control = input, .WidthSizeType = SizeType.Absolute, .Width = inputWidth, .Padding = New Padding(0, 0, 0, 6)})
        Else
            row.ViewCells.Add(New ViewCell With {.Control = input, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        End If
        If button IsNot Nothing Then
            row.ViewCells.Add(New ViewCell With {.Control = button, .WidthSizeType = SizeType.Absolute, .Width = 37, .Padding = New Padding(6, 0, 0, 6)})
        ElseIf inputWidth > 0 Then
            ' The filler cell only goes in when no button follows, as the button is then the last
            ' cell.
            row.ViewCells.Add(New ViewCell)
        End If
        column.AddViewRow(row)
    End Sub

#End Region

End Class

End Namespace
