Imports CloudStreet.WinForms.Layout.Views
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Controls.Separators

Namespace VoucherNo.Editor
''' <summary>
''' Lays out an editor screen: a header section and a content section holding one panel of six
''' labelled input rows followed by a Cancel and Save bar, all using controls from _cfg.Fields.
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
    ''' columns holds the screen's two ViewSection bands: an 88-pixel header (two 32-pixel rows plus
    ''' 10 pixels of padding top and bottom, 84 in all) and a body that takes the rest.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel
        Dim columns = New List(Of ViewSection)
        columns.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 88})
        columns(0).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
        columns(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        columns(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        columns(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        columns(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

        columns.Add(New ViewSection)
        columns(1).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})
        ' The whole editor body is one cell in the CONTENT_PANEL column, holding the panel from
        ' GetMainPanel with 5 pixels of padding on each side.
        columns(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {
                                                                                   New ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}
                                                                               })

        Return New LayoutPanel(columns) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}

    End Function

#End Region

#Region "Private menthods"
    ''' <summary>
    ''' Two fixed sections stacked: 200 pixels of inputs, then a 55-pixel button bar.
    ''' </summary>
    Private Function GetMainPanel() As Panel

        Dim columns = New List(Of ViewSection)
        ' Six 30-pixel rows plus 10 pixels of padding above and below make exactly 200, so each
        ' extra input row needs this height raised by 30 to keep the same fit.
        columns.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 200})

        ' Each row gets the column's 320 pixels less 20 of side padding, so beside the 130-pixel
        ' label cell every input, passed width 0 and no button, stretches over the remaining 170.
        columns(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 320, .Padding = New Padding(10, 10, 10, 10)})
        With _cfg.Fields
            AddInputRow(columns(0).ViewColumns(0), .SearchTextBox_Label, .SearchTextBox, 0, 30)
            AddInputRow(columns(0).ViewColumns(0), .VoucherNoTextTextBox_Label, .VoucherNoTextTextBox, 0, 30)
            AddInputRow(columns(0).ViewColumns(0), .ClientNameTextBox_Label, .ClientNameTextBox, 0, 30)
            AddInputRow(columns(0).ViewColumns(0), .VoucherValueTextBox_Label, .VoucherValueTextBox, 0, 30)
            AddInputRow(columns(0).ViewColumns(0), .ValueRemainingTextBox_Label, .ValueRemainingTextBox, 0, 30)
            AddInputRow(columns(0).ViewColumns(0), .WooCommerceVoucherNoTextBox_Label, .WooCommerceVoucherNoTextBox, 0, 30)
        End With

        ' The 5-pixel separator row, the 40-pixel button row and 10 pixels of bottom padding add
        ' up to the 55 pixels.
        columns.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})
        columns(1).AddViewColumn(New ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})

        columns(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})
        columns(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New Separator})
        columns(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})
        columns(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell) 'Push button to right
        ' Cancel and Save are 100 pixels each; Cancel's 10-pixel right padding sets the gap
        ' between them.
        columns(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
        columns(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

        Return New Panel(columns)

    End Function

    ' One row: the label in a fixed 130-pixel cell, then the input (fixed width when given, else
    ' the rest of the row), then the input's selector button when it has one.
    Private Sub AddInputRow(column As ViewColumn, label As Control, input As Control, inputWidth As Integer, height As Integer, Optional button As Control = Nothing)
        ' Every cell in the row, button included, keeps 6 pixels of bottom padding.
        Dim row = New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = height}
        row.ViewCells.Add(New ViewCell With {.Control = label, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)})
        ' A positive width fixes the input's size; zero or a negative value falls to the percent
        ' branch and lets the input fill the row.
        If inputWidth > 0 Then
            row.ViewCells.Add(New ViewCell With {.Control = input, .WidthSizeType = SizeType.Absolute, .Width = inputWidth, .Padding = New Padding(0, 0, 0, 6)})
        Else
            row.ViewCells.Add(New ViewCell With {.Control = input, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        End If
        ' Example: inputWidth 80 with no button gives label 130, input 80, then an empty cell
        ' taking the rest; with a button, the 37-pixel button follows the input and no empty cell
        ' is added.
        If button IsNot Nothing Then
            row.ViewCells.Add(New ViewCell With {.Control = button, .WidthSizeType = SizeType.Absolute, .Width = 37, .Padding = New Padding(6, 0, 0, 6)})
        ElseIf inputWidth > 0 Then
            row.ViewCells.Add(New ViewCell)
        End If
        column.AddViewRow(row)
    End Sub

#End Region

End Class

End Namespace
