Imports CloudStreet.WinForms.Layout.Views
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Controls.Separators

Namespace StockTarget.Editor
''' <summary>
''' Builds the stock target editor layout from controls owned by config.Fields. CreateScreen puts a
''' fixed 88-pixel header with the title and subtitle above a content column whose single cell holds
''' the panel from GetMainPanel. GetMainPanel stacks nine label and input rows through AddInputRow,
''' then adds a separator and the Delete, Cancel and Save buttons. Nothing here reads or writes
''' data; the code only arranges controls.
''' </summary>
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
        columns.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 88})
        columns(0).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
        ' Cells are added through ViewRows(0) and ViewRows(1), so each row must be added before
        ' its cells, and in this order.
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
    Private Function GetMainPanel() As Panel

        Dim columns = New List(Of ViewSection)
        ' Height 290 is nine 30-pixel input rows plus the column's 10-pixel top and bottom
        ' padding: 9 x 30 + 20 = 290, so changing the number of rows changes that sum.
        columns.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 290})

        columns(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 600, .Padding = New Padding(10, 10, 10, 10)})
        With _cfg.Fields
            ' The three combo boxes pass no width, so each stretches across its row; the numeric
            ' text boxes below are fixed at 150 pixels.
            AddInputRow(columns(0).ViewColumns(0), .ProductIDComboBox_Label, .ProductIDComboBox)
            AddInputRow(columns(0).ViewColumns(0), .LocationIDComboBox_Label, .LocationIDComboBox)
            AddInputRow(columns(0).ViewColumns(0), .DefaultStockLocationIDComboBox_Label, .DefaultStockLocationIDComboBox)
            AddInputRow(columns(0).ViewColumns(0), .MinQtyTextBox_Label, .MinQtyTextBox, 150)
            AddInputRow(columns(0).ViewColumns(0), .MaxQtyTextBox_Label, .MaxQtyTextBox, 150)
            AddInputRow(columns(0).ViewColumns(0), .StockQtyTextBox_Label, .StockQtyTextBox, 150)
            AddInputRow(columns(0).ViewColumns(0), .SalesDaysTextBox_Label, .SalesDaysTextBox, 150)
            AddInputRow(columns(0).ViewColumns(0), .Last90DaySalesQtyTextBox_Label, .Last90DaySalesQtyTextBox, 150)
            AddInputRow(columns(0).ViewColumns(0), .DaysSinceLastSaleTextBox_Label, .DaysSinceLastSaleTextBox, 150)
        End With

        ' Height 55 is the 5-pixel separator row plus the 40-pixel button row plus the column's 10
        ' pixels of bottom padding.
        columns.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})
        columns(1).AddViewColumn(New ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})

        columns(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})
        columns(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New Separator})
        columns(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})
        ' Delete sits alone at the left; Cancel and Save end up at the right, with Cancel's 10
        ' pixels of right padding spacing it from Save.
        columns(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainDeleteButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})
        columns(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell) 'Push button to right
        columns(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
        columns(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

        Return New Panel(columns)

    End Function

    ' One 30-pixel row: the label in a fixed 180-pixel cell, then the input (fixed width when given).
    Private Sub AddInputRow(column As ViewColumn, label As Control, input As Control, Optional inputWidth As Integer = 0)
        ' An inputWidth of zero or below falls to the percent branch. A positive width adds an
        ' empty cell after the input to take the leftover space, so the input stays next to its
        ' label. Both cells keep 6 pixels of bottom padding inside the 30-pixel row.
        Dim row = New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 30}
        row.ViewCells.Add(New ViewCell With {.Control = label, .WidthSizeType = SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
        If inputWidth > 0 Then
            row.ViewCells.Add(New ViewCell With {.Control = input, .WidthSizeType = SizeType.Absolute, .Width = inputWidth, .Padding = New Padding(0, 0, 0, 6)})
            row.ViewCells.Add(New ViewCell)
        Else
            row.ViewCells.Add(New ViewCell With {.Control = input, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        End If
        column.AddViewRow(row)
    End Sub

#End Region

End Class

End Namespace
