Imports CloudStreet.WinForms.Layout.Views
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Controls.Separators

Namespace Login_Instance.Editor
''' <summary>
''' Arranges the controls already built in Fields into the login dialog. Apart from the separator
''' and an empty spacer cell it creates no controls, so Fields must exist before CreateScreen runs.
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
    ''' An 88-high header with title and subtitle, then the content section with the main panel.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel
        ' Despite its name, the list holds sections stacked top to bottom: first the fixed header,
        ' then the content section, which has no absolute height.
        Dim columns = New List(Of ViewSection)
        ' The header's two 32-high rows, plus its 10 top and 10 bottom padding, use 84 of the 88.
        columns.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 88})
        columns(0).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
        columns(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        ' ViewRows(0) and ViewRows(1) rely on each AddViewRow appending in this order, so the
        ' title row must be added before the subtitle row.
        columns(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        columns(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        columns(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

        columns.Add(New ViewSection)
        columns(1).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})
        ' The content section is a single row whose single cell holds the whole main panel, inset
        ' 5 on the left and right.
        columns(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {
                                                                                   New ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}
                                                                               })

        Return New LayoutPanel(columns) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}

    End Function

#End Region

#Region "Private menthods"
    ''' <summary>
    ''' Builds two sections: the input rows, which get no absolute height, then a fixed 55-high
    ''' block holding the separator and the buttons.
    ''' </summary>
    Private Function GetMainPanel() As Panel

        Dim columns = New List(Of ViewSection)
        ' The rows take the room above the buttons.
        columns.Add(New ViewSection)

        columns(0).AddViewColumn(New ViewColumn With {.Padding = New Padding(10, 10, 10, 10)})
        ' Rows appear in call order, with instance first and version last. Four 29-high rows plus
        ' 10 top and 10 bottom padding need 4 × 29 + 20 = 136.
        AddRow(columns(0).ViewColumns(0), _cfg.Fields.AppInstanceComboBox_Label, _cfg.Fields.AppInstanceComboBox)
        AddRow(columns(0).ViewColumns(0), _cfg.Fields.UserNameTextBox_Label, _cfg.Fields.UserNameTextBox)
        AddRow(columns(0).ViewColumns(0), _cfg.Fields.PasswordNameTextBox_Label, _cfg.Fields.PasswordNameTextBox)
        AddRow(columns(0).ViewColumns(0), _cfg.Fields.VersionTextBox_Label, _cfg.Fields.VersionTextBox)

        ' The 5-high separator row plus the 40-high button row plus 10 bottom padding.
        columns.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})
        columns(1).AddViewColumn(New ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})

        columns(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})
        columns(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New Separator})
        columns(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})
        ' Cells fill left to right: reset (120) at the left, then the empty spacer, then Close
        ' (90) and OK (90), so OK ends up rightmost. Close's 10 right padding separates the two.
        columns(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Main_PasswordResetButton, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 10, 0, 0)})
        columns(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell) 'Push buttons to right
        columns(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 90, .Padding = New Padding(0, 10, 10, 0)})
        columns(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 90, .Padding = New Padding(0, 10, 0, 0)})

        Return New Panel(columns)

    End Function

    ''' <summary>
    ''' Appends a 29-high row and fills it through ViewRows(Count - 1), which is the row just added.
    ''' The label cell is fixed at 90 and the input cell is set to 100 percent, both with 6 bottom
    ''' padding.
    ''' </summary>
    Private Sub AddRow(column As ViewColumn, label As Control, control As Control)
        column.AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        column.ViewRows(column.ViewRows.Count - 1).ViewCells.Add(New ViewCell With {.Control = label, .WidthSizeType = SizeType.Absolute, .Width = 90, .Padding = New Padding(0, 0, 0, 6)})
        column.ViewRows(column.ViewRows.Count - 1).ViewCells.Add(New ViewCell With {.Control = control, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
    End Sub

#End Region

End Class

End Namespace
